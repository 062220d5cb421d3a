' Backs a dialog that picks a 2D view plane, the slice coordinate on that plane and a viewing
' face, then sends them to the host through CallBackDefinitions.Set2DView. The dialog also
' previews the model's live points on a canvas, together with a blue cut marker and cyan axis
' arrows. The last applied values sit in Shared fields, so each new instance starts from them.
' Construction finds the canvas and subscribes to value, activation and coordinate-system events,
' each of which redraws the preview through DrawNow. Activation and coordinate-system changes also
' re-read the points and the Cartesian or cylindrical flags that the labels and drawing depend on.
Option Strict On
Option Explicit On
Option Infer Off
Imports ZENLELIX.ZENLELIXCommon
Imports System.ComponentModel

Public Class Set2DViewViewModel
    Inherits ViewModelBaseDisplay

#Region "Constructors"

    ''' <summary>
    ''' Constructor for designer
    ''' </summary>
    Public Sub New()
        ' The designer path passes btnNone as the view action and then runs the same setup as the
        ' other constructor.
        MyBase.New(ZENLELIX.Core.UI.eViewAction.btnNone)
        DoNewActions()
    End Sub

    Public Sub New(ByVal viewAction As ZENLELIX.Core.UI.eViewAction)
        ' The base constructor must run before DoNewActions, because CreateView and the View
        ' property used there belong to the base class.
        MyBase.New(viewAction)   ' call the base class constructor
        DoNewActions()
    End Sub

    ''' <summary>
    ''' Shared setup for both constructors: it seeds the plane and face from the Shared saved
    ''' values, builds the view, wires the events, reads the coordinate system and points, and
    ''' draws. The handlers on X, Y, Z, R and Theta need those value objects to exist by the time
    ''' they are added, and nothing in this method assigns them.
    ''' </summary>
    Private Sub DoNewActions()

        'Must do in this order as CreateView checks on variables
        _Plane = SavedPlane
        _ViewDirection = SavedViewDirection
        CreateView(ViewEnum.Set2DView, Nothing)
        ' Looks up the canvas named my2DViewCanvas in the view and hands over the field for it.
        ' DrawNow does nothing while that field is still Nothing.
        Me.EnumVisualForCanvas(Me.View, "my2DViewCanvas", my2DViewCanvas)
        ' The points are re-read and the preview redrawn on every activation.
        If Not (View Is Nothing) Then
            ' The activation and close handlers are attached only when a view was actually
            ' created. The designer or a failed CreateView leaves View as Nothing.
            AddHandler View.Activated, AddressOf FormActivated
            ' A closed dialog no longer follows the present coordinate system.
            AddHandler View.Closed, Sub() RemoveHandler PresentCoordSystemChanged, AddressOf PresentCoordSystemWasChanged
        End If

        ' Any property change on one of the five coordinate value objects redraws the preview, so
        ' the cut line follows typing without waiting for Apply.
        AddHandler X.PropertyChanged, AddressOf ItemChanged
        AddHandler Y.PropertyChanged, AddressOf ItemChanged
        AddHandler Z.PropertyChanged, AddressOf ItemChanged
        AddHandler R.PropertyChanged, AddressOf ItemChanged
        AddHandler Theta.PropertyChanged, AddressOf ItemChanged
        ' This subscription is removed again by the View.Closed handler above. A dialog built
        ' without a view keeps it.
        AddHandler PresentCoordSystemChanged, AddressOf PresentCoordSystemWasChanged

        ' Sets the Cartesian and cylindrical flags before anything reads them. Without this call
        ' both flags stay False, so the YZ and XZ choices would match none of the Is*Coord
        ' properties.
        PresentCoordSystemWasChanged()  'draw now
        DrawNow()
    End Sub

#End Region 'Constructors

#Region "Properties"
    ''' <summary>
    ''' VB lets the enum members below write cDescription for this class. MyType ties those
    ''' description strings to Set2DViewViewModel, which is the type the base attribute is given.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits ZENLELIX.ZENLELIXCommon.cDescriptionAttributeBase
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType As System.Type
            Get
                Return GetType(Set2DViewViewModel)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The numbers 1 to 3 are the values passed to Set2DView and received from
    ''' GetCurrentWindow2DViewSettings. The cylindrical labels reuse the same three values.
    ''' </summary>
    Public Enum ePlane
        <cDescription("Y-Z")> YZ = 1
        <cDescription("X-Z")> XZ = 2
        <cDescription("X-Y")> XY = 3
    End Enum
    ''' <summary>
    ''' The setter re-announces every coordinate-visibility flag, because each one depends on the
    ''' plane, and then redraws. The label texts are not raised here because they depend only on the
    ''' coordinate system.
    ''' </summary>
    Public Property Plane As ePlane
        Get
            Return _Plane
        End Get
        Set(value As ePlane)
            _Plane = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ePlane)(Function(obj) obj.Plane))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsXCoord))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsYCoord))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsZCoord))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsRCoord))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsThetaCoord))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotXCoord))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotYCoord))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotZCoord))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotRCoord))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotThetaCoord))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotXCoordAndIsNotRCoord))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotYCoordAndIsNotThetaCoord))

            DrawNow()
        End Set
    End Property

    ''' <summary>
    ''' Length unit, text-box unit converter, and rules that the value must be entered and must pass
    ''' a number check. The same pattern is used for Y, Z and R. Handlers from DoNewActions stay on
    ''' the object held at that time; a new object assigned through this setter does not get them.
    ''' </summary>
    <ZENLELIX.Core.UI.UnitType(ZENLELIXCommon.cDisplayUnit.eType.Length)> _
    <ZENLELIX.Core.UI.MultiValueConverter(GetType(ZENLELIX.Core.UI.TextBoxUnitConverter))> _
    <ZENLELIX.Core.UI.Validation(GetType(ZENLELIX.Core.UI.ValueMustBeInput_ValidationRule), GetType(ZENLELIX.Core.UI.ValueMustPassCheckNum_ValidationRule))> _
                Public Property X As ZENLELIX.Core.UI.ViewModelBase.cValueDouble
        Get
            Return _X
        End Get
        Set(value As ZENLELIX.Core.UI.ViewModelBase.cValueDouble)
            _X = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.X))
        End Set
    End Property
    <ZENLELIX.Core.UI.UnitType(ZENLELIXCommon.cDisplayUnit.eType.Length)> _
    <ZENLELIX.Core.UI.MultiValueConverter(GetType(ZENLELIX.Core.UI.TextBoxUnitConverter))> _
    <ZENLELIX.Core.UI.Validation(GetType(ZENLELIX.Core.UI.ValueMustBeInput_ValidationRule), GetType(ZENLELIX.Core.UI.ValueMustPassCheckNum_ValidationRule))> _
                Public Property Y As ZENLELIX.Core.UI.ViewModelBase.cValueDouble
        Get
            Return _Y
        End Get
        Set(value As ZENLELIX.Core.UI.ViewModelBase.cValueDouble)
            _Y = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.Y))
        End Set
    End Property
    <ZENLELIX.Core.UI.UnitType(ZENLELIXCommon.cDisplayUnit.eType.Length)> _
    <ZENLELIX.Core.UI.MultiValueConverter(GetType(ZENLELIX.Core.UI.TextBoxUnitConverter))> _
    <ZENLELIX.Core.UI.Validation(GetType(ZENLELIX.Core.UI.ValueMustBeInput_ValidationRule), GetType(ZENLELIX.Core.UI.ValueMustPassCheckNum_ValidationRule))> _
                Public Property Z As ZENLELIX.Core.UI.ViewModelBase.cValueDouble
        Get
            Return _Z
        End Get
        Set(value As ZENLELIX.Core.UI.ViewModelBase.cValueDouble)
            _Z = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.Z))
        End Set
    End Property
    <ZENLELIX.Core.UI.UnitType(ZENLELIXCommon.cDisplayUnit.eType.Length)> _
    <ZENLELIX.Core.UI.MultiValueConverter(GetType(ZENLELIX.Core.UI.TextBoxUnitConverter))> _
    <ZENLELIX.Core.UI.Validation(GetType(ZENLELIX.Core.UI.ValueMustBeInput_ValidationRule), GetType(ZENLELIX.Core.UI.ValueMustPassCheckNum_ValidationRule))> _
                Public Property R As ZENLELIX.Core.UI.ViewModelBase.cValueDouble
        Get
            Return _R
        End Get
        Set(value As ZENLELIX.Core.UI.ViewModelBase.cValueDouble)
            _R = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.R))
        End Set
    End Property
    ''' <summary>
    ''' Theta is an angle in display units and must also lie between zero and 360 under its third
    ''' validation rule. DrawNow converts it to radians by multiplying by pi and dividing by 180.
    ''' </summary>
    <ZENLELIX.Core.UI.UnitType(ZENLELIXCommon.cDisplayUnit.eType.Angle)> _
    <ZENLELIX.Core.UI.MultiValueConverter(GetType(ZENLELIX.Core.UI.TextBoxUnitConverter))> _
    <ZENLELIX.Core.UI.Validation(GetType(ZENLELIX.Core.UI.ValueMustBeInput_ValidationRule), GetType(ZENLELIX.Core.UI.ValueMustPassCheckNum_ValidationRule), _
                            GetType(ZENLELIX.Core.UI.BetweenZeroAndThreeSixty_ValidationRule))> _
                Public Property Theta As ZENLELIX.Core.UI.ViewModelBase.cValueDouble
        Get
            Return _Theta
        End Get
        Set(value As ZENLELIX.Core.UI.ViewModelBase.cValueDouble)
            _Theta = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.Theta))
        End Set
    End Property
    ''' <summary>
    ''' Apply turns FrontFace into True and BackFace into False for the host callback, and
    ''' ResetFormToCurrentWindowSettings maps the flag back the same way.
    ''' </summary>
    Public Enum eViewDirection
        <cDescription("Front Face")> FrontFace = 1
        <cDescription("Back Face")> BackFace = 2
    End Enum
    ''' <summary>
    ''' Unlike Plane, changing the face does not redraw, because the preview does not depend on it.
    ''' </summary>
    Public Property ViewDirection As eViewDirection
        Get
            Return _ViewDirection
        End Get
        Set(value As eViewDirection)
            _ViewDirection = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, eViewDirection)(Function(obj) obj.ViewDirection))
        End Set
    End Property

    ''' <summary>
    ''' Both flags are written only in PresentCoordSystemWasChanged. Before that first call, or
    ''' after a type code other than 1, 2 or 3, they keep their earlier values, starting at False.
    ''' </summary>
    Public ReadOnly Property IsCartesianCoordSystem As Boolean
        Get
            Return _IsCartesianCoordSystem
        End Get
    End Property
    Public ReadOnly Property IsCylindricalCoordSystem As Boolean
        Get
            Return _IsCylindricalCoordSystem
        End Get
    End Property

    ''' <summary>
    ''' The three plane labels switch to cylindrical wording when the present system is cylindrical.
    ''' For example, YZ reads theta-z developed elevation and XY reads r-theta plane, while the enum
    ''' value stays the same.
    ''' </summary>
    Public ReadOnly Property YZPlaneText As String
        Get
            If _IsCylindricalCoordSystem Then
                Return txtthetaZdevelopedelevation
            Else
                Return txtYZplane
            End If
        End Get
    End Property
    Public ReadOnly Property XZPlaneText As String
        Get
            If _IsCylindricalCoordSystem Then
                Return txtrZplane
            Else
                Return txtXZplane
            End If
        End Get
    End Property
    Public ReadOnly Property XYPlaneText As String
        Get
            If _IsCylindricalCoordSystem Then
                Return txtrthetaplane
            Else
                Return txtXYplane
            End If
        End Get
    End Property
    ''' <summary>
    ''' The X and Y input labels become r and theta in a cylindrical system. Z has no switching
    ''' text, and txtZ is used for it as it is.
    ''' </summary>
    Public ReadOnly Property XCoordText As String
        Get
            If _IsCylindricalCoordSystem Then
                Return txtr
            Else
                Return txtX
            End If
        End Get
    End Property
    Public ReadOnly Property YCoordText As String
        Get
            If _IsCylindricalCoordSystem Then
                Return txttheta
            Else
                Return txtY
            End If
        End Get
    End Property
    ''' <summary>
    ''' For a set coordinate flag, exactly one of the five Is*Coord properties is True. YZ gives X
    ''' when Cartesian and R when cylindrical, XZ gives Y or Theta, and XY gives Z in both. If
    ''' neither flag is set, YZ and XZ make all five False.
    ''' </summary>
    Public ReadOnly Property IsXCoord As Boolean
        Get
            Return _Plane = ePlane.YZ AndAlso _IsCartesianCoordSystem
        End Get
    End Property
    Public ReadOnly Property IsYCoord As Boolean
        Get
            Return _Plane = ePlane.XZ AndAlso _IsCartesianCoordSystem
        End Get
    End Property
    Public ReadOnly Property IsZCoord As Boolean
        Get
            Return _Plane = ePlane.XY
        End Get
    End Property
    Public ReadOnly Property IsRCoord As Boolean
        Get
            Return _Plane = ePlane.YZ AndAlso _IsCylindricalCoordSystem
        End Get
    End Property
    Public ReadOnly Property IsThetaCoord As Boolean
        Get
            Return _Plane = ePlane.XZ AndAlso _IsCylindricalCoordSystem
        End Get
    End Property
    ''' <summary>
    ''' The negated forms exist so bindings can hide or disable the inputs that do not belong to the
    ''' chosen plane without a converter.
    ''' </summary>
    Public ReadOnly Property IsNotXCoord As Boolean
        Get
            Return Not IsXCoord
        End Get
    End Property
    Public ReadOnly Property IsNotYCoord As Boolean
        Get
            Return Not IsYCoord
        End Get
    End Property
    Public ReadOnly Property IsNotZCoord As Boolean
        Get
            Return Not IsZCoord
        End Get
    End Property
    Public ReadOnly Property IsNotRCoord As Boolean
        Get
            Return Not IsRCoord
        End Get
    End Property
    Public ReadOnly Property IsNotThetaCoord As Boolean
        Get
            Return Not IsThetaCoord
        End Get
    End Property
    ''' <summary>
    ''' False only for the YZ plane with a coordinate flag set. In that case the single input shown
    ''' is X or R, so the inputs tied to the other choices are switched off.
    ''' </summary>
    Public ReadOnly Property IsNotXCoordAndIsNotRCoord As Boolean
        Get
            Return Not IsXCoord AndAlso Not IsRCoord
        End Get
    End Property
    ''' <summary>
    ''' False only for the XZ plane with a coordinate flag set, when the single input shown is Y or
    ''' Theta.
    ''' </summary>
    Public ReadOnly Property IsNotYCoordAndIsNotThetaCoord As Boolean
        Get
            Return Not IsYCoord AndAlso Not IsThetaCoord
        End Get
    End Property
    Public ReadOnly Property ResetFormToDefaultValuesCommand() As ZENLELIX.Core.UI.ViewModelBase.DelegateCommand
        Get
            ' A new command object is built on every read, so a binding that reads this property
            ' again gets a new instance.
            Return New ZENLELIX.Core.UI.ViewModelBase.DelegateCommand(AddressOf ResetFormToDefaultValues)
        End Get
    End Property
    ''' <summary>
    ''' Overrides CanExecute to return True unconditionally, so whatever the base command decides is
    ''' ignored and the reset button is always enabled.
    ''' </summary>
    Public Class ResetFormToCurrentWindowSettingsCommandDelegate
        Inherits ZENLELIX.Core.UI.ViewModelBase.DelegateCommand
        Public Sub New(ByVal action As System.Action)
            MyBase.New(action)
        End Sub
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            'This button should always be enabled by definition of it's function
            Return True
        End Function
    End Class
    Public ReadOnly Property ResetFormToCurrentWindowSettingsCommand() As ResetFormToCurrentWindowSettingsCommandDelegate
        Get
            ' Built fresh on each read, like the other command properties. Reading the current
            ' window needs no valid form values.
            Return New ResetFormToCurrentWindowSettingsCommandDelegate(AddressOf ResetFormToCurrentWindowSettings)
        End Get
    End Property
    ''' <summary>
    ''' Apply is always enabled from the command's side. Bad input is caught inside Apply by
    ''' ValidateView instead.
    ''' </summary>
    Public Class ApplyCommandDelegate
        Inherits ZENLELIX.Core.UI.ViewModelBase.DelegateCommand
        Public Sub New(ByVal action As System.Action)
            MyBase.New(action)
        End Sub
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function
    End Class

    Public ReadOnly Property ApplyCommand() As ApplyCommandDelegate
        Get
            ' The lambda calls Apply with fromOK left at its default of False, which separates
            ' this path from OK.
            Return New ApplyCommandDelegate(Sub() Apply())
        End Get
    End Property
    Public ReadOnly Property OKCommand() As ZENLELIX.Core.UI.ViewModelBase.DelegateCommand
        Get
            ' OK is a base-class method, so whatever it does with Apply and closing the dialog
            ' happens outside this file.
            Return New ZENLELIX.Core.UI.ViewModelBase.DelegateCommand(AddressOf OK)
        End Get
    End Property
#End Region 'Properties

#Region "Uses Translation"
    ''' <summary>
    ''' Returned to the base class as this view's translation key. Every txt property below passes
    ''' its English text to GetTranslation, so each read gives the translated string.
    ''' </summary>
    Public Overrides ReadOnly Property TranslationKey As String
        Get
            Return "Set2DView"
        End Get
    End Property

    Public ReadOnly Property txtSet2DView As String
        Get
            Return GetTranslation("Set 2D View")
        End Get
    End Property
    Public ReadOnly Property txtPlane As String
        Get
            Return GetTranslation("Plane")
        End Get
    End Property
    Public ReadOnly Property txtYZplane As String
        Get
            Return GetTranslation("Y-Z plane")
        End Get
    End Property
    Public ReadOnly Property txtXZplane As String
        Get
            Return GetTranslation("X-Z plane")
        End Get
    End Property
    Public ReadOnly Property txtXYplane As String
        Get
            Return GetTranslation("X-Y plane")
        End Get
    End Property
    Public ReadOnly Property txtthetaZdevelopedelevation As String
        Get
            Return GetTranslation("theta-z developed elevation")
        End Get
    End Property
    Public ReadOnly Property txtrZplane As String
        Get
            Return GetTranslation("r-Z plane")
        End Get
    End Property
    Public ReadOnly Property txtrthetaplane As String
        Get
            Return GetTranslation("r-theta plane")
        End Get
    End Property
    Public ReadOnly Property txtX As String
        Get
            Return GetTranslation("X =")
        End Get
    End Property
    Public ReadOnly Property txtY As String
        Get
            Return GetTranslation("Y =")
        End Get
    End Property
    Public ReadOnly Property txtZ As String
        Get
            Return GetTranslation("Z =")
        End Get
    End Property
    Public ReadOnly Property txtr As String
        Get
            Return GetTranslation("r =")
        End Get
    End Property
    Public ReadOnly Property txttheta As String
        Get
            Return GetTranslation("theta =")
        End Get
    End Property
    Public ReadOnly Property txtViewDirection As String
        Get
            Return GetTranslation("View Direction")
        End Get
    End Property
    Public ReadOnly Property txtFrontFace As String
        Get
            Return GetTranslation("Front Face")
        End Get
    End Property
    Public ReadOnly Property txtBackFace As String
        Get
            Return GetTranslation("Back Face")
        End Get
    End Property
    Public ReadOnly Property txtResetFormtoCurrentWindowSettings As String
        Get
            Return GetTranslation("Reset Form to Current Window Settings")
        End Get
    End Property

#End Region 'Uses Translation


#Region "Help"
    ''' <summary>
    ''' The two help overrides map this view to its own Set 2D View topic in each help set.
    ''' </summary>
    Public Overrides ReadOnly Property SAP2000HelpTopic() As ZENLELIX.Core.UI.eSAP2000HelpTopic
        Get
            Return ZENLELIX.Core.UI.eSAP2000HelpTopic.SAP_Set_2D_View
        End Get
    End Property

    Public Overrides ReadOnly Property ZENLELIXBridgeHelpTopic() As ZENLELIX.Core.UI.eZENLELIXBridgeHelpTopic
        Get
            Return ZENLELIX.Core.UI.eZENLELIXBridgeHelpTopic.ZENLELIX_Bridge_Set_2D_View
        End Get
    End Property
