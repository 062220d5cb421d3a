' View base that forwards filter text-box changes to its data context when that context is a
' ViewModelBaseSelectProperties.
Imports ZENLELIX.Core.UI
Imports System.Windows
Imports System.Windows.Controls

Public MustInherit Class ViewSelectBase
    Inherits ZENLELIX.Core.UI.ViewBase

    Public Sub New()
    End Sub

    Protected Sub FilterTextBox_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)

        ' Any other data context, or none, leaves the event unhandled.
        If Me.DataContext IsNot Nothing AndAlso TypeOf Me.DataContext Is ViewModelBaseSelectProperties Then
            CType(Me.DataContext, ViewModelBaseSelectProperties) _
                .FilterTextBox_TextChanged(sender, e)
        End If
    End Sub

End Class
