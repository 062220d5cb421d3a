' Backs a dialog that edits a box of minimum and maximum X, Y and Z limits. It previews that box
' over the model's live point objects on a chosen plane and hands the result back through
' CallBackDefinitions. On creation it restores the plane and ignore flag from shared fields,
' builds the view, finds two canvases, loads the window's current limits and draws; after that,
' setters, limit change handlers and the coordinate-system event keep the background canvas
' redrawn. The background canvas holds the points and a red limit box, while the foreground canvas
' takes the mouse and maps a dragged rectangle back to limits through the drawLeft, drawTop,
' drawWidth and drawHeight values that DrawBackgroundNow stores. Methods that write several limits
' set writingLimits first and redraw once at the end, and Apply copies the form into shared fields
' that outlive the dialog before sending them on.
Imports ZENLELIX.Core.UI
Imports ZENLELIX.ZENLELIXCommon
Imports System.Text
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.Windows
Imports System.Windows.Media

Public Class SetLimitsViewModel
    Inherits ViewModelBaseDisplay

#Region "Enums"
    ''' <summary>
    ''' The three planes a preview can be drawn on, numbered 1 to 3; DrawBackgroundNow,
    ''' SetCoordinatesLabelText and SetSelectionFromDrawing each pick the two drawn axes by matching
    ''' these members.
    ''' </summary>
    Public Enum ePlane
        <SetLimitsViewModel.cDescription("X-Y")> XY = 1
        <SetLimitsViewModel.cDescription("Y-Z")> YZ = 2
        <SetLimitsViewModel.cDescription("X-Z")> XZ = 3
    End Enum

    ''' <summary>
    ''' Attribute carrying the display text placed on each ePlane member; MyType always returns
    ''' SetLimitsViewModel, and the description string goes to the base constructor as given.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(SetLimitsViewModel)
            End Get
        End Property
    End Class
#End Region

#Region "Properties Bound To View"
    ''' <summary>
    ''' Minimum value along X
    ''' </summary>
    <UnitType(cDisplayUnit.eType.LengthUnits), MultiValueConverter(GetType(TextBoxUnitConverter)),
        Validation({GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule)})>
    Public Property MinX As ViewModelBase.cValueDouble
        Get
            Return _MinX
        End Get
        Set(value As ViewModelBase.cValueDouble)
            _MinX = value
            ' The name is taken from a lambda rather than typed as a string, so renaming the
            ' property keeps the notification in step; the same pattern is used for every bound
            ' property below.
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, cValueDouble)(Function(obj As SetLimitsViewModel) obj.MinX))
        End Set
    End Property
    ''' <summary>
    ''' Holds the value object that the view and SetTextBox read, and that DoNewActions attaches
    ''' LimitValueChanged to; the other five limit fields work the same way for their axis and
    ''' bound.
    ''' </summary>
    Private _MinX As cValueDouble

    ''' <summary>
    ''' Maximum value along X
    ''' </summary>
    <UnitType(cDisplayUnit.eType.LengthUnits), MultiValueConverter(GetType(TextBoxUnitConverter)),
        Validation({GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule)})>
    Public Property MaxX As ViewModelBase.cValueDouble
        Get
            Return _MaxX
        End Get
        Set(value As ViewModelBase.cValueDouble)
            _MaxX = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, cValueDouble)(Function(obj As SetLimitsViewModel) obj.MaxX))
        End Set
    End Property
    Private _MaxX As cValueDouble

    ''' <summary>
    ''' Minimum value along Y
    ''' </summary>
    <UnitType(cDisplayUnit.eType.LengthUnits), MultiValueConverter(GetType(TextBoxUnitConverter)),
        Validation({GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule)})>
    Public Property MinY As ViewModelBase.cValueDouble
        Get
            Return _MinY
        End Get
        Set(value As ViewModelBase.cValueDouble)
            _MinY = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, cValueDouble)(Function(obj As SetLimitsViewModel) obj.MinY))
        End Set
    End Property
    Private _MinY As cValueDouble

    ''' <summary>
    ''' Maximum value along Y
    ''' </summary>
    <UnitType(cDisplayUnit.eType.LengthUnits), MultiValueConverter(GetType(TextBoxUnitConverter)),
        Validation({GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule)})>
    Public Property MaxY As ViewModelBase.cValueDouble
        Get
            Return _MaxY
        End Get
        Set(value As ViewModelBase.cValueDouble)
            _MaxY = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, cValueDouble)(Function(obj As SetLimitsViewModel) obj.MaxY))
        End Set
    End Property
    Private _MaxY As cValueDouble

    ''' <summary>
    ''' Minimum value along Z
    ''' </summary>
    <UnitType(cDisplayUnit.eType.LengthUnits), MultiValueConverter(GetType(TextBoxUnitConverter)),
        Validation({GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule)})>
    Public Property MinZ As ViewModelBase.cValueDouble
        Get
            Return _MinZ
        End Get
        Set(value As ViewModelBase.cValueDouble)
            _MinZ = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, cValueDouble)(Function(obj As SetLimitsViewModel) obj.MinZ))
        End Set
    End Property
    Private _MinZ As cValueDouble

    ''' <summary>
    ''' Maximum value along Z
    ''' </summary>
    <UnitType(cDisplayUnit.eType.LengthUnits), MultiValueConverter(GetType(TextBoxUnitConverter)),
        Validation({GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule)})>
    Public Property MaxZ As ViewModelBase.cValueDouble
        Get
            Return _MaxZ
        End Get
        Set(value As ViewModelBase.cValueDouble)
            _MaxZ = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, cValueDouble)(Function(obj As SetLimitsViewModel) obj.MaxZ))
        End Set
    End Property
    Private _MaxZ As cValueDouble

    ''' <summary>
    ''' Ignore limit settings
    ''' </summary>
    Public Property IgnoreLimitSettings As Boolean
        Get
            Return _IgnoreLimitSettings
        End Get
        Set(value As Boolean)
            ' The field is written before the notification and the redraw, because
            ' DrawBackgroundNow reads _IgnoreLimitSettings directly and would otherwise draw the
            ' old setting.
            _IgnoreLimitSettings = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, Boolean)(Function(obj As SetLimitsViewModel) obj.IgnoreLimitSettings))
            DrawBackgroundNow()
        End Set
    End Property
    Private _IgnoreLimitSettings As Boolean
    ''' <summary>
    ''' Shared by every instance of this view model, so the ignore choice survives closing the
    ''' dialog: DoNewActions copies it into the new instance and SaveSharedData writes it back on
    ''' Apply.
    ''' </summary>
    Private Shared SavedIgnoreLimitSettings As Boolean = False

    ''' <summary>
    ''' Plane
    ''' </summary>
    Public Property Plane As ePlane
        Get
            Return _Plane
        End Get
        Set(value As ePlane)
            ' Changing the plane swaps which two axes DrawBackgroundNow, the coordinate label and
            ' the drag selection use, so a redraw follows at once.
            _Plane = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, ePlane)(Function(obj As SetLimitsViewModel) obj.Plane))
            DrawBackgroundNow()
        End Set
    End Property
    Private _Plane As ePlane
    ''' <summary>
    ''' Shared across instances like SavedIgnoreLimitSettings; it starts as XY and is updated only
    ''' by SaveSharedData.
    ''' </summary>
    Private Shared SavedPlane As ePlane = ePlane.XY

    ''' <summary>
    ''' Set if all windows have to be changed
    ''' </summary>
    Public Property ApplyToAllWindows As Boolean
        Get
            Return _ApplyToAllWindows
        End Get
        Set(value As Boolean)
            ' No redraw here, since the flag only affects what Apply passes on and not the
            ' preview.
            _ApplyToAllWindows = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, Boolean)(Function(obj As SetLimitsViewModel) obj.ApplyToAllWindows))
        End Set
    End Property
    Private _ApplyToAllWindows As Boolean

    ''' <summary>
    ''' Label text to display the physical coordinates when the mouse is moved
    ''' </summary>
    Public ReadOnly Property CoordinatesLabelText As String
        Get
            Return _CoordinatesLabelText
        End Get
    End Property
    ''' <summary>
    ''' Starts empty and is changed only by the foreground mouse handlers, which raise the change
    ''' notification themselves because the property has no setter.
    ''' </summary>
    Private _CoordinatesLabelText As String = ""
