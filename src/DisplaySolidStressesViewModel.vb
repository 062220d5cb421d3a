' Backs a dialog that picks how stresses in solid elements are shown: the load case or
' combination, the stress component, how stresses are averaged, the contour range and some drawing
' options. Bound properties keep the choices in instance fields. Apply copies them into shared
' Saved fields and passes those saved values to CallBackDefinitions.DisplaySolidStresses.
' DoNewActions seeds each new instance from the shared fields, so the next opening of the form
' shows the last applied choices. Two reset commands write fields directly, either to built-in
' defaults or to the settings of the current display, and then raise change notifications for
' every bound property.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.Core.UI

Public Class DisplaySolidStressesViewModel
    Inherits ViewModelBaseDisplayWithCaseComboSelection

#Region "Associated Data"
    ''' <summary>
    ''' Instance state bound to the view. The setters below write these fields and raise
    ''' notifications, but the reset routines write them directly and then notify in bulk.
    ''' </summary>
    Private _ComponentStress As eComponentStress
    Private _ShowSMaxAndSMidAndSMinAsArrows As Boolean
    Private _StressAveraging As eStressAveraging
    Private _ContourRangeType As eContourRangeType
    ''' <summary>
    ''' Unlike the other fields, the two contour limits are not seeded in DoNewActions. SetTextBox
    ''' hands them to SetTextBoxDouble together with the matching shared saved value.
    ''' </summary>
    Private _ContourMin As cValueDouble
    Private _ContourMax As cValueDouble
    Private _ShowDeformedShape As Boolean
    Private _ShowContinuousContours As Boolean

    'Data to save for next call to form
    Protected Shared SavedSelectedCaseComboName As String = ""
    Protected Shared SavedSteadyStateType As eSteadyStateType = eSteadyStateType.Magnitude
    Protected Shared SavedPhaseAngle As Double = 0.0#
    Protected Shared SavedMultiValueType As eMultiValueType = eMultiValueType.Steps
    Protected Shared SavedStepNumber As Integer = 1
    Protected Shared SavedModeNumber As Integer = 1
    Protected Shared SavedTimeStep As Double = 0.0#
    Protected Shared SavedFrequency As Double = 0.0#
    Protected Shared SavedRMS As Double = 0.0#

    ''' <summary>
    ''' Shared saved state that only this form uses. The initial values here match the defaults that
    ''' ResetFormToDefaultValues writes back, apart from the contour limits, which that routine does
    ''' not touch.
    ''' </summary>
    Private Shared SavedComponentStress As eComponentStress = eComponentStress.S11
    Private Shared SavedShowSMaxAndSMidAndSMinAsArrows As Boolean
    Private Shared SavedStressAveraging As eStressAveraging = eStressAveraging.AtAllJoints
    Private Shared SavedContourRangeType As eContourRangeType = eContourRangeType.Auto
    Private Shared SavedContourMin As Double = 0.0#
    Private Shared SavedContourMax As Double = 0.0#
    Private Shared SavedShowDeformedShape As Boolean = False
    Private Shared SavedShowContinuousContours As Boolean = False

#End Region

    Private _FormIsLoading As Boolean = True

    ''' <summary>
    ''' Builds the view model with eViewAction.None and then runs the same seeding as the other
    ''' constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New(eViewAction.None)
        DoNewActions()
    End Sub

    Public Sub New(viewAction As eViewAction)
        MyBase.New(viewAction)
        DoNewActions()
    End Sub

    ''' <summary>
    ''' Seeds instance fields from the shared saved values before the base class runs its own setup.
    ''' This covers case name, steady-state type and multi-value type here, and stress options. It
    ''' also subscribes to area-section changes, so the existence flag is refreshed whenever the
    ''' model's solids change. Each instance adds its own handler.
    ''' </summary>
    Protected Overrides Sub DoNewActions()
        _SelectedCaseComboName = SavedSelectedCaseComboName
        _SteadyStateType = SavedSteadyStateType
        _MultiValueType = SavedMultiValueType

        _ComponentStress = SavedComponentStress
        _ShowSMaxAndSMidAndSMinAsArrows = SavedShowSMaxAndSMidAndSMinAsArrows
        _StressAveraging = SavedStressAveraging
        _ContourRangeType = SavedContourRangeType
        _ShowDeformedShape = SavedShowDeformedShape
        _ShowContinuousContours = SavedShowContinuousContours
        ' The handler re-runs UpdateAreaSectionFlags, which raises SolidSectionsExist again for
        ' the view.
        AddHandler Events.AreaSectionsChanged, AddressOf PropertiesChanged
        _FormIsLoading = True
        UpdateAreaSectionFlags()
        _FormIsLoading = False
        ' The base setup runs last, after the derived fields already hold the saved values.
        MyBase.DoNewActions()
    End Sub

    Protected Overrides Sub CreateViewNow()
        ' Asks for the view registered under ViewEnum.DisplaySolidStresses, with no extra
        ' argument.
        CreateView(ViewEnum.DisplaySolidStresses, Nothing)
    End Sub

    ''' <summary>
    ''' Because Visual Basic lets an attribute drop its "Attribute" suffix, the
    ''' &lt;cDescription(...)&gt; tags on the enums below resolve to this nested class. MyType ties
    ''' those descriptions to this view model type.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Public Sub New(Description As String)
            MyBase.New(Description)
        End Sub

        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(DisplaySolidStressesViewModel)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Stress components shown in the component selector. Values start at 1, and the chosen value
    ''' is passed unchanged to the display and read callbacks.
    ''' </summary>
    Public Enum eComponentStress
        <cDescription("S11")> _
        S11 = 1
        <cDescription("S22")> _
        S22 = 2
        <cDescription("S33")> _
        S33 = 3
        <cDescription("S12")> _
        S12 = 4
        <cDescription("S13")> _
        S13 = 5
        <cDescription("S23")> _
        S23 = 6
        <cDescription("SMax")> _
        SMax = 7
        <cDescription("SMid")> _
        SMid = 8
        <cDescription("SMin")> _
        SMin = 9
        <cDescription("SVM")> _
        SVM = 10
    End Enum

    ''' <summary>
    ''' Changing the component also notifies ShowSMaxAndSMidAndSMinAsArrowsIsVisible, because that
    ''' visibility depends only on which component is selected.
    ''' </summary>
    Public Property ComponentStress As eComponentStress
        Get
            Return _ComponentStress
        End Get
        Set(value As eComponentStress)
            _ComponentStress = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, eComponentStress)(Function(obj) obj.ComponentStress))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ShowSMaxAndSMidAndSMinAsArrowsIsVisible))
        End Set
    End Property

    Public Property ShowSMaxAndSMidAndSMinAsArrows As Boolean
        Get
            Return _ShowSMaxAndSMidAndSMinAsArrows
        End Get
        Set(value As Boolean)
            _ShowSMaxAndSMidAndSMinAsArrows = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ShowSMaxAndSMidAndSMinAsArrows))
        End Set
    End Property

    ''' <summary>
    ''' True only for SMax, SMid or SMin. For example S12 (4) gives False, so the arrows option is
    ''' hidden, while SMid (8) gives True.
    ''' </summary>
    Public ReadOnly Property ShowSMaxAndSMidAndSMinAsArrowsIsVisible As Boolean
        Get
            Return _ComponentStress = eComponentStress.SMax OrElse _ComponentStress = eComponentStress.SMid OrElse _ComponentStress = eComponentStress.SMin
        End Get
    End Property

    ''' <summary>
    ''' Averaging choices. OverObjectsAndGroups is the only one that enables the Set Groups command.
    ''' </summary>
    Public Enum eStressAveraging
        <cDescription("None")> _
        None = 1
        <cDescription("At All Joints")> _
        AtAllJoints = 2
        <cDescription("Over Objects and Groups")> _
        OverObjectsAndGroups = 3
    End Enum

    ''' <summary>
    ''' Besides the value, the setter notifies the three radio-button flags and the group command.
    ''' The command getter builds a new delegate each time, holding the current selection. Notifying
    ''' the command property makes bindings fetch a fresh delegate whose CanExecute matches the new
    ''' choice.
    ''' </summary>
    Public Property StressAveraging As eStressAveraging
        Get
            Return _StressAveraging
        End Get
        Set(value As eStressAveraging)
            _StressAveraging = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, eStressAveraging)(Function(obj) obj.StressAveraging))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.StressAveragingNoneSelected))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.StressAveragingAtAllJointsSelected))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.StressAveragingOverObjectsAndGroupsSelected))
            SetStressAveragingGroupsCommand.RaiseCanExecuteChanged()
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, SetStressAveragingGroupsCommandDelegate)(Function(obj) obj.SetStressAveragingGroupsCommand))
        End Set
    End Property

    ''' <summary>
    ''' These three flags are mutually exclusive views of _StressAveraging, suited to one-way
    ''' radio-button binding.
    ''' </summary>
    Public ReadOnly Property StressAveragingNoneSelected As Boolean
        Get
            Return _StressAveraging = eStressAveraging.None
        End Get
    End Property

    Public ReadOnly Property StressAveragingAtAllJointsSelected As Boolean
        Get
            Return _StressAveraging = eStressAveraging.AtAllJoints
        End Get
    End Property

    Public ReadOnly Property StressAveragingOverObjectsAndGroupsSelected As Boolean
        Get
            Return _StressAveraging = eStressAveraging.OverObjectsAndGroups
        End Get
    End Property

    Public Enum eContourRangeType
        <cDescription("Auto")> _
        Auto = 1
        <cDescription("User")> _
        User = 2
    End Enum

    ''' <summary>
    ''' Also notifies both radio flags, so the Auto and User buttons stay consistent when one is
    ''' set.
    ''' </summary>
    Public Property ContourRangeType As eContourRangeType
        Get
            Return _ContourRangeType
        End Get
        Set(value As eContourRangeType)
            _ContourRangeType = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, eContourRangeType)(Function(obj) obj.ContourRangeType))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ContourRangeTypeAutoSelected))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ContourRangeTypeUserSelected))
        End Set
    End Property

    ''' <summary>
    ''' Exactly one of the two flags is True for the two defined enum values.
    ''' </summary>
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
    ''' The attributes attach a display unit type, a unit-aware text converter and two validation
    ''' rules to this value. The same set is used on ContourMax.
    ''' </summary>
    <UnitType(CType(43, cDisplayUnit.eType))> _
   <MultiValueConverter(GetType(TextBoxUnitConverter))> _
   <Validation(GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule))> _
    Public Property ContourMin As cValueDouble
        Get
            Return _ContourMin
        End Get
        Set(value As cValueDouble)
            ' Replacing the cValueDouble object itself raises a notification. Changes made only to
            ' its Value go through UnitsWereChanged or the reset routines instead.
            _ContourMin = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, cValueDouble)(Function(obj) obj.ContourMin))
        End Set
    End Property

    <UnitType(CType(43, cDisplayUnit.eType))> _
   <MultiValueConverter(GetType(TextBoxUnitConverter))> _
   <Validation(GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule))> _
    Public Property ContourMax As cValueDouble
        Get
            Return _ContourMax
        End Get
        Set(value As cValueDouble)
            _ContourMax = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, cValueDouble)(Function(obj) obj.ContourMax))
        End Set
    End Property

    Public Property ShowDeformedShape As Boolean
        Get
            Return _ShowDeformedShape
        End Get
        Set(value As Boolean)
            _ShowDeformedShape = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ShowDeformedShape))
        End Set
    End Property

    Public Property ShowContinuousContours As Boolean
        Get
            Return _ShowContinuousContours
        End Get
        Set(value As Boolean)
            _ShowContinuousContours = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ShowContinuousContours))
        End Set
    End Property

    ''' <summary>
    ''' Cached answer to whether any live solid object exists. UpdateAreaSectionFlags is the only
    ''' routine here that recomputes it.
    ''' </summary>
    Private m_SolidSectionsExist As Boolean

    Public ReadOnly Property SolidSectionsExist As Boolean
        Get
            Return m_SolidSectionsExist
        End Get
    End Property

    ''' <summary>
    ''' Target of the AreaSectionsChanged event subscribed in DoNewActions.
    ''' </summary>
    Protected Sub PropertiesChanged()
        UpdateAreaSectionFlags()
    End Sub

    ''' <summary>
    ''' Refreshes the shared solid object and property arrays through callbacks, then scans the
    ''' objects. The array is 1-based, so the loop runs from 1 to the count. It stops at the first
    ''' object marked alive. With a count of 0 the loop body never runs and the flag stays False.
    ''' </summary>
    Private Sub UpdateAreaSectionFlags()
        CallBackDefinitions.GetSolidObjects(SAPData.NumberSolidObjects, SAPData.SolidObjects)
        CallBackDefinitions.GetSolidProps(SAPData.NumberSolidProps, SAPData.SolidProp)
        m_SolidSectionsExist = False
        For I = 1 To SAPData.NumberSolidObjects
            If SAPData.SolidObjects(I).alive Then
                m_SolidSectionsExist = True
                Exit For
            End If
        Next I
        ' Raised every time, even if the value did not change, so bindings always re-read it after
        ' a refresh.
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.SolidSectionsExist))
    End Sub

    ''' <summary>
    ''' The Set Groups button only opens the group-name selection through the callback. It changes
    ''' no state in this class.
    ''' </summary>
    Private Sub SetStressAveragingGroups()
        CallBackDefinitions.SelectGroupNames()
    End Sub

#Region "Commands"

    ''' <summary>
    ''' A new delegate is made on each read, holding the current OverObjectsAndGroups flag. Its
    ''' enabled state therefore only changes when the view re-reads this property after a
    ''' notification.
    ''' </summary>
    Public ReadOnly Property SetStressAveragingGroupsCommand As SetStressAveragingGroupsCommandDelegate
        Get
            Return New SetStressAveragingGroupsCommandDelegate(AddressOf SetStressAveragingGroups, StressAveragingOverObjectsAndGroupsSelected)
        End Get
    End Property

    ''' <summary>
    ''' CanExecute ignores its parameter and returns the flag captured when the delegate was built.
    ''' </summary>
    Public Class SetStressAveragingGroupsCommandDelegate
        Inherits DelegateCommand

        Private _stressAveragingOverObjectsAndGroupsSelected As Boolean

        Public Sub New(action As Action, stressAveragingOverObjectsAndGroupsSelected As Boolean)
            MyBase.New(action)
            _stressAveragingOverObjectsAndGroupsSelected = stressAveragingOverObjectsAndGroupsSelected
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return _stressAveragingOverObjectsAndGroupsSelected
        End Function
    End Class

    ''' <summary>
    ''' Plain delegate command that restores the built-in defaults.
    ''' </summary>
    Public ReadOnly Property ResetFormToDefaultValuesCommand As ViewModelBase.DelegateCommand
        Get
            Return New ViewModelBase.DelegateCommand(AddressOf ResetFormToDefaultValues)
        End Get
    End Property

    ''' <summary>
    ''' Always enabled, because CanExecute returns True unconditionally.
    ''' </summary>
    Public ReadOnly Property ResetFormToCurrentWindowSettingsCommand As ResetFormToCurrentWindowSettingsCommandDelegate
        Get
            Return New ResetFormToCurrentWindowSettingsCommandDelegate(AddressOf ResetFormToCurrentWindowSettings)
        End Get
    End Property

    Public Class ResetFormToCurrentWindowSettingsCommandDelegate
        Inherits DelegateCommand

        Public Sub New(action As Action)
            MyBase.New(action)
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function
    End Class

#End Region

#Region "Translation"

    ''' <summary>
    ''' Key that groups this form's strings for GetTranslation.
    ''' </summary>
    Public Overrides ReadOnly Property TranslationKey As String
        Get
            Return "DisplaySolidStresses"
        End Get
    End Property

    ''' <summary>
    ''' Each txt property passes its English text to GetTranslation, and the view binds to these for
    ''' labels.
    ''' </summary>
    Public ReadOnly Property txtDisplaySolidStresses As String
        Get
            Return GetTranslation("Display Solid Stresses")
        End Get
    End Property

    Public ReadOnly Property txtContourRange As String
        Get
            Return GetTranslation("Contour Range")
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

    Public ReadOnly Property txtStressAveraging As String
        Get
            Return GetTranslation("Stress Averaging")
        End Get
    End Property

    Public ReadOnly Property txtAtAllJoints As String
        Get
            Return GetTranslation("At All Joints")
        End Get
    End Property

    Public ReadOnly Property txtOverObjectsAndGroups As String
        Get
            Return GetTranslation("Over Objects and Groups")
        End Get
    End Property

    Public ReadOnly Property txtSetGroups As String
        Get
            Return GetTranslation("Set Groups...")
        End Get
    End Property

    Public ReadOnly Property txtMiscellaneousOptions As String
        Get
            Return GetTranslation("Miscellaneous Options")
        End Get
    End Property

    Public ReadOnly Property txtShowDeformedShape As String
        Get
            Return GetTranslation("Show Deformed Shape")
        End Get
    End Property

    Public ReadOnly Property txtShowContinuousContours As String
        Get
            ' The label text includes the parenthetical, so the translation lookup uses the whole
            ' string.
            Return GetTranslation("Show Continuous Contours (Enhanced Graphics)")
        End Get
    End Property

    Public ReadOnly Property txtComponent As String
        Get
            Return GetTranslation("Component")
        End Get
    End Property

    ''' <summary>
    ''' Labels for the component selector.
    ''' </summary>
    Public ReadOnly Property txtS11 As String
        Get
            Return GetTranslation("S11")
        End Get
    End Property

    Public ReadOnly Property txtS22 As String
        Get
            Return GetTranslation("S22")
        End Get
    End Property

    Public ReadOnly Property txtS33 As String
        Get
            Return GetTranslation("S33")
        End Get
    End Property

    Public ReadOnly Property txtS12 As String
        Get
            Return GetTranslation("S12")
        End Get
    End Property

    Public ReadOnly Property txtSMax As String
        Get
            Return GetTranslation("SMax")
        End Get
    End Property

    Public ReadOnly Property txtSMin As String
        Get
            Return GetTranslation("SMin")
        End Get
    End Property

    Public ReadOnly Property txtSVM As String
        Get
            Return GetTranslation("SVM")
        End Get
    End Property

#End Region

#Region "InteropSupport"
    ''' <summary>
    ''' Help-topic identifiers are fixed numeric values cast to the help enums.
    ''' </summary>
    Public Overrides ReadOnly Property SAP2000HelpTopic As eSAP2000HelpTopic
        Get
            Return CType(608, eSAP2000HelpTopic)
        End Get
    End Property

    Public Overrides ReadOnly Property ZENLELIXBridgeHelpTopic As eZENLELIXBridgeHelpTopic
        Get
            Return CType(671, eZENLELIXBridgeHelpTopic)
        End Get
    End Property

    ''' <summary>
    ''' Returning True tells the base class to include envelope max and envelope min among the
    ''' multi-value choices for this form.
    ''' </summary>
    Protected Overrides Function IncludesEnvelopeMaxAndEnvelopeMin() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The GetSaved overrides let the shared base class read this class's own shared fields. Each
    ''' dialog class therefore restores its own last selection rather than another form's.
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
    ''' Asks the host whether the current display was produced by this form. The property is set
    ''' only when that answer differs from the cached field, so an unchanged result assigns nothing.
    ''' </summary>
    Protected Overrides Sub CheckCurrentPWDataIsForForm()
        Dim ThisForm As Boolean = CallBackDefinitions.IsCurrentDisplaySolidStresses()
        If ThisForm = _CurrentPWDataIsForForm Then
            Return
        End If
        CurrentPWDataIsForForm = ThisForm
    End Sub

    ''' <summary>
    ''' Applies only when there is no view, or the view passes validation. The step number is
    ''' checked first. Current values are then saved to the shared fields before anything is
    ''' displayed, so they persist even if the early returns below stop the display.
    ''' </summary>
    Protected Overrides Sub Apply(Optional ByVal fromOK As Boolean = False)
        If _View Is Nothing OrElse ValidateView(_View) Then
            CheckStepNumber()
            SaveSharedData()
            ' With no case or combination selected there is nothing to display. Both Nothing and
            ' an empty name end here, after saving.
            If SavedSelectedCaseComboName Is Nothing Then
                Return
            Else
                If SavedSelectedCaseComboName = "" Then
                    Return
                End If
            End If
            Dim Phaserequired As Boolean = SavedSteadyStateType = ViewModelBaseDisplayWithCaseComboSelection.eSteadyStateType.PhaseAngle
            ' stepNumberToShow stays 1 for combos (combo <> 0) and whenever the multi-value type is
            ' not Steps; only a single case shown by steps gets a specific number.
            Dim stepNumberToShow As Integer = 1
            Dim casenum, combo As Integer
            ' GetCaseOrCombo splits the name into a case number or a combination number. A nonzero
            ' combo marks a combination. If the lookup fails, nothing is displayed.
            If CallBackDefinitions.GetCaseOrCombo(SavedSelectedCaseComboName, casenum, combo) Then
                If SavedMultiValueType = ViewModelBaseDisplayWithCaseComboSelection.eMultiValueType.Steps AndAlso combo = 0 Then
                    ' The case type decides which saved input supplies the step. Types 1, 2, 4, 9
                    ' and 13 use the step number, and types 3 and 10 use the mode number. Types 5
                    ' to 8, 11 and 12 convert a saved x-value (time step, frequency or RMS) to a
                    ' step through a callback. Any other type keeps 1. For example, a type 3 case
                    ' with saved mode 4 shows step 4.
                    Select Case SAPData.AnalysisCase(casenum).casetype
                        Case 1, 2, 4, 9, 13
                            stepNumberToShow = SavedStepNumber
                        Case 3, 10
                            stepNumberToShow = SavedModeNumber
                        Case 5, 6, 7, 8
                            stepNumberToShow = CallBackDefinitions.ConvertCaseXToStepNumber(casenum, SavedTimeStep)
                        Case 11
                            stepNumberToShow = CallBackDefinitions.ConvertCaseXToStepNumber(casenum, SavedFrequency)
                        Case 12
                            stepNumberToShow = CallBackDefinitions.ConvertCaseXToStepNumber(casenum, SavedRMS)
                    End Select
                End If
                ' A user range with both limits at 0.0 is treated as unset. The code switches to
                ' Auto through the property, which also updates the radio buttons, and saves that
                ' choice again. Limits of 0.0 and 5.0 stay User.
                If _ContourRangeType = eContourRangeType.User Then
                    If SavedContourMin = 0.0# AndAlso SavedContourMax = 0.0# Then
                        ContourRangeType = eContourRangeType.Auto
                        SavedContourRangeType = _ContourRangeType
                    End If
                End If
                Dim CRauto As Boolean
                If _ContourRangeType = eContourRangeType.Auto Then
                    CRauto = True
                Else
                    CRauto = False
                End If
                ' All display arguments come from the shared saved values, except the auto-range
                ' flag and the step computed above.
                CallBackDefinitions.DisplaySolidStresses(SavedSelectedCaseComboName, Phaserequired, SavedPhaseAngle, _
                                                      SavedMultiValueType, stepNumberToShow, CRauto, SavedContourMin, SavedContourMax, _
                                                      SavedStressAveraging, SavedShowDeformedShape, _
                                                      SavedShowContinuousContours, SavedComponentStress, SavedShowSMaxAndSMidAndSMinAsArrows)
                ' Refreshes whether the host's current display now belongs to this form.
                CheckCurrentPWDataIsForForm()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies bound state into the shared fields. The cValueDouble and integer-value fields are
    ''' read through .Value, so they must already hold objects at this point.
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

        SavedComponentStress = _ComponentStress
        SavedShowSMaxAndSMidAndSMinAsArrows = _ShowSMaxAndSMidAndSMinAsArrows
        SavedStressAveraging = _StressAveraging
        SavedContourRangeType = _ContourRangeType
        SavedContourMin = _ContourMin.Value
        SavedContourMax = _ContourMax.Value
        SavedShowDeformedShape = _ShowDeformedShape
        SavedShowContinuousContours = _ShowContinuousContours
    End Sub

    ''' <summary>
    ''' Re-evaluates Apply's enabled state and notifies the command by its literal property name.
    ''' </summary>
    Protected Overrides Sub UpdateApply()
        ApplyCommand.RaiseCanExecuteChanged()
        OnPropertyChanged("ApplyCommand")
    End Sub

    Protected Overrides Sub UpdateOK()
        OKCommand.RaiseCanExecuteChanged()
        OnPropertyChanged("OKCommand")
    End Sub

    ''' <summary>
    ''' Notifies the unit-bearing values first. Each Value is then assigned to itself, so its setter
    ''' runs again under the new units. Step and mode numbers are not included here.
    ''' </summary>
    Protected Overrides Sub UnitsWereChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, cValueDouble)(Function(obj) obj.PhaseAngle))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, cValueDouble)(Function(obj) obj.TimeStep))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, cValueDouble)(Function(obj) obj.Frequency))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, cValueDouble)(Function(obj) obj.ContourMin))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, cValueDouble)(Function(obj) obj.ContourMax))
        PhaseAngle.Value = PhaseAngle.Value
        TimeStep.Value = TimeStep.Value
        Frequency.Value = Frequency.Value
        ContourMin.Value = ContourMin.Value
        ContourMax.Value = ContourMax.Value
    End Sub


    ''' <summary>
    ''' Blanks the shared case name while the case list is rebuilt, so GetSavedSelectedCaseComboName
    ''' returns an empty name during that call. The saved name is restored afterwards, so the last
    ''' applied case is still remembered for the next opening.
    ''' </summary>
    Private Sub ResetFormToDefaultValues()
        Dim s = SavedSelectedCaseComboName
        SavedSelectedCaseComboName = ""
        UpdateCaseComboNameList("")
        SavedSelectedCaseComboName = s
        ' Fields are written directly, bypassing the setters, so OnPropertyChangedForReset must
        ' run afterwards or the view would keep showing old values. Contour limits are left
        ' unchanged.
        _SteadyStateType = eSteadyStateType.Magnitude
        _PhaseAngle.Value = 0.0
        _MultiValueType = eMultiValueType.Steps
        _StepNumber.Value = 1
        _ModeNumber.Value = 1
        _TimeStep.Value = 0.0
        _Frequency.Value = 0.0
        _RMS.Value = 0.0

        _ComponentStress = eComponentStress.S11
        _ShowSMaxAndSMidAndSMinAsArrows = False
        _StressAveraging = eStressAveraging.AtAllJoints
        _ContourRangeType = eContourRangeType.Auto
        _ShowDeformedShape = False
        _ShowContinuousContours = False

        ' Recomputes the solid-existence flag, because the model may have changed since the form
        ' opened.
        UpdateAreaSectionFlags()
        OnPropertyChangedForReset()
    End Sub

    ''' <summary>
    ''' Raises change notifications for every property the view binds to, grouped by case selection,
    ''' multi-value controls, stress options and OK/Apply. It is used by both reset routines because
    ''' they write fields without going through the setters.
    ''' </summary>
    Private Sub OnPropertyChangedForReset()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, String)(Function(obj) obj.SelectedCaseComboName))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, List(Of String))(Function(obj) obj.CaseComboNameList))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.CaseOrComboExists))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.NoCaseOrComboExists))

        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ResetFormtoCurrentWindowSettingsIsEnabled))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, String)(Function(obj) obj.SelectedCaseComboName))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.SteadyStateCaseSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.SteadyStateMagnitudeSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.SteadyStatePhaseAngleSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.StagedConstructionCaseSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.StagedConstructionEnvelopesSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.StagedConstructionStepsSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.IsMultivalued))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.IsEnvelopes))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.IsStepNumber))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.IsModeNumber))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.IsTimeStep))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.IsFrequency))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.IsRMS))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, eMultiValueType)(Function(obj) obj.MultiValueType))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ShowStepNumberTextBox))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ShowModeNumberTextBox))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ShowTimeStepTextBox))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ShowFrequencyTextBox))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ShowRMSTextBox))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ShowUpDownButton))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, String)(Function(obj) obj.StepText))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, String)(Function(obj) obj.StepUnitsText))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.StepUnitsTextIsVisible))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, String)(Function(obj) obj.StagedConstructionStepLabel))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.IsNotModalCase))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.MultivaluedGroupBoxEnabled))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.MultiValueTypeIsEnvelope))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.MultiValueTypeIsEnvelopeMax))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.MultiValueTypeIsEnvelopeMin))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.MultiValueTypeIsSteps))
        ' The move up/down commands are re-evaluated and notified here so their enabled state
        ' follows the reset step values.
        MoveUpCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, MoveUpDownCommandDelegate)(Function(obj) obj.MoveUpCommand))
        MoveDownCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, MoveUpDownCommandDelegate)(Function(obj) obj.MoveDownCommand))
        ' Lets the base class adjust the multi-value type for the case now selected, after the
        ' selection notifications above.
        SetMultiValueTypeWhenNewCaseComboSelected()

        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, eComponentStress)(Function(obj) obj.ComponentStress))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ShowSMaxAndSMidAndSMinAsArrows))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ShowSMaxAndSMidAndSMinAsArrowsIsVisible))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, eStressAveraging)(Function(obj) obj.StressAveraging))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.StressAveragingNoneSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.StressAveragingAtAllJointsSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.StressAveragingOverObjectsAndGroupsSelected))
        ' Same new-delegate-then-notify pattern as the StressAveraging setter, so Set Groups
        ' becomes enabled or disabled to match the reset averaging choice.
        SetStressAveragingGroupsCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, SetStressAveragingGroupsCommandDelegate)(Function(obj) obj.SetStressAveragingGroupsCommand))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, eContourRangeType)(Function(obj) obj.ContourRangeType))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ContourRangeTypeAutoSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ContourRangeTypeUserSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, cValueDouble)(Function(obj) obj.ContourMax))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, cValueDouble)(Function(obj) obj.ContourMin))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ShowDeformedShape))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, Boolean)(Function(obj) obj.ShowContinuousContours))

        ' OK and Apply come last, after every input they may depend on has been notified.
        OKCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, OKCommandDelegate)(Function(obj) obj.OKCommand))
        ApplyCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, ApplyCommandDelegate)(Function(obj) obj.ApplyCommand))
    End Sub

    ''' <summary>
    ''' Reads the settings of the display currently shown through a callback and loads them into the
    ''' form. The local variables share names with properties of this class and shadow them in this
    ''' method. That is why the assignments below use the underscored fields.
    ''' </summary>
    Private Sub ResetFormToCurrentWindowSettings()
        Dim CaseComboName As String = ""
        Dim PhaseAngleRequired As Boolean
        Dim PhaseAngleValue As Double
        Dim MultiValueType As eMultiValueType
        Dim StepNumber As Integer
        Dim ContourRangeAuto As Boolean
        Dim ContourMin, ContourMax As Double
        Dim StressAveraging As eStressAveraging
        Dim ShowDeformedShape, ShowContinuousContours As Boolean
        Dim ComponentStress As eComponentStress
        Dim ShowSMaxAndSMidAndSMinAsArrows As Boolean
        CallBackDefinitions.GetCurrentDisplaySolidStresses(CaseComboName, PhaseAngleRequired, PhaseAngleValue, _
                                               MultiValueType, StepNumber, ContourRangeAuto, ContourMin, ContourMax, _
                                               StressAveraging, ShowDeformedShape, ShowContinuousContours, _
                                               ComponentStress, ShowSMaxAndSMidAndSMinAsArrows)
        _SelectedCaseComboName = CaseComboName
        _SteadyStateType = eSteadyStateType.Magnitude
        If PhaseAngleRequired Then
            _SteadyStateType = eSteadyStateType.PhaseAngle
        End If
        ' Step, mode, time, frequency and RMS start at their defaults. Only the one that matches
        ' the case type below receives the returned step, and a combination keeps all defaults.
        _PhaseAngle.Value = PhaseAngleValue
        _MultiValueType = MultiValueType
        _StepNumber.Value = 1
        _ModeNumber.Value = 1
        _TimeStep.Value = 0.0
        _Frequency.Value = 0.0
        _RMS.Value = 0.0
        Dim casenum, combo As Integer
        If CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, casenum, combo) Then
            If combo = 0 Then
                ' Mirror of the mapping in Apply, using the same case-type groups. Here a step
                ' number is converted back to an x-value, whereas Apply converts an x-value to a
                ' step. For example, a type 11 case at step 3 sets _Frequency to the callback's
                ' value for step 3.
                Select Case SAPData.AnalysisCase(casenum).casetype
                    Case 1, 2, 4, 9, 13
                        _StepNumber.Value = StepNumber
                    Case 3, 10
                        _ModeNumber.Value = StepNumber
                    Case 5, 6, 7, 8
                        _TimeStep.Value = CallBackDefinitions.ConvertCaseStepNumberToX(casenum, StepNumber)
                    Case 11
                        _Frequency.Value = CallBackDefinitions.ConvertCaseStepNumberToX(casenum, StepNumber)
                    Case 12
                        _RMS.Value = CallBackDefinitions.ConvertCaseStepNumberToX(casenum, StepNumber)
                End Select
            End If
        End If
        ' The host returns a Boolean for the range, which maps back to the two-value enum.
        If ContourRangeAuto Then
            _ContourRangeType = eContourRangeType.Auto
        Else
            _ContourRangeType = eContourRangeType.User
        End If
        _ContourMin.Value = ContourMin
        _ContourMax.Value = ContourMax
        _StressAveraging = StressAveraging
        _ShowDeformedShape = ShowDeformedShape
        _ShowContinuousContours = ShowContinuousContours
        _ComponentStress = ComponentStress
        _ShowSMaxAndSMidAndSMinAsArrows = ShowSMaxAndSMidAndSMinAsArrows
        ' All fields were written directly, so every bound property is notified in one pass.
        OnPropertyChangedForReset()
    End Sub

    ''' <summary>
    ''' Handles only the two contour limit boxes. It returns False for a missing TextBox, returns
    ''' True when it handled a box, and passes any other property name to the base class.
    ''' </summary>
    Public Overrides Function SetTextBox(ByRef oneTextBox As TextBox, propertyName As String) As Boolean
        If oneTextBox Is Nothing Then
            Return False
        Else
            Select Case propertyName
                Case "ContourMin"
                    ' Passes the shared saved limit and the instance field for this box to
                    ' SetTextBoxDouble. This is where the contour limits meet their saved values,
                    ' since DoNewActions does not copy them.
                    SetTextBoxDouble(oneTextBox, propertyName, GetType(DisplaySolidStressesViewModel), _
                                     cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, cValueDouble)(Function(obj) obj.ContourMin), _
                                     SavedContourMin, _ContourMin)
                    Return True
                Case "ContourMax"
                    SetTextBoxDouble(oneTextBox, propertyName, GetType(DisplaySolidStressesViewModel), _
                                     cReflectionHelper.GetPropertyName(Of DisplaySolidStressesViewModel, cValueDouble)(Function(obj) obj.ContourMax), _
                                     SavedContourMax, _ContourMax)
                    Return True
                Case Else
                    Return MyBase.SetTextBox(oneTextBox, propertyName)
            End Select
        End If
    End Function


#End Region

End Class