#End Region 'Help

#Region "View"
    ''' <summary>
    ''' Form Active routine.  Resets and activates command buttons.
    ''' </summary>
    Private Sub FormActivated(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The form is re-announced before the points are re-read, so the plane, values and
        ' visibility flags are current when DrawNow uses them.
        DoOnPropertyChangedForFormUpdate()  'Redraws everything
        ' The command properties build a new object on each read, so raising CanExecuteChanged
        ' here reaches only that instance. The property change after it makes bindings fetch a new
        ' command.
        ApplyCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ApplyCommandDelegate)(Function(obj) obj.ApplyCommand))
        OKCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.DelegateCommand)(Function(obj) obj.OKCommand))

        GetPointCoordinatesInCurrentCsys()  'Done whenever form is activated, to be sure points did not move in present coordinate system
        DrawNow()
    End Sub

    ''' <summary>
    ''' Runs only when there is no view to validate or ValidateView accepts it. Shared data is saved
    ''' first, so the slice is taken from the Saved fields and matches what the next instance
    ''' restores. Example: Cartesian, XZ plane, Y = 12.5, front face gives Set2DView(XZ, 12.5,
    ''' True). Any system not flagged Cartesian, including both flags False, takes the cylindrical
    ''' branch.
    ''' </summary>
    Protected Overrides Sub Apply(Optional ByVal fromOK As Boolean = False)
        If _View Is Nothing OrElse ValidateView(_View) Then
            SaveSharedData()
            Dim dir As Boolean
            Dim slice As Double = 0

            If _ViewDirection = eViewDirection.FrontFace Then
                dir = True
            Else
                dir = False
            End If

            If _IsCartesianCoordSystem Then
                ' In a Cartesian system the slice is the coordinate normal to the plane: Z for XY,
                ' Y for XZ and X for YZ.
                Select Case SavedPlane
                    Case ePlane.XY : slice = SavedZ
                    Case ePlane.XZ : slice = SavedY
                    Case ePlane.YZ : slice = SavedX
                End Select
            Else
                ' In a cylindrical system XY still uses Z, while XZ uses Theta and YZ uses R,
                ' matching the labels that r and theta put on those inputs.
                Select Case SavedPlane
                    Case ePlane.XY : slice = SavedZ
                    Case ePlane.XZ : slice = SavedTheta
                    Case ePlane.YZ : slice = SavedR
                End Select
            End If

            CallBackDefinitions.Set2DView.Invoke(SavedPlane, slice, dir)

        End If
    End Sub

    ''' <summary>
    ''' This should be called before calling the bridge with the
    ''' current set of values so that switching windows will
    ''' preserve the current state of the form.
    ''' </summary>
    Protected Overrides Sub SaveSharedData()
        ' The Saved fields are Shared, so these values outlive this dialog and seed the plane,
        ' face and text boxes of the next instance. Only the Value of each coordinate object is
        ' stored, not the object.
        SavedPlane = _Plane
        SavedX = _X.Value
        SavedY = _Y.Value
        SavedZ = _Z.Value
        SavedR = _R.Value
        SavedTheta = _Theta.Value
        SavedViewDirection = _ViewDirection
    End Sub

    ''' <summary>
    ''' Raises a change for each of the five coordinate objects, so bindings that show them through
    ''' the unit converter re-read them after a unit change.
    ''' </summary>
    Protected Overrides Sub UnitsWereChanged()
        OnPropertyChanged(X)
        OnPropertyChanged(Y)
        OnPropertyChanged(Z)
        OnPropertyChanged(R)
        OnPropertyChanged(Theta)
    End Sub

    Protected Overrides Sub UpdateApply()
        ' The same two-step refresh as in FormActivated: raise CanExecuteChanged, then re-announce
        ' the property so bindings pick up a new command object.
        ApplyCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ApplyCommandDelegate)(Function(obj) obj.ApplyCommand))
    End Sub

    ''' <summary>
    ''' Writes the backing fields directly and so skips the Plane setter's notifications;
    ''' DoOnPropertyChangedForFormUpdate sends them afterward. The Shared saved values are left
    ''' alone until the next Apply. The defaults are the same as the initial Saved values: XY, all
    ''' zero, front face.
    ''' </summary>
    Private Sub ResetFormToDefaultValues()
        _Plane = ePlane.XY
        _X.Value = 0
        _Y.Value = 0
        _Z.Value = 0
        _R.Value = 0
        _Theta.Value = 0
        _ViewDirection = eViewDirection.FrontFace
        DoOnPropertyChangedForFormUpdate()  'Redraws everything
        DrawNow()
    End Sub

    Private Sub ResetFormToCurrentWindowSettings()
        Dim slice As Double
        Dim dir As Boolean
        ' The plane, slice and face are read back from the callback's arguments. _Plane is passed
        ' as the field, so the plane it reports becomes the form's plane before the Select below.
        CallBackDefinitions.GetCurrentWindow2DViewSettings.Invoke(_Plane, slice, dir)

        ' The slice lands in the input that the plane and coordinate flags make visible. Example:
        ' cylindrical system, plane XZ, slice 30 sets Theta to 30 and leaves the other inputs
        ' unchanged.
        Select Case _Plane
            Case ePlane.XY : _Z.Value = slice
            Case ePlane.XZ
                If _IsCartesianCoordSystem Then
                    _Y.Value = slice
                Else
                    _Theta.Value = slice
                End If
            Case ePlane.YZ
                If _IsCartesianCoordSystem Then
                    _X.Value = slice
                Else
                    _R.Value = slice
                End If
        End Select

        ' The reverse of the mapping in Apply: True is the front face and False is the back face.
        If dir Then
            _ViewDirection = eViewDirection.FrontFace
        Else
            _ViewDirection = eViewDirection.BackFace
        End If
        DoOnPropertyChangedForFormUpdate()  'Redraws everything
        DrawNow()
    End Sub

    ''' <summary>
    ''' Re-announces every value and plane-dependent flag so the whole form re-reads. The
    ''' coordinate-system texts and flags are not included; PresentCoordSystemWasChanged raises
    ''' those.
    ''' </summary>
    Private Sub DoOnPropertyChangedForFormUpdate()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ePlane)(Function(obj) obj.Plane))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.X))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.Y))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.Z))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.R))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.Theta))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, eViewDirection)(Function(obj) obj.ViewDirection))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsXCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsYCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsZCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsRCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsThetaCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotXCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotYCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotZCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotRCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotThetaCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotXCoordAndIsNotRCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotYCoordAndIsNotThetaCoord))
    End Sub

    ''' <summary>
    ''' Handles changes from all five coordinate objects. The sender and the property name are
    ''' ignored, since any change needs a full redraw.
    ''' </summary>
    Private Sub ItemChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        DrawNow()
    End Sub
    ''' <summary>
    ''' Refreshes the points first, then the list of coordinate systems and the present system's
    ''' index from the host. Its type code sets the flags that every label and visibility property
    ''' reads.
    ''' </summary>
    Private Sub PresentCoordSystemWasChanged()
        GetPointCoordinatesInCurrentCsys()  'Points may have moved in the new present coordinate system
        CallBackDefinitions.GetCoordSystems.Invoke(SAPData.NumberCoordSystems, SAPData.CoordSystem)
        Dim presentCsys As Integer
        CallBackDefinitions.GetPresentCoordSystem.Invoke(presentCsys)
        ' Type codes 1 and 3 count as Cartesian and 2 as cylindrical. Any other code leaves both
        ' flags as they were. The present index is used directly as an index into the
        ' coordinate-system array.
        If SAPData.CoordSystem(presentCsys).CoordType = 1 OrElse SAPData.CoordSystem(presentCsys).CoordType = 3 Then
            _IsCartesianCoordSystem = True : _IsCylindricalCoordSystem = False
        ElseIf SAPData.CoordSystem(presentCsys).CoordType = 2 Then
            _IsCartesianCoordSystem = False : _IsCylindricalCoordSystem = True
        End If
        ' Everything derived from the two flags is re-announced, including the five text
        ' properties, and then the preview is redrawn with the new cut marker.
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsCartesianCoordSystem))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsCylindricalCoordSystem))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, String)(Function(obj) obj.YZPlaneText))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, String)(Function(obj) obj.XZPlaneText))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, String)(Function(obj) obj.XYPlaneText))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, String)(Function(obj) obj.XCoordText))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, String)(Function(obj) obj.YCoordText))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsXCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsYCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsZCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsRCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsThetaCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotXCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotYCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotZCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotRCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotThetaCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotXCoordAndIsNotRCoord))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, Boolean)(Function(obj) obj.IsNotYCoordAndIsNotThetaCoord))
        DrawNow()
    End Sub

#Region "Draw View"

    'Draws the points on the canvas and draws a bar representing the Z or X or Y or R or Theta value
    Private Sub DrawNow()

        ' A redraw is skipped while no canvas has been found, which is the state before
        ' EnumVisualForCanvas succeeds and in the designer.
        If Not my2DViewCanvas Is Nothing Then
            Dim pointA() As Double = Nothing, pointB() As Double = Nothing
            Dim XmaxDouble As Double, YmaxDouble As Double, XminDouble As Double, YminDouble As Double

            ' size is the pixel margin kept on each side when fitting the extents, and r2 is the
            ' pixel radius of each point dot.
            Dim size As Integer = 10
            Dim r2 As Integer = 3

            ' Picks the point arrays and model extents for the chosen plane, then widens the range
            ' so the cut line stays on the canvas. Example: XY plane, points spanning Z 0 to 10, Z
            ' input 15 raises the vertical maximum to 15.
            Select Case _Plane
                Case ePlane.XY
                    ' The coordinate arrays are copied with Clone, so the loop below works on a
                    ' snapshot of the point data.
                    pointA = DirectCast(pointX.Clone, Double())
                    pointB = DirectCast(pointZ.Clone, Double())
                    XmaxDouble = xMax
                    YmaxDouble = zMax
                    XminDouble = xMin
                    YminDouble = zMin
                    If _Z.Value < YminDouble Then
                        YminDouble = _Z.Value
                    End If

                    If _Z.Value > YmaxDouble Then
                        YmaxDouble = _Z.Value
                    End If
                ' The Y input widens the vertical range in the same way as Z does for XY.
                Case ePlane.XZ
                    pointA = DirectCast(pointX.Clone, Double())
                    pointB = DirectCast(pointY.Clone, Double())
                    XmaxDouble = xMax
                    YmaxDouble = yMax
                    XminDouble = xMin
                    YminDouble = yMin
                    If _Y.Value < YminDouble Then
                        YminDouble = _Y.Value
                    End If

                    If _Y.Value > YmaxDouble Then
                        YmaxDouble = _Y.Value
                    End If
                Case ePlane.YZ
                    pointA = DirectCast(pointX.Clone, Double())
                    pointB = DirectCast(pointY.Clone, Double())
                    XmaxDouble = xMax
                    YmaxDouble = yMax
                    XminDouble = xMin
                    YminDouble = yMin
                    ' Here the cut line is vertical, so the horizontal range widens instead. In a
                    ' cylindrical system the cut is the circle of radius R, so both ranges widen to it.
                    If _IsCylindricalCoordSystem Then
                        ' Example: x range -5 to 8 with R = 20 becomes -20 to 20 horizontally, and
                        ' the vertical range widens the same way, so the whole circle fits.
                        XminDouble = Math.Min(XminDouble, -_R.Value) : XmaxDouble = Math.Max(XmaxDouble, _R.Value)
                        YminDouble = Math.Min(YminDouble, -_R.Value) : YmaxDouble = Math.Max(YmaxDouble, _R.Value)
                    Else
                        If _X.Value < XminDouble Then
                            XminDouble = _X.Value
                        End If

                        If _X.Value > XmaxDouble Then
                            XmaxDouble = _X.Value
                        End If
                    End If
            End Select

            'Get scale factor
            Dim scalefac1 As Double = (XmaxDouble - XminDouble) / (my2DViewCanvas.ActualWidth - 2 * size)
            Dim scalefac2 As Double = (YmaxDouble - YminDouble) / (my2DViewCanvas.ActualHeight - 2 * size)
            drawScalefactor = scalefac1
            If scalefac2 > drawScalefactor Then drawScalefactor = scalefac2
            If drawScalefactor = 0 Then drawScalefactor = 1

            'Set view extents
            Dim xCenter As Double = 0.5 * (XmaxDouble + XminDouble)
            drawLeft = xCenter - 0.5 * my2DViewCanvas.ActualWidth * drawScalefactor
            Dim yCenter As Double = 0.5 * (YmaxDouble + YminDouble)
            drawTop = yCenter + 0.5 * my2DViewCanvas.ActualHeight * drawScalefactor
            drawWidth = my2DViewCanvas.ActualWidth * drawScalefactor
            drawHeight = my2DViewCanvas.ActualHeight * drawScalefactor

            'Draw the point
            '---------------------------------
            my2DViewCanvas.Children.Clear()
            my2DViewCanvas.Background = System.Windows.Media.Brushes.White

            Dim newel As System.Windows.Shapes.Ellipse
            Dim aVar As Double, bVar As Double, newleft As Double, newtop As Double

            'Draw the points
            For i As Integer = 1 To numberPoints
                newel = New System.Windows.Shapes.Ellipse
                newel.Stroke = System.Windows.Media.Brushes.Black
                newel.Fill = System.Windows.Media.Brushes.Black
                newel.Width = 2 * r2
                newel.Height = 2 * r2

                aVar = (pointA(i) - drawLeft) / drawWidth
                bVar = (drawTop - pointB(i)) / drawHeight
                newleft = aVar * my2DViewCanvas.ActualWidth
                newtop = bVar * my2DViewCanvas.ActualHeight
                System.Windows.Controls.Canvas.SetLeft(newel, newleft - r2)
                System.Windows.Controls.Canvas.SetTop(newel, newtop - r2)
                my2DViewCanvas.Children.Add(newel)

            Next i

            'Draw X , Y, Z, R or Theta , plane indicator
            '--------------------------------------
            If _IsCylindricalCoordSystem AndAlso _Plane = ePlane.YZ Then
                newleft = 2 * _R.Value / drawWidth
                Dim d As Double = 0.5 * newleft * my2DViewCanvas.ActualWidth
                newel = New System.Windows.Shapes.Ellipse
                newel.Stroke = System.Windows.Media.Brushes.Blue
                newel.Width = 2 * d
                newel.Height = 2 * d
                aVar = (0 - drawLeft) / drawWidth
                bVar = (drawTop - 0) / drawHeight
                newleft = aVar * my2DViewCanvas.ActualWidth
                newtop = bVar * my2DViewCanvas.ActualHeight
                System.Windows.Controls.Canvas.SetLeft(newel, newleft - d)
                System.Windows.Controls.Canvas.SetTop(newel, newtop - d)
                my2DViewCanvas.Children.Add(newel)

            ElseIf _IsCylindricalCoordSystem AndAlso _Plane = ePlane.XZ Then
                Dim newline As System.Windows.Shapes.Line
                aVar = (0 - drawLeft) / drawWidth
                bVar = (drawTop - 0) / drawHeight
                newleft = aVar * my2DViewCanvas.ActualWidth
                newtop = bVar * my2DViewCanvas.ActualHeight
                Dim thetaRad As Double = _Theta.Value * Math.PI / 180
                Dim x1 As Double = newleft + 10 * my2DViewCanvas.ActualWidth * Math.Cos(thetaRad)
                Dim y1 As Double = newtop - 10 * my2DViewCanvas.ActualWidth * Math.Sin(thetaRad)
                Dim x2 As Double = newleft + 10 * my2DViewCanvas.ActualWidth * Math.Cos(thetaRad + Math.PI)
                Dim y2 As Double = newtop - 10 * my2DViewCanvas.ActualWidth * Math.Sin(thetaRad + Math.PI)
                newline = New System.Windows.Shapes.Line
                newline.Stroke = System.Windows.Media.Brushes.Blue
                Dim deltaCanvas As Double = 0.0001 * drawWidth
                Dim intx, inty, endx, endy, sparam, tparam As Double
                Dim ii As Integer = 0
                ' Sides 1 to 4 are the left, right, top and bottom edges. sparam is the hit's
                ' position along the long line from (x1, y1) to (x2, y2). If fewer than two edges
                ' are hit, the ends not set keep the Line's default of 0.
                For oneside As Integer = 1 To 4
                    Select Case oneside
                        Case 1 : intx = 0 : inty = 0 : endx = 0 : endy = my2DViewCanvas.ActualHeight
                        Case 2 : intx = my2DViewCanvas.ActualWidth : inty = 0 : endx = my2DViewCanvas.ActualWidth : endy = my2DViewCanvas.ActualHeight
                        Case 3 : intx = 0 : inty = 0 : endx = my2DViewCanvas.ActualWidth : endy = 0
                        Case 4 : intx = 0 : inty = my2DViewCanvas.ActualHeight : endx = my2DViewCanvas.ActualWidth : endy = my2DViewCanvas.ActualHeight
                    End Select
                    If ZENLELIX.ZENLELIXCommon.xMath.FindIntersectionPointWithTol(x1, y1, x2, y2, intx, inty, endx, endy, deltaCanvas, sparam, tparam) Then
                        'the intersection point between the line and this side is
                        ii += 1
                        If ii = 1 Then
                            newline.X1 = x1 + sparam * (x2 - x1)
                            newline.Y1 = y1 + sparam * (y2 - y1)
                        Else
                            newline.X2 = x1 + sparam * (x2 - x1)
                            newline.Y2 = y1 + sparam * (y2 - y1)
                        End If
                        If ii = 2 Then Exit For
                    End If
                Next oneside
                my2DViewCanvas.Children.Add(newline)
            Else
                ' All other cases draw a straight blue cut line across the full canvas. It is
                ' horizontal at Z for XY and at Y for XZ, and vertical at X for YZ. This branch
                ' also covers YZ and XZ when neither coordinate flag is set.
                Dim newline As New System.Windows.Shapes.Line
                newline.Stroke = System.Windows.Media.Brushes.Blue
                Select Case _Plane
                    Case ePlane.XY : _
                        newline.X1 = 0 : _
                        newline.X2 = my2DViewCanvas.ActualWidth : _
                        bVar = (drawTop - _Z.Value) / drawHeight : _
                        newline.Y1 = bVar * my2DViewCanvas.ActualHeight : _
                        newline.Y2 = newline.Y1
                    Case ePlane.XZ : _
                        newline.X1 = 0 : _
                        newline.X2 = my2DViewCanvas.ActualWidth : _
                        bVar = (drawTop - _Y.Value) / drawHeight : _
                        newline.Y1 = bVar * my2DViewCanvas.ActualHeight : _
                        newline.Y2 = newline.Y1
                    Case ePlane.YZ : _
                        newline.Y1 = 0 : _
                        newline.Y2 = my2DViewCanvas.ActualHeight : _
                        aVar = (_X.Value - drawLeft) / drawWidth : _
                        newline.X1 = aVar * my2DViewCanvas.ActualWidth : _
                        newline.X2 = newline.X1
                End Select
                my2DViewCanvas.Children.Add(newline)
            End If

            ' The horizontal arrow is always labelled X. The vertical one is labelled Z for the XY
            ' plane and Y otherwise.
            Dim Ah As String = "X"
            Dim Av As String = "Y"
            If _Plane = ePlane.XY Then Av = "Z"
            ' The arrows start at the model origin mapped to pixels. If the origin lies outside
            ' the extents, they are drawn off the canvas.
            aVar = (0 - drawLeft) / drawWidth
            bVar = (drawTop - 0) / drawHeight
            newleft = aVar * my2DViewCanvas.ActualWidth
            newtop = bVar * my2DViewCanvas.ActualHeight

            ' Arrow geometry in pixels: a 40-pixel shaft, with head strokes reaching 8 pixels back
            ' along the shaft and 5 pixels to each side.
            Dim h As Double = 40 'pixels
            Dim d1 As Double = h / 5
            Dim d2 As Double = h / 8
            Dim line As System.Windows.Shapes.Line


            ' The horizontal arrow is built from its shaft and two head strokes. Its label sits 3
            ' pixels past the tip and 7 pixels up, which roughly centers 14-point text on the
            ' shaft.
            line = New System.Windows.Shapes.Line : line.Stroke = System.Windows.Media.Brushes.Cyan : line.StrokeThickness = 2
            line.X1 = newleft : line.Y1 = newtop : line.X2 = newleft + h : line.Y2 = line.Y1
            my2DViewCanvas.Children.Add(line)
            line = New System.Windows.Shapes.Line : line.Stroke = System.Windows.Media.Brushes.Cyan : line.StrokeThickness = 2
            line.X1 = newleft + h : line.Y1 = newtop : line.X2 = line.X1 - d1 : line.Y2 = line.Y1 + d2
            my2DViewCanvas.Children.Add(line)
            line = New System.Windows.Shapes.Line : line.Stroke = System.Windows.Media.Brushes.Cyan : line.StrokeThickness = 2
            line.X1 = newleft + h : line.Y1 = newtop : line.X2 = line.X1 - d1 : line.Y2 = line.Y1 - d2
            my2DViewCanvas.Children.Add(line)
            Dim text As System.Windows.Controls.TextBlock
            text = New System.Windows.Controls.TextBlock : text.Text = Ah
            text.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Cyan)
            text.FontFamily = New System.Windows.Media.FontFamily("Arial")
            text.FontWeight = System.Windows.FontWeights.Bold
            text.FontSize = 14
            System.Windows.Controls.Canvas.SetLeft(text, newleft + h + 3)
            System.Windows.Controls.Canvas.SetTop(text, newtop - 7)
            my2DViewCanvas.Children.Add(text)

            ' The vertical arrow points up the screen, so its tip is at newtop minus h. Its head
            ' strokes and label mirror the horizontal ones with d1 and d2 swapped.
            line = New System.Windows.Shapes.Line : line.Stroke = System.Windows.Media.Brushes.Cyan : line.StrokeThickness = 2
            line.X1 = newleft : line.Y1 = newtop : line.X2 = line.X1 : line.Y2 = newtop - h
            my2DViewCanvas.Children.Add(line)
            line = New System.Windows.Shapes.Line : line.Stroke = System.Windows.Media.Brushes.Cyan : line.StrokeThickness = 2
            line.X1 = newleft : line.Y1 = newtop - h : line.X2 = line.X1 + d2 : line.Y2 = line.Y1 + d1
            my2DViewCanvas.Children.Add(line)
            line = New System.Windows.Shapes.Line : line.Stroke = System.Windows.Media.Brushes.Cyan : line.StrokeThickness = 2
            line.X1 = newleft : line.Y1 = newtop - h : line.X2 = line.X1 - d2 : line.Y2 = line.Y1 + d1
            my2DViewCanvas.Children.Add(line)
            text = New System.Windows.Controls.TextBlock : text.Text = Av
            text.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Cyan)
            text.FontFamily = New System.Windows.Media.FontFamily("Arial")
            text.FontWeight = System.Windows.FontWeights.Bold
            text.FontSize = 14
            System.Windows.Controls.Canvas.SetLeft(text, newleft + d2 + 3)
            System.Windows.Controls.Canvas.SetTop(text, newtop - h - 5)
            my2DViewCanvas.Children.Add(text)

        End If

    End Sub

#End Region 'Draw View

#End Region 'View

#Region "Class Variables"
    ''' <summary>
    ''' The Shared saved state lasts for the life of the process and is shared by every instance of
    ''' this dialog. It is written only by SaveSharedData, and its starting values match
    ''' ResetFormToDefaultValues.
    ''' </summary>
    Private Shared SavedPlane As ePlane = ePlane.XY
    Private Shared SavedX As Double = 0.0
    Private Shared SavedY As Double = 0.0
    Private Shared SavedZ As Double = 0.0
    Private Shared SavedR As Double = 0.0
    Private Shared SavedTheta As Double = 0.0
    Private Shared SavedViewDirection As eViewDirection = eViewDirection.FrontFace
    Private my2DViewCanvas As System.Windows.Controls.Canvas = Nothing
    ''' <summary>
    ''' Instance copies of the form state. Apply and SaveSharedData move them into the Shared
    ''' fields.
    ''' </summary>
    Private _Plane As ePlane
    Private _X As ZENLELIX.Core.UI.ViewModelBase.cValueDouble
    Private _Y As ZENLELIX.Core.UI.ViewModelBase.cValueDouble
    Private _Z As ZENLELIX.Core.UI.ViewModelBase.cValueDouble
    Private _R As ZENLELIX.Core.UI.ViewModelBase.cValueDouble
    Private _Theta As ZENLELIX.Core.UI.ViewModelBase.cValueDouble
    Private _ViewDirection As eViewDirection
    Private _IsCartesianCoordSystem As Boolean
    Private _IsCylindricalCoordSystem As Boolean

    ''' <summary>
    ''' The coordinates of live points in the present system, indexed from 1 to numberPoints. Index
    ''' 0 is allocated but never filled.
    ''' </summary>
    Private pointX() As Double
    Private pointY() As Double
    Private pointZ() As Double
    Private numberPoints As Integer
    ''' <summary>
    ''' The model extents of those points, rebuilt on each read. DrawNow widens them with the slice
    ''' value into its local ranges.
    ''' </summary>
    Private xMax As Double, yMax As Double, zMax As Double
    Private xMin As Double, yMin As Double, zMin As Double

    ''' <summary>
    ''' The view transform from model units to pixels, written by DrawNow before any shape is
    ''' placed.
    ''' </summary>
    Private drawScalefactor As Double
    Private drawLeft As Double, drawTop As Double
    Private drawWidth As Double, drawHeight As Double

