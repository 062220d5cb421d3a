' Backs the form that controls how a case's or combination's deformed shape is drawn. It covers
' the scale factor, the contour component and range, wire shadow and cubic curves, along with the
' case and step selection it shares with its base class. Settings live in two places: instance
' fields bound to the form, and Shared Saved* fields that last beyond any one form. DoNewActions
' copies the Saved* values into the fields when a form opens, and SaveSharedData copies them back
' during Apply. Apply then turns the step, mode, time, frequency or RMS value into one step number
' by case type and passes everything to CallBackDefinitions.DisplayDeformedShape. The two reset
' commands write the fields directly, from defaults or from the current window, and then raise
' change notifications for every bound property in one pass.
Option Strict On
Option Explicit On
Option Infer Off


Imports ZENLELIX.ZENLELIXCommon

Imports ZENLELIX.Core.UI

Imports System.Windows.Controls

Public Class DisplayDeformedShapeViewModel
    Inherits ViewModelBaseDisplayWithCaseComboSelection

#Region " enums "

    ''' <summary>
    ''' Nested here so that the &lt;cDescription(...)&gt; tags on the enums below resolve to this
    ''' class, since Visual Basic lets an attribute be written without its Attribute suffix. MyType
    ''' reports DisplayDeformedShapeViewModel to the base attribute as the owning type.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase
        Public Sub New(Description As String)
            MyBase.New(Description)
        End Sub

        ''' <summary>
        ''' Gives the base attribute this view model's type rather than its own.
        ''' </summary>
        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(DisplayDeformedShapeViewModel)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The description strings are both display text and lookup keys. DoNewActions fills the
    ''' component combo with them, and SelectedContourComponentName converts the chosen string back
    ''' to a value, so renaming a description changes both what is shown and what can be parsed.
    ''' </summary>
    Public Enum eContourComponent
        <cDescription("Ux")>
        Ux = 1
        <cDescription("Uy")>
        Uy = 2
        <cDescription("Uz")>
        Uz = 3
        <cDescription("Resultant")>
        Resultant = 4
        <cDescription("Normal to Surface")>
        NormalToSurface = 5
    End Enum

    ''' <summary>
    ''' Only User enables the min/max boxes, through UserContourRangeEnabled, and Apply falls back
    ''' to Auto when both limits are zero.
    ''' </summary>
    Public Enum eContourRangeType
        <cDescription("Auto")>
        Auto = 1
        <cDescription("User")>
        User = 2
    End Enum

    Public Enum eContourType
        <cDescription("None")>
        None = 0
        <cDescription("Lines")>
        Lines = 1
        <cDescription("Solid")>
        Solid = 2
    End Enum

    ''' <summary>
    ''' Apply always passes the saved scale factor. For Auto it afterwards copies the factor the
    ''' window reports back into ScaleFactor.
    ''' </summary>
    Public Enum eScalingType
        <cDescription("Auto")>
        Auto = 1
        <cDescription("User")>
        User = 2
    End Enum