#End Region

#Region "Commands"
    ''' <summary>
    ''' Set X-Axis Limits to Structure Limits
    ''' </summary>
    Public ReadOnly Property ResetXAxisLimitsCommand As ViewModelBase.DelegateCommand
        Get
            ' Each read builds a new command object, so the three axis reset buttons each get one
            ' that calls straight into SetToStructureLimits for one axis.
            Return New ViewModelBase.DelegateCommand(AddressOf ShowAllX)
        End Get
    End Property

    ''' <summary>
    ''' Set Y-Axis Limits to Structure Limits
    ''' </summary>
    Public ReadOnly Property ResetYAxisLimitsCommand As ViewModelBase.DelegateCommand
        Get
            Return New ViewModelBase.DelegateCommand(AddressOf ShowAllY)
        End Get
    End Property

    ''' <summary>
    ''' Set Z-Axis Limits to Structure Limits
    ''' </summary>
    Public ReadOnly Property ResetZAxisLimitsCommand As ViewModelBase.DelegateCommand
        Get
            Return New ViewModelBase.DelegateCommand(AddressOf ShowAllZ)
        End Get
    End Property

    ''' <summary>
    ''' Reset Form To Default Values
    ''' </summary>
    Public ReadOnly Property ResetFormToDefaultValuesCommand As ViewModelBase.DelegateCommand
        Get
            Return New ViewModelBase.DelegateCommand(AddressOf ResetFormToDefaultValues)
        End Get
    End Property

    ''' <summary>
    ''' Reset Form To Current Window Settings
    ''' </summary>
    Public ReadOnly Property ResetFormToCurrentWindowSettingsCommand As ResetFormToCurrentWindowSettingsCommandDelegate
        Get
            ' Uses its own command subclass whose CanExecute returns True for any parameter.
            Return New ResetFormToCurrentWindowSettingsCommandDelegate(AddressOf ResetFormToCurrentWindowSettings)
        End Get
    End Property
    Public Class ResetFormToCurrentWindowSettingsCommandDelegate
        Inherits ViewModelBase.DelegateCommand
        Public Sub New(ByVal action As System.Action)
            MyBase.New(action)
        End Sub
        Public Overrides Function CanExecute(ByVal parameter As Object) As Boolean
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Apply
    ''' </summary>
    Public ReadOnly Property ApplyCommand As ApplyCommandDelegate
        Get
            ' The lambda passes fromOK as False, so a plain Apply keeps the dialog open;
            ' ApplyCommandDelegate also answers True to every CanExecute query.
            Return New ApplyCommandDelegate(Sub() Apply(False))
        End Get
    End Property
    Public Class ApplyCommandDelegate
        Inherits ViewModelBase.DelegateCommand
        Public Sub New(ByVal action As System.Action)
            MyBase.New(action)
        End Sub
        Public Overrides Function CanExecute(ByVal parameter As Object) As Boolean
            Return True
        End Function
    End Class

    ''' <summary>
    ''' OK (Apply + Close)
    ''' </summary>
    Public ReadOnly Property OKCommand As ViewModelBase.DelegateCommand
        Get
            Return New ViewModelBase.DelegateCommand(AddressOf OK)
        End Get
    End Property
#End Region

#Region "TranslationStrings"
    Public Overrides ReadOnly Property TranslationKey As String
        Get
            ' The key under which the txt properties below look up their text; each one passes
            ' fixed English wording to GetTranslation.
            Return "SetLimits"
        End Get
    End Property
    Public ReadOnly Property txtSetLimits As String
        Get
            Return GetTranslation("Set Limits")
        End Get
    End Property
    Public ReadOnly Property txtSetAxisLimits As String
        Get
            Return GetTranslation("Set Axis Limits")
        End Get
    End Property
    Public ReadOnly Property txtXAxis As String
        Get
            Return GetTranslation("X-Axis")
        End Get
    End Property
    Public ReadOnly Property txtYAxis As String
        Get
            Return GetTranslation("Y-Axis")
        End Get
    End Property
    Public ReadOnly Property txtZAxis As String
        Get
            Return GetTranslation("Z-Axis")
        End Get
    End Property
    Public ReadOnly Property txtMin As String
        Get
            Return GetTranslation("Min")
        End Get
    End Property
    Public ReadOnly Property txtMax As String
        Get
            Return GetTranslation("Max")
        End Get
    End Property
    Public ReadOnly Property txtShowAllX As String
        Get
            Return GetTranslation("Show All X")
        End Get
    End Property
    Public ReadOnly Property txtShowAllY As String
        Get
            Return GetTranslation("Show All Y")
        End Get
    End Property
    Public ReadOnly Property txtShowAllZ As String
        Get
            Return GetTranslation("Show All Z")
        End Get
    End Property
    Public ReadOnly Property txtSetYAxisLimits As String
        Get
            Return GetTranslation("Set Y-Axis Limits")
        End Get
    End Property
    Public ReadOnly Property txtSetZAxisLimits As String
        Get
            Return GetTranslation("Set Z-Axis Limits")
        End Get
    End Property
    Public ReadOnly Property txtDrawLimitsonPlane As String
        Get
            Return GetTranslation("Draw Limits on Plane")
        End Get
    End Property
    Public ReadOnly Property txtChoosePlane As String
        Get
            Return GetTranslation("Choose Plane")
        End Get
    End Property
    Public ReadOnly Property txtXY As String
        Get
            Return GetTranslation("X-Y")
        End Get
    End Property
    Public ReadOnly Property txtYZ As String
        Get
            Return GetTranslation("Y-Z")
        End Get
    End Property
    Public ReadOnly Property txtXZ As String
        Get
            Return GetTranslation("X-Z")
        End Get
    End Property
    Public ReadOnly Property txtIgnoreLimitSettings As String
        Get
            Return GetTranslation("Ignore Limit Settings")
        End Get
    End Property
    Public ReadOnly Property txtResetFormtoCurrentWindowSettings As String
        Get
            Return GetTranslation("Reset Form to Current Window Settings")
        End Get
    End Property
#End Region

#Region "Help Related"
    Public Overrides ReadOnly Property SAP2000HelpTopic As eSAP2000HelpTopic
        Get
            Return eSAP2000HelpTopic.SetLimitsForm
        End Get
    End Property

    Public Overrides ReadOnly Property ZENLELIXBridgeHelpTopic As eZENLELIXBridgeHelpTopic
        Get
            Return eZENLELIXBridgeHelpTopic.SetLimitsForm
        End Get
    End Property
#End Region

#Region "Public Methods"

#Region "Constructors"
    ''' <summary>
    ''' Default constructor (view action new)
    ''' </summary>
    Public Sub New()
        'Set the ViewAction as None. Call the parent constructor and set view action
        MyBase.New(eViewAction.None)
        'Set the initial view action for this view model.
        DoNewActions()
    End Sub

    ''' <summary>
    ''' Use this constructor when the view action is known. It will ensure that ViewModelSharedData.InitializeSharedData method
    ''' is being executed
    ''' </summary>
    ''' <param name="viewAction">Initial view action</param>
    Public Sub New(ByVal viewAction As eViewAction)
        'Call the parent constructor and set view action
        MyBase.New(viewAction)
        'Set the initial view action for this view model.
        DoNewActions()
    End Sub
#End Region

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Actions required for viewmodel that could be a default action or ViewModelBase.ActionToRunCodeFor
    ''' </summary>
    Private Sub DoNewActions()
        ' The plane and ignore flag come from the shared fields written by the last Apply, while
        ' ApplyToAllWindows starts False for every new dialog; fields are set directly so no
        ' setter redraws before the canvases exist.
        _IgnoreLimitSettings = SavedIgnoreLimitSettings
        _Plane = SavedPlane
        _ApplyToAllWindows = False

        ' The two canvases are looked up by name in the created view; if either is missing its
        ' field stays Nothing, and DrawBackgroundNow and the mouse wiring below check for that.
        CreateView(ViewEnum.SetLimits, Nothing)
        EnumVisualForCanvas(View, "MyBackgroundCanvas", myBackgroundCanvas)
        EnumVisualForCanvas(View, "MyForegroundCanvas", myForegroundCanvas)

        'set up coordinate change code
        AddHandler ViewModelBase.PresentCoordSystemChanged, AddressOf PresentCoordSystemWasChanged

        'link the Activated event to the FormActivated sub
        If Not (View Is Nothing) Then
            ' Activation reloads the points and redraws, so model changes made while the dialog
            ' sat in the background show up when it is focused again.
            AddHandler View.Activated, AddressOf FormActivated
            ' A closed dialog no longer follows the present coordinate system.
            AddHandler View.Closed, Sub() RemoveHandler ViewModelBase.PresentCoordSystemChanged, AddressOf PresentCoordSystemWasChanged
        End If
        'call to update internal strings, Apply, and OK CanExecute
        FormActivated(Nothing, Nothing)

        'set the form up with window settings
        ResetFormToCurrentWindowSettings()

        'add change handler
        AddHandler MaxX.PropertyChanged, AddressOf LimitValueChanged
        ' Attached after ResetFormToCurrentWindowSettings has filled the values, and to the value
        ' objects held at this moment; a limit object later replaced through its property setter
        ' would need its own handler to keep driving redraws.
        AddHandler MaxY.PropertyChanged, AddressOf LimitValueChanged
        AddHandler MaxZ.PropertyChanged, AddressOf LimitValueChanged
        AddHandler MinX.PropertyChanged, AddressOf LimitValueChanged
        AddHandler MinY.PropertyChanged, AddressOf LimitValueChanged
        AddHandler MinZ.PropertyChanged, AddressOf LimitValueChanged

        'Attach event handlers for mouse events on the foreground canvas.
        If Not myForegroundCanvas Is Nothing Then
            ' Only the foreground canvas takes mouse input; it is expected to sit over the
            ' background canvas at the same size, since the pixel to model mapping uses one
            ' canvas's size and the other's drawing values.
            AddHandler myForegroundCanvas.MouseDown, AddressOf ForegroundMouseDown
            AddHandler myForegroundCanvas.MouseUp, AddressOf ForegroundMouseUp
            AddHandler myForegroundCanvas.MouseMove, AddressOf ForegroundMouseMove
            AddHandler myForegroundCanvas.MouseEnter, AddressOf ForegroundMouseEnter
            AddHandler myForegroundCanvas.MouseLeave, AddressOf ForegroundMouseLeave
        End If

    End Sub

