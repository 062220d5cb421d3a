''' <summary>
''' Dialog window with no logic of its own: construction only loads its XAML.
''' </summary>
Public Class DisplaySolidStressesView
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