#End Region

    ''' <summary>
    ''' Opens with no view action. Both constructors end in DoNewActions, so a new instance starts
    ''' from the last applied settings rather than the enum defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New(eViewAction.None)
        DoNewActions()
    End Sub

    ''' <summary>
    ''' Same set-up as the parameterless constructor, with the caller's view action passed to the
    ''' base class.
    ''' </summary>
    Public Sub New(viewAction As eViewAction)
        MyBase.New(viewAction)
        DoNewActions()
    End Sub


    ''' <summary>
    ''' Restores the form from the Shared Saved* values, so a form opened again while the program
    ''' runs shows whatever was applied last. The scale factor and the contour limits are not copied
    ''' here; SetTextBox hands them their saved doubles instead.
    ''' </summary>
    Protected Overrides Sub DoNewActions()
        _SelectedCaseComboName = SavedSelectedCaseComboName
        _SteadyStateType = SavedSteadyStateType
        _MultiValueType = SavedMultiValueType

        _ScalingType = SavedScalingType

        _DrawContoursOnObjects = SavedDrawContoursOnObjects
        _ContourComponent = SavedContourComponent
        ' The combo works with text, so the selected name is derived from the enum. With the
        ' initial Ux this gives "Ux".
        _SelectedContourComponentName = cEnumTypeConverter.GetEnumDescription(_ContourComponent)
        _IsContinuousContours = SavedIsContinuousContours
        _ContourRangeType = SavedContourRangeType

        _IsWireShadow = SavedIsWireShadow
        _IsCubicCurve = SavedIsCubicCurve

        ' Replaces the list created by the field initializer. Entries follow enum order (Ux, Uy,
        ' Uz, Resultant, Normal to Surface) and must be the exact description strings, because the
        ' selection setter converts them back to enum values.
        _ContourComponentNameList = New List(Of String)
        _ContourComponentNameList.Add(cEnumTypeConverter.GetEnumDescription(eContourComponent.Ux))
        _ContourComponentNameList.Add(cEnumTypeConverter.GetEnumDescription(eContourComponent.Uy))
        _ContourComponentNameList.Add(cEnumTypeConverter.GetEnumDescription(eContourComponent.Uz))
        _ContourComponentNameList.Add(cEnumTypeConverter.GetEnumDescription(eContourComponent.Resultant))
        _ContourComponentNameList.Add(cEnumTypeConverter.GetEnumDescription(eContourComponent.NormalToSurface))

        ' Runs last, so anything the base step reads already holds the restored values.
        MyBase.DoNewActions()
    End Sub


    ''' <summary>
    ''' Requests the deformed-shape view and passes no extra argument.
    ''' </summary>
    Protected Overrides Sub CreateViewNow()
        CreateView(ViewEnum.DisplayDeformedShape, Nothing)
    End Sub


#Region " Scaling "


    ''' <summary>
    ''' ScalingTypeAutoSelected and ScalingTypeUserSelected are computed from _ScalingType and have
    ''' no setters. The setter therefore raises both along with ScalingType so that every binding
    ''' refreshes together.
    ''' </summary>
    Public Property ScalingType As eScalingType
        Get
            Return _ScalingType
        End Get
        Set(ByVal Value As eScalingType)
            _ScalingType = Value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, eScalingType)(Function(obj As DisplayDeformedShapeViewModel) obj.ScalingType))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ScalingTypeAutoSelected))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ScalingTypeUserSelected))
        End Set
    End Property

    ''' <summary>
    ''' Tagged as a length and given the unit text-box converter plus input and number validation.
    ''' Apply reads its Value through SaveSharedData, and SetTextBox binds it together with
    ''' SavedScaleFactor.
    ''' </summary>
    <UnitType(cDisplayUnit.eType.LENGTH)>
    <MultiValueConverter(GetType(TextBoxUnitConverter))>
    <Validation(GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule))>
    Public Property ScaleFactor() As cValueDouble
        Get
            Return _ScaleFactor
        End Get
        Set(ByVal Value As cValueDouble)
            _ScaleFactor = Value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, cValueDouble)(Function(obj As DisplayDeformedShapeViewModel) obj.ScaleFactor))
        End Set
    End Property


#End Region

#Region " Contour Options "

    ''' <summary>
    ''' UserContourRangeEnabled and its negation depend on this flag as well as on the range type,
    ''' so the setter notifies them too. Without that, the min/max boxes would keep their previous
    ''' enabled state when contours are switched on or off.
    ''' </summary>
    Public Property DrawContoursOnObjects As Boolean
        Get
            Return _DrawContoursOnObjects
        End Get
        Set(ByVal Value As Boolean)
            _DrawContoursOnObjects = Value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.DrawContoursOnObjects))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.DrawContoursOnObjectsNotSelected))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.UserContourRangeEnabled))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.UserContourRangeNotEnabled))
        End Set
    End Property

    Private _ContourComponentNameList As New List(Of String)
    ''' <summary>
    ''' Builds and returns a new copy on every read, so a caller that edits the result cannot change
    ''' the stored names.
    ''' </summary>
    Public ReadOnly Property ContourComponentNameList() As List(Of String)
        Get
            Dim aList As New List(Of String)

            Dim i As Integer
            For i = 0 To _ContourComponentNameList.Count - 1
                aList.Add(_ContourComponentNameList(i))
            Next

            Return aList
        End Get
    End Property

    ''' <summary>
    ''' Keeps the text and the enum in step. The setter looks up the integer for the description and
    ''' casts it; for example "Normal to Surface" gives 5, which is NormalToSurface. The stored name
    ''' must match one of the enum descriptions for this to work.
    ''' </summary>
    Public Property SelectedContourComponentName As String
        Get
            Return _SelectedContourComponentName
        End Get
        Set(ByVal Value As String)
            _SelectedContourComponentName = Value
            _ContourComponent = _
                CType(cEnumTypeConverter.GetEnumIntegerValueFromDescription( _
                    GetType(eContourComponent), _SelectedContourComponentName), eContourComponent)
        End Set
    End Property

    ''' <summary>
    ''' Passed to the display call as SavedIsContinuousContours and defaults to False.
    ''' </summary>
    Public Property IsContinuousContours As Boolean
        Get
            Return _IsContinuousContours
        End Get
        Set(ByVal Value As Boolean)
            _IsContinuousContours = Value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.IsContinuousContours))
        End Set
    End Property

    ''' <summary>
    ''' Four derived booleans read _ContourRangeType: the two range selections and the two
    ''' user-range enabling flags. All four are re-raised together with the property itself.
    ''' </summary>
    Public Property ContourRangeType As eContourRangeType
        Get
            Return _ContourRangeType
        End Get
        Set(ByVal Value As eContourRangeType)
            _ContourRangeType = Value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, eContourRangeType)(Function(obj As DisplayDeformedShapeViewModel) obj.ContourRangeType))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ContourRangeTypeAutoSelected))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ContourRangeTypeUserSelected))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.UserContourRangeEnabled))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.UserContourRangeNotEnabled))
        End Set
    End Property

    ''' <summary>
    ''' Lower contour limit, tagged as a stress. It reaches the display call only as
    ''' SavedContourMin, copied by SaveSharedData.
    ''' </summary>
    <UnitType(cDisplayUnit.eType.STRESS)>
    <MultiValueConverter(GetType(TextBoxUnitConverter))>
    <Validation(GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule))>
    Public Property ContourMin As cValueDouble
        Get
            Return _ContourMin
        End Get
        Set(ByVal Value As cValueDouble)
            _ContourMin = Value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, cValueDouble)(Function(obj As DisplayDeformedShapeViewModel) obj.ContourMin))
        End Set
    End Property

    ''' <summary>
    ''' Upper contour limit, also a stress. When it and the lower limit are both 0 while the User
    ''' range is chosen, Apply switches the range to Auto.
    ''' </summary>
    <UnitType(cDisplayUnit.eType.STRESS)>
    <MultiValueConverter(GetType(TextBoxUnitConverter))>
    <Validation(GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule))>
    Public Property ContourMax As cValueDouble
        Get
            Return _ContourMax
        End Get
        Set(ByVal Value As cValueDouble)
            _ContourMax = Value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, cValueDouble)(Function(obj As DisplayDeformedShapeViewModel) obj.ContourMax))
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Sent to the display call as SavedIsWireShadow and defaults to False in both the Shared
    ''' initializer and the default reset.
    ''' </summary>
    Public Property IsWireShadow As Boolean
        Get
            Return _IsWireShadow
        End Get
        Set(ByVal Value As Boolean)
            _IsWireShadow = Value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.IsWireShadow))
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, unlike the other on/off settings, both in the Shared initializer and in
    ''' ResetFormToDefaultValues.
    ''' </summary>
    Public Property IsCubicCurve As Boolean
        Get
            Return _IsCubicCurve
        End Get
        Set(ByVal Value As Boolean)
            _IsCubicCurve = Value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.IsCubicCurve))
        End Set
    End Property

