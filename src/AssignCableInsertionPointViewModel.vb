' Backs the dialog that assigns end-I and end-J joint offsets to the selected cable objects,
' measured along the cable's local axes or along one of the model's coordinate systems, plus a
' flag that skips stiffness transformation for those offsets. Construction first restores the last
' applied choices from shared fields and refreshes the coordinate-system table. It then turns the
' selected name into an index and axis type, builds the picker list and view, and subscribes to
' coordinate-system changes. The selected name drives _CSys and _CSysType through CSysWasChanged,
' and _CSysType picks the axis captions. Apply first copies the form into the shared fields and
' then sends those shared values to the assignment callback, so a later instance opens with the
' same entries.
Imports ZENLELIX.Core.UI
Imports ZENLELIXCommon = ZENLELIX.ZENLELIXCommon
Imports cReflectionHelper = ZENLELIX.ZENLELIXCommon.cReflectionHelper
Imports cValueDouble = ZENLELIX.Core.UI.ViewModelBase.cValueDouble
Imports SAP2000Form = CSIMDIForm.SAP2000Form

Public Class AssignCableInsertionPointViewModel
    Inherits ViewModelBaseAssign
    ''' <summary>
    ''' -1 means the cable's local axes; any other value is the index returned by the
    ''' coordinate-system lookup, and index 1 is treated as the global system.
    ''' </summary>
    Private _CSys As Integer
    Private _OffsetI1, _OffsetI2, _OffsetI3, _OffsetJ1, _OffsetJ2, _OffsetJ3 As cValueDouble
    Private _DoNotTransformStiffness As Boolean
    ''' <summary>
    ''' Names shown in the picker: the Local entry plus each alive coordinate system, sorted;
    ''' rebuilt by UpdateCSysNameList.
    ''' </summary>
    Private _CSysNameList As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Parallel to _CSysNameList, holding each entry's 1-based position in SAPData.CoordSystem, or
    ''' 0 for an entry whose name is not found in the table.
    ''' </summary>
    Private _CSysIndexList() As Integer
    Private _SelectedCSysName As String
    ''' <summary>
    ''' Chooses which caption set txtDir1, txtDir2 and txtDir3 return.
    ''' </summary>
    Private _CSysType As eCSysType

    Public Sub New()
        MyBase.New(eViewAction.CreateNew)

        DoNewActions()
    End Sub

    Public Sub New(viewAction As eViewAction)
        MyBase.New(viewAction)

        DoNewActions()
    End Sub

    ''' <summary>
    ''' Order matters: _LocalText must be set before any name comparison, a selected name must exist
    ''' before CSysWasChanged resolves it, and the list is built only after the coordinate systems
    ''' are refreshed.
    ''' </summary>
    Private Sub DoNewActions()
        _LocalText = "Local"

        'get saved selections
        _CSys = savedCSys
        ' A saved index is reused only if it is in range and still alive; the saved -1 for Local,
        ' or a deleted system, falls through to the Local entry, as does an alive system with an
        ' empty name.
        If _CSys > 0 AndAlso _CSys <= SAPData.NumberCoordSystems AndAlso SAPData.CoordSystem(_CSys).alive Then
            _SelectedCSysName = SAPData.CoordSystem(_CSys).csname
        End If
        If _SelectedCSysName = "" Then
            _SelectedCSysName = _LocalText
        End If
        _DoNotTransformStiffness = savedDoNotTransformStiffness
        CallBackDefinitions.GetCoordSystems(SAPData.NumberCoordSystems, SAPData.CoordSystem)
        CSysWasChanged()

        Dim desiredSelectedName As String = _LocalText
        ' _CSys here is the index CSysWasChanged just resolved from the name, so this check runs
        ' against the refreshed table rather than the saved value.
        If _CSys > 0 AndAlso _CSys <= SAPData.NumberCoordSystems AndAlso SAPData.CoordSystem(_CSys).alive Then
            desiredSelectedName = SAPData.CoordSystem(_CSys).csname
        End If
        ' If the desired name is not in the rebuilt list, the first sorted entry is selected
        ' instead.
        UpdateCSysNameList(desiredSelectedName)

        'create view
        CreateView(ViewEnum.AssignCableInsertionPoint)

        ' Keeps the picker current when coordinate systems are changed from elsewhere.
        AddHandler Events.CoordSystemsChanged, AddressOf CoordSystemsChanged
    End Sub

    ''' <summary>
    ''' Returns a fresh copy on each read, so callers cannot alter the internal list and a bound
    ''' view receives a new list instance after each change notification.
    ''' </summary>
    Public ReadOnly Property CSysNameList As List(Of String)
        Get
            Dim newList As New List(Of String)
            For ii As Integer = 0 To _CSysNameList.Count - 1
                newList.Add(_CSysNameList(ii))
            Next
            Return newList
        End Get
    End Property

    Public Property SelectedCSysName As String
        Get
            Return _SelectedCSysName
        End Get
        Set(value As String)
            ' Setting the name immediately re-resolves _CSys, _CSysType and the axis captions.
            _SelectedCSysName = value

            CSysWasChanged()
        End Set
    End Property

    Public Property OffsetI1 As cValueDouble
        Get
            Return _OffsetI1
        End Get
        Set(ByVal value As cValueDouble)
            _OffsetI1 = value
            ' The property name is read from a lambda, so the notification stays tied to the
            ' property if it is renamed.
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.OffsetI1))
        End Set
    End Property

    Public Property OffsetI2 As cValueDouble
        Get
            Return _OffsetI2
        End Get
        Set(ByVal value As cValueDouble)
            _OffsetI2 = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.OffsetI2))
        End Set
    End Property

    Public Property OffsetI3 As cValueDouble
        Get
            Return _OffsetI3
        End Get
        Set(ByVal value As cValueDouble)
            _OffsetI3 = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.OffsetI3))
        End Set
    End Property

    Public Property OffsetJ1 As cValueDouble
        Get
            Return _OffsetJ1
        End Get
        Set(ByVal value As cValueDouble)
            _OffsetJ1 = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.OffsetJ1))
        End Set
    End Property

    Public Property OffsetJ2 As cValueDouble
        Get
            Return _OffsetJ2
        End Get
        Set(ByVal value As cValueDouble)
            _OffsetJ2 = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.OffsetJ2))
        End Set
    End Property

    Public Property OffsetJ3 As cValueDouble
        Get
            Return _OffsetJ3
        End Get
        Set(ByVal value As cValueDouble)
            _OffsetJ3 = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.OffsetJ3))
        End Set
    End Property

    Public Property DoNotTransformStiffness As Boolean
        Get
            Return _DoNotTransformStiffness
        End Get
        Set(ByVal value As Boolean)
            _DoNotTransformStiffness = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.DoNotTransformStiffness))
        End Set
    End Property

    ''' <summary>
    ''' A new command is created on every read; its CanExecute checks the model lock and cable
    ''' selection at the moment it is asked.
    ''' </summary>
    Public ReadOnly Property ApplyCommand() As AssignCommandDelegate
        Get
            Return New AssignCommandDelegate(Sub()
                                                     Apply()
                                                 End Sub)
        End Get
    End Property

    Public ReadOnly Property ResetFormToDefaultValuesCommand As DelegateCommand
        Get
            Return New DelegateCommand(AddressOf ResetFormToDefaultValues)
        End Get
    End Property
