' Base view model for dialogs that display load assignments for one chosen load pattern.
' UpdateLoadPatternNameList refills the pattern names from the model data, picks a selection and
' notifies bindings, then calls LoadAssignsChanged so the subclass can refresh. Setting
' SelectedLoadPatternName triggers the same refresh. The Apply and OK commands are enabled only
' while _ObjectsExist is set and the subclass's LoadExists returns True.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports ZENLELIX.Core.UI
Imports ZENLELIX.ZENLELIXCommon
Imports System.Collections.Generic
Imports System

Public MustInherit Class ViewModelBaseDisplayObjectLoadAssigns
    Inherits ViewModelBaseDisplay


    Public Sub New()
        MyBase.New(eViewAction.None)
    End Sub
    Public Sub New(ByVal viewAction As eViewAction)
        MyBase.New(viewAction)
    End Sub

#Region " Properties "

    Protected _LoadPatternNameList As New List(Of String)
    Public ReadOnly Property LoadPatternNameList As List(Of String)
        Get
            ' Returns a new copy on every read, so bindings never hold the internal list, and a
            ' PropertyChanged for this property makes them take the current contents.
            Dim loadPatternNameSortedNoDuplicates As New List(Of String)
            For k As Integer = 0 To _LoadPatternNameList.Count - 1
                loadPatternNameSortedNoDuplicates.Add(_LoadPatternNameList(k))
            Next
            Return loadPatternNameSortedNoDuplicates
        End Get
    End Property
    Protected _SelectedLoadPatternName As String
    Public Property SelectedLoadPatternName As String
        Get
            Return _SelectedLoadPatternName
        End Get
        Set(ByVal value As String)
            _SelectedLoadPatternName = value
            ' Runs on every assignment, even when the value is unchanged, but not when
            ' UpdateLoadPatternNameList writes the backing field directly.
            LoadAssignsChanged()
        End Set
    End Property
    Protected _ObjectsExist As Boolean
    Public ReadOnly Property ApplyCommand As ApplyCommandDelegate
        Get
            ' The enabled state is captured when the command is built, so each read yields a new
            ' command that reflects the current _ObjectsExist and LoadExists.
            Return New ApplyCommandDelegate(Sub() Me.Apply(), _ObjectsExist AndAlso Me.LoadExists())
        End Get
    End Property
    Public ReadOnly Property OKCommand As OKCommandDelegate
        Get
            Return New OKCommandDelegate(AddressOf OK, _ObjectsExist AndAlso Me.LoadExists())
        End Get
    End Property

#End Region

#Region " Properties "

    Public ReadOnly Property txtLoadPatternName As String
        Get
            Return GetTranslation("Load Pattern Name")
        End Get
    End Property


    Public ReadOnly Property txtLoadType As String
        Get
            Return GetTranslation("Load Type")
        End Get
    End Property
    Public ReadOnly Property txtCoordinateSystem As String
        Get
            Return GetTranslation("Coordinate System")
        End Get
    End Property

#End Region

#Region " Subs "

    Protected Overrides Sub UpdateApply()
        Me.ApplyCommand.RaiseCanExecuteChanged()
        ' Because a command's enabled state is fixed at creation, raising PropertyChanged for
        ' ApplyCommand is what makes bindings fetch a new, up-to-date command.
        Me.OnPropertyChanged(ZENLELIX.ZENLELIXCommon.cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayObjectLoadAssigns, ApplyCommandDelegate)(Function(obj As ViewModelBaseDisplayObjectLoadAssigns) obj.ApplyCommand))
    End Sub
    Protected Sub UpdateOK()
        Me.OKCommand.RaiseCanExecuteChanged()
        Me.OnPropertyChanged(ZENLELIX.ZENLELIXCommon.cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayObjectLoadAssigns, OKCommandDelegate)(Function(obj As ViewModelBaseDisplayObjectLoadAssigns) obj.OKCommand))
    End Sub

    Protected Sub LoadPatternsChanged()
        ' Passing the current selection keeps it when that pattern still exists after the refresh.
        Me.UpdateLoadPatternNameList(_SelectedLoadPatternName)
    End Sub

    Protected Sub UpdateLoadPatternNameList(Optional ByVal desiredSelectedName As String = "")

        _LoadPatternNameList.Clear()

        ' Refreshes the shared pattern count and array before they are read; the array is walked
        ' from index 1 up to the count.
        CallBackDefinitions.GetLoadPatterns(SAPData.NumberLoadPatterns, SAPData.LoadPattern)

        For j As Integer = 1 To SAPData.NumberLoadPatterns
            ' Only patterns whose alive flag is set are listed.
            If SAPData.LoadPattern(j).alive Then
                _LoadPatternNameList.Add(SAPData.LoadPattern(j).Name)
            End If
        Next j
        fFormBaseZero.SortListBoxLabels(_LoadPatternNameList)

        If _LoadPatternNameList.Count > 0 Then
            ' Contains uses exact, case-sensitive matching; for example, with names DEAD and LIVE,
            ' a desired name of WIND or dead falls back to the first entry in the list.
            If desiredSelectedName <> "" AndAlso _LoadPatternNameList.Contains(desiredSelectedName) Then
                _SelectedLoadPatternName = desiredSelectedName
            Else
                _SelectedLoadPatternName = _LoadPatternNameList(0)
            End If
        Else
            ' With no alive patterns, the selection becomes Nothing.
            _SelectedLoadPatternName = Nothing
        End If

        Me.OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayObjectLoadAssigns, String)(Function(obj) obj.SelectedLoadPatternName))
        Me.OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayObjectLoadAssigns, List(Of String))(Function(obj) obj.LoadPatternNameList))
        ' Called once, after both notifications, because the selection was set through the field
        ' rather than through the property setter.
        Me.LoadAssignsChanged()


    End Sub

#End Region

#Region " MustOverride Functions and Subroutines "

    Protected MustOverride Sub LoadAssignsChanged()
    Protected MustOverride Function LoadExists() As Boolean

#End Region

#Region " Delegate Commands "

    Public Class ApplyCommandDelegate
        Inherits ZENLELIX.Core.UI.ViewModelBase.DelegateCommand

        Private _okToEnable As Boolean
        Public Sub New(ByVal action As System.Action, ByVal okToEnable As Boolean)
            MyBase.New(action)
            _okToEnable = okToEnable
        End Sub
        Public Overrides Function CanExecute(ByVal parameter As Object) As Boolean
            ' The parameter is ignored; the result is the flag passed to the constructor.
            Return Me._okToEnable
        End Function
    End Class

    Public Class OKCommandDelegate
        Inherits ZENLELIX.Core.UI.ViewModelBase.DelegateCommand


        Private _okToEnable As Boolean
        Public Sub New(ByVal action As System.Action, ByVal okToEnable As Boolean)
            MyBase.New(action)
            _okToEnable = okToEnable
        End Sub
        Public Overrides Function CanExecute(ByVal parameter As Object) As Boolean
            Return Me._okToEnable
        End Function
    End Class
#End Region

End Class