#Region " UI state "

    ''' <summary>
    ''' These read-only flags are computed from enum fields, so bindings see a new value only when a
    ''' setter or a reset raises a notification naming them.
    ''' </summary>
    Public ReadOnly Property ScalingTypeAutoSelected As Boolean
        Get
            Return _ScalingType = eScalingType.Auto
        End Get
    End Property

    Public ReadOnly Property ScalingTypeUserSelected As Boolean
        Get
            Return _ScalingType = eScalingType.User
        End Get
    End Property

    Public ReadOnly Property ContourRangeTypeAutoSelected As Boolean
        Get
            Return _ContourRangeType = eContourRangeType.Auto
        End Get
    End Property

    Public ReadOnly Property ContourRangeTypeUserSelected As Boolean
        Get
            Return _ContourRangeType = eContourRangeType.User
        End Get
    End Property

    ''' <summary>
    ''' Inverse of DrawContoursOnObjects, re-raised by that setter and by OnPropertyChangedForReset.
    ''' </summary>
    Public ReadOnly Property DrawContoursOnObjectsNotSelected As Boolean
        Get
            Return Not _DrawContoursOnObjects
        End Get
    End Property

    ''' <summary>
    ''' True only when contours are drawn and the User range is chosen. For example,
    ''' DrawContoursOnObjects True with the Auto range gives False, and so does contours off with
    ''' the User range.
    ''' </summary>
    Public ReadOnly Property UserContourRangeEnabled As Boolean
        Get
            Return _DrawContoursOnObjects AndAlso ContourRangeTypeUserSelected
        End Get
    End Property

    Public ReadOnly Property UserContourRangeNotEnabled As Boolean
        Get
            ' Exact negation of UserContourRangeEnabled, since Not a OrElse Not b equals Not (a
            ' AndAlso b).
            Return Not _DrawContoursOnObjects OrElse Not ContourRangeTypeUserSelected
        End Get
    End Property

#End Region