#Region "Form Activated"
    ''' <summary>
    ''' Form is activated
    ''' </summary>
    Private Sub FormActivated(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Re-raises change notifications for every bound field, so the view picks up values
        ' written straight into fields.
        DoOnPropertyChangedForFormUpdate()

        'call any Apply related
        ApplyCommand.RaiseCanExecuteChanged()
        ' The command properties return a new object on every read, so raising the property change
        ' makes the view fetch a fresh command.
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, ApplyCommandDelegate)(Function(obj As SetLimitsViewModel) obj.ApplyCommand))

        'call any OK related
        OKCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, ViewModelBase.DelegateCommand)(Function(obj As SetLimitsViewModel) obj.OKCommand))

        'get the point coordinates in the current coordinate system
        GetPointCoordinatesInCurrentCsys()

        ' Points are reloaded just above so that the redraw scales to the model's current extent.
        DrawBackgroundNow()
    End Sub
#End Region

#Region "Apply"
    ''' <summary>
    ''' Apply and/or Close Form
    ''' </summary>
    Protected Overrides Sub Apply(Optional ByVal fromOK As Boolean = False)
        'Do the form validation and apply
        '   this can be called from command (with null View) or form New Click event (where View is LimitsForm View object
        If Not _View Is Nothing Then
            ' Validation runs only when a view exists; a failed check stops before anything is
            ' saved or sent.
            If Not ValidateView(_View) Then Exit Sub
        End If

        'Update variables within ViewModelSharedData
        SaveSharedData()
        ' Sends the shared copies just written by SaveSharedData, so the dialog and the next
        ' instance agree on what was applied.
        CallBackDefinitions.SetLimits _
            (SavedMaxX, _
            SavedMaxY, _
            SavedMaxZ, _
            SavedMinX, _
            SavedMinY, _
            SavedMinZ, _
            SavedIgnoreLimitSettings, _
            SavedPlane, _
            _ApplyToAllWindows)
        ' Cleared after each Apply, so applying to all windows must be chosen again for every
        ' Apply.
        _ApplyToAllWindows = False
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, Boolean)(Function(obj As SetLimitsViewModel) obj.ApplyToAllWindows))
    End Sub
#End Region

#Region "Save Shared Data"
    ''' <summary>
    ''' Save Shared Temp Data
    ''' </summary>
    Protected Overrides Sub SaveSharedData()
        'Save Shared Temp Data
        SavedMinX = _MinX.Value
        ' These shared fields are written only here and read by Apply and SetTextBox; the form's
        ' own values stay separate until the next Apply.
        SavedMaxX = _MaxX.Value
        SavedMinY = _MinY.Value
        SavedMaxY = _MaxY.Value
        SavedMinZ = _MinZ.Value
        SavedMaxZ = _MaxZ.Value
        SavedIgnoreLimitSettings = _IgnoreLimitSettings
        SavedPlane = _Plane
    End Sub
#End Region

#Region "Unit Was Changed"
    ''' <summary>
    ''' Unit was Changed
    ''' </summary>
    Protected Overrides Sub UnitsWereChanged()
        'cause update of all unit associated variables
        OnPropertyChanged(MinX)
        ' Each limit's value object is passed in, so the bound text boxes re-render in the new
        ' length unit without any stored value changing.
        OnPropertyChanged(MaxX)
        OnPropertyChanged(MinY)
        OnPropertyChanged(MaxY)
        OnPropertyChanged(MinZ)
        OnPropertyChanged(MaxZ)
    End Sub
#End Region

