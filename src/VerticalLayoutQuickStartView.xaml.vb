''' <summary>
''' Window code-behind that adds nothing beyond loading its XAML controls at construction.
''' </summary>
Public Class VerticalLayoutQuickStartView
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