#Region " Translated Text "
    ''' <summary>
    ''' Key under which this view model's translated strings are looked up.
    ''' </summary>
    Public Overrides ReadOnly Property TranslationKey As String
        Get
            Return "AssignCableInsertionPoint"
        End Get
    End Property
    Public ReadOnly Property txtAssignCableInsertionPoint As String
        Get
            Return GetTranslation("Assign Cable Insertion Point")
        End Get
    End Property
    Public ReadOnly Property txtCableJointOffsets As String
        Get
            Return GetTranslation("Cable Joint Offsets")
        End Get
    End Property
    Public ReadOnly Property txtEndI As String
        Get
            Return GetTranslation("End-I")
        End Get
    End Property
    Public ReadOnly Property txtEndJ As String
        Get
            Return GetTranslation("End-J")
        End Get
    End Property
    ''' <summary>
    ''' Captions follow the selected system: for example, Local gives Local 1, the global system
    ''' (_CSys = 1) gives Global X, and any other system gives plain X.
    ''' </summary>
    Public ReadOnly Property txtDir1 As String
        Get
            Select Case _CSysType
                Case eCSysType.IsLocal
                    Return GetTranslation("Local 1")
                Case eCSysType.IsGlobal
                    Return GetTranslation("Global X")
                Case Else
                    Return GetTranslation("X")
            End Select
        End Get
    End Property
    Public ReadOnly Property txtDir2 As String
        Get
            Select Case _CSysType
                Case eCSysType.IsLocal
                    Return GetTranslation("Local 2")
                Case eCSysType.IsGlobal
                    Return GetTranslation("Global Y")
                Case Else
                    Return GetTranslation("Y")
            End Select
        End Get
    End Property
    Public ReadOnly Property txtDir3 As String
        Get
            Select Case _CSysType
                Case eCSysType.IsLocal
                    Return GetTranslation("Local 3")
                Case eCSysType.IsGlobal
                    Return GetTranslation("Global Z")
                Case Else
                    Return GetTranslation("Z")
            End Select
        End Get
    End Property
    Public ReadOnly Property txtStiffnessTransformation As String
        Get
            Return GetTranslation("Stiffness Transformation")
        End Get
    End Property
    Public ReadOnly Property txtDoNotTransformCableStiffnessforOffsetsfromCentroid As String
        Get
            Return GetTranslation("Do Not Transform Cable Stiffness for Offsets from Centroid")
        End Get
    End Property

#End Region

    Public Overrides ReadOnly Property SAP2000HelpTopic() As eSAP2000HelpTopic
        Get
            Return eSAP2000HelpTopic.Help_Assign_Objects_Cable_Joint_Offset
        End Get
    End Property

    Public Overrides ReadOnly Property ZENLELIXBridgeHelpTopic As eZENLELIXBridgeHelpTopic
        Get
            Return eZENLELIXBridgeHelpTopic.ZenlelixHelp_AssignObjects_CableInsertionPoint
        End Get
    End Property

    ''' <summary>
    ''' Raises a change for each offset value so the boxes can redisplay in the new units.
    ''' </summary>
    Protected Overrides Sub UnitsWereChanged()
        OnPropertyChanged(Me.OffsetI1)
        OnPropertyChanged(Me.OffsetI2)
        OnPropertyChanged(Me.OffsetI3)
        OnPropertyChanged(Me.OffsetJ1)
        OnPropertyChanged(Me.OffsetJ2)
        OnPropertyChanged(Me.OffsetJ3)
    End Sub

    ''' <summary>
    ''' Local is matched case-insensitively and set to -1 without a lookup; every other name goes
    ''' through the callback. Example: a name resolving to 1 sets IsGlobal, one resolving to 4 sets
    ''' IsOther, and a lookup result of -1 is treated like Local. The caption notifications then
    ''' refresh the three axis labels.
    ''' </summary>
    Private Sub CSysWasChanged()
        If StrCompX(_SelectedCSysName, _LocalText, vbTextCompare) = 0 Then
            _CSys = -1
        Else
            _CSys = CallBackDefinitions.GetIndex("CoordSystem", SAPData.NumberCoordSystems, _SelectedCSysName)
        End If
        If _CSys = -1 Then
            _CSysType = eCSysType.IsLocal
        ElseIf _CSys = 1 Then
            _CSysType = eCSysType.IsGlobal
        Else
            _CSysType = eCSysType.IsOther
        End If
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.txtDir1))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.txtDir2))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.txtDir3))
    End Sub

    ''' <summary>
    ''' Reselects the current name if it is still listed, else the first entry, and maps the
    ''' selection to its index in the changed list.
    ''' </summary>
    Private Sub CoordSystemsChanged()
        'coord systems changed from other viewmodel/forms and current lists need to be updated
        UpdateCSysNameList(_SelectedCSysName)  ' use same name for callbacks and to save any current selection
        ' Re-resolves the index because the list update may have replaced the selection with the
        ' first entry.
        CSysWasChanged()
    End Sub

    Private Sub UpdateCSysNameList(Optional ByVal desiredSelectedName As String = "")

        'update the list
        Dim allCSysNames As New List(Of String)
        _CSysNameList.Clear()
        ' Refreshes the shared table first so the count and alive flags read below are current.
        CallBackDefinitions.GetCoordSystems(SAPData.NumberCoordSystems, SAPData.CoordSystem)

        _CSysNameList.Add(_LocalText)
        ' allCSysNames keeps every system, dead or alive, in table order so its positions line up
        ' with the 1-based table index; only alive systems reach the picker.
        For ii As Integer = 1 To SAPData.NumberCoordSystems
            allCSysNames.Add(SAPData.CoordSystem(ii).csname)
            If SAPData.CoordSystem(ii).alive Then _CSysNameList.Add(SAPData.CoordSystem(ii).csname)
        Next
        ZENLELIXCommon.fFormBaseZero.SortListBoxLabels(_CSysNameList)

        'create a corresponding index list
        If _CSysNameList.Count > 0 Then
            ReDim _CSysIndexList(_CSysNameList.Count - 1)
            For ii As Integer = 0 To _CSysNameList.Count - 1
                ' Example: with systems GLOBAL, A (dead) and B, entry B has IndexOf 2, plus 1
                ' gives 3; the Local entry maps to 0 unless a system carries that same name.
                _CSysIndexList(ii) = allCSysNames.IndexOf(_CSysNameList(ii)) + 1
            Next
        Else
            ReDim _CSysIndexList(0)
        End If

        'update selection
        If _CSysNameList.Count > 0 Then
            ' An empty or no-longer-listed name falls back to the first entry after sorting.
            If desiredSelectedName <> "" AndAlso _CSysNameList.Contains(desiredSelectedName) Then
                _SelectedCSysName = desiredSelectedName
            Else
                _SelectedCSysName = _CSysNameList(0)
            End If
        Else
            _SelectedCSysName = Nothing
        End If
        ' Both notifications are raised so the view reloads the list and its selection together.
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.SelectedCSysName))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.CSysNameList))
    End Sub

    Protected Overrides Function NumberSelectedObjects() As Integer
        Return SAPData.NumberSelectedCableObjects
    End Function

    ''' <summary>
    ''' Restores Local axes, zero offsets and the transform flag off. CSysWasChanged runs only when
    ''' the name actually changes, and the notifications that follow make the view show every reset
    ''' value.
    ''' </summary>
    Private Sub ResetFormToDefaultValues()
        If Not StrCompX(_SelectedCSysName, _LocalText, vbTextCompare) = 0 Then
            _SelectedCSysName = _LocalText
            CSysWasChanged()
        End If
        _OffsetI1.Value = 0
        _OffsetI2.Value = 0
        _OffsetI3.Value = 0
        _OffsetJ1.Value = 0
        _OffsetJ2.Value = 0
        _OffsetJ3.Value = 0
        _DoNotTransformStiffness = False

        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.OffsetI1))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.OffsetI2))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.OffsetI3))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.OffsetJ1))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.OffsetJ2))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.OffsetJ3))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.DoNotTransformStiffness))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.SelectedCSysName))
    End Sub

    ''' <summary>
    ''' Shared fields outlive this instance, so the next dialog opens with these entries; savedCSys
    ''' stores -1 for Local, which the constructor maps back to the Local entry.
    ''' </summary>
    Protected Overrides Sub SaveSharedData()
        savedCSys = _CSys
        savedOffsetI1 = _OffsetI1.Value
        savedOffsetI2 = _OffsetI2.Value
        savedOffsetI3 = _OffsetI3.Value
        savedOffsetJ1 = _OffsetJ1.Value
        savedOffsetJ2 = _OffsetJ2.Value
        savedOffsetJ3 = _OffsetJ3.Value
        savedDoNotTransformStiffness = _DoNotTransformStiffness
    End Sub

    Protected Overrides Sub UpdateApply()
        ApplyCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableInsertionPointViewModel) obj.ApplyCommand))
    End Sub

    ''' <summary>
    ''' With no view attached, validation is skipped. SaveSharedData must run first because the
    ''' callback is fed the shared fields, not the instance fields. The flag is negated because the
    ''' callback takes whether to transform stiffness, the reverse of the checkbox.
    ''' </summary>
    Protected Overrides Sub Apply(Optional ByVal fromOK As Boolean = False)
        'If called from view ViewMode is set before calling
        If _View Is Nothing OrElse ValidateView(_View) Then
            SaveSharedData()
            CallBackDefinitions.AssignCableInsertionPoint(Not savedDoNotTransformStiffness, savedCSys, savedOffsetI1, savedOffsetI2, savedOffsetI3, savedOffsetJ1, savedOffsetJ2, savedOffsetJ3)
        End If
    End Sub

    ''' <summary>
    ''' Links a text box to one offset. Each case passes the saved value and the matching backing
    ''' field, and all six share the TYFOffset type and its P property. Returns False for a null box
    ''' or an unknown property name.
    ''' </summary>
    Public Overrides Function SetTextBox(ByRef oneTextBox As System.Windows.Controls.TextBox, ByVal propertyName As String) As Boolean
        If oneTextBox Is Nothing Then Return False

        Dim ParentObjectType As Type = GetType(SAP2000Form.TYFOffset)
        Dim PropertyId As String = cReflectionHelper.GetPropertyName(Of SAP2000Form.TYFOffset)(Function(obj As SAP2000Form.TYFOffset) obj.P)

        Select Case propertyName
            Case "OffsetI1"
                SetTextBoxDouble(oneTextBox, propertyName, ParentObjectType, PropertyId, savedOffsetI1, _OffsetI1)
            Case "OffsetI2"
                SetTextBoxDouble(oneTextBox, propertyName, ParentObjectType, PropertyId, savedOffsetI2, _OffsetI2)
            Case "OffsetI3"
                SetTextBoxDouble(oneTextBox, propertyName, ParentObjectType, PropertyId, savedOffsetI3, _OffsetI3)
            Case "OffsetJ1"
                SetTextBoxDouble(oneTextBox, propertyName, ParentObjectType, PropertyId, savedOffsetJ1, _OffsetJ1)
            Case "OffsetJ2"
                SetTextBoxDouble(oneTextBox, propertyName, ParentObjectType, PropertyId, savedOffsetJ2, _OffsetJ2)
            Case "OffsetJ3"
                SetTextBoxDouble(oneTextBox, propertyName, ParentObjectType, PropertyId, savedOffsetJ3, _OffsetJ3)
            Case Else
                Return False
        End Select

        Return True
    End Function

#Region " Type Declarations "
    ''' <summary>
    ''' Numbered from 1; set by CSysWasChanged from _CSys.
    ''' </summary>
    Public Enum eCSysType
        IsLocal = 1
        IsGlobal
        IsOther

    End Enum
    ''' <summary>
    ''' Cardinal points numbered 1 to 11, each carrying its display text through the attribute
    ''' below.
    ''' </summary>
    Public Enum eCardinalPoint
        <cDescriptionAttribute("1  (Bottom Left)")> BottomLeft = 1
        <cDescriptionAttribute("2  (Bottom Center)")> BottomCenter
        <cDescriptionAttribute("3  (Bottom Right)")> BottomRight
        <cDescriptionAttribute("4  (Middle Left)")> MiddleLeft
        <cDescriptionAttribute("5  (Middle Center)")> MiddleCenter
        <cDescriptionAttribute("6  (Middle Right)")> MiddleRight
        <cDescriptionAttribute("7  (Top Left)")> TopLeft
        <cDescriptionAttribute("8  (Top Center)")> TopCenter
        <cDescriptionAttribute("9  (Top Right)")> TopRight
        <cDescriptionAttribute("10  (Centroid)")> Centroid
        <cDescriptionAttribute("11  (Shear Center)")> ShearCenter

    End Enum
    ''' <summary>
    ''' Ties description text to this view model through MyType.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits ZENLELIXCommon.cDescriptionAttributeBase
        Public Sub New(Description As String)
            MyBase.New(Description)
        End Sub

        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(AssignCableInsertionPointViewModel)
            End Get
        End Property
    End Class
    Public Class AssignCommandDelegate
        Inherits DelegateCommand


        Public Sub New(action As Action)
            MyBase.New(action)
        End Sub

        ''' <summary>
        ''' Enabled only while the model is unlocked and at least one cable object is selected.
        ''' </summary>
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return ModelIsUnlockedShared AndAlso SAPData.NumberSelectedCableObjects > 0
        End Function

    End Class
#End Region

#Region " Saved Information "

    ''' <summary>
    ''' Shared across instances; the defaults select Local, zero every offset and leave stiffness
    ''' transformation on.
    ''' </summary>
    Private Shared savedCSys As Integer = -1
    Private Shared savedOffsetI1 As Double = 0
    Private Shared savedOffsetI2 As Double = 0
    Private Shared savedOffsetI3 As Double = 0
    Private Shared savedOffsetJ1 As Double = 0
    Private Shared savedOffsetJ2 As Double = 0
    Private Shared savedOffsetJ3 As Double = 0
    Private Shared savedDoNotTransformStiffness As Boolean = False

    ''' <summary>
    ''' Set in DoNewActions before any comparison against it.
    ''' </summary>
    Private _LocalText As String

#End Region
End Class
