Imports System.Windows.Controls

''' <summary>
''' Base view model of the select dialogs, which belong to the rest of the program: each filters
''' its list as the user types in the view's filter box.
''' </summary>
Public MustInherit Class ViewModelBaseSelectProperties
    Inherits ViewModelBase

    Public MustOverride Sub FilterTextBox_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)

End Class