#Region "Present Coord System Was Changed"
    ''' <summary>
    ''' Runs when the shared coordinate-system event fires; the handler is removed when the view
    ''' closes.
    ''' </summary>
    Private Sub PresentCoordSystemWasChanged()
        ' Points are re-read first, because coordinates shown in the new system change the drawing
        ' extents.
        GetPointCoordinatesInCurrentCsys()

        'deal with switching limits between local and global
        Dim XAllLimits As Boolean = False, YAllLimits As Boolean = False, ZAllLimits As Boolean = False
        ' Reports which axes are currently set to show everything; only those axes are reset
        ' below, and an axis with user-chosen limits keeps its numbers.
        CallBackDefinitions.GetLimitsXAllYAllZAll(XAllLimits, YAllLimits, ZAllLimits)

        Dim MaxXStructureLimit As Double, MaxYStructureLimit As Double, MaxZStructureLimit As Double, MinXStructureLimit As Double, MinYStructureLimit As Double, MinZStructureLimit As Double
        ' If no axis is in show-all mode, nothing is fetched or written and only the redraw at the
        ' end runs.
        If XAllLimits OrElse YAllLimits OrElse ZAllLimits Then


            CallBackDefinitions.GetStructureLimits(MaxXStructureLimit, _
                                                   MaxYStructureLimit, _
                                                   MaxZStructureLimit, _
                                                   MinXStructureLimit, _
                                                   MinYStructureLimit, _
                                                   MinZStructureLimit)

            ' Suppresses LimitValueChanged while up to six values are written, so no box is drawn
            ' with a new maximum and an old minimum.
            writingLimits = True
            If XAllLimits Then
                _MaxX.Value = MaxXStructureLimit
                _MinX.Value = MinXStructureLimit
            End If
            If YAllLimits Then
                _MaxY.Value = MaxYStructureLimit
                _MinY.Value = MinYStructureLimit
            End If
            If ZAllLimits Then
                _MaxZ.Value = MaxZStructureLimit
                _MinZ.Value = MinZStructureLimit
            End If
            writingLimits = False
            ' Field writes need an explicit notification before the single redraw that follows.
            DoOnPropertyChangedForFormUpdate()
        End If

        'redraw background
        DrawBackgroundNow()
    End Sub
#End Region

#Region "Update Apply"
    ''' <summary>
    ''' Raise CanExecuteChanged for the Apply Command
    ''' </summary>
    Protected Overrides Sub UpdateApply()
        'ApplyCommand is always available - no need to check variables
        ApplyCommand.RaiseCanExecuteChanged()
        ' Apply is never disabled, so this only refreshes the command the view holds.
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, ApplyCommandDelegate)(Function(obj As SetLimitsViewModel) obj.ApplyCommand))
    End Sub
#End Region

#Region "Set X, Y or Z Axis To Structure Limits"
    ''' <summary>
    ''' Set X-Axis Limits to the structure limits
    ''' </summary>
    Private Sub ShowAllX()
        ' The Show All buttons for X, Y and Z each route through SetToStructureLimits with their
        ' own axis.
        SetToStructureLimits(eSetToStructureLimits.X)
    End Sub

    ''' <summary>
    ''' Set Y-Axis Limits to the structure limits
    ''' </summary>
    Private Sub ShowAllY()
        SetToStructureLimits(eSetToStructureLimits.Y)
    End Sub

    ''' <summary>
    ''' Set Z-Axis Limits to the structure limits
    ''' </summary>
    Private Sub ShowAllZ()
        SetToStructureLimits(eSetToStructureLimits.Z)
    End Sub

    ''' <summary>
    ''' Set Limits to Structure Limits
    ''' </summary>
    Private Sub SetToStructureLimits(ByVal limitsToSet As eSetToStructureLimits)

        ' Structure limits are fetched on every call rather than cached, so they match the model
        ' at the moment the button is pressed.
        Dim MaxXStructureLimit As Double, MaxYStructureLimit As Double, MaxZStructureLimit As Double, MinXStructureLimit As Double, MinYStructureLimit As Double, MinZStructureLimit As Double
        CallBackDefinitions.GetStructureLimits(MaxXStructureLimit, _
                                               MaxYStructureLimit, _
                                               MaxZStructureLimit, _
                                               MinXStructureLimit, _
                                               MinYStructureLimit, _
                                               MinZStructureLimit)
        ' Guards the writes so LimitValueChanged does not redraw between the minimum and maximum
        ' of one axis; the single redraw comes after the flag is cleared.
        writingLimits = True
        Select Case limitsToSet
            Case eSetToStructureLimits.X
                MinX.Value = MinXStructureLimit
                MaxX.Value = MaxXStructureLimit
            Case eSetToStructureLimits.Y
                MinY.Value = MinYStructureLimit
                MaxY.Value = MaxYStructureLimit
            Case eSetToStructureLimits.Z
                MinZ.Value = MinZStructureLimit
                MaxZ.Value = MaxZStructureLimit
            ' Used by ResetFormToDefaultValues to reset every axis in one pass with one redraw.
            Case eSetToStructureLimits.All
                MinX.Value = MinXStructureLimit
                MaxX.Value = MaxXStructureLimit
                MinY.Value = MinYStructureLimit
                MaxY.Value = MaxYStructureLimit
                MinZ.Value = MinZStructureLimit
                MaxZ.Value = MaxZStructureLimit
        End Select
        writingLimits = False

        'redraw background
        DrawBackgroundNow()
    End Sub

#End Region

#Region "Reset to Defaults"
    ''' <summary>
    ''' Reset Form to Default Values
    ''' </summary>
    Private Sub ResetFormToDefaultValues()
        ' Set through the field so no early redraw happens; the redraw inside SetToStructureLimits
        ' then sees the flag already False.
        _IgnoreLimitSettings = False

        _ApplyToAllWindows = False

        ' The plane is left as it is; only the limits, the ignore flag and the apply-to-all flag
        ' return to defaults.
        SetToStructureLimits(eSetToStructureLimits.All)
        ' Announces the two flags written straight into fields, which had no notification of their
        ' own.
        DoOnPropertyChangedForFormUpdate()
    End Sub

#End Region

