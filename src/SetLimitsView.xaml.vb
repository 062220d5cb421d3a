''' <summary>
''' Dialog window whose constructor just builds the layout from the paired XAML.
''' </summary>
Public Class SetLimitsView
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