#Region " private data "

    ''' <summary>
    ''' Instance state the form binds to. Both reset methods write these fields directly, bypassing
    ''' the setters, and rely on OnPropertyChangedForReset to announce the changes.
    ''' </summary>
    Private _ScalingType As eScalingType
    Private _ScaleFactor As cValueDouble

    Private _DrawContoursOnObjects As Boolean
    Private _ContourComponent As eContourComponent
    Private _SelectedContourComponentName As String
    Private _IsContinuousContours As Boolean
    Private _ContourRangeType As eContourRangeType
    Private _ContourMin As cValueDouble
    Private _ContourMax As cValueDouble

    Private _IsWireShadow As Boolean
    Private _IsCubicCurve As Boolean


    ''' <summary>
    ''' Shared by every instance of this class for as long as the program runs, so settings carry
    ''' over from one opening of the form to the next. The Protected ones are handed to the base
    ''' class through the GetSaved* overrides.
    ''' </summary>
    Protected Shared SavedSelectedCaseComboName As String = ""
    Protected Shared SavedSteadyStateType As eSteadyStateType = eSteadyStateType.Magnitude
    Protected Shared SavedPhaseAngle As Double = 0.0
    Protected Shared SavedMultiValueType As eMultiValueType = eMultiValueType.Steps
    Protected Shared SavedStepNumber As Integer = 1
    Protected Shared SavedModeNumber As Integer = 1
    Protected Shared SavedTimeStep As Double = 0.0
    Protected Shared SavedFrequency As Double = 0.0
    Protected Shared SavedRMS As Double = 0.0

    ''' <summary>
    ''' These initial values match the ones ResetFormToDefaultValues writes to the instance fields,
    ''' for example a scale factor of 1.0, component Ux, Auto range and cubic curve True.
    ''' </summary>
    Private Shared SavedScalingType As eScalingType = eScalingType.Auto
    Private Shared SavedScaleFactor As Double = 1.0

    Private Shared SavedDrawContoursOnObjects As Boolean = False
    Private Shared SavedContourComponent As eContourComponent = eContourComponent.Ux
    Private Shared SavedIsContinuousContours As Boolean = False
    Private Shared SavedContourRangeType As eContourRangeType = eContourRangeType.Auto
    Private Shared SavedContourMin As Double = 0.0
    Private Shared SavedContourMax As Double = 0.0

    Private Shared SavedIsWireShadow As Boolean = False
    Private Shared SavedIsCubicCurve As Boolean = True

#End Region

#Region " Command Properties "

    ''' <summary>
    ''' A new command object is built on every read. It is not a subclass with its own CanExecute,
    ''' unlike the current-window reset command below.
    ''' </summary>
    Public ReadOnly Property ResetFormToDefaultValuesCommand As DelegateCommand
        Get
            Return New DelegateCommand(AddressOf ResetFormToDefaultValues)
        End Get
    End Property

    ''' <summary>
    ''' Differs from a plain DelegateCommand only by overriding CanExecute.
    ''' </summary>
    Public Class ResetFormToCurrentWindowSettingsCommandDelegate
        Inherits DelegateCommand
        Public Sub New(action As Action)
            MyBase.New(action)
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True ' always return true because the user can always change the form to current display form settings.
        End Function
    End Class

    Public ReadOnly Property ResetFormToCurrentWindowSettingsCommand As ResetFormToCurrentWindowSettingsCommandDelegate
        Get
            Return New ResetFormToCurrentWindowSettingsCommandDelegate(AddressOf ResetFormToCurrentWindowSettings)
        End Get
    End Property

#End Region

#Region " Translation Support "

    ''' <summary>
    ''' Key for this form's translations. Each txt* property below passes its English label to
    ''' GetTranslation and returns the result.
    ''' </summary>
    Public Overrides ReadOnly Property TranslationKey() As String
        Get
            Return "DisplayDeformedShape"
        End Get
    End Property

    Public ReadOnly Property txtDisplayDeformedShape As String
        Get
            Return GetTranslation("Display Deformed Shape")
        End Get
    End Property

    Public ReadOnly Property txtScaling As String
        Get
            Return GetTranslation("Scaling")
        End Get
    End Property

    Public ReadOnly Property txtAutomatic As String
        Get
            Return GetTranslation("Automatic")
        End Get
    End Property

    Public ReadOnly Property txtUserDefined As String
        Get
            Return GetTranslation("User Defined")
        End Get
    End Property

    Public ReadOnly Property txtContourOptions As String
        Get
            Return GetTranslation("Contour Options")
        End Get
    End Property

    Public ReadOnly Property txtDrawContoursonObjects As String
        Get
            Return GetTranslation("Draw Contours on Objects")
        End Get
    End Property

    Public ReadOnly Property txtContourComponent As String
        Get
            Return GetTranslation("Contour Component")
        End Get
    End Property

    Public ReadOnly Property txtShowContinuousContours As String
        Get
            Return GetTranslation("Show Continuous Contours")
        End Get
    End Property

    Public ReadOnly Property txtAutomaticContourRange As String
        Get
            Return GetTranslation("Automatic Contour Range")
        End Get
    End Property

    Public ReadOnly Property txtUserDefinedContourRange As String
        Get
            Return GetTranslation("User Defined Contour Range")
        End Get
    End Property

    Public ReadOnly Property txtMinimumValueforUserContourRange As String
        Get
            Return GetTranslation("Minimum Value for User Contour Range")
        End Get
    End Property

    Public ReadOnly Property txtMaximumValueforUserContourRange As String
        Get
            Return GetTranslation("Maximum Value for User Contour Range")
        End Get
    End Property

    Public ReadOnly Property txtWireShadow As String
        Get
            Return GetTranslation("Wire Shadow")
        End Get
    End Property

    Public ReadOnly Property txtCubicCurve As String
        Get
            Return GetTranslation("Cubic Curve")
        End Get
    End Property


