Public Class AssignFrameHingesView
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Tells the view model which grid row is now selected, so it can enable Modify and Delete.
    ''' </summary>
    Private Sub HingeGrid_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        CType(DataContext, AssignFrameHingesViewModel).CurrentRowIndexChanged(HingeGrid.SelectedIndex)
    End Sub

End Class
