' Backs the frame-hinge assignment form. It keeps a working copy of hinge assignments in
' _FrameHingeAssign, whose Hinge and hresult arrays are 1-based and counted by nhinge. _ItemList
' mirrors that copy row for row as the grid's 0-based collection, so grid row i always describes
' Hinge(i + 1). Add, Modify, Delete, FillForm and CheckItemList each edit both structures together
' and then move the selection through SelectedRowIndex, whose setter refreshes the Modify and
' Delete commands and the current-hinge text. Apply copies grid distances back, saves the state
' into shared fields that also seed the next instance's hinge name and apply option, and passes
' those saved copies to the assignment callback.
Imports CSIMDIForm.SAP2000Form
Imports CSICommon = ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.Core.UI
Imports ZENLELIX.Core.UI.ViewModelBase
Imports ZENLELIX.ZENLELIXCommon
Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Public Class AssignFrameHingesViewModel

    Inherits ViewModelBaseAssign


#Region "Constants and types"

    ''' <summary>
    ''' Values of S_Hinge.AutoHingeType that SetCurrentHingeInfo, GetAutoDOF and the auto-row names
    ''' recognize; an auto hinge of any other type gets no type or DOF text.
    ''' </summary>
    Private Const AUTO_HINGE_TYPE_FEMA356 As Integer = 1
    Private Const AUTO_HINGE_TYPE_CALTRANS As Integer = 2

#End Region

