' DataGrid helpers that find which row, if any, is in edit mode by looking at the generated row
' containers.
Imports System.Windows
Imports System.Windows.Controls

Module modExtensions

    Function GetContainerFromIndex(Of TContainer As DependencyObject)(itemsControl As ItemsControl, index As Integer) As TContainer
        ' ContainerFromIndex returns Nothing for items whose container has not been generated,
        ' such as rows virtualized out of view, and a container of another type makes CType throw.
        Return CType(itemsControl.ItemContainerGenerator.ContainerFromIndex(index), TContainer)
    End Function

    Function IsEditing(dataGrid As DataGrid) As Boolean
        Return GetEditingRow(dataGrid) IsNot Nothing
    End Function

    Function GetEditingRow(dataGrid As DataGrid) As DataGridRow
        Dim kSel As Int32 = dataGrid.SelectedIndex

        ' The selected row is checked first as the likeliest one being edited; the loop then skips
        ' it and scans the rest.
        If kSel >= 0 Then
            Dim row = GetContainerFromIndex(Of DataGridRow)(dataGrid, kSel)

            If row IsNot Nothing AndAlso row.IsEditing Then
                Return row
            End If
        End If

        For k As Int32 = 0 To dataGrid.Items.Count - 1
            If k <> kSel Then
                Dim row = GetContainerFromIndex(Of DataGridRow)(dataGrid, k)

                If row IsNot Nothing AndAlso row.IsEditing Then
                    Return row
                End If
            End If
        Next

        Return Nothing
    End Function

End Module
