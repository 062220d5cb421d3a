''' <summary>
''' Code-behind window; InitializeComponent in the constructor loads the controls from its XAML.
''' </summary>
Public Class Set2DViewView
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
