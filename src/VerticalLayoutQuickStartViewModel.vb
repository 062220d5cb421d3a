' An empty view model that derives from ViewModelBase; its constructor adds no state or logic.
Option Strict Off
Option Explicit On

Public Class VerticalLayoutQuickStartViewModel
    Inherits ViewModelBase

#Region "Fields"

#End Region

#Region "Ctor"

    Public Sub New()
    End Sub

#End Region

#Region "Properties"

#End Region

End Class