#Region "Reset to Current Window Settings"
    ''' <summary>
    ''' Reset Form to Current Window Settings
    ''' </summary>
    Private Sub ResetFormToCurrentWindowSettings()
        ' The six values, the ignore flag and the plane are passed ByRef; each Value property goes
        ' through a temporary that VB writes back once the call returns, which raises the limit
        ' change events, so the guard must already be set.
        writingLimits = True
        CallBackDefinitions.GetCurrentWindowLimitsSettings _
            (_MaxX.Value, _
            _MaxY.Value, _
            _MaxZ.Value, _
            _MinX.Value, _
            _MinY.Value, _
            _MinZ.Value, _
            _IgnoreLimitSettings, _
            _Plane)
        ' Cleared only after the call has returned and every value has been written back.
        writingLimits = False

        ' _IgnoreLimitSettings and _Plane were filled as fields, so the view learns of them only
        ' through this notification.
        DoOnPropertyChangedForFormUpdate()

        'redraw background
        DrawBackgroundNow()
    End Sub
#End Region

#Region "Do OnPropertyChanged"
    ''' <summary>
    ''' Do OnPropertyChanged For Form Update (does not call any depency functions)
    ''' </summary>
    Private Sub DoOnPropertyChangedForFormUpdate()
        ' Raises notifications only and calls no setter, so it never starts a redraw or any other
        ' dependent work.
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, cValueDouble)(Function(obj As SetLimitsViewModel) obj.MinX))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, cValueDouble)(Function(obj As SetLimitsViewModel) obj.MaxX))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, cValueDouble)(Function(obj As SetLimitsViewModel) obj.MinY))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, cValueDouble)(Function(obj As SetLimitsViewModel) obj.MaxY))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, cValueDouble)(Function(obj As SetLimitsViewModel) obj.MinZ))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, cValueDouble)(Function(obj As SetLimitsViewModel) obj.MaxZ))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, Boolean)(Function(obj As SetLimitsViewModel) obj.IgnoreLimitSettings))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, ePlane)(Function(obj As SetLimitsViewModel) obj.Plane))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, Boolean)(Function(obj As SetLimitsViewModel) obj.ApplyToAllWindows))
    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' If any of the Limit values was changed, redraw background
    ''' </summary>
    Private Sub LimitValueChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        ' Not while the view model itself writes the limits: a half-set box can have its minimum
        ' above its maximum, and each writer redraws once all its values are set.
        If Not writingLimits Then DrawBackgroundNow()
    End Sub
#End Region

#Region "Draw Background"
    ''' <summary>
    ''' Draw (or Redraw) the Background
    ''' </summary>
    Private Sub DrawBackgroundNow()
        ' Without the canvas there is nothing to draw on; this also covers a view that failed to
        ' build.
        If myBackgroundCanvas Is Nothing Then Exit Sub

        'get points coordinates
        Dim pointDraw1() As Double = Nothing, pointDraw2() As Double = Nothing
        ' Index 1 in these names is the plane's horizontal axis and index 2 its vertical axis, for
        ' example X and Z on the XZ plane.
        Dim maxDraw1 As Double, maxDraw2 As Double, minDraw1 As Double, minDraw2 As Double
        Dim drawLimitsMax1 As Double, drawLimitsMax2 As Double, drawLimitsMin1 As Double, drawLimitsMin2 As Double
        ' Pixel margin kept free on each side when the scale is chosen, so the outermost points do
        ' not touch the canvas edge.
        Dim borderSpace As Integer = 10

        'points and Limits
        Select Case _Plane
            ' The point arrays are cloned, and for each plane the matching point extents and form
            ' limits are chosen.
            Case SetLimitsViewModel.ePlane.XY
                pointDraw1 = pointX.Clone
                pointDraw2 = pointY.Clone
                maxDraw1 = xMax
                maxDraw2 = yMax
                minDraw1 = xMin
                minDraw2 = yMin
                drawLimitsMax1 = _MaxX.Value
                drawLimitsMax2 = _MaxY.Value
                drawLimitsMin1 = _MinX.Value
                drawLimitsMin2 = _MinY.Value
            Case SetLimitsViewModel.ePlane.XZ
                pointDraw1 = pointX.Clone
                pointDraw2 = pointZ.Clone
                maxDraw1 = xMax
                maxDraw2 = zMax
                minDraw1 = xMin
                minDraw2 = zMin
                drawLimitsMax1 = _MaxX.Value
                drawLimitsMax2 = _MaxZ.Value
                drawLimitsMin1 = _MinX.Value
                drawLimitsMin2 = _MinZ.Value
            Case SetLimitsViewModel.ePlane.YZ
                pointDraw1 = pointY.Clone
                pointDraw2 = pointZ.Clone
                maxDraw1 = yMax
                maxDraw2 = zMax
                minDraw1 = yMin
                minDraw2 = zMin
                drawLimitsMax1 = _MaxY.Value
                drawLimitsMax2 = _MaxZ.Value
                drawLimitsMin1 = _MinY.Value
                drawLimitsMin2 = _MinZ.Value
        End Select

        'if ignore set to true, then limits will be signed to the max of all objects
        If _IgnoreLimitSettings Then
            ' When limits are ignored, the preview shows the structure limits instead of the form
            ' values, each ordered so the smaller one is the minimum.
            Dim MaxXStructureLimit As Double, MaxYStructureLimit As Double, MaxZStructureLimit As Double, MinXStructureLimit As Double, MinYStructureLimit As Double, MinZStructureLimit As Double
            CallBackDefinitions.GetStructureLimits(MaxXStructureLimit, _
                                                       MaxYStructureLimit, _
                                                       MaxZStructureLimit, _
                                                       MinXStructureLimit, _
                                                       MinYStructureLimit, _
                                                       MinZStructureLimit)
            Select Case _Plane
                Case SetLimitsViewModel.ePlane.XY
                    drawLimitsMax1 = Math.Max(MaxXStructureLimit, MinXStructureLimit)
                    drawLimitsMax2 = Math.Max(MaxYStructureLimit, MinYStructureLimit)
                    drawLimitsMin1 = Math.Min(MaxXStructureLimit, MinXStructureLimit)
                    drawLimitsMin2 = Math.Min(MaxYStructureLimit, MinYStructureLimit)
                Case SetLimitsViewModel.ePlane.XZ
                    drawLimitsMax1 = Math.Max(MaxXStructureLimit, MinXStructureLimit)
                    drawLimitsMax2 = Math.Max(MaxZStructureLimit, MinZStructureLimit)
                    drawLimitsMin1 = Math.Min(MaxXStructureLimit, MinXStructureLimit)
                    drawLimitsMin2 = Math.Min(MaxZStructureLimit, MinZStructureLimit)
                Case SetLimitsViewModel.ePlane.YZ
                    drawLimitsMax1 = Math.Max(MaxYStructureLimit, MinYStructureLimit)
                    drawLimitsMax2 = Math.Max(MaxZStructureLimit, MinZStructureLimit)
                    drawLimitsMin1 = Math.Min(MaxYStructureLimit, MinYStructureLimit)
                    drawLimitsMin2 = Math.Min(MaxZStructureLimit, MinZStructureLimit)
            End Select
        End If

        ' A minimum typed above its maximum: the box is drawn between the two values.
        Dim orderedMin1 As Double = Math.Min(drawLimitsMin1, drawLimitsMax1), orderedMin2 As Double = Math.Min(drawLimitsMin2, drawLimitsMax2)
        ' A box typed backwards still draws: minimum 8 and maximum 2 become a box from 2 to 8.
        drawLimitsMax1 = Math.Max(drawLimitsMin1, drawLimitsMax1)
        drawLimitsMax2 = Math.Max(drawLimitsMin2, drawLimitsMax2)
        drawLimitsMin1 = orderedMin1
        drawLimitsMin2 = orderedMin2

        'resizeable and with a border
        If drawLimitsMax1 > maxDraw1 Then maxDraw1 = drawLimitsMax1
        ' The drawn extent covers both the points and the limit box, so a box reaching past the
        ' model is still fully on screen.
        If drawLimitsMax2 > maxDraw2 Then maxDraw2 = drawLimitsMax2
        If drawLimitsMin1 < minDraw1 Then minDraw1 = drawLimitsMin1
        If drawLimitsMin2 < minDraw2 Then minDraw2 = drawLimitsMin2

        'get scale factor between the drawing and the actual measurements
        Dim scaleFactor1 As Double = (maxDraw1 - minDraw1) / (myBackgroundCanvas.ActualWidth - 2 * borderSpace)
        ' One model-units-per-pixel factor for each direction, over the canvas size less both
        ' margins.
        Dim scaleFactor2 As Double = (maxDraw2 - minDraw2) / (myBackgroundCanvas.ActualHeight - 2 * borderSpace)
        ' The larger of the two factors is used for both directions, so the drawing keeps its
        ' aspect ratio and fits both ways; with zero extent, such as a single point, it falls back
        ' to 1 to avoid dividing by zero.
        drawScalefactor = scaleFactor1
        If scaleFactor2 > drawScalefactor Then drawScalefactor = scaleFactor2
        If drawScalefactor = 0 Then drawScalefactor = 1

        'from the scale factor, get left, top, width and height
        Dim centerPoint1 As Double = 0.5 * (maxDraw1 + minDraw1)
        ' Worked example: points with X from 0 to 10 and Y from 0 to 5 on a 220 by 120 canvas give
        ' a scale of 0.05, so drawLeft is 5 minus 5.5, or -0.5, and drawTop is 2.5 plus 3, or 5.5.
        drawLeft = centerPoint1 - 0.5 * myBackgroundCanvas.ActualWidth * drawScalefactor
        Dim centerPoint2 As Double = 0.5 * (maxDraw2 + minDraw2)
        drawTop = centerPoint2 + 0.5 * myBackgroundCanvas.ActualHeight * drawScalefactor
        ' With the same numbers the visible window is 11 model units wide and 6 high; these stored
        ' values are reused by the mouse code to map pixels back to coordinates.
        drawWidth = myBackgroundCanvas.ActualWidth * drawScalefactor
        drawHeight = myBackgroundCanvas.ActualHeight * drawScalefactor

        ' Both shapes are rebuilt from scratch on every redraw, since the children are cleared
        ' just below.
        Dim thisEllipse As Ellipse
        Dim thisRectangle As Rectangle
        Dim width1 As Double, left1 As Double, top1 As Double
        Dim ellipseRadius As Integer = 3

        'clear the canvas
        myBackgroundCanvas.Children.Clear()
        ' Clearing first keeps repeated redraws from stacking shapes on top of each other.
        myBackgroundCanvas.Background = Brushes.White

        ' The point arrays are 1-based with index 0 unused, and numberPoints counts the live
        ' points stored by GetPointCoordinatesInCurrentCsys.
        For i As Integer = 1 To numberPoints
            thisEllipse = New Ellipse
            thisEllipse.Stroke = Brushes.Black
            thisEllipse.Fill = Brushes.Black
            thisEllipse.Width = 2 * ellipseRadius
            thisEllipse.Height = 2 * ellipseRadius
            ' Fraction across the visible window: in the example, point (10, 5) gives (10 + 0.5) /
            ' 11 across and (5.5 - 5) / 6 down, which is pixel (210, 10), just inside the 10 pixel
            ' margin.
            width1 = (pointDraw1(i) - drawLeft) / drawWidth
            Dim height2 As Double = (drawTop - pointDraw2(i)) / drawHeight
            left1 = width1 * myBackgroundCanvas.ActualWidth
            top1 = height2 * myBackgroundCanvas.ActualHeight
            ' The dot's position is shifted by its radius, so the 6 pixel dot is centred on the
            ' point.
            Canvas.SetLeft(thisEllipse, left1 - ellipseRadius)
            Canvas.SetTop(thisEllipse, top1 - ellipseRadius)
            myBackgroundCanvas.Children.Add(thisEllipse)
        Next

        'draw limits
        thisRectangle = New Rectangle
        ' The limit box is added after the points, so it is drawn on top of them.
        thisRectangle.Stroke = Brushes.Red
        thisRectangle.StrokeThickness = 1
        ' Size in pixels is the limit span divided by the scale, plus one dot width so the box
        ' encloses the dots on its edges: limits X 2 to 8 and Y 1 to 4 give 126 by 66 pixels.
        thisRectangle.Width = (drawLimitsMax1 - drawLimitsMin1) / drawScalefactor + 2 * ellipseRadius
        thisRectangle.Height = (drawLimitsMax2 - drawLimitsMin2) / drawScalefactor + 2 * ellipseRadius
        width1 = (drawLimitsMin1 - drawLeft) / drawWidth
        ' The box's top edge comes from the maximum of the vertical axis, because larger model
        ' values sit higher on the canvas.
        Dim boxHeight2 As Double = (drawTop - drawLimitsMax2) / drawHeight
        left1 = width1 * myBackgroundCanvas.ActualWidth
        top1 = boxHeight2 * myBackgroundCanvas.ActualHeight
        ' With the example numbers the box's top-left corner lands at pixel (47, 27) after the
        ' radius shift.
        Canvas.SetLeft(thisRectangle, left1 - ellipseRadius)
        Canvas.SetTop(thisRectangle, top1 - ellipseRadius)
        myBackgroundCanvas.Children.Add(thisRectangle)

    End Sub
