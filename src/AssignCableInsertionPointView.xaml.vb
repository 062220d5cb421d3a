''' <summary>
''' Code-behind of a ViewBase view whose constructor only loads its XAML.
''' </summary>
Public Class AssignCableInsertionPointView
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