#End Region 'Class Variables

#Region "Private Functions and Subs"
    ''' <summary>
    ''' Fetches all point objects from the host, keeps only the live ones and tracks their extents.
    ''' The extents start at the plus or minus 1e30 sentinels so that the first live point replaces
    ''' them. Example: three objects with the second not alive gives numberPoints 2, and the arrays
    ''' are trimmed to an upper bound of 2.
    ''' </summary>
    Private Sub GetPointCoordinatesInCurrentCsys()

        ' Get the point coordinate in the present coordinate system.
        ' Ignore points that are deleted.
        ' Save the min and max x, y, z of all points in this coordinate system and
        ' save the coordinates of each point that is to be drawn

        CallBackDefinitions.GetPointObjects.Invoke(SAPData.NumberPointObjects, SAPData.PointObjects)

        xMax = -1.0E+30 ' note max and min double is +/- 1e+308 however
        yMax = -1.0E+30 ' we don't want to write 1e+308 which clutters the code
        zMax = -1.0E+30
        xMin = 1.0E+30
        yMin = 1.0E+30
        zMin = 1.0E+30

        numberPoints = 0
        ' The arrays are first sized for every object, with the extra slot at index 0, because the
        ' live count is only known after the loop.
        ReDim pointX(SAPData.NumberPointObjects), pointY(SAPData.NumberPointObjects), pointZ(SAPData.NumberPointObjects)

        For i As Integer = 1 To SAPData.NumberPointObjects
            If SAPData.PointObjects(i).alive Then
                numberPoints = numberPoints + 1
                pointX(numberPoints) = SAPData.PointObjects(i).x
                pointY(numberPoints) = SAPData.PointObjects(i).y
                pointZ(numberPoints) = SAPData.PointObjects(i).z

                If pointX(numberPoints) > xMax Then xMax = pointX(numberPoints)
                If pointY(numberPoints) > yMax Then yMax = pointY(numberPoints)
                If pointZ(numberPoints) > zMax Then zMax = pointZ(numberPoints)
                If pointX(numberPoints) < xMin Then xMin = pointX(numberPoints)
                If pointY(numberPoints) < yMin Then yMin = pointY(numberPoints)
                If pointZ(numberPoints) < zMin Then zMin = pointZ(numberPoints)
            End If
        Next

        ' The arrays are shrunk only when some objects were skipped. ReDim Preserve keeps entries
        ' 1 to numberPoints.
        If numberPoints <> SAPData.NumberPointObjects Then
            ReDim Preserve pointX(numberPoints)
            ReDim Preserve pointY(numberPoints)
            ReDim Preserve pointZ(numberPoints)
        End If

        ' With no live points the sentinels would remain. A 0 to 1 box on every axis gives DrawNow
        ' a finite, nonzero range instead.
        If numberPoints = 0 Then
            xMax = 1 : yMax = 1 : zMax = 1
            xMin = 0 : yMin = 0 : zMin = 0
        End If

    End Sub