#End Region

#Region "Get Point Coordinates in Current CSys"
    ''' <summary>
    ''' Get point coordinates in the current coordinate system
    ''' </summary>
    Private Sub GetPointCoordinatesInCurrentCsys()

        ' Fills the shared point list and count that are then read below.
        CallBackDefinitions.GetPointObjects(SAPData.NumberPointObjects, SAPData.PointObjects)

        'initialize values
        xMax = -1.0E+30
        ' Extreme starting values make the first live point replace both the maximum and the
        ' minimum on each axis.
        yMax = -1.0E+30
        zMax = -1.0E+30
        xMin = 1.0E+30
        yMin = 1.0E+30
        zMin = 1.0E+30
        numberPoints = 0
        ' ReDim gives upper bound NumberPointObjects, so slots 1 to that count exist while slot 0
        ' stays unused, matching the 1-based loops.
        ReDim pointX(SAPData.NumberPointObjects)
        ReDim pointY(SAPData.NumberPointObjects)
        ReDim pointZ(SAPData.NumberPointObjects)

        'Loop for each point object
        For i As Integer = 1 To SAPData.NumberPointObjects
            ' Only points flagged alive are copied, so the stored arrays and numberPoints skip
            ' dead entries.
            If SAPData.PointObjects(i).alive Then
                numberPoints += 1
                pointX(numberPoints) = SAPData.PointObjects(i).x
                pointY(numberPoints) = SAPData.PointObjects(i).y
                pointZ(numberPoints) = SAPData.PointObjects(i).z

                'get max values
                If pointX(numberPoints) > xMax Then xMax = pointX(numberPoints)
                If pointY(numberPoints) > yMax Then yMax = pointY(numberPoints)
                If pointZ(numberPoints) > zMax Then zMax = pointZ(numberPoints)
                If pointX(numberPoints) < xMin Then xMin = pointX(numberPoints)
                If pointY(numberPoints) < yMin Then yMin = pointY(numberPoints)
                If pointZ(numberPoints) < zMin Then zMin = pointZ(numberPoints)
            End If
        Next

        'dimension the arrays correctly
        If numberPoints <> SAPData.NumberPointObjects Then
            ' Trims each array to the live count, keeping the values already copied.
            ReDim Preserve pointX(numberPoints)
            ReDim Preserve pointY(numberPoints)
            ReDim Preserve pointZ(numberPoints)
        End If

        'if no objects, set the max to 1 and the min to 0
        If numberPoints = 0 Then
            ' With no live points the extent becomes 0 to 1 on every axis, which gives the drawing
            ' a non-zero span to scale.
            xMax = 1
            yMax = 1
            zMax = 1
            xMin = 0
            yMin = 0
            zMin = 0
        End If

    End Sub
#End Region

#Region "Foreground Mouse Handlers"
    ''' <summary>
    ''' Mouse button down - set property to draw the selection
    ''' </summary>
    Private Sub ForegroundMouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' Only a left press starts a selection; other buttons are ignored.
        If e.LeftButton = MouseButtonState.Pressed Then
            ' Start and current corners are set to the same pixel, so a click with no drag begins
            ' as an empty rectangle.
            GetMouseCoordinates(e, selectionStartHoriz, selectionStartVert)
            selectionCurrentHoriz = selectionStartHoriz
            selectionCurrentVert = selectionStartVert
            ' Tells ForegroundMouseMove to draw the rubber band and ForegroundMouseUp to turn it
            ' into limits.
            drawSelection = True
        End If
    End Sub

    ''' <summary>
    ''' Mouse button released - set min max values of X, Y and Z
    ''' </summary>
    Private Sub ForegroundMouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' A release without a matching left press does nothing.
        If drawSelection Then
            drawSelection = False
            ' The release position becomes the final corner, since the last move event may not be
            ' exactly where the button came up.
            GetMouseCoordinates(e, selectionCurrentHoriz, selectionCurrentVert)

            'clear the foreground.
            myForegroundCanvas.Children.Clear()

            'set the values
            SetSelectionFromDrawing()
        End If
    End Sub

    ''' <summary>
    ''' Mouse move event - set label text; draw the selection if that has been set
    ''' </summary>
    Private Sub ForegroundMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' The label is updated on every move, whether or not a selection is being dragged.
        Dim mouseHoriz As Double = Nothing, mouseVert As Double = Nothing
        GetMouseCoordinates(e, mouseHoriz, mouseVert)
        SetCoordinatesLabelText(mouseHoriz, mouseVert)
        ' While dragging, the rectangle is rebuilt each move from the start corner and the newest
        ' position.
        If drawSelection Then
            selectionCurrentHoriz = mouseHoriz
            selectionCurrentVert = mouseVert
            'draw the selection
            Dim left As Double = Math.Min(selectionStartHoriz, selectionCurrentHoriz)
            ' The smaller pixel values give the top-left corner, so dragging in any direction
            ' draws the same rectangle.
            Dim top As Double = Math.Min(selectionStartVert, selectionCurrentVert)
            'draw a new rectangle based on the new coordinates
            myForegroundCanvas.Children.Clear()
            Dim thisRectangle As New Rectangle()
            thisRectangle.Stroke = Brushes.Black
            thisRectangle.StrokeThickness = 1
            ' A dash pattern of 2 on and 4 off, in units of the stroke thickness of 1, sets the
            ' rubber band apart from the solid red limit box.
            Dim thisDoubleCollection As New DoubleCollection
            thisDoubleCollection.Add(2)
            thisDoubleCollection.Add(4)
            thisRectangle.StrokeDashArray = thisDoubleCollection
            ' Absolute differences keep the width and height positive when the drag runs left or
            ' up.
            thisRectangle.Width = Math.Abs(selectionCurrentHoriz - selectionStartHoriz)
            thisRectangle.Height = Math.Abs(selectionCurrentVert - selectionStartVert)
            Canvas.SetLeft(thisRectangle, left)
            Canvas.SetTop(thisRectangle, top)
            myForegroundCanvas.Children.Add(thisRectangle)
        End If
    End Sub

    ''' <summary>
    ''' Mouse enter - set label text
    ''' </summary>
    Private Sub ForegroundMouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Shows the coordinate as soon as the mouse enters, before any move event.
        Dim mouseHoriz As Double = Nothing, mouseVert As Double = Nothing
        GetMouseCoordinates(e, mouseHoriz, mouseVert)
        SetCoordinatesLabelText(mouseHoriz, mouseVert)
    End Sub

    ''' <summary>
    ''' Mouse leave - clear label text
    ''' </summary>
    Private Sub ForegroundMouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' The field is cleared and the change raised by hand, because the property has no setter.
        _CoordinatesLabelText = ""
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, String)(Function(obj As SetLimitsViewModel) obj.CoordinatesLabelText))
    End Sub

    ''' <summary>
    ''' Get the mouse coordinates relative to the foreground canvas
    ''' </summary>
    Private Sub GetMouseCoordinates(ByVal e As MouseEventArgs, ByRef horiz As Double, ByRef vert As Double)
        Dim positionChoice As Point
        ' Positions are in pixels relative to the foreground canvas, with the origin at its
        ' top-left.
        positionChoice = e.GetPosition(myForegroundCanvas)
        horiz = positionChoice.X
        vert = positionChoice.Y
    End Sub
#End Region

#Region "Set Label Text with coordinate"
    ''' <summary>
    ''' Set Label Text with coordinate
    ''' </summary>
    Private Sub SetCoordinatesLabelText(ByVal horiz As Double, ByVal vert As Double)
        ' Turns a pixel on the foreground canvas into model coordinates using the window
        ' DrawBackgroundNow last stored, so the label is only as current as the last redraw.
        Dim plane1Str As String = Nothing
        Dim plane2Str As String = Nothing

        ' Fractions of the canvas size: in the drawing example, pixel (110, 60) gives 0.5 and 0.5.
        Dim width1 As Double = horiz / myForegroundCanvas.ActualWidth
        Dim height2 As Double = vert / myForegroundCanvas.ActualHeight
        ' Horizontal coordinate grows rightward from drawLeft: -0.5 + 0.5 * 11 = 5.
        Dim humanCoord1 As Double = drawLeft + width1 * drawWidth
        ' Vertical coordinate falls from drawTop as the pixel moves down: 5.5 - 0.5 * 6 = 2.5.
        Dim humanCoord2 As Double = drawTop - height2 * drawHeight

        ' Only the axis letters depend on the plane; the numbers come from the same mapping for
        ' every plane.
        Select Case Plane
            Case SetLimitsViewModel.ePlane.XY
                plane1Str = "X"
                plane2Str = "Y"
            Case SetLimitsViewModel.ePlane.XZ
                plane1Str = "X"
                plane2Str = "Z"
            Case SetLimitsViewModel.ePlane.YZ
                plane1Str = "Y"
                plane2Str = "Z"
        End Select

        'set label text
        Dim sb As New StringBuilder
        sb.Append(plane1Str)
        sb.Append("=")
        ' Values are formatted in the current length display unit, the same unit used by the limit
        ' text boxes.
        sb.Append(cDisplayUnit.GetDisplayValue(humanCoord1, cDisplayUnit.eType.LengthUnits))
        ' Three spaces separate the two axis readings.
        sb.Append(Space(3))
        sb.Append(plane2Str)
        sb.Append("=")
        sb.Append(cDisplayUnit.GetDisplayValue(humanCoord2, cDisplayUnit.eType.LengthUnits, True))
        ' Written into the field, with a notification raised by hand, since the property is
        ' read-only.
        _CoordinatesLabelText = sb.ToString
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of SetLimitsViewModel, String)(Function(obj As SetLimitsViewModel) obj.CoordinatesLabelText))

    End Sub
