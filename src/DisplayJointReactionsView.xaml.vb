''' <summary>
''' Window code-behind; the constructor builds the controls declared in the matching XAML.
''' </summary>
Public Class DisplayJointReactionsView
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