#End Region


    ''' <summary>
    ''' Both help-topic overrides point at the deformed-shape form entry of their respective enums.
    ''' </summary>
    Public Overrides ReadOnly Property SAP2000HelpTopic As eSAP2000HelpTopic
        Get
            Return eSAP2000HelpTopic.menuDisplayShowDeformedShapeForm
        End Get
    End Property

    Public Overrides ReadOnly Property ZENLELIXBridgeHelpTopic As eZENLELIXBridgeHelpTopic
        Get
            Return eZENLELIXBridgeHelpTopic.menuDisplayShowDeformedShapeForm
        End Get
    End Property

#Region " ViewModelBaseDisplayWithCaseComboSelection implementation "

    ''' <summary>
    ''' Tells the base class that this form does not include envelope max and min.
    ''' </summary>
    Protected Overrides Function IncludesEnvelopeMaxAndEnvelopeMin() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' These overrides give the base class the Shared values declared in this derived class, which
    ''' the base cannot reach by name.
    ''' </summary>
    Protected Overrides Function GetSavedSelectedCaseComboName() As String
        Return SavedSelectedCaseComboName
    End Function

    Protected Overrides Function GetSavedPhaseAngle() As Double
        Return SavedPhaseAngle
    End Function

    Protected Overrides Function GetSavedStepNumber() As Integer
        Return SavedStepNumber
    End Function

    Protected Overrides Function GetSavedModeNumber() As Integer
        Return SavedModeNumber
    End Function

    Protected Overrides Function GetSavedTimeStep() As Double
        Return SavedTimeStep
    End Function

    Protected Overrides Function GetSavedFrequency() As Double
        Return SavedFrequency
    End Function

    Protected Overrides Function GetSavedRMS() As Double
        Return SavedRMS
    End Function

    ''' <summary>
    ''' Asks the host whether the current window shows a deformed shape. The property is assigned
    ''' only when the answer differs from the stored flag, so its setter runs only on an actual
    ''' change.
    ''' </summary>
    Protected Overrides Sub CheckCurrentPWDataIsForForm()
        Dim isForThisForm As Boolean = CallBackDefinitions.IsCurrentDisplayDeformedShape()
        If isForThisForm <> _CurrentPWDataIsForForm Then
            Me.CurrentPWDataIsForForm = isForThisForm
        End If
    End Sub

    Protected Overrides Sub Apply(Optional fromOK As Boolean = False)

        ' Validation comes first, and on failure nothing is saved or drawn. When no view is
        ' attached, validation is skipped and the rest proceeds.
        If _View IsNot Nothing Then
            If Not ValidateView(_View) Then
                Exit Sub
            End If
        End If

        ' Runs before SaveSharedData, so the step values copied next are whatever this leaves in
        ' place.
        CheckStepNumber()

        ' Settings are saved before the empty-name check, so they persist for the next form even
        ' when there is nothing to display.
        SaveSharedData()

        If SavedSelectedCaseComboName Is Nothing OrElse SavedSelectedCaseComboName = "" Then
            Exit Sub
        End If

        ' The display call takes a flag rather than the enum, and the flag is True only for
        ' PhaseAngle.
        Dim isPhaseAngle As Boolean = (SavedSteadyStateType = eSteadyStateType.PhaseAngle)

        ' Stays 1 for envelopes, for combinations, for case types not listed below, and when the
        ' name does not resolve.
        Dim stepNumberToShow As Integer = 1 ' 1 is a safe step number default.
        Dim caseNumber As Integer
        Dim comboNumber As Integer
        If CallBackDefinitions.GetCaseOrCombo(Me.SavedSelectedCaseComboName, caseNumber, comboNumber) Then
            ' Only a case (comboNumber 0) in Steps mode picks a step, and each case type reads a
            ' different saved field. For example, a ResponseSpectrum case with saved mode 3 shows
            ' step 3, while a SteadyState case converts the saved frequency into a step number.
            If SavedMultiValueType = eMultiValueType.Steps AndAlso comboNumber = 0 Then
                Select Case SAPData.AnalysisCase(caseNumber).casetype
                    Case eCaseType.LinStatic, eCaseType.NLStatic, eCaseType.NonLinear, eCaseType.Movingload, eCaseType.Buckling
                        stepNumberToShow = SavedStepNumber
                    Case eCaseType.ResponseSpectrum, eCaseType.RespCombo
                        stepNumberToShow = SavedModeNumber
                    Case eCaseType.Modal, eCaseType.LinModHist, eCaseType.NLModalFNA, eCaseType.NLModFNA
                        ' note use of case number not combo number in case below.
                        stepNumberToShow = CallBackDefinitions.ConvertCaseXToStepNumber(caseNumber, SavedTimeStep)
                    Case eCaseType.SteadyState
                        stepNumberToShow = CallBackDefinitions.ConvertCaseXToStepNumber(caseNumber, SavedFrequency)
                    Case eCaseType.PowerSpectDen
                        stepNumberToShow = CallBackDefinitions.ConvertCaseXToStepNumber(caseNumber, SavedRMS)
                End Select
            End If

            'fix for when the user has used the multitextbox to select x and y values as entering "0" results in both being zero
            If _ContourRangeType = eContourRangeType.User AndAlso SavedContourMin = 0 AndAlso SavedContourMax = 0 Then
                ' Set through the property so the range selections and the min/max enabling
                ' refresh. The value is then copied into SavedContourRangeType because
                ' SaveSharedData has already run; the display call below therefore receives True
                ' for the auto-range flag.
                ContourRangeType = eContourRangeType.Auto
                SavedContourRangeType = _ContourRangeType
            End If

            ' Passes only Saved* values, so what is drawn is what the next form will open with.
            ' The range type goes as a Boolean that is True for Auto.
            CallBackDefinitions.DisplayDeformedShape(Me.SavedSelectedCaseComboName, isPhaseAngle, SavedPhaseAngle, SavedMultiValueType, _
                                                stepNumberToShow, SavedScalingType, SavedScaleFactor, SavedIsWireShadow, SavedIsCubicCurve, SavedDrawContoursOnObjects, _
                                                SavedIsContinuousContours, SavedContourComponent, SavedContourRangeType = eContourRangeType.Auto, SavedContourMin, SavedContourMax)
            ' With Auto scaling the host chooses the factor. Copying it into _ScaleFactor shows it
            ' on the form, but SavedScaleFactor keeps the previous value until the next Apply
            ' saves again.
            If SavedScalingType = eScalingType.Auto Then
                Dim currentScaleFactor As Double
                If CallBackDefinitions.GetCurrentDisplayDeformedShapeScaleFactor(currentScaleFactor) Then
                    _ScaleFactor.Value = currentScaleFactor
                End If
            End If

            ' Reached only when the name resolves to a case or combination, so an unknown name
            ' leaves the current-window flag as it was.
            CheckCurrentPWDataIsForForm()
        End If
    End Sub

    ''' <summary>
    ''' Copies every instance setting into the Shared fields. Apply calls this before drawing and
    ''' afterwards reads only the Saved* values.
    ''' </summary>
    Protected Overrides Sub SaveSharedData()
        SavedSelectedCaseComboName = _SelectedCaseComboName
        SavedSteadyStateType = _SteadyStateType
        SavedPhaseAngle = PhaseAngle.Value
        SavedMultiValueType = MultiValueType

        SavedStepNumber = _StepNumber.Value
        SavedModeNumber = _ModeNumber.Value
        SavedTimeStep = _TimeStep.Value
        SavedFrequency = _Frequency.Value
        SavedRMS = _RMS.Value

        SavedScalingType = ScalingType
        SavedScaleFactor = _ScaleFactor.Value

        SavedDrawContoursOnObjects = DrawContoursOnObjects
        SavedContourComponent = _ContourComponent
        SavedIsContinuousContours = _IsContinuousContours
        SavedContourRangeType = _ContourRangeType
        SavedContourMin = _ContourMin.Value
        SavedContourMax = _ContourMax.Value

        SavedIsWireShadow = _IsWireShadow
        SavedIsCubicCurve = _IsCubicCurve
    End Sub

    ''' <summary>
    ''' Re-evaluates CanExecute for Apply and re-raises the command property so its bindings
    ''' refresh.
    ''' </summary>
    Protected Overrides Sub UpdateApply()

        ApplyCommand.RaiseCanExecuteChanged()
        OnPropertyChanged("ApplyCommand")


    End Sub

    ''' <summary>
    ''' Same refresh as UpdateApply, for the OK command.
    ''' </summary>
    Protected Overrides Sub UpdateOK()
        OKCommand.RaiseCanExecuteChanged()
        OnPropertyChanged("OKCommand")
    End Sub


    Protected Overrides Sub UnitsWereChanged()
        ' just need this to update the cValue objects on the form.
        ' Any other measurement values on the form should be treated just like any other format/magnitude type value.
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, cValueDouble)(Function(obj As DisplayDeformedShapeViewModel) obj.PhaseAngle))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, cValueDouble)(Function(obj As DisplayDeformedShapeViewModel) obj.TimeStep))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, cValueDouble)(Function(obj As DisplayDeformedShapeViewModel) obj.Frequency))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, cValueDouble)(Function(obj As DisplayDeformedShapeViewModel) obj.ContourMin))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, cValueDouble)(Function(obj As DisplayDeformedShapeViewModel) obj.ContourMax))
        ' hack to make the textboxes display with the new units.
        ' forcing a uitn change doesn't seem to do this (at least not for PropertyNameStaysSame changed from a textchanged event)
        ' But we do update any "other" value objects on the form.
        _PhaseAngle.Value = _PhaseAngle.Value
        _TimeStep.Value = _TimeStep.Value
        _Frequency.Value = _Frequency.Value
        _ContourMin.Value = _ContourMin.Value
        _ContourMax.Value = _ContourMax.Value
    End Sub


    ''' <summary>
    ''' Sets every field to the same defaults as the Shared initializers but leaves the Saved*
    ''' values alone, so nothing persists until Apply. The selected case name is kept.
    ''' </summary>
    Private Sub ResetFormToDefaultValues()

        ' set saved value so on UI update, method that determines list name will find the correct state
        ' and will see the name already in the list, otherwise the list name wont be found and it will reset the saved case name.
        Dim savedCaseName As String = SavedSelectedCaseComboName
        Me.SavedSelectedCaseComboName = ""
        UpdateCaseComboNameList("")
        SavedSelectedCaseComboName = savedCaseName

        _SteadyStateType = eSteadyStateType.Magnitude

        _PhaseAngle.Value = 0.0
        _MultiValueType = eMultiValueType.Steps

        ' Step and mode go back to 1, and time, frequency and RMS to 0, matching the Shared
        ' initial values.
        _StepNumber.Value = 1
        _ModeNumber.Value = 1

        _TimeStep.Value = 0.0
        _Frequency.Value = 0.0
        _RMS.Value = 0.0

        _ScalingType = eScalingType.Auto
        _ScaleFactor.Value = 1.0

        ' Contours off with the Auto range makes UserContourRangeEnabled False, so the zeroed
        ' limits are shown disabled.
        _DrawContoursOnObjects = False
        _ContourComponent = eContourComponent.Ux
        _SelectedContourComponentName = cEnumTypeConverter.GetEnumDescription(_ContourComponent)
        _IsContinuousContours = False
        _ContourRangeType = eContourRangeType.Auto
        _ContourMin.Value = 0
        _ContourMax.Value = 0

        _IsWireShadow = False
        _IsCubicCurve = True

        ' The fields were written directly, so the bindings learn of the new values only through
        ' this call.
        OnPropertyChangedForReset()
    End Sub

    ''' <summary>
    ''' Announces every property a reset can affect, including those inherited from the base class,
    ''' in a single pass. Both reset methods rely on it because they skip the setters.
    ''' </summary>
    Private Sub OnPropertyChangedForReset()

        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, String)(Function(obj As DisplayDeformedShapeViewModel) obj.SelectedCaseComboName))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, List(Of String))(Function(obj As DisplayDeformedShapeViewModel) obj.CaseComboNameList))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.CaseOrComboExists))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.NoCaseOrComboExists))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ResetFormtoCurrentWindowSettingsIsEnabled))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, String)(Function(obj As DisplayDeformedShapeViewModel) obj.SelectedCaseComboName))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.SteadyStateCaseSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.SteadyStateMagnitudeSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.SteadyStatePhaseAngleSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.StagedConstructionCaseSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.StagedConstructionEnvelopesSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.StagedConstructionStepsSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.IsMultivalued))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.IsEnvelopes))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.IsStepNumber))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.IsModeNumber))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.IsTimeStep))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.IsFrequency))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.IsRMS))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, eMultiValueType)(Function(obj As DisplayDeformedShapeViewModel) obj.MultiValueType))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ShowStepNumberTextBox))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ShowModeNumberTextBox))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ShowTimeStepTextBox))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ShowFrequencyTextBox))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ShowRMSTextBox))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ShowUpDownButton))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, String)(Function(obj As DisplayDeformedShapeViewModel) obj.StepText))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, String)(Function(obj As DisplayDeformedShapeViewModel) obj.StepUnitsText))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.StepUnitsTextIsVisible))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, String)(Function(obj As DisplayDeformedShapeViewModel) obj.StagedConstructionStepLabel))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.IsNotModalCase))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.MultivaluedGroupBoxEnabled))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.MultiValueTypeIsEnvelope))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.MultiValueTypeIsSteps))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, eScalingType)(Function(obj As DisplayDeformedShapeViewModel) obj.ScalingType))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ScalingTypeAutoSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ScalingTypeUserSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.IsWireShadow))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.IsCubicCurve))

        ' Command states are re-evaluated and their properties re-raised, since the case and step
        ' values behind them may have changed.
        MoveUpCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, MoveUpDownCommandDelegate)(Function(obj As DisplayDeformedShapeViewModel) obj.MoveUpCommand))
        MoveDownCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, MoveUpDownCommandDelegate)(Function(obj As DisplayDeformedShapeViewModel) obj.MoveDownCommand))

        SetMultiValueTypeWhenNewCaseComboSelected()

        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.DrawContoursOnObjects))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.DrawContoursOnObjectsNotSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, String)(Function(obj As DisplayDeformedShapeViewModel) obj.SelectedContourComponentName))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.IsContinuousContours))

        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, cValueDouble)(Function(obj As DisplayDeformedShapeViewModel) obj.ContourMin))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, cValueDouble)(Function(obj As DisplayDeformedShapeViewModel) obj.ContourMax))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, eContourRangeType)(Function(obj As DisplayDeformedShapeViewModel) obj.ContourRangeType))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ContourRangeTypeAutoSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.ContourRangeTypeUserSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.UserContourRangeEnabled))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, Boolean)(Function(obj As DisplayDeformedShapeViewModel) obj.UserContourRangeNotEnabled))

        ' OK and Apply are refreshed last, after every input they may depend on has been
        ' announced.
        OKCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, OKCommandDelegate)(Function(obj As DisplayDeformedShapeViewModel) obj.OKCommand))
        ApplyCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, ApplyCommandDelegate)(Function(obj As DisplayDeformedShapeViewModel) obj.ApplyCommand))

    End Sub

    ''' <summary>
    ''' Pulls the current deformed-shape window's settings through GetCurrentDisplayDeformedShape
    ''' and loads them into the fields, reversing what Apply sends. The Saved* values are left as
    ''' they are until Apply.
    ''' </summary>
    Private Sub ResetFormToCurrentWindowSettings()

        Dim caseComboName As String = ""
        Dim isPhaseAngle As Boolean
        Dim currentPhaseAngle As Double
        Dim currentMultiValueType As eMultiValueType
        Dim currentStepNumber As Integer

        Dim currentScalingType As eScalingType
        Dim currentScaleFactor As Double

        Dim wireShadow As Boolean
        Dim cubicCurve As Boolean

        Dim drawContours As Boolean
        Dim contourComponent As eContourComponent
        Dim continuousContours As Boolean
        Dim isContourRangeAuto As Boolean
        Dim CMin As Double
        Dim CMax As Double

        CallBackDefinitions.GetCurrentDisplayDeformedShape(caseComboName, isPhaseAngle, currentPhaseAngle, currentMultiValueType, currentStepNumber, _
                                    currentScalingType, currentScaleFactor, wireShadow, cubicCurve, drawContours, _
                                    continuousContours, contourComponent, isContourRangeAuto, CMin, CMax)

        _SelectedCaseComboName = caseComboName

        ' The window reports only a phase-angle flag, so any other state maps to Magnitude.
        _SteadyStateType = eSteadyStateType.Magnitude
        If isPhaseAngle Then
            _SteadyStateType = eSteadyStateType.PhaseAngle
        End If

        _PhaseAngle.Value = currentPhaseAngle

        _MultiValueType = currentMultiValueType
        ' All step fields are reset first, so only the one matching the case type carries the
        ' window's value.
        _StepNumber.Value = 1
        _ModeNumber.Value = 1
        _TimeStep.Value = 0.0
        _Frequency.Value = 0.0
        _RMS.Value = 0.0

        Dim caseNumber As Integer
        Dim comboNumber As Integer
        ' Reverses Apply's mapping: the window's single step number goes back into the field for
        ' its case type. For example, a SteadyState case at step 5 sets Frequency to
        ' ConvertCaseStepNumberToX(case, 5). For a combination or an unresolved name, the fields
        ' keep the 1 and 0 set above.
        If CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, caseNumber, comboNumber) AndAlso comboNumber = 0 Then
            Select Case SAPData.AnalysisCase(caseNumber).casetype
                Case eCaseType.LinStatic, eCaseType.NLStatic, eCaseType.NonLinear, eCaseType.Movingload, eCaseType.Buckling
                    _StepNumber.Value = currentStepNumber
                ' For response spectrum cases the window's step number is the mode it shows.
                Case eCaseType.ResponseSpectrum, eCaseType.RespCombo
                    _ModeNumber.Value = currentStepNumber
                Case eCaseType.Modal, eCaseType.LinModHist, eCaseType.NLModalFNA, eCaseType.NLModFNA
                    _TimeStep.Value = CallBackDefinitions.ConvertCaseStepNumberToX(caseNumber, currentStepNumber)
                Case eCaseType.SteadyState
                    _Frequency.Value = CallBackDefinitions.ConvertCaseStepNumberToX(caseNumber, currentStepNumber)
                Case eCaseType.PowerSpectDen
                    _RMS.Value = CallBackDefinitions.ConvertCaseStepNumberToX(caseNumber, currentStepNumber)
            End Select
        End If

        _ScalingType = currentScalingType
        _ScaleFactor.Value = currentScaleFactor

        _DrawContoursOnObjects = drawContours
        _ContourComponent = contourComponent
        _SelectedContourComponentName = cEnumTypeConverter.GetEnumDescription(_ContourComponent)

        _IsContinuousContours = continuousContours
        ' The window reports the range as a Boolean, so False maps to User.
        If isContourRangeAuto Then
            _ContourRangeType = eContourRangeType.Auto
        Else
            _ContourRangeType = eContourRangeType.User
        End If
        _ContourMin.Value = CMin
        _ContourMax.Value = CMax

        _IsWireShadow = wireShadow
        _IsCubicCurve = cubicCurve

        ' Same notification pass as the default reset, because these fields were also written
        ' directly.
        OnPropertyChangedForReset()
    End Sub

    ''' <summary>
    ''' Handles the three unit-bearing text boxes of this form, passing each its Shared saved double
    ''' along with its value object. Any other property name goes to the base class, and a missing
    ''' text box returns False without doing anything.
    ''' </summary>
    Public Overrides Function SetTextBox(ByRef oneTextBox As TextBox, propertyName As String) As Boolean
        If oneTextBox Is Nothing Then
            Return False
        End If

        Dim vmDataType As Type = GetType(DisplayDeformedShapeViewModel)
        Select Case propertyName
            Case "ScaleFactor"
                Dim oneProperty As String = cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, cValueDouble)(Function(obj As DisplayDeformedShapeViewModel) obj.ScaleFactor)
                SetTextBoxDouble(oneTextBox, propertyName, vmDataType, oneProperty, SavedScaleFactor, _ScaleFactor)

                Return True
            Case "ContourMin"
                Dim oneProperty As String = cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, cValueDouble)(Function(obj As DisplayDeformedShapeViewModel) obj.ContourMin)
                SetTextBoxDouble(oneTextBox, propertyName, vmDataType, oneProperty, SavedContourMin, _ContourMin)

                Return True
            Case "ContourMax"
                Dim oneProperty As String = cReflectionHelper.GetPropertyName(Of DisplayDeformedShapeViewModel, cValueDouble)(Function(obj As DisplayDeformedShapeViewModel) obj.ContourMax)
                SetTextBoxDouble(oneTextBox, propertyName, vmDataType, oneProperty, SavedContourMax, _ContourMax)

                Return True
            Case Else
                Return MyBase.SetTextBox(oneTextBox, propertyName)
        End Select
    End Function


#End Region

End Class