#End Region

#Region "Set Selection From Drawing"
    ''' <summary>
    ''' Set Selection From the Drawing
    ''' </summary>
    Private Sub SetSelectionFromDrawing()

        ' Index 1 is the horizontal axis and index 2 the vertical axis of the current plane, as in
        ' DrawBackgroundNow.
        Dim width1 As Double, width2 As Double, height1 As Double, height2 As Double
        Dim humanCoord1Start As Double, humanCoord2Start As Double, humanCoord1Finish As Double, humanCoord2Finish As Double

        'set the coordinates in the measured units
        width1 = Math.Min(selectionStartHoriz, selectionCurrentHoriz) / myForegroundCanvas.ActualWidth
        ' The same pixel to model mapping as the coordinate label; in the drawing example a drag
        ' from pixel (50, 30) to (176, 96) gives 2 and 8.3 across.
        humanCoord1Start = drawLeft + width1 * drawWidth
        width2 = Math.Max(selectionStartHoriz, selectionCurrentHoriz) / myForegroundCanvas.ActualWidth
        humanCoord1Finish = drawLeft + width2 * drawWidth
        height1 = Math.Min(selectionStartVert, selectionCurrentVert) / myForegroundCanvas.ActualHeight
        ' The top pixel gives the larger model value: 30 gives 5.5 - 1.5 = 4, and 96 gives 5.5 -
        ' 4.8 = 0.7, so Start is the upper bound and Finish the lower.
        humanCoord2Start = drawTop - height1 * drawHeight
        height2 = Math.Max(selectionStartVert, selectionCurrentVert) / myForegroundCanvas.ActualHeight
        humanCoord2Finish = drawTop - height2 * drawHeight

        'make sure coordinate 1 start is less than coordinate 1 finish
        Dim temp1 As Double
        ' The swaps keep horizontal Start at or below Finish and vertical Start at or above Finish
        ' for any sign of drawWidth or drawHeight.
        If humanCoord1Start > humanCoord1Finish Then
            temp1 = humanCoord1Start
            humanCoord1Start = humanCoord1Finish
            humanCoord1Finish = temp1
        End If
        'make sure coordinate 2 finish is less than coordinate 2 start
        If humanCoord2Finish > humanCoord2Start Then
            temp1 = humanCoord2Start
            humanCoord2Start = humanCoord2Finish
            humanCoord2Finish = temp1
        End If

        'assuming global coordinate system, we can update Xmin, Xmax, Ymin, Ymax, Zmin and Zmax
        writingLimits = True
        ' Only the two axes of the current plane change; the third axis keeps its limits, so on
        ' the XY plane the example gives X 2 to 8.3 and Y 0.7 to 4 with Z unchanged.
        Select Case Plane
            Case SetLimitsViewModel.ePlane.XY
                _MinX.Value = humanCoord1Start
                _MaxX.Value = humanCoord1Finish
                ' The vertical bounds are crossed on purpose: Finish, the lower value, becomes the
                ' minimum.
                _MinY.Value = humanCoord2Finish
                _MaxY.Value = humanCoord2Start
            Case SetLimitsViewModel.ePlane.XZ
                _MinX.Value = humanCoord1Start
                _MaxX.Value = humanCoord1Finish
                _MinZ.Value = humanCoord2Finish
                _MaxZ.Value = humanCoord2Start
            Case SetLimitsViewModel.ePlane.YZ
                _MinY.Value = humanCoord1Start
                _MaxY.Value = humanCoord1Finish
                _MinZ.Value = humanCoord2Finish
                _MaxZ.Value = humanCoord2Start
        End Select
        ' Cleared before the notifications and redraw, so the redraw below is the one view refresh
        ' for the whole selection.
        writingLimits = False

        ' The values were written into fields' value objects, so the view is told explicitly
        ' before the background redraws.
        DoOnPropertyChangedForFormUpdate()

        'change the background
        DrawBackgroundNow()
    End Sub
#End Region

#Region "Set TextBoxes with New TextBox and PropertyName"
    ''' <summary>
    ''' Set focus on a new Textbox with a property name and select appropriate TextBox value
    ''' </summary>
    ''' <param name="oneTextBox">TextBox object</param>
    ''' <param name="propertyName">Name of TextBox (according to code)</param>
    ''' <returns>True if setting of new TextBox sucessfull</returns>
    ''' <remarks>only return type of DefaultTextBoxValueToSet set to True needs to be set</remarks>
    Public Overrides Function SetTextBox(ByRef oneTextBox As TextBox, ByVal propertyName As String) As Boolean
        ' Nothing to set for a missing text box; False reports the call as not handled.
        If oneTextBox Is Nothing Then
            Return False
        End If

        'get the type of this object
        Dim objType As Type = GetType(SetLimitsViewModel)

        ' Handles only the six limit names; every other name returns False without touching the
        ' text box.
        Select Case propertyName
            Case "MinX"
                ' Each branch hands the shared saved value and the current field for the matching
                ' limit to the base helper.
                SetTextBoxDouble(oneTextBox, propertyName, objType, cReflectionHelper.GetPropertyName(Function(obj As SetLimitsViewModel) obj.MinX), SavedMinX, _MinX)
                Return True
            Case "MaxX"
                SetTextBoxDouble(oneTextBox, propertyName, objType, cReflectionHelper.GetPropertyName(Function(obj As SetLimitsViewModel) obj.MaxX), SavedMaxX, _MaxX)
                Return True
            Case "MinY"
                SetTextBoxDouble(oneTextBox, propertyName, objType, cReflectionHelper.GetPropertyName(Function(obj As SetLimitsViewModel) obj.MinY), SavedMinY, _MinY)
                Return True
            Case "MaxY"
                SetTextBoxDouble(oneTextBox, propertyName, objType, cReflectionHelper.GetPropertyName(Function(obj As SetLimitsViewModel) obj.MaxY), SavedMaxY, _MaxY)
                Return True
            Case "MinZ"
                SetTextBoxDouble(oneTextBox, propertyName, objType, cReflectionHelper.GetPropertyName(Function(obj As SetLimitsViewModel) obj.MinZ), SavedMinZ, _MinZ)
                Return True
            Case "MaxZ"
                SetTextBoxDouble(oneTextBox, propertyName, objType, cReflectionHelper.GetPropertyName(Function(obj As SetLimitsViewModel) obj.MaxZ), SavedMaxZ, _MaxZ)
                Return True
            Case Else
                Return False
        End Select
    End Function
