''' <summary>
''' Code-behind of a dialog window whose constructor only loads its XAML layout.
''' </summary>
Public Class DisplayDeformedShapeView
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