#End Region 'Private Functions and Subs

#Region "Set TextBox"
    ''' <summary>
    ''' Matches a bound text box's property name to its coordinate and passes the box, this type,
    ''' the property's name, the Shared saved value and the backing field on to SetTextBoxDouble. A
    ''' null box gives False before any matching.
    ''' </summary>
    Public Overrides Function SetTextBox(ByRef oneTextBox As System.Windows.Controls.TextBox, ByVal propertyName As String) As Boolean
        If oneTextBox Is Nothing Then
            Return False
        End If

        Dim t As System.Type = GetType(Set2DViewViewModel)
        Select Case propertyName
            Case "X"
                SetTextBoxDouble(oneTextBox, propertyName, t, cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.X), SavedX, _X)
                Return True    'textbox property name found

            Case "Y"
                SetTextBoxDouble(oneTextBox, propertyName, t, cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.Y), SavedY, _Y)
                Return True    'textbox property name found

            Case "Z"
                SetTextBoxDouble(oneTextBox, propertyName, t, cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.Z), SavedZ, _Z)
                Return True    'textbox property name found

            Case "R"
                SetTextBoxDouble(oneTextBox, propertyName, t, cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.R), SavedR, _R)
                Return True    'textbox property name found

            Case "Theta"
                SetTextBoxDouble(oneTextBox, propertyName, t, cReflectionHelper.GetPropertyName(Of Set2DViewViewModel, ZENLELIX.Core.UI.ViewModelBase.cValueDouble)(Function(obj) obj.Theta), SavedTheta, _Theta)
                Return True    'textbox property name found

            Case Else
                Return False    'Use this in inherited class to call this (base) class when bound textbox is not recognized
        End Select
    End Function
#End Region 'Set TextBox
End Class