#End Region

#End Region

#Region "Private Properties Not Bound to View"
    ''' <summary>
    ''' Shared across instances and written only by SaveSharedData, so they hold the limits of the
    ''' last Apply, not the current form.
    ''' </summary>
    Private Shared SavedMinX As Double = 0
    Private Shared SavedMaxX As Double = 0
    Private Shared SavedMinY As Double = 0
    Private Shared SavedMaxY As Double = 0
    Private Shared SavedMinZ As Double = 0
    Private Shared SavedMaxZ As Double = 0
#End Region

#Region "Private Fields"
    ''' <summary>
    ''' Found by name in the view during DoNewActions and left Nothing when absent; drawing and
    ''' mouse code check them before use.
    ''' </summary>
    Private myBackgroundCanvas As Canvas = Nothing
    Private myForegroundCanvas As Canvas = Nothing

    'point coordinates used to draw in the background
    Private pointX() As Double
    ''' <summary>
    ''' Point coordinates of live objects, filled by GetPointCoordinatesInCurrentCsys from index 1;
    ''' numberPoints gives the last used index.
    ''' </summary>
    Private pointY() As Double
    Private pointZ() As Double
    Private numberPoints As Integer
    ''' <summary>
    ''' Extent of the live points on each axis, or 0 to 1 when there are none; DrawBackgroundNow
    ''' widens it to fit the limit box.
    ''' </summary>
    Private xMax As Double, yMax As Double, zMax As Double
    Private xMin As Double, yMin As Double, zMin As Double
    'used to draw in the background
    Private drawScalefactor As Double, drawLeft As Double, drawTop As Double, drawWidth As Double, drawHeight As Double
    ''' <summary>
    ''' True while the view model itself writes the limits one by one, so LimitValueChanged does
    ''' not redraw a half-set box. Each writer redraws at its end.
    ''' </summary>
    Private writingLimits As Boolean
    'used to draw a selection on the ForegroundCanvas
    Private drawSelection As Boolean
    Private selectionStartHoriz As Double
    Private selectionStartVert As Double
    Private selectionCurrentHoriz As Double
    Private selectionCurrentVert As Double

    ''' <summary>
    ''' Picks which axis or axes SetToStructureLimits resets; All serves ResetFormToDefaultValues.
    ''' </summary>
    Private Enum eSetToStructureLimits
        X = 1
        Y = 2
        Z = 3
        All = 4
    End Enum

#End Region

End Class