#Region "Member variables and properties"

    'Instance variables (i.e. variables with values that are different for each instance of this ViewModel
    '(variables that are not shared among all instances of this ViewModel).
    Private _FrameHingeAssign As S_FrameHingeAssign
    Private _CurrentSelectedHingeAssign As Integer
    Private _ApplyOption As eApplyOption
    ''' <summary>
    ''' Grid rows, kept in the same order and count as _FrameHingeAssign.Hinge(1..nhinge), so a
    ''' row's index is its hinge index minus one.
    ''' </summary>
    Private _ItemList As ObservableCollection(Of cFrameHingeAssignRow)
    ''' <summary>
    ''' True when at least one alive, non-generated hinge property exists; recomputed by each
    ''' SetDefinedHingeList call.
    ''' </summary>
    Private _DefinedHingesExist As Boolean
    'This private variable is a list of names of defined frame hinges.
    Private _DefinedHingeList As List(Of String) = New List(Of String)()
    'This private variable is a list of names of defined frame hinges including "Auto".
    Private _HingeNameList As List(Of String) = New List(Of String)()
    ''' <summary>
    ''' Name chosen in the hinge property list. "Auto" makes Add open the auto-hinge form, and any
    ''' other value is looked up as a hinge property index.
    ''' </summary>
    Private _SelectedHingeName As String
    ''' <summary>
    ''' Relative distance given to each newly added hinge; distances of hinges already in the list
    ''' are edited in the grid rows instead.
    ''' </summary>
    Private _RelativeDistance As cValueDouble
    ''' <summary>
    ''' -1 means no row is selected; otherwise it is a 0-based grid row, and the matching hinge is
    ''' Hinge(_SelectedRowIndex + 1).
    ''' </summary>
    Private _SelectedRowIndex As Integer

    ''' <summary>
    ''' Filled on the first read of ReasonFillFormButtonIsDisabled by searching the view, then
    ''' reused.
    ''' </summary>
    Private myFillFormButton As System.Windows.Controls.Button = Nothing

    ''' <summary>
    ''' Three lines describing the selected hinge, rewritten together by SetCurrentHingeInfo.
    ''' </summary>
    Private _CurrentHingeInfoLine1 As String
    Private _CurrentHingeInfoLine2 As String
    Private _CurrentHingeInfoLine3 As String
    ''' <summary>
    ''' Three lines about hinges already on the selected frames, rewritten together by
    ''' SetExistingHingeAssignsInfo.
    ''' </summary>
    Private _ExistingHingeAssignsInfoLine1 As String
    Private _ExistingHingeAssignsInfoLine2 As String
    Private _ExistingHingeAssignsInfoLine3 As String

    'Shared variables and properties (i.e. variables that are shared among all instances of this ViewModel.
    Private Shared SavedFrameHingeAssign As S_FrameHingeAssign
    ''' <summary>
    ''' These are written by SaveSharedData during Apply and outlive the instance. DoNewActions
    ''' restores the hinge name and apply option from them and SetTextBox passes the saved distance,
    ''' while the hinge list itself starts from Initialize or from the selected frame.
    ''' </summary>
    Private Shared SavedSelectedHingeName As String
    Private Shared SavedRelativeDistance As Double
    Private Shared SavedApplyOption As eApplyOption

    'Column info for each of the columns.
    Public Property NameInfo As cDataGridColumnInfo
    ''' <summary>
    ''' Column settings passed to SetDataGridColumn for the Name and RelativeDistance columns.
    ''' </summary>
    Public Property RelativeDistanceInfo As cDataGridColumnInfo

#End Region

#Region "New and Initialize"

    ''' <summary>
    ''' Runs once before the first instance is built. Defaults are an initialized assignment, the
    ''' "Auto" hinge, a distance of 0 and the Replace option.
    ''' </summary>
    Shared Sub New()
        SavedFrameHingeAssign.Initialize()
        SavedSelectedHingeName = "Auto"
        SavedRelativeDistance = 0
        SavedApplyOption = eApplyOption.Replace
    End Sub

    ''' <summary>
    ''' Both constructors hand the view action to the base class and then run the same setup in
    ''' DoNewActions.
    ''' </summary>
    Public Sub New()
        MyBase.New(ZENLELIX.Core.UI.eViewAction.Undefined)
        DoNewActions()
    End Sub

    Public Sub New(ByVal viewAction As eViewAction)
        MyBase.New(viewAction)
        DoNewActions()
    End Sub

    ''' <summary>
    ''' Setup order matters. Hinge properties are fetched before the name lists are built, the lists
    ''' are built before rows are named, and the row list must exist before its handler is attached
    ''' and the view is created.
    ''' </summary>
    Private Sub DoNewActions()

        ' The list starts from an initialized assignment, not from SavedFrameHingeAssign.
        _FrameHingeAssign.Initialize()
        _SelectedHingeName = SavedSelectedHingeName
        _ApplyOption = SavedApplyOption
        ' Refreshes SAPData's hinge property count and array, which SetDefinedHingeList and row
        ' naming read by index.
        CallBackDefinitions.GetHingeProps.Invoke(SAPData.NumberHingeProps, SAPData.HingeProp)

        'The defined hinge list is needed when PopulateUIFromSharedData is called as PopulateUI uses the defined hinge list.
        SetDefinedHingeList()

        ' The list is pre-filled only when exactly one frame is selected and the callback reports
        ' that the frame carries hinges; with zero or several frames it starts empty.
        If SAPData.NumberSelectedFrameObjects = 1 Then
            Dim HingesExist As Boolean = Nothing
            Dim myFrameHingeAssign As S_FrameHingeAssign = Nothing
            CallBackDefinitions.FrameHingeAssignmentForForm.Invoke(HingesExist, myFrameHingeAssign)
            If HingesExist Then
                _FrameHingeAssign = myFrameHingeAssign.Clone
            End If
        End If

        ' Builds _ItemList from the possibly pre-filled assignment, using the SAPData hinge names
        ' fetched above.
        FillItemList()

        _CurrentHingeInfoLine1 = GetTranslation("No hinge is currently selected")
        _CurrentHingeInfoLine2 = ""
        _CurrentHingeInfoLine3 = ""
        _ExistingHingeAssignsInfoLine1 = ""
        _ExistingHingeAssignsInfoLine2 = ""
        _ExistingHingeAssignsInfoLine3 = ""
        ' Asks the model for the hinge count on all selected frames and fills the three
        ' existing-assignment lines.
        SetExistingHingeAssignsInfo()
        ' The field is set directly rather than through SelectedRowIndex, so no command or
        ' info-line updates fire before the view exists. The current-hinge text keeps the "no
        ' hinge" message until the selection next changes through the property setter.
        If _ItemList.Count > 0 Then
            _SelectedRowIndex = 0
        Else
            _SelectedRowIndex = -1
        End If

        AddHandler _ItemList.CollectionChanged, AddressOf ItemList_CollectionChanged

        ' The view is created only after every bound value above is ready.
        CreateView(ViewEnum.AssignFrameHinges, Nothing)

        ' Keeps the name lists and rows in step with hinge properties added, changed or deleted
        ' elsewhere.
        AddHandler Events.HingePropertiesChanged, AddressOf HingePropertiesChanged

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The setter raises no change notification; code in this class that replaces the collection
    ''' notifies ItemList itself.
    ''' </summary>
    Public Property ItemList As ObservableCollection(Of cFrameHingeAssignRow)
        Get
            Return _ItemList
        End Get
        Set(value As ObservableCollection(Of cFrameHingeAssignRow))
            _ItemList = value
        End Set
    End Property

    Public ReadOnly Property DefinedHingesExist As Boolean
        Get
            Return _DefinedHingesExist
        End Get
    End Property

    ''' <summary>
    ''' Returns a fresh copy on every read, so the view gets a new list reference after each change
    ''' notification and cannot alter _HingeNameList.
    ''' </summary>
    Public ReadOnly Property HingeNameList As List(Of String)
        Get
            Dim myHingeNameList As List(Of String) = New List(Of String)()
            For Idx As Integer = 0 To _HingeNameList.Count - 1
                myHingeNameList.Add(_HingeNameList(Idx))
            Next
            Return myHingeNameList
        End Get
    End Property

    ''' <summary>
    ''' The setter raises nothing; SetDefinedHingeList raises the change when it resets the name to
    ''' "Auto".
    ''' </summary>
    Public Property SelectedHingeName As String
        Get
            Return _SelectedHingeName
        End Get
        Set(value As String)
            _SelectedHingeName = value
        End Set
    End Property

    Public Property RelativeDistance As cValueDouble
        Get
            Return _RelativeDistance
        End Get
        Set(value As cValueDouble)
            _RelativeDistance = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets _SelectedRowIndex which is used both with the grid and with the form buttons.
    ''' </summary>
    ''' <value>
    ''' This property is two-way bound to the grid through SelectionUnit="FullRow" and SelectedIndex="{Binding SelectedRowIndex,Mode=TwoWay}"
    ''' This property is one-way bound to the following from the Grid through the SelectionChanged event: HingeGrid_SelectionChanged calls CurrentRowIndexChanged
    ''' </value>
    Public Property SelectedRowIndex As Integer
        Get
            Return _SelectedRowIndex
        End Get
        Set(value As Integer)
            ' Each command getter builds a new delegate whose enabled state is fixed when it is
            ' built. Raising the property change makes the binding fetch a delegate that reflects
            ' the new row.
            _SelectedRowIndex = value
            ModifyCommand.RaiseCanExecuteChanged()
            OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,ModifyCommandDelegate)(Function(obj) obj.ModifyCommand))
            DeleteCommand.RaiseCanExecuteChanged()
            OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,DeleteCommandDelegate)(Function(obj) obj.DeleteCommand))
            ' Rewrites the three current-hinge lines for the newly selected row, including the "no
            ' hinge" case for -1.
            SetCurrentHingeInfo()
        End Set
    End Property

    Public Property ApplyOption As eApplyOption
        Get
            Return _ApplyOption
        End Get
        Set(value As eApplyOption)
            _ApplyOption = value
            OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,eApplyOption)(Function(obj) obj.ApplyOption))
            ' The third existing-assignment line depends on the apply option, so it is rebuilt on
            ' every change.
            SetExistingHingeAssignsInfo()
        End Set
    End Property

    'DelegateCommand's are used in XAML bindings in Commands in Buttons.
    Public ReadOnly Property AddCommand As AddCommandDelegate
        Get
            Return New AddCommandDelegate(Sub() Add())
        End Get
    End Property

    ''' <summary>
    ''' Enabled only when a row is selected and its hinge is an auto hinge (ipropass = 0), matching
    ''' the only case Modify acts on.
    ''' </summary>
    Public ReadOnly Property ModifyCommand As ModifyCommandDelegate
        Get
            Dim myAutoHingeIsSelected As Boolean = False
            ' AndAlso skips the hinge lookup entirely when _SelectedRowIndex is -1.
            If _SelectedRowIndex >= 0 AndAlso _FrameHingeAssign.Hinge(_SelectedRowIndex+1).ipropass = 0 Then
                myAutoHingeIsSelected = True
            End If
            Return New ModifyCommandDelegate(Sub() Modify(), myAutoHingeIsSelected)
        End Get
    End Property

    Public ReadOnly Property DeleteCommand As DeleteCommandDelegate
        Get
            ' Any selected row can be deleted, whether it holds an auto hinge or a user-defined
            ' one.
            Dim myHingeIsSelected As Boolean = _SelectedRowIndex >= 0
            Return New DeleteCommandDelegate(Sub() Delete(), myHingeIsSelected)
        End Get
    End Property

    Public ReadOnly Property FillFormCommand As FillFormCommandDelegate
        Get
            Return New FillFormCommandDelegate(Sub() FillForm())
        End Get
    End Property

    Public ReadOnly Property ApplyCommand As AssignCommandDelegate
        Get
            Return New AssignCommandDelegate(Sub() Apply())
        End Get
    End Property

    Public ReadOnly Property CurrentHingeInfoLine1 As String
        Get
            Return _CurrentHingeInfoLine1
        End Get
    End Property

    Public ReadOnly Property CurrentHingeInfoLine2 As String
        Get
            Return _CurrentHingeInfoLine2
        End Get
    End Property

    Public ReadOnly Property CurrentHingeInfoLine3 As String
        Get
            Return _CurrentHingeInfoLine3
        End Get
    End Property

    Public ReadOnly Property ExistingHingeAssignsInfoLine1 As String
        Get
            Return _ExistingHingeAssignsInfoLine1
        End Get
    End Property

    Public ReadOnly Property ExistingHingeAssignsInfoLine2 As String
        Get
            Return _ExistingHingeAssignsInfoLine2
        End Get
    End Property

    Public ReadOnly Property ExistingHingeAssignsInfoLine3 As String
        Get
            Return _ExistingHingeAssignsInfoLine3
        End Get
    End Property

#End Region

#Region "Translation properties"

    Public Overrides ReadOnly Property TranslationKey As String
        Get
            Return "AssignFrameHinges"
        End Get
    End Property

    Public ReadOnly Property txtAssignFrameHinges As String
        Get
            Return GetTranslation("Assign Frame Hinges")
        End Get
    End Property

    Public ReadOnly Property txtFrameHingeAssignmentData As String
        Get
            Return GetTranslation("Frame Hinge Assignment Data")
        End Get
    End Property

    Public ReadOnly Property txtHingeProperty As String
        Get
            Return GetTranslation("Hinge Property")
        End Get
    End Property

    Public ReadOnly Property txtRelative As String
        Get
            Return GetTranslation("Relative")
        End Get
    End Property

    Public ReadOnly Property txtDistance As String
        Get
            Return GetTranslation("Distance")
        End Get
    End Property

    Public ReadOnly Property txtAddHinge As String
        Get
            Return GetTranslation("Add Hinge...")
        End Get
    End Property

    Public ReadOnly Property txModifyShowAutoHinge As String
        Get
            Return GetTranslation("Modify/Show Auto Hinge...")
        End Get
    End Property

    Public ReadOnly Property txtDeleteHinge As String
        Get
            Return GetTranslation("Delete Hinge")
        End Get
    End Property

    Public ReadOnly Property txtCurrentHingeInformation As String
        Get
            Return GetTranslation("Current Hinge Information")
        End Get
    End Property

    Public ReadOnly Property txtAddSpecifiedHingeAssignstoExistingHingeAssigns As String
        Get
            Return GetTranslation("Add Specified Hinge Assigns to Existing Hinge Assigns")
        End Get
    End Property

    Public ReadOnly Property txtReplaceExistingHingeAssignswithSpecifiedHingeAssigns As String
        Get
            Return GetTranslation("Replace Existing Hinge Assigns with Specified Hinge Assigns")
        End Get
    End Property

    Public ReadOnly Property txtExistingHingeAssignmentsonCurrentlySelectedFrameObjects As String
        Get
            Return GetTranslation("Existing Hinge Assignments on Currently Selected Frame Objects")
        End Get
    End Property

    Public ReadOnly Property txtFillFormwithHingesonSelectedFrameObject As String
        Get
            Return GetTranslation("Fill Form with Hinges on Selected Frame Object")
        End Get
    End Property

    Public Overrides ReadOnly Property SAP2000HelpTopic() As eSAP2000HelpTopic
        Get
            Return eSAP2000HelpTopic.FrameHingeAssignment
        End Get
    End Property

    Public Overrides ReadOnly Property ZENLELIXBridgeHelpTopic() As eZENLELIXBridgeHelpTopic
        Get
            Return eZENLELIXBridgeHelpTopic.FrameHingeAssignment
        End Get
    End Property
#End Region

#Region "Methods overriding methods in base class"

    ''' <summary>
    ''' Left empty, so a units change triggers no refresh in this view model.
    ''' </summary>
    Protected Overrides Sub UnitsWereChanged()
    End Sub

    ''' <summary>
    ''' Reports the selected frame count to the base class, which uses it in place of a generic
    ''' object count.
    ''' </summary>
    Protected Overrides Function NumberSelectedObjects() As Integer
        Return SAPData.NumberSelectedFrameObjects
    End Function

    ''' <summary>
    ''' A selection change can alter whether Fill Form is allowed, the disabled-reason text and the
    ''' count of existing hinges, so all three are refreshed after the base handling.
    ''' </summary>
    Protected Overrides Sub SelectionWasChanged()
        MyBase.SelectionWasChanged()
        ' FillFormCommandDelegate asks the model every time CanExecute runs, so nothing needs
        ' updating before this raise.
        FillFormCommand.RaiseCanExecuteChanged()
        OnPropertyChanged("FillFormCommand")
        OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,String)(Function(obj) obj.ReasonFillFormButtonIsDisabled))
        SetExistingHingeAssignsInfo()
    End Sub

