' Backs a dialog that displays joint reactions for a chosen load case or combination, either as
' arrows or as a table. The settings live in Shared Saved* fields, so a new instance starts from
' the last applied values: DoNewActions copies them in, and SaveSharedData copies the form back
' out when Apply runs. Apply turns the saved settings into a single step number based on the case
' type and passes everything to the DisplayJointReactions callback.
' ResetFormToCurrentWindowSettings works the other way: it reads the current window's settings and
' turns its step back into the matching form field. Both reset paths write backing fields
' directly, then OnPropertyChangedForReset raises the change notices the bound view needs.
Imports ZENLELIX.Core.UI
Imports ZENLELIX.Core.UI.ViewModelBase
Imports System.ComponentModel
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.ZENLELIXCommon.cReflectionHelper
Imports SAP2000UI.ViewModelBaseDisplayWithCaseComboSelection

Public Class DisplayJointReactionsViewModel
    Inherits ViewModelBaseDisplayWithCaseComboSelection
    ''' <summary>
    ''' The numeric values 1 and 2 are passed out through the DisplayJointReactions callback and
    ''' read back through GetCurrentDisplayJointReactions.
    ''' </summary>
    Enum eDisplayType As Integer
        <DisplayJointReactionsViewModel.cDescriptionAttribute("Arrows")> _
        Arrows = 1
        <DisplayJointReactionsViewModel.cDescriptionAttribute("Tabulated")> _
        Tabulated = 2
    End Enum

    ''' <summary>
    ''' Attaches a display text to each eDisplayType member; the MyType override reports
    ''' DisplayJointReactionsViewModel to cDescriptionAttributeBase as the owning type.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(DisplayJointReactionsViewModel)
            End Get
        End Property
    End Class

    Private _DisplayType As eDisplayType
    ''' <summary>
    ''' These Shared fields outlive any one instance, so the last applied settings carry over to the
    ''' next time the form is created. Only SaveSharedData writes them, apart from the brief
    ''' blanking of the name in ResetFormToDefaultValues.
    ''' </summary>
    Protected Shared SavedSelectedCaseComboName As String = ""
    Protected Shared SavedSteadyStateType As eSteadyStateType = eSteadyStateType.Magnitude
    Protected Shared SavedPhaseAngle As Double = 0.0
    Protected Shared SavedMultiValueType As eMultiValueType = eMultiValueType.Steps
    Protected Shared SavedStepNumber As Integer = 1
    Protected Shared SavedModeNumber As Integer = 1
    Protected Shared SavedTimeStep As Double = 0
    Protected Shared SavedFrequency As Double = 0
    Protected Shared SavedRMS As Double = 0
    Private Shared SavedDisplayType As eDisplayType = eDisplayType.Arrows

    ''' <summary>
    ''' Both constructors run DoNewActions after the base constructor. The parameterless one uses
    ''' eViewAction.None.
    ''' </summary>
    Public Sub New()
        MyBase.New(eViewAction.None)
        DoNewActions()
    End Sub

    Public Sub New(ByVal viewAction As eViewAction)
        MyBase.New(viewAction)
        DoNewActions()
    End Sub

    ''' <summary>
    ''' Only the case/combo name, steady-state type, multi-value type and display type are copied
    ''' into fields here; the numeric saved values reach the base class through the GetSaved*
    ''' overrides. The base call comes last, so it already sees these fields set.
    ''' </summary>
    Protected Overrides Sub DoNewActions()
        _SelectedCaseComboName = SavedSelectedCaseComboName
        _SteadyStateType = SavedSteadyStateType
        _MultiValueType = SavedMultiValueType
        _DisplayType = SavedDisplayType
        MyBase.DoNewActions()
    End Sub

    Protected Overrides Sub CreateViewNow()
        Me.CreateView(ViewEnum.DisplayJointReactions, Nothing)
    End Sub

    ''' <summary>
    ''' The setter raises notices for all three display-type properties, so the two Boolean
    ''' selectors bound to the same field refresh together.
    ''' </summary>
    Public Property DisplayType() As eDisplayType
        Get
            Return _DisplayType
        End Get
        Set(ByVal value As eDisplayType)
            _DisplayType = value
            OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, DisplayJointReactionsViewModel.eDisplayType)(Function(obj As DisplayJointReactionsViewModel) obj.DisplayType))
            OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.DisplayTypeTabulatedSelected))
            OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.DisplayTypeArrowsSelected))
        End Set
    End Property

    ''' <summary>
    ''' Derived from _DisplayType, so it stays in step with DisplayType and
    ''' DisplayTypeTabulatedSelected.
    ''' </summary>
    Public Property DisplayTypeArrowsSelected() As Boolean
        Get
            Return _DisplayType = eDisplayType.Arrows
        End Get
        Set(ByVal value As Boolean)
            ' Any assigned value, True or False, selects Arrows; Tabulated is chosen only through
            ' its own property or through DisplayType.
            _DisplayType = eDisplayType.Arrows
            OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, DisplayJointReactionsViewModel.eDisplayType)(Function(obj As DisplayJointReactionsViewModel) obj.DisplayType))
            OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.DisplayTypeTabulatedSelected))
            OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.DisplayTypeArrowsSelected))
        End Set
    End Property

    ''' <summary>
    ''' Mirror of DisplayTypeArrowsSelected: any assignment selects Tabulated and raises the same
    ''' three notices.
    ''' </summary>
    Public Property DisplayTypeTabulatedSelected() As Boolean
        Get
            Return _DisplayType = eDisplayType.Tabulated
        End Get
        Set(ByVal value As Boolean)
            _DisplayType = eDisplayType.Tabulated
            OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, DisplayJointReactionsViewModel.eDisplayType)(Function(obj As DisplayJointReactionsViewModel) obj.DisplayType))
            OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.DisplayTypeTabulatedSelected))
            OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.DisplayTypeArrowsSelected))
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new command object wrapping ResetFormToDefaultValues.
    ''' </summary>
    Public ReadOnly Property ResetFormToDefaultValuesCommand() As DelegateCommand
        Get
            Return New DelegateCommand(AddressOf ResetFormToDefaultValues)
        End Get
    End Property

    ''' <summary>
    ''' CanExecute always returns True, so this command is available whatever state the form is in.
    ''' </summary>
    Public Class ResetFormToCurrentWindowSettingsCommandDelegate
        Inherits DelegateCommand

        Public Sub New(ByVal action As System.Action)
            MyBase.New(action)
        End Sub

        Overrides Function CanExecute(ByVal parameter As Object) As Boolean
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Each read builds a new command object wrapping ResetFormToCurrentWindowSettings.
    ''' </summary>
    Public ReadOnly Property ResetFormToCurrentWindowSettingsCommand() As ResetFormToCurrentWindowSettingsCommandDelegate
        Get
            Return New ResetFormToCurrentWindowSettingsCommandDelegate(AddressOf ResetFormToCurrentWindowSettings)
        End Get
    End Property

    Public Overrides ReadOnly Property TranslationKey() As String
        Get
            Return "DisplayJointReactions"
        End Get
    End Property

    ''' <summary>
    ''' Label texts for the view; each one passes its English wording to GetTranslation.
    ''' </summary>
    Public ReadOnly Property txtDisplayJointReactions() As String
        Get
            Return GetTranslation("Display Joint Reactions")
        End Get
    End Property

    Public ReadOnly Property txtDisplayTypes() As String
        Get
            Return GetTranslation("Display Types")
        End Get
    End Property

    Public ReadOnly Property txtArrows() As String
        Get
            Return GetTranslation("Arrows")
        End Get
    End Property

    Public ReadOnly Property txtTabulated() As String
        Get
            Return GetTranslation("Tabulated")
        End Get
    End Property

    Public Overrides ReadOnly Property SAP2000HelpTopic() As eSAP2000HelpTopic
        Get
            Return eSAP2000HelpTopic.Display__Joint_Reactions
        End Get
    End Property

    Public Overrides ReadOnly Property ZENLELIXBridgeHelpTopic() As eZENLELIXBridgeHelpTopic
        Get
            Return eZENLELIXBridgeHelpTopic.Display__Joint_Reactions
        End Get
    End Property

    ''' <summary>
    ''' Returns False so the base class treats this form as not offering envelope max and min.
    ''' </summary>
    Protected Overrides Function IncludesEnvelopeMaxAndEnvelopeMin() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' These overrides give the base class this form's own Shared saved values, kept apart from
    ''' other forms derived from the same base.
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
    ''' Asks the host whether the current window shows joint reactions, then syncs
    ''' CurrentPWDataIsForForm with the answer.
    ''' </summary>
    Protected Overrides Sub CheckCurrentPWDataIsForForm()
        Dim displayJointReactions As Boolean = CallBackDefinitions.IsCurrentDisplayJointReactions.Invoke
        ' The property is assigned only when the answer differs from the backing field, so its
        ' setter runs only on an actual change.
        If displayJointReactions <> _CurrentPWDataIsForForm Then
            Me.CurrentPWDataIsForForm = displayJointReactions
        End If
    End Sub

    ''' <summary>
    ''' Runs only if there is no view or the view validates. The flow is: CheckStepNumber, then
    ''' SaveSharedData, then the display request is built from the Saved* values just written rather
    ''' than from the instance fields.
    ''' </summary>
    Protected Overrides Sub Apply(Optional ByVal fromOK As Boolean = False)
        Dim caseNumber As Integer
        Dim comboNumber As Integer
        Dim stepNumber As Integer
        If (_View Is Nothing OrElse ValidateView(_View)) Then
            CheckStepNumber()
            SaveSharedData()
            ' A Nothing or empty name sends nothing to the host and leaves CurrentPWDataIsForForm
            ' unchecked, though the shared values have already been saved.
            If Not SavedSelectedCaseComboName Is Nothing Then
                If SavedSelectedCaseComboName <> "" Then
                    ' Only the PhaseAngle steady-state type sets this flag; SavedPhaseAngle is
                    ' sent either way.
                    Dim isPhaseAngle As Boolean = SavedSteadyStateType = eSteadyStateType.PhaseAngle
                    ' Step 1 is sent for combos (comboNumber not 0), for any multi-value
                    ' type other than Steps, and for case types not listed below.
                    stepNumber = 1
                    ' If the name resolves to neither a case nor a combo, nothing is displayed. A
                    ' nonzero comboNumber marks a combo, and combos keep step 1.
                    If CallBackDefinitions.GetCaseOrCombo.Invoke(SavedSelectedCaseComboName, caseNumber, comboNumber) Then
                        ' Example: Steps selected, a case of type 3, SavedModeNumber 4 gives
                        ' stepNumber 4. The same case with any other multi-value type gives 1.
                        If SavedMultiValueType = eMultiValueType.Steps AndAlso comboNumber = 0 Then
                            Select Case SAPData.AnalysisCase(caseNumber).casetype
                                Case 1, 2, 4, 9, 13
                                    stepNumber = SavedStepNumber
                                Case 3, 10
                                    stepNumber = SavedModeNumber
                                Case 5, 6, 7, 8
                                    ' For case types 5 to 8, 11 and 12, the saved time step,
                                    ' frequency or RMS value is converted by the host into a step
                                    ' number for that case.
                                    stepNumber = CallBackDefinitions.ConvertCaseXToStepNumber.Invoke(caseNumber, SavedTimeStep)
                                Case 11
                                    stepNumber = CallBackDefinitions.ConvertCaseXToStepNumber.Invoke(caseNumber, SavedFrequency)
                                Case 12
                                    stepNumber = CallBackDefinitions.ConvertCaseXToStepNumber.Invoke(caseNumber, SavedRMS)
                            End Select
                        End If
                        ' Sends the name, phase-angle flag and angle, multi-value type, the
                        ' derived step and the display type in a single call.
                        CallBackDefinitions.DisplayJointReactions.Invoke(SavedSelectedCaseComboName, isPhaseAngle, SavedPhaseAngle, SavedMultiValueType, stepNumber, SavedDisplayType)
                        ' Re-checked after displaying, so CurrentPWDataIsForForm reflects the
                        ' window's new state.
                        CheckCurrentPWDataIsForForm()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the instance state into the Shared fields that later instances and Apply read.
    ''' PhaseAngle and MultiValueType are read through their properties; the other values come from
    ''' fields.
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
        SavedDisplayType = _DisplayType
    End Sub

    ''' <summary>
    ''' Refreshes CanExecute first, then raises a notice under the literal property name so bindings
    ''' re-read the command.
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
    ''' Raises notices only for the three unit-bearing values: PhaseAngle, TimeStep and Frequency.
    ''' StepNumber, ModeNumber and RMS are not included.
    ''' </summary>
    Protected Overrides Sub UnitsWereChanged()
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, cValueDouble)(Function(obj As DisplayJointReactionsViewModel) obj.PhaseAngle))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, cValueDouble)(Function(obj As DisplayJointReactionsViewModel) obj.TimeStep))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, cValueDouble)(Function(obj As DisplayJointReactionsViewModel) obj.Frequency))
        ' Each of these values is assigned to itself after the notices are raised.
        _PhaseAngle.Value = _PhaseAngle.Value
        _TimeStep.Value = _TimeStep.Value
        _Frequency.Value = _Frequency.Value
    End Sub

    ''' <summary>
    ''' Restores the default values into the fields only; the Shared saved values stay unchanged
    ''' until the next Apply.
    ''' </summary>
    Private Sub ResetFormToDefaultValues()
        ' The saved name is blanked while UpdateCaseComboNameList("") runs, then restored, so that
        ' call does not see the last applied name.
        Dim temp As String = SavedSelectedCaseComboName
        SavedSelectedCaseComboName = ""
        UpdateCaseComboNameList("")
        SavedSelectedCaseComboName = temp
        ' These defaults match the initial values of the Shared fields: Magnitude, angle 0, Steps,
        ' step and mode 1, time step, frequency and RMS 0, and Arrows.
        _SteadyStateType = eSteadyStateType.Magnitude
        _PhaseAngle.Value = 0.0
        _MultiValueType = eMultiValueType.Steps
        _StepNumber.Value = 1
        _ModeNumber.Value = 1
        _TimeStep.Value = 0
        _Frequency.Value = 0
        _RMS.Value = 0
        _DisplayType = eDisplayType.Arrows
        ' The fields were written directly and bypassed every setter, so the view learns of the
        ' changes only through this call.
        OnPropertyChangedForReset()
    End Sub

    ''' <summary>
    ''' Raises change notices for every property the view binds to that depends on the reset fields.
    ''' SelectedCaseComboName is raised twice, at the start and again after the enable flag.
    ''' </summary>
    Private Sub OnPropertyChangedForReset()
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, String)(Function(obj As DisplayJointReactionsViewModel) obj.SelectedCaseComboName))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, List(Of String))(Function(obj As DisplayJointReactionsViewModel) obj.CaseComboNameList))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.CaseOrComboExists))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.NoCaseOrComboExists))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.ResetFormtoCurrentWindowSettingsIsEnabled))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, String)(Function(obj As DisplayJointReactionsViewModel) obj.SelectedCaseComboName))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.SteadyStateCaseSelected))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.SteadyStateMagnitudeSelected))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.SteadyStatePhaseAngleSelected))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.StagedConstructionCaseSelected))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.StagedConstructionEnvelopesSelected))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.StagedConstructionStepsSelected))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.IsMultivalued))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.IsEnvelopes))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.IsStepNumber))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.IsModeNumber))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.IsTimeStep))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.IsFrequency))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.IsRMS))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, eMultiValueType)(Function(obj As DisplayJointReactionsViewModel) obj.MultiValueType))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.ShowStepNumberTextBox))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.ShowModeNumberTextBox))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.ShowTimeStepTextBox))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.ShowFrequencyTextBox))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.ShowRMSTextBox))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.ShowUpDownButton))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, String)(Function(obj As DisplayJointReactionsViewModel) obj.StepText))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, String)(Function(obj As DisplayJointReactionsViewModel) obj.StepUnitsText))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.StepUnitsTextIsVisible))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, String)(Function(obj As DisplayJointReactionsViewModel) obj.StagedConstructionStepLabel))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.IsNotModalCase))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.MultivaluedGroupBoxEnabled))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.MultiValueTypeIsEnvelope))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.MultiValueTypeIsSteps))
        ' Command CanExecute states are refreshed before each command's own property notice, so a
        ' rebinding sees the current state.
        MoveUpCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, MoveUpDownCommandDelegate)(Function(obj As DisplayJointReactionsViewModel) obj.MoveUpCommand))
        MoveDownCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, MoveUpDownCommandDelegate)(Function(obj As DisplayJointReactionsViewModel) obj.MoveDownCommand))
        ' Runs after the step-related notices and before the display-type and OK/Apply notices, so
        ' those later notices follow whatever this call changes.
        SetMultiValueTypeWhenNewCaseComboSelected()
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, eDisplayType)(Function(obj As DisplayJointReactionsViewModel) obj.DisplayType))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.DisplayTypeArrowsSelected))
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, Boolean)(Function(obj As DisplayJointReactionsViewModel) obj.DisplayTypeTabulatedSelected))
        OKCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, OKCommandDelegate)(Function(obj As DisplayJointReactionsViewModel) obj.OKCommand))
        ApplyCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(GetPropertyName(Of DisplayJointReactionsViewModel, ApplyCommandDelegate)(Function(obj As DisplayJointReactionsViewModel) obj.ApplyCommand))
    End Sub

    ''' <summary>
    ''' Pulls the current window's joint-reaction settings from the host and maps them back into the
    ''' form. Like the default reset, it leaves the Shared saved values untouched.
    ''' </summary>
    Private Sub ResetFormToCurrentWindowSettings()
        Dim SelectedCaseCombo As String = ""
        Dim isPhaseAngle As Boolean
        ' These locals share names with this class's PhaseAngle, MultiValueType and DisplayType
        ' properties and hide them inside this method, which is why the fields below are written
        ' through their underscore names.
        Dim PhaseAngle As Double
        Dim MultiValueType As eMultiValueType
        Dim CurrentStep As Integer
        Dim DisplayType As eDisplayType
        CallBackDefinitions.GetCurrentDisplayJointReactions.Invoke(SelectedCaseCombo, isPhaseAngle, PhaseAngle, MultiValueType, CurrentStep, DisplayType)
        _SelectedCaseComboName = SelectedCaseCombo
        ' The host returns only a Boolean for phase angle, so Magnitude is assumed unless that
        ' flag is set.
        _SteadyStateType = eSteadyStateType.Magnitude
        If isPhaseAngle Then _SteadyStateType = eSteadyStateType.PhaseAngle
        _PhaseAngle.Value = PhaseAngle
        _MultiValueType = MultiValueType
        ' All step-related values are first reset to their defaults; at most one is then filled
        ' from CurrentStep, depending on the case type.
        _StepNumber.Value = 1
        _ModeNumber.Value = 1
        _TimeStep.Value = 0
        _Frequency.Value = 0
        _RMS.Value = 0
        Dim caseNumber As Integer
        Dim comboNumber As Integer
        ' Unlike Apply, the case-type mapping here does not depend on the multi-value type. An
        ' unresolved name or a combo keeps every default.
        If CallBackDefinitions.GetCaseOrCombo.Invoke(_SelectedCaseComboName, caseNumber, comboNumber) Then
            If comboNumber = 0 Then
                Select Case SAPData.AnalysisCase(caseNumber).casetype
                    Case 1, 2, 4, 9, 13
                        _StepNumber.Value = CurrentStep
                    Case 3, 10
                        ' For case types 3 and 10, the window's step is the mode it shows.
                        _ModeNumber.Value = CurrentStep
                    Case 5, 6, 7, 8
                        ' Inverse of Apply's conversion: the host turns the window's step number
                        ' into a time-step, frequency or RMS value. For example, a type 11 case at
                        ' step 3 sets _Frequency to the host's value for that step.
                        _TimeStep.Value = CallBackDefinitions.ConvertCaseStepNumberToX.Invoke(caseNumber, CurrentStep)
                    Case 11
                        _Frequency.Value = CallBackDefinitions.ConvertCaseStepNumberToX.Invoke(caseNumber, CurrentStep)
                    Case 12
                        _RMS.Value = CallBackDefinitions.ConvertCaseStepNumberToX.Invoke(caseNumber, CurrentStep)
                End Select
            End If
        End If
        ' Display type is taken from the window in every case, including when the name does not
        ' resolve.
        _DisplayType = DisplayType
        OnPropertyChangedForReset()
    End Sub

    ''' <summary>
    ''' Returns False for a Nothing text box without calling the base method; otherwise the base
    ''' result is returned.
    ''' </summary>
    Public Overloads Overrides Function SetTextBox(ByRef oneTextBox As System.Windows.Controls.TextBox, ByVal propertyName As String) As Boolean
        If (oneTextBox Is Nothing) Then Return False
        Return MyBase.SetTextBox(oneTextBox, propertyName)
    End Function

End Class