#End Region

#Region "Privates Methods"

    ''' <summary>
    ''' Builds the current-hinge text from Hinge(_SelectedRowIndex + 1). Auto hinges show their type
    ''' plus table and DOF for FEMA356, or DOF alone for Caltrans; user-defined hinges show "User
    ''' Defined" and the DOF string the model returns for their property index.
    ''' </summary>
    Private Sub SetCurrentHingeInfo()
        If _SelectedRowIndex < 0 Then
            _CurrentHingeInfoLine1 = GetTranslation("No hinge is currently selected")
            _CurrentHingeInfoLine2 = ""
            _CurrentHingeInfoLine3 = ""
        Else
            With _FrameHingeAssign.Hinge(_SelectedRowIndex+1)
                If .ipropass = 0 Then 'Auto hinge
                    If .AutoHingeType = AUTO_HINGE_TYPE_FEMA356 Then
                        ' Example: a FEMA356 hinge with table 2 and dof 3 gives a third line of
                        ' "DOF:", two spaces and "M2-M3".
                        _CurrentHingeInfoLine1 = GetTranslation("Type") & ":" & Space(2) & CallBackDefinitions.GetAutoHingeTypeString.Invoke(AUTO_HINGE_TYPE_FEMA356)
                        _CurrentHingeInfoLine2 = GetTranslation("Table") & ":" & Space(2) & CallBackDefinitions.GetAutoHingeFEMA356TableString.Invoke(.FEMA356.table)
                        _CurrentHingeInfoLine3 = GetTranslation("DOF") & ":" & Space(2) & GetAutoDOF(_FrameHingeAssign.Hinge(_SelectedRowIndex+1))
                    ' If AutoHingeType matches neither constant, none of the three lines is
                    ' assigned and they keep their previous text.
                    ElseIf .AutoHingeType = AUTO_HINGE_TYPE_CALTRANS Then
                        _CurrentHingeInfoLine1 = GetTranslation("Type") & ":" & Space(2) & CallBackDefinitions.GetAutoHingeTypeString.Invoke(AUTO_HINGE_TYPE_CALTRANS)
                        _CurrentHingeInfoLine2 = GetTranslation("DOF") & ":" & Space(2) & GetAutoDOF(_FrameHingeAssign.Hinge(_SelectedRowIndex + 1))
                        _CurrentHingeInfoLine3 = ""
                    End If
                Else
                    _CurrentHingeInfoLine1 = GetTranslation("Type") & ":" & Space(2) & GetTranslation("User Defined")
                    _CurrentHingeInfoLine2 = GetTranslation("DOF") & ":" & Space(2) & CallBackDefinitions.GetHingeTypeString.Invoke(.ipropass)
                    _CurrentHingeInfoLine3 = ""
                End If
            End With
        End If
        ' All three lines are notified in every branch, including when no row is selected.
        OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,String)(Function(obj) obj.CurrentHingeInfoLine1))
        OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,String)(Function(obj) obj.CurrentHingeInfoLine2))
        OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,String)(Function(obj) obj.CurrentHingeInfoLine3))
    End Sub

    ''' <summary>
    ''' The existing-hinge count comes from the model and covers all selected frames, not the rows
    ''' in this form.
    ''' </summary>
    Private Sub SetExistingHingeAssignsInfo()
        Dim myNumberExistingHinges As Integer = 0
        CallBackDefinitions.GetNumberHingesOnAllSelectedFrameObjects.Invoke(myNumberExistingHinges)
        _ExistingHingeAssignsInfoLine1 = GetTranslation("Number of Selected Frame Objects") & ":" & Space(2) & SAPData.NumberSelectedFrameObjects
        _ExistingHingeAssignsInfoLine2 = GetTranslation("Total Number of Hinges on All Selected Frame Objects") & ":" & Space(2) & myNumberExistingHinges
        ' With zero existing hinges the third line is blank whatever the apply option is.
        If myNumberExistingHinges > 0 Then
            ' Add reports that existing assignments remain, while Replace and Delete both report
            ' that they will be removed.
            Select Case _ApplyOption
                Case eApplyOption.Add
                    _ExistingHingeAssignsInfoLine3 = String.Format(GetTranslation("All {0} existing hinge assignments will remain when the above hinge assignment is applied"), CStr(myNumberExistingHinges))
                Case eApplyOption.Replace
                    _ExistingHingeAssignsInfoLine3 = String.Format(GetTranslation("All {0} existing hinge assignments will be removed when the above hinge assignment is applied"), CStr(myNumberExistingHinges))
                Case eApplyOption.Delete
                    _ExistingHingeAssignsInfoLine3 = String.Format(GetTranslation("All {0} existing hinge assignments will be removed when the hinge assignment is applied"), CStr(myNumberExistingHinges))
            End Select
        Else
            _ExistingHingeAssignsInfoLine3 = ""
        End If
        OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,String)(Function(obj) obj.ExistingHingeAssignsInfoLine1))
        OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,String)(Function(obj) obj.ExistingHingeAssignsInfoLine2))
        OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,String)(Function(obj) obj.ExistingHingeAssignsInfoLine3))
    End Sub

    ''' <summary>
    ''' Replaces _ItemList with a new collection holding one row per hinge in index order. Bindings
    ''' see the new collection only after ItemList is notified, and the CollectionChanged handler
    ''' attached in DoNewActions stays on the old collection.
    ''' </summary>
    Private Sub FillItemList()
        _ItemList = New ObservableCollection(Of cFrameHingeAssignRow)()
        Dim oneRow As cFrameHingeAssignRow = Nothing
        For hinge As Integer = 1 To _FrameHingeAssign.nhinge
            oneRow = New cFrameHingeAssignRow()
            ' ipropass > 0 is a 1-based index into SAPData.HingeProp. A value of 0 marks an auto
            ' hinge, which is named "Auto" plus two spaces plus its DOF text.
            If _FrameHingeAssign.Hinge(hinge).ipropass > 0 Then
                'Straight user defined hinge
                oneRow.Name = Trim(SAPData.HingeProp(_FrameHingeAssign.Hinge(hinge).ipropass).name)
            Else
                'auto hinge
                oneRow.Name = "Auto" & Space(2) & GetAutoDOF(_FrameHingeAssign.Hinge(hinge))
            End If
            oneRow.RelativeDistance = _FrameHingeAssign.Hinge(hinge).drel
            _ItemList.Add(oneRow)
        Next hinge
    End Sub

    ''' <summary>
    ''' Maps an auto hinge's DOF code to a label. FEMA356 tables 1 to 4 use dof codes 1 to 6, table
    ''' 5 always gives "P", and Caltrans uses the same 1 to 6 codes. Any other table, code or hinge
    ''' type returns an empty string; for example, FEMA356 table 3 with dof 5 gives "P-M3".
    ''' </summary>
    Public Function GetAutoDOF(ByVal oneHinge As S_Hinge) As String
        GetAutoDOF = ""
        If oneHinge.AutoHingeType = AUTO_HINGE_TYPE_FEMA356 Then
            Select Case oneHinge.FEMA356.table
                Case 1 To 4
                    Select Case oneHinge.FEMA356.dof
                        Case 1
                            GetAutoDOF = "M2"
                        Case 2
                            GetAutoDOF = "M3"
                        Case 3
                            GetAutoDOF = "M2-M3"
                        Case 4
                            GetAutoDOF = "P-M2"
                        Case 5
                            GetAutoDOF = "P-M3"
                        Case 6
                            GetAutoDOF = "P-M2-M3"
                    End Select
                Case 5
                    GetAutoDOF = "P"
            End Select
        ElseIf oneHinge.AutoHingeType = AUTO_HINGE_TYPE_CALTRANS Then
            Select Case oneHinge.Caltrans.dof
                Case 1
                    GetAutoDOF = "M2"
                Case 2
                    GetAutoDOF = "M3"
                Case 3
                    GetAutoDOF = "M2-M3"
                Case 4
                    GetAutoDOF = "P-M2"
                Case 5
                    GetAutoDOF = "P-M3"
                Case 6
                    GetAutoDOF = "P-M2-M3"
            End Select
        End If
    End Function

    ''' <summary>
    ''' Called when a hinge property is deleted, modified, or added.
    ''' </summary>
    ''' <remarks>
    ''' This routine is called whenever a hinge property is added, deleted, or modified by a Form or DockingPanel.
    ''' </remarks>
    Private Sub HingePropertiesChanged()
        ' Properties are reloaded first, so both the name lists and the liveness checks in
        ' CheckItemList see the new state.
        CallBackDefinitions.GetHingeProps.Invoke(SAPData.NumberHingeProps, SAPData.HingeProp)
        SetDefinedHingeList()
        CheckItemList()
    End Sub

    ''' <summary>
    ''' Rebuilds both name lists from SAPData. Only alive, non-generated properties are listed, they
    ''' are sorted when there are two or more, and HingeNameList always puts "Auto" first.
    ''' </summary>
    Private Sub SetDefinedHingeList()
        _DefinedHingeList.Clear()
        For Idx As Integer = 1 To SAPData.NumberHingeProps
            If SAPData.HingeProp(Idx).alive Then
                If SAPData.HingeProp(Idx).generated = False Then
                    'Only add the hinge to the defined list if it is a user defined (i.e. not auto-generated) hinge.
                    _DefinedHingeList.Add(SAPData.HingeProp(Idx).name)
                End If
            End If
        Next
        If _DefinedHingeList.Count > 1 Then
            fFormBaseZero.SortListBoxLabels(_DefinedHingeList)
        End If

        'This list is used to assign a hinge to a line object.
        _DefinedHingesExist = (_DefinedHingeList.Count > 0)

        'This list is used to specify a hinge.
        _HingeNameList.Clear()
        _HingeNameList.Add("Auto")
        For Idx As Integer = 0 To _DefinedHingeList.Count - 1
            _HingeNameList.Add(_DefinedHingeList(Idx))
        Next
        ' If the previously chosen name was deleted or renamed, the choice falls back to "Auto" so
        ' it stays one of the listed names.
        If _HingeNameList.Contains(_SelectedHingeName) = False Then
            _SelectedHingeName = "Auto"
        End If
        OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,String)(Function(obj) obj.SelectedHingeName))
        OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,List(Of String))(Function(obj) obj.HingeNameList))
    End Sub

    Private Sub CheckItemList()
        'This routine is called when the hinge properties are changed.
        '_FrameHingeAssign and _ItemList can have hinge both that are properly deleted in SAPData.HingeProp and hinges that are
        'not properly deleted and just set to not alive.
        'This routine removes hinges that are not alive from _FrameHingeAssign and _ItemList.
        Dim saveSelectedRowIndex = _SelectedRowIndex
        ' These flags start True and are set to False when a problem is found. False for
        ' allPropsAlive means at least one assigned property is no longer alive. False for
        ' allNamesMatch means a row name no longer matches its property name.
        Dim allPropsAlive As Boolean = True
        Dim allNamesMatch As Boolean = True
        ' Only user-defined hinges are checked; auto hinges (ipropass = 0) have no property that
        ' could be deleted or renamed.
        For hinge As Integer = 1 To _FrameHingeAssign.nhinge
            Dim ipropass As Integer = _FrameHingeAssign.Hinge(hinge).ipropass
            If ipropass > 0 Then
                If SAPData.HingeProp(ipropass).alive = False Then
                    allPropsAlive = False
                End If
                ' Any difference between the property name and the row's name counts as a rename
                ' and forces a rebuild.
                If Not SAPData.HingeProp(ipropass).name = _ItemList(hinge-1).Name Then
                    allNamesMatch = False
                End If
            End If
        Next
        ' Nothing is rebuilt unless a dead or renamed property was found, so an unrelated property
        ' change leaves the rows and selection untouched.
        If allPropsAlive = False Or allNamesMatch = False Then
            'Set the relative distances in _FrameHingeAssign to the relative distances in _ItemList which may have been changed from the user.
            For hinge As Integer = 1 To _FrameHingeAssign.nhinge
                ' Grid edits are copied back first because FillItemList below rebuilds the rows
                ' from _FrameHingeAssign and would otherwise discard them.
                _FrameHingeAssign.Hinge(hinge).drel = _ItemList(hinge-1).RelativeDistance
            Next
            If allPropsAlive = False Then
                'Delete one or more hinges from _FrameHingeAssign that use deleted hinge properties.
                Dim savFrameHingeAssign As S_FrameHingeAssign = _FrameHingeAssign.Clone
                ' Holds the 1-based indexes of hinges to keep: every auto hinge and each
                ' user-defined hinge whose property is still alive. With three hinges where only
                ' hinge 2 uses a deleted property, the list is {1, 3}, nhinge becomes 2, Hinge(1)
                ' gets old hinge 1 and Hinge(2) gets old hinge 3.
                Dim okHingeList As List(Of Integer) = New List(Of Integer)()
                For hinge As Integer = 1 To _FrameHingeAssign.nhinge
                    If _FrameHingeAssign.Hinge(hinge).ipropass > 0 Then
                        If SAPData.HingeProp(_FrameHingeAssign.Hinge(hinge).ipropass).alive Then
                            okHingeList.Add(hinge)
                        End If
                    Else
                        okHingeList.Add(hinge)
                    End If
                Next
                _FrameHingeAssign.nhinge = okHingeList.Count
                ReDim Preserve _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge)
                ReDim Preserve _FrameHingeAssign.hresult(_FrameHingeAssign.nhinge)
                ' Slot 0 is reset and every hresult entry is reinitialized, so results held before
                ' the rebuild are dropped.
                _FrameHingeAssign.Hinge(0).Initialize()
                For hinge As Integer = 0 To _FrameHingeAssign.nhinge
                    _FrameHingeAssign.hresult(hinge).Initialize()
                Next
                Dim newIdx As Integer = 0
                For Idx As Integer = 0 To okHingeList.Count - 1
                    newIdx +=1
                    _FrameHingeAssign.Hinge(newIdx) = savFrameHingeAssign.Hinge(okHingeList(Idx)).Clone
                Next
            End If
            'Now set _ItemList from _FrameHingeAssign
            FillItemList()
            OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,ObservableCollection(Of cFrameHingeAssignRow))(Function(obj) obj.ItemList))
            ' The old selection is kept while it is still in range, otherwise it is clamped to the
            ' last row. With no rows left that gives -1.
            If _ItemList.Count >= 0 Then
                If saveSelectedRowIndex > _ItemList.Count - 1 Then
                    SelectedRowIndex = _ItemList.Count - 1
                Else
                    SelectedRowIndex = saveSelectedRowIndex
                End If
            Else
                SelectedRowIndex = -1
            End If
            OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,Integer)(Function(obj) obj.SelectedRowIndex))
        End If
    End Sub

    ''' <summary>
    ''' Copies the working state into the shared fields. Apply calls this before invoking the
    ''' assignment callback, which is given those shared copies.
    ''' </summary>
    Protected Overrides Sub SaveSharedData()
        SavedFrameHingeAssign = _FrameHingeAssign.Clone
        SavedSelectedHingeName = _SelectedHingeName
        ' Reading Value needs _RelativeDistance to hold an object by the time this runs.
        SavedRelativeDistance = _RelativeDistance.Value
        SavedApplyOption = _ApplyOption
    End Sub

    ''' <summary>
    ''' Re-evaluates Apply's enabled state, which depends on the model lock and the frame selection.
    ''' </summary>
    Protected Overrides Sub UpdateApply()
        'Update the Apply button
        ApplyCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,AssignCommandDelegate)(Function(obj) obj.ApplyCommand))
    End Sub

    ''' <summary>
    ''' Runs when there is no view or the view validates. Grid distances are copied into the hinges,
    ''' the state is saved to the shared fields, and the saved copies go to the model with the saved
    ''' apply option. Saving must come first because the callback receives the shared fields.
    ''' </summary>
    Protected Overrides Sub Apply(Optional FromOK As Boolean = False)
        If _View Is Nothing OrElse ValidateView(_View) Then
            'Copy values back into the _FrameHingeAssign data object.
            For hinge As Integer = 1 To _FrameHingeAssign.nhinge
                ' Rows and hinges share one order, so row hinge - 1 supplies the distance for
                ' Hinge(hinge).
                _FrameHingeAssign.Hinge(hinge).drel = _ItemList(hinge-1).RelativeDistance
            Next
            SaveSharedData()
            CallBackDefinitions.AssignFrameHingeProperties.Invoke(SavedFrameHingeAssign, SavedApplyOption)
        End If
    End Sub

    Private Sub ItemList_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
    End Sub

    ''' <summary>
    ''' Appends one hinge after the existing ones and selects it. An auto hinge goes through the
    ''' auto-hinge form and is added only when that form returns HaveChangedData = False; a named
    ''' property is added directly with its index from GetIndex.
    ''' </summary>
    Private Sub Add()
        If _SelectedHingeName = "Auto" Then
            'Add an auto hinge.
            Dim myAutoHinge As S_Hinge = Nothing
            CallBackDefinitions.GetDefaultHinge.Invoke(myAutoHinge)
            ' When the selected row is already an auto hinge, its settings replace the default
            ' hinge so the form opens with them.
            If _SelectedRowIndex >= 0 AndAlso _FrameHingeAssign.Hinge( _SelectedRowIndex+1).ipropass = 0 Then
                'Select the currently selected hinge in the Form's ListBox.
                myAutoHinge = _FrameHingeAssign.Hinge( _SelectedRowIndex+1).Clone()
            End If
            Dim HaveChangedData As Boolean = Nothing
            CallBackDefinitions.ShowHingeDefAssignAutoForm.Invoke(myAutoHinge, HaveChangedData)

            If HaveChangedData = False Then
                'Increment _FrameHingeAssign.nhinge which is the number of hinges assigned.
                _FrameHingeAssign.nhinge += 1
                'Resize _FrameHingeAssign.Hinge and _FrameHingeAssign.hresult.
                ReDim Preserve _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge)
                ' Both arrays are resized to upper bound nhinge, so entries still run 1..nhinge
                ' beside slot 0, and the new hresult entry starts initialized.
                ReDim Preserve _FrameHingeAssign.hresult(_FrameHingeAssign.nhinge)
                _FrameHingeAssign.hresult(_FrameHingeAssign.nhinge).Initialize()
                'Set the added hinge into _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge).
                _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge) = myAutoHinge.Clone
                ' ipropass is forced to 0 to mark the hinge as auto, whatever the form returned.
                _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge).ipropass = 0
                ' New hinges take the distance from the RelativeDistance box; a value of 0.5 puts
                ' 0.5 in the new hinge and in its row.
                _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge).drel = RelativeDistance.Value

                'Now complete _ItemList, the data for the grid.
                Dim oneRow As cFrameHingeAssignRow = New cFrameHingeAssignRow()
                oneRow.Name = "Auto" & Space(2) & GetAutoDOF( _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge))
                oneRow.RelativeDistance = _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge).drel
                _ItemList.Add(oneRow)
                OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,ObservableCollection(Of cFrameHingeAssignRow))(Function(obj) obj.ItemList))
                ' Setting through the property refreshes Modify, Delete and the current-hinge text
                ' for the new last row.
                SelectedRowIndex = _ItemList.Count - 1
                OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,Integer)(Function(obj) obj.SelectedRowIndex))
            End If
        Else
            'Add a straight hinge.

            'Increment _FrameHingeAssign.nhinge which is the number of hinges assigned.
            _FrameHingeAssign.nhinge += 1
            'Resize _FrameHingeAssign.Hinge and _FrameHingeAssign.hresult.
            ReDim Preserve _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge)
            ' In this branch the arrays grow before the hinge is built, because no form is shown
            ' that could stop the add.
            ReDim Preserve _FrameHingeAssign.hresult(_FrameHingeAssign.nhinge)
            _FrameHingeAssign.hresult(_FrameHingeAssign.nhinge).Initialize()

            'Set the added hinge into _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge).
            Dim myNewHingeAssign As S_Hinge = Nothing
            CallBackDefinitions.GetDefaultHinge.Invoke(myNewHingeAssign)
            _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge) = myNewHingeAssign.Clone
            ' Looks the selected name up among SAPData.NumberHingeProps properties. The result
            ' becomes ipropass and is also used below to read back the row's name.
            Dim index As Integer = CallBackDefinitions.GetIndex.Invoke("HingeProp",SAPData.NumberHingeProps, _SelectedHingeName)
            _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge).ipropass = index
            _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge).drel = RelativeDistance.Value

            'Now complete _ItemList, the data for the grid.
            Dim oneRow As cFrameHingeAssignRow = New cFrameHingeAssignRow()
            oneRow.Name = Trim(SAPData.HingeProp(_FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge).ipropass).name)
            oneRow.RelativeDistance = _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge).drel
            _ItemList.Add(oneRow)
            OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,ObservableCollection(Of cFrameHingeAssignRow))(Function(obj) obj.ItemList))
            SelectedRowIndex = _ItemList.Count - 1
            OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,Integer)(Function(obj) obj.SelectedRowIndex))
        End If
    End Sub

    ''' <summary>
    ''' Acts only on an auto hinge. The form edits a clone, and the stored hinge and row name are
    ''' replaced only when it returns HaveChangedData = False; the row's distance stays as it is in
    ''' the grid.
    ''' </summary>
    Private Sub Modify()
        If _SelectedRowIndex >= 0 AndAlso _FrameHingeAssign.Hinge(_SelectedRowIndex + 1).ipropass = 0 Then
            Dim myAutoHinge As S_Hinge = _FrameHingeAssign.Hinge(_SelectedRowIndex + 1).Clone
            Dim HaveChangedData As Boolean = Nothing
            CallBackDefinitions.ShowHingeDefAssignAutoForm.Invoke(myAutoHinge, HaveChangedData)
            If HaveChangedData = False Then
                'Set the hinge into _FrameHingeAssign.Hinge(_SelectedRowIndex + 1).
                _FrameHingeAssign.Hinge(_SelectedRowIndex + 1) = myAutoHinge.Clone
                ' Only the row's name changes, since the DOF may have changed. The Name setter
                ' raises the row's own PropertyChanged.
                _ItemList(_SelectedRowIndex).Name = "Auto" & Space(2) & GetAutoDOF(_FrameHingeAssign.Hinge(_SelectedRowIndex + 1))
                OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,ObservableCollection(Of cFrameHingeAssignRow))(Function(obj) obj.ItemList))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected hinge by shifting every later Hinge and hresult entry down one slot,
    ''' shrinking both arrays and removing the matching row. With three hinges and row 0 selected,
    ''' Hinge(2) moves to 1 and Hinge(3) to 2, nhinge becomes 2 and row 0 stays selected; deleting
    ''' the only row leaves the selection at -1.
    ''' </summary>
    Private Sub Delete()
        Dim selectIdx = _SelectedRowIndex
        If selectIdx >= 0 Then
            'Delete the selected item from _FrameHingeAssign and _ItemList.
            'Copy the items to be deleted to the item before them.
            For Idx As Integer = selectIdx + 2 To _FrameHingeAssign.nhinge
                _FrameHingeAssign.Hinge(Idx-1) = _FrameHingeAssign.Hinge(Idx).Clone
                _FrameHingeAssign.hresult(Idx-1) = _FrameHingeAssign.hresult(Idx).Clone
            Next
            _FrameHingeAssign.nhinge = _FrameHingeAssign.nhinge - 1
            ReDim Preserve _FrameHingeAssign.Hinge(_FrameHingeAssign.nhinge)
            ReDim Preserve _FrameHingeAssign.hresult(_FrameHingeAssign.nhinge)
            _ItemList.RemoveAt(selectIdx)

            OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,ObservableCollection(Of cFrameHingeAssignRow))(Function(obj) obj.ItemList))
            ' The same index is kept so the row that moved up becomes selected, or it steps back
            ' to the new last row when the deleted row was last.
            If _ItemList.Count >= 0 Then
                If selectIdx > _ItemList.Count - 1 Then
                    SelectedRowIndex = _ItemList.Count - 1
                Else
                    SelectedRowIndex = selectIdx
                End If
            Else
                SelectedRowIndex = -1
            End If
            OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,Integer)(Function(obj) obj.SelectedRowIndex))
        End If
    End Sub

    ''' <summary>
    ''' Replaces the whole list with the hinges on the single selected frame when the callback
    ''' reports there are any; otherwise the form is left unchanged.
    ''' </summary>
    Private Sub FillForm()
        Dim HingesExist As Boolean = Nothing
        Dim myFrameHingeAssign As S_FrameHingeAssign = Nothing
        CallBackDefinitions.FrameHingeAssignmentForForm.Invoke(HingesExist, myFrameHingeAssign)
        If HingesExist Then
            'Set _FrameHingeAssign from the selected frame object.
            _FrameHingeAssign = myFrameHingeAssign.Clone
            FillItemList()
            OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,ObservableCollection(Of cFrameHingeAssignRow))(Function(obj) obj.ItemList))
            Dim newRowIdx As Integer = -1
            If _ItemList.Count > 0 Then
                newRowIdx = 0
            End If
            ' Row 0 is selected when rows exist. The setter already rebuilds the current-hinge
            ' lines, which are then notified again below.
            SelectedRowIndex = newRowIdx
            OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,Integer)(Function(obj) obj.SelectedRowIndex))
            OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,String)(Function(obj) obj.CurrentHingeInfoLine1))
            OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,String)(Function(obj) obj.CurrentHingeInfoLine2))
            OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,String)(Function(obj) obj.CurrentHingeInfoLine3))
        End If
    End Sub

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Explains why the Fill Form button is disabled. The button is found once in the view and
    ''' cached; while it is not found or is enabled, the result is Nothing.
    ''' </summary>
    Public ReadOnly Property ReasonFillFormButtonIsDisabled As String
        Get
            If myFillFormButton Is Nothing Then
                EnumVisualForButton(MyBase.View, "IsFillFormButton", myFillFormButton)
            End If
            If Not myFillFormButton Is Nothing AndAlso Not myFillFormButton.IsEnabled Then
                Return GetTranslation("This button is enabled when a single frame object that is assigned one or more hinges is selected")
            End If
            Return Nothing
        End Get
    End Property


    'These routines set the column info.
    Public Overrides Function SetTextBox(ByRef oneTextBox As System.Windows.Controls.TextBox, ByVal propertyName As String) As Boolean
        ' Returns True only for the "RelativeDistance" property, which it binds here; a Nothing
        ' box or any other name returns False.
        If oneTextBox Is Nothing Then Return False
        Dim viewModelType As Type = GetType(AssignFrameHingesViewModel)
        Select Case propertyName
            Case "RelativeDistance"
                Dim myPropertyName As String = CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,cValueDouble)(Function(obj) obj.RelativeDistance)
                ' The shared saved distance is passed along with the _RelativeDistance field.
                SetTextBoxDouble(oneTextBox, propertyName, viewModelType, myPropertyName, SavedRelativeDistance, _RelativeDistance)
                Return True
            Case Else
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Binds the grid's template columns to cFrameHingeAssignRow properties, returning True only
    ''' for "Name" and "RelativeDistance".
    ''' </summary>
    Public Overrides Function SetDataGridColumn(ByRef oneDataGridColumn As System.Windows.Controls.DataGridTemplateColumn, _
                                    ByVal propertyName As String, _
                                    ByVal alwaysEnabled As Boolean) As Boolean
        If oneDataGridColumn Is Nothing Then Return False
        Select Case propertyName
            Case "Name"
                ' The Name column is bound with eEnabledStatus.False, while the RelativeDistance
                ' call passes no enabled status.
                SetDataGridTextColumnBinding(oneDataGridColumn, _
                                 propertyName, _
                                 GetType(AssignFrameHingesViewModel.cFrameHingeAssignRow), _
                                 CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel.cFrameHingeAssignRow,String)(Function(obj) obj.Name), _
                                 NameInfo, _
                                 "Hinge Property", _
                                 TextAlignment.Left, _
                                 eEnabledStatus.False)
                Return True
            Case "RelativeDistance"
                SetDataGridTextColumnBinding(oneDataGridColumn, _
                                 propertyName, _
                                 GetType(AssignFrameHingesViewModel.cFrameHingeAssignRow), _
                                 CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel.cFrameHingeAssignRow,Double)(Function(obj) obj.RelativeDistance), _
                                 RelativeDistanceInfo, _
                                 "Relative Distance")
                Return True
            Case Else
        End Select
        Return False
    End Function

#End Region

#Region "public methods used by the View code-behind"
    'These methods are used by the View's code-behind.

    Public Function CurrentRowIndex() As Integer
        ' Lets the code-behind read the selection without going through the binding.
        Return _SelectedRowIndex
    End Function

    'Form's are data-bound to the selected row through #1 and only handle single selection and #2 they allow a double-click in the DataGrid cells.
    Public Sub CurrentRowIndexChanged(ByVal newRowIndex As Integer)
        ' Unlike the SelectedRowIndex setter, this refreshes only the Modify and Delete commands,
        ' not the current-hinge lines.
        _SelectedRowIndex = newRowIndex
        ModifyCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,ModifyCommandDelegate)(Function(obj) obj.ModifyCommand))
        DeleteCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel,DeleteCommandDelegate)(Function(obj) obj.DeleteCommand))
    End Sub

#End Region

#Region "Associated classes"

    Public class AddCommandDelegate
        Inherits DelegateCommand

        Public Sub New(ByVal action As Action)
            MyBase.New(action)
        End Sub

        Public Overrides Function CanExecute(ByVal parameter As Object) As Boolean
          ' Add is always enabled; whether it opens the auto form or adds a property directly
          ' depends only on SelectedHingeName.
          Return True
        End Function

    End Class

    ''' <summary>
    ''' The enabled state is captured once, when ModifyCommand is read, and does not follow later
    ''' selection changes by itself.
    ''' </summary>
    Public class ModifyCommandDelegate
        Inherits DelegateCommand

        Private _AutoHingeSelected As Boolean

        Public Sub New(ByVal action As Action, ByVal autoHingeSelected As Boolean)
            MyBase.New(action)
            _AutoHingeSelected = autoHingeSelected
        End Sub

        Public Overrides Function CanExecute(ByVal parameter As Object) As Boolean
            Return _AutoHingeSelected
        End Function

    End Class

    ''' <summary>
    ''' Like ModifyCommandDelegate, the flag is fixed when the delegate is built from the current
    ''' selection.
    ''' </summary>
    Public class DeleteCommandDelegate
        Inherits DelegateCommand

        Private _HingeSelected As Boolean

        Public Sub New(ByVal action As Action, ByVal hingeSelected As Boolean)
            MyBase.New(action)
            _HingeSelected = hingeSelected
        End Sub

        Public Overrides Function CanExecute(ByVal parameter As Object) As Boolean
            Return _HingeSelected
        End Function

    End Class

    Public class FillFormCommandDelegate
        Inherits DelegateCommand

        Public Sub New(ByVal action As Action)
            MyBase.New(action)
        End Sub

        ''' <summary>
        ''' Asks the model on every query, so the button follows the current selection without any
        ''' stored state.
        ''' </summary>
        Public Overrides Function CanExecute(ByVal parameter As Object) As Boolean
            Dim HingesExist As Boolean = Nothing
            Dim myFrameHingeAssign As S_FrameHingeAssign = Nothing
            CallBackDefinitions.FrameHingeAssignmentForForm.Invoke(HingesExist, myFrameHingeAssign)
            Return HingesExist 'True if exactly one frame object is currently selected and it has at least one hinge.
        End Function

    End Class

    Public class AssignCommandDelegate
        Inherits DelegateCommand

        Public Sub New(ByVal action As Action)
            MyBase.New(action)
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            ' Apply needs an unlocked model and at least one selected frame object.
            Return ModelIsUnlockedShared AndAlso SAPData.NumberSelectedFrameObjects > 0
        End Function
    End Class

    ''' <summary>
    ''' One grid row holding a display name and an editable relative distance. It raises
    ''' PropertyChanged on each set, so values changed in code show in the grid.
    ''' </summary>
    Public Class cFrameHingeAssignRow
        Implements INotifyPropertyChanged


        Private m_Name As String
        Private m_RelativeDistance As Double

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New()
        End Sub

        Public Function Initialize() As Boolean
            Initialize = True
            m_Name = ""
            m_RelativeDistance = 0.0
        End Function

        ''' <summary>
        ''' The two fields are copied directly, so filling the clone raises no events and the clone
        ''' starts with no handlers of its own.
        ''' </summary>
        Public Function Clone() As cFrameHingeAssignRow
            Dim myClone As New cFrameHingeAssignRow
            myClone.m_Name = m_Name
            myClone.m_RelativeDistance = m_RelativeDistance
            Clone = myClone
        End Function

        <UnitTypeAttribute(cDisplayUnit.eType.SectionName)>
        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set
                m_Name = Value
                OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel.cFrameHingeAssignRow,String)(Function(obj) obj.Name))
            End Set
        End Property

        Public Property RelativeDistance As Double
            Get
                Return m_RelativeDistance
            End Get
            Set
                m_RelativeDistance = Value
                OnPropertyChanged(CSICommon.cReflectionHelper.GetPropertyName(Of AssignFrameHingesViewModel.cFrameHingeAssignRow,Double)(Function(obj) obj.RelativeDistance))
            End Set
        End Property

        Protected Sub OnPropertyChanged(ByVal strPropertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
        End Sub

    End Class

#End Region

End Class
