' Backs display forms where the user picks an analysis case or combo that has results, then
' chooses how multivalued output is shown: an envelope (plain, max or min) or one step, mode,
' time, frequency or RMS value. The selected name is resolved on each read by
' CallBackDefinitions.GetCaseOrCombo into an index into SAPData.AnalysisCase (when comboNumber is
' 0) or SAPData.Combo, and nearly every derived flag is recomputed from that index and its
' casetype rather than cached. DoNewActions fills the name list before CreateViewNow builds the
' view, then picks a default multi-value type and subscribes to model events. Setting
' SelectedCaseComboName raises change notices for every derived property and then calls
' SetMultiValueTypeWhenNewCaseComboSelected, which may change MultiValueType and snap the step
' values. Subclasses supply saved values, the view and the OK and PW checks through the
' MustOverride members.
Option Strict On

Imports System.Windows.Controls
Imports ZENLELIX.Core.UI
Imports ZENLELIX.ZENLELIXCommon
Imports System.ComponentModel
Imports System.Linq.Expressions

Public MustInherit Class ViewModelBaseDisplayWithCaseComboSelection
  Inherits ViewModelBaseDisplay

#Region " Declaration "

#Region " Members "

  ''' <summary>
  ''' Created empty and never replaced; UpdateCaseComboNameList clears and refills it in place, so
  ''' callers only ever see copies through CaseComboNameList.
  ''' </summary>
  Protected _CaseComboNameList As List(Of String) = New List(Of String)
  ''' <summary>
  ''' Nothing or an empty string means no case or combo is selected; CaseOrComboExists, OKCommand
  ''' and ApplyCommand all test for both.
  ''' </summary>
  Protected _SelectedCaseComboName As String

  ''' <summary>
  ''' Magnitude is the first member of eSteadyStateType with value 0, so an unset field reads as
  ''' Magnitude.
  ''' </summary>
  Protected _SteadyStateType As eSteadyStateType

  Protected _PhaseAngle As cValueDouble

  ''' <summary>
  ''' eMultiValueType starts at 1, so until a value is assigned this field holds 0, which matches no
  ''' member, and every MultiValueTypeIs* flag and Show* flag reads False.
  ''' </summary>
  Protected _MultiValueType As eMultiValueType
  ''' <summary>
  ''' These value holders are not created in this class. SetMultiValueTypeWhenNewCaseComboSelected,
  ''' MoveUpDown and StepUnitsText dereference them, so they must be assigned before those run for a
  ''' case that uses them.
  ''' </summary>
  Protected _StepNumber As cValueInteger
  Protected _ModeNumber As cValueInteger

  Protected _TimeStep As cValueDouble

  Protected _Frequency As cValueDouble
  Protected _RMS As cValueDouble

  ''' <summary>
  ''' Written only through the CurrentPWDataIsForForm property so that
  ''' ResetFormtoCurrentWindowSettingsIsEnabled is re-notified with it.
  ''' </summary>
  Protected _CurrentPWDataIsForForm As Boolean

  ''' <summary>
  ''' True only during the first UpdateCaseComboNameList call in DoNewActions; it makes that call
  ''' write the selection field directly instead of running the SelectedCaseComboName setter.
  ''' </summary>
  Private _FormLoading As Boolean

#End Region

#Region " Abstract Methods "

  ''' <summary>
  ''' Called by DoNewActions after the name list and selection are in place and before the default
  ''' multi-value type is chosen.
  ''' </summary>
  Protected MustOverride Sub CreateViewNow()
  ''' <summary>
  ''' Decides whether casetypes 4 and 9 and double-valued combos default to EnvelopeMax (True) or to
  ''' plain Envelope (False).
  ''' </summary>
  Protected MustOverride Function IncludesEnvelopeMaxAndEnvelopeMin() As Boolean
  ''' <summary>
  ''' Second choice when UpdateCaseComboNameList picks a selection: it is used if the desired name
  ''' is absent and the saved name is in the list; an empty string means no saved choice.
  ''' </summary>
  Protected MustOverride Function GetSavedSelectedCaseComboName() As String
  ''' <summary>
  ''' The GetSaved* values are passed to SetTextBox together with the matching backing field for
  ''' each text box.
  ''' </summary>
  Protected MustOverride Function GetSavedPhaseAngle() As Double
  Protected MustOverride Function GetSavedStepNumber() As Integer
  Protected MustOverride Function GetSavedModeNumber() As Integer
  Protected MustOverride Function GetSavedTimeStep() As Double
  Protected MustOverride Function GetSavedFrequency() As Double
  Protected MustOverride Function GetSavedRMS() As Double

  ''' <summary>
  ''' Called at the end of every UpdateCaseComboNameList, after the selection and list notices have
  ''' been raised.
  ''' </summary>
  Protected MustOverride Sub UpdateOK()
  ''' <summary>
  ''' Called once at the end of DoNewActions and again on every PWChanged event; it is expected to
  ''' set CurrentPWDataIsForForm.
  ''' </summary>
  Protected MustOverride Sub CheckCurrentPWDataIsForForm()

#End Region

#Region " New "

  Public Sub New(ByVal viewAction As eViewAction)
    MyBase.New(viewAction)

  End Sub

#End Region

#End Region

#Region " Methods "

#Region " Common New Actions "

  ''' <summary>
  ''' The order matters: the list is filled with _FormLoading set so no selection-driven cascade
  ''' runs before the view exists, CreateViewNow then builds the view, and only afterwards is the
  ''' default multi-value type chosen and are events hooked, so no handler fires against a
  ''' half-built form.
  ''' </summary>
  Protected Overridable Sub DoNewActions()
    _FormLoading = True
    UpdateCaseComboNameList()
    _FormLoading = False

    CreateViewNow()

    SetMultiValueTypeWhenNewCaseComboSelected()
    ' Both list events route to CaseComboChanged, which rebuilds the list and tries to keep the
    ' current selection.
    AddHandler Events.AnalysisCasesChanged, AddressOf CaseComboChanged
    AddHandler Events.CombosChanged, AddressOf CaseComboChanged
    ' The StepNumber holder must be non-Nothing here or this line throws; the handler stays
    ' attached to this instance, so replacing the holder later through the StepNumber setter
    ' leaves the new one unwatched.
    AddHandler Me.StepNumber.PropertyChanged, AddressOf StepNumberPropertyChanged
    AddHandler Events.ModelUnlocked, AddressOf ModelWasUnlocked
    AddHandler Events.PWChanged, AddressOf PWChanged
    CheckCurrentPWDataIsForForm()
  End Sub

#End Region

#Region " CaseCombo Name List "

  ''' <summary>
  ''' Returns a fresh copy on each read, so callers cannot change the internal list and a binding
  ''' that re-reads after the CaseComboNameList notice receives a new instance.
  ''' </summary>
  Public ReadOnly Property CaseComboNameList() As List(Of String)
    Get
      Dim listCopy As New List(Of String)
      For i As Integer = 0 To _CaseComboNameList.Count - 1
        listCopy.Add(_CaseComboNameList(i))
      Next i
      Return listCopy
    End Get
  End Property

  ''' <summary>
  ''' The setter does no lookup or validation; any string is stored, and the derived flags simply
  ''' read False or their fallbacks when GetCaseOrCombo cannot resolve it.
  ''' </summary>
  Public Property SelectedCaseComboName() As String
    Get
      Return _SelectedCaseComboName
    End Get
    Set(ByVal value As String)
      ' Every property whose value depends on the selection is re-notified below, because those
      ' getters hold no state of their own and bindings would otherwise keep stale values.
      _SelectedCaseComboName = value
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, String)(Function(obj) obj.SelectedCaseComboName))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.SteadyStateCaseSelected))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.SteadyStateMagnitudeSelected))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.SteadyStatePhaseAngleSelected))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.StagedConstructionCaseSelected))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.StagedConstructionEnvelopesSelected))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.StagedConstructionStepsSelected))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.IsMultivalued))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.IsEnvelopes))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.IsStepNumber))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.IsModeNumber))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.IsTimeStep))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.IsFrequency))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.IsRMS))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, eMultiValueType)(Function(obj) obj.MultiValueType))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.ShowStepNumberTextBox))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.ShowModeNumberTextBox))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.ShowTimeStepTextBox))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.ShowFrequencyTextBox))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.ShowRMSTextBox))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.ShowUpDownButton))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, String)(Function(obj) obj.StepText))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, String)(Function(obj) obj.StepUnitsText))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.StepUnitsTextIsVisible))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, String)(Function(obj) obj.StagedConstructionStepLabel))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.IsNotModalCase))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.MultivaluedGroupBoxEnabled))

      ' The command getters build a new delegate on each read, so raising CanExecuteChanged and
      ' re-notifying the property makes the view fetch a delegate whose fixed CanExecute reflects
      ' the new IsMultivalued.
      MoveUpCommand.RaiseCanExecuteChanged()
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, MoveUpDownCommandDelegate)(Function(obj) obj.MoveUpCommand))
      MoveDownCommand.RaiseCanExecuteChanged()
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, MoveUpDownCommandDelegate)(Function(obj) obj.MoveDownCommand))

      ' Runs after the notices above; if it changes MultiValueType, that setter re-notifies the
      ' radio and visibility flags, so they settle on the new type.
      SetMultiValueTypeWhenNewCaseComboSelected()
    End Set
  End Property

  ''' <summary>
  ''' Unlike the SteadyStateMagnitudeSelected and SteadyStatePhaseAngleSelected setters, this one
  ''' stores any value without checking whether a steady-state case is selected.
  ''' </summary>
  Public Property SteadyStateType() As eSteadyStateType
    Get
      Return _SteadyStateType

    End Get
    Set(ByVal value As eSteadyStateType)
      _SteadyStateType = value
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, eSteadyStateType)(Function(obj) obj.SteadyStateType))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.SteadyStateMagnitudeSelected))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.SteadyStatePhaseAngleSelected))

    End Set
  End Property

  <UnitTypeAttribute(CType(5, cDisplayUnit.eType)),
   MultiValueConverter(GetType(TextBoxUnitConverter)),
   Validation(GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule))>
  Public Property PhaseAngle() As cValueDouble
    Get
      Return _PhaseAngle
    End Get
    Set(ByVal value As cValueDouble)
      ' PhaseAngle is stored as given; unlike the step-style values below, it is not snapped to
      ' the selected case's output.
      _PhaseAngle = value
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueDouble)(Function(obj) obj.PhaseAngle))
    End Set
  End Property

  ''' <summary>
  ''' Each radio-style flag and each visibility flag that reads _MultiValueType is re-notified here,
  ''' so callers should change the type through this property rather than the field.
  ''' </summary>
  Public Property MultiValueType() As eMultiValueType
    Get
      Return _MultiValueType
    End Get
    Set(ByVal value As eMultiValueType)
      _MultiValueType = value
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, eMultiValueType)(Function(obj) obj.MultiValueType))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.MultiValueTypeIsEnvelope))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.MultiValueTypeIsEnvelopeMax))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.MultiValueTypeIsEnvelopeMin))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.MultiValueTypeIsSteps))

      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.StagedConstructionEnvelopesSelected))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.StagedConstructionStepsSelected))

      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.ShowStepNumberTextBox))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.ShowModeNumberTextBox))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.ShowTimeStepTextBox))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.ShowFrequencyTextBox))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.ShowRMSTextBox))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.ShowUpDownButton))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.StepUnitsTextIsVisible))
    End Set
  End Property

  ''' <summary>
  ''' Setters act like radio buttons: only True changes the type, so the False write a view sends
  ''' when unchecking the old option is ignored and cannot clear the new choice.
  ''' </summary>
  Public Property MultiValueTypeIsEnvelope() As Boolean
    Get
      Return (_MultiValueType = eMultiValueType.Envelope)
    End Get
    Set(ByVal value As Boolean)
      If (value) Then MultiValueType = eMultiValueType.Envelope
    End Set
  End Property

  Public Property MultiValueTypeIsEnvelopeMax() As Boolean
    Get
      Return (_MultiValueType = eMultiValueType.EnvelopeMax)
    End Get
    Set(ByVal value As Boolean)
      If (value) Then MultiValueType = eMultiValueType.EnvelopeMax
    End Set
  End Property

  Public Property MultiValueTypeIsEnvelopeMin() As Boolean
    Get
      Return (_MultiValueType = eMultiValueType.EnvelopeMin)
    End Get
    Set(ByVal value As Boolean)
      If (value) Then MultiValueType = eMultiValueType.EnvelopeMin
    End Set
  End Property

  Public Property MultiValueTypeIsSteps() As Boolean
    Get
      Return (_MultiValueType = eMultiValueType.Steps)
    End Get
    Set(ByVal value As Boolean)
      If (value) Then MultiValueType = eMultiValueType.Steps
    End Set
  End Property

  <UnitTypeAttribute(CType(146, cDisplayUnit.eType)),
   MultiValueConverter(GetType(TextBoxUnitConverter)),
   Validation(GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule))>
  Public Property StepNumber() As cValueInteger
    Get
      Return _StepNumber

    End Get
    Set(ByVal value As cValueInteger)
      _StepNumber = value

      Dim newCase As Integer
      Dim comboNumber As Integer
      ' This only applies to analysis cases (comboNumber = 0). The typed value is converted to a
      ' step index and back, so the stored value snaps to one the case has output for. The field
      ' is assigned first so that Me.StepNumber reads the new instance; writing .Value on it
      ' does not re-enter this setter.
      If CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber) AndAlso comboNumber = 0 Then
        Dim stepIndex = CallBackDefinitions.ConvertCaseXToStepNumber(newCase, Me.StepNumber.Value)
        Me.StepNumber.Value = CInt(CallBackDefinitions.ConvertCaseStepNumberToX(newCase, stepIndex))
      End If

      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueInteger)(Function(obj) obj.StepNumber))
    End Set
  End Property

  <UnitTypeAttribute(CType(146, cDisplayUnit.eType)),
   MultiValueConverter(GetType(TextBoxUnitConverter)),
   Validation(GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule))>
  Public Property ModeNumber() As cValueInteger
    Get
      Return _ModeNumber

    End Get
    Set(ByVal value As cValueInteger)
      ' Same snapping as the StepNumber setter: the field is assigned first, then for an analysis
      ' case the value is converted to a step index and back, with CInt because the holder is
      ' integer-valued.
      _ModeNumber = value

      Dim newCase As Integer
      Dim comboNumber As Integer
      If CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber) AndAlso comboNumber = 0 Then
        Dim stepIndex = CallBackDefinitions.ConvertCaseXToStepNumber(newCase, Me.ModeNumber.Value)
        Me.ModeNumber.Value = CInt(CallBackDefinitions.ConvertCaseStepNumberToX(newCase, stepIndex))
      End If

      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueInteger)(Function(obj) obj.ModeNumber))
    End Set
  End Property

  <UnitTypeAttribute(CType(68, cDisplayUnit.eType)),
   MultiValueConverter(GetType(TextBoxUnitConverter)),
   Validation(GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule))>
  Public Property TimeStep() As cValueDouble
    Get
      Return _TimeStep

    End Get
    Set(ByVal value As cValueDouble)
      ' Same snapping as StepNumber, but the converted value is stored without CInt because
      ' TimeStep, Frequency and RMS hold doubles.
      _TimeStep = value

      Dim newCase As Integer
      Dim comboNumber As Integer
      If CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber) AndAlso comboNumber = 0 Then
        Dim stepIndex = CallBackDefinitions.ConvertCaseXToStepNumber(newCase, Me.TimeStep.Value)
        Me.TimeStep.Value = CallBackDefinitions.ConvertCaseStepNumberToX(newCase, stepIndex)
      End If

      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueDouble)(Function(obj) obj.TimeStep))
    End Set
  End Property

  <UnitTypeAttribute(CType(63, cDisplayUnit.eType)),
   MultiValueConverter(GetType(TextBoxUnitConverter)),
   Validation(GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule))>
  Public Property Frequency() As cValueDouble
    Get
      Return _Frequency

    End Get
    Set(ByVal value As cValueDouble)
      _Frequency = value

      Dim newCase As Integer
      Dim comboNumber As Integer
      If CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber) AndAlso comboNumber = 0 Then
        Dim stepIndex = CallBackDefinitions.ConvertCaseXToStepNumber(newCase, Me.Frequency.Value)
        Me.Frequency.Value = CallBackDefinitions.ConvertCaseStepNumberToX(newCase, stepIndex)
      End If

      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueDouble)(Function(obj) obj.Frequency))
    End Set
  End Property

  <UnitTypeAttribute(CType(148, cDisplayUnit.eType)),
   MultiValueConverter(GetType(TextBoxUnitConverter)),
   Validation(GetType(ValueMustBeInput_ValidationRule), GetType(ValueMustPassCheckNum_ValidationRule))>
  Public Property RMS() As cValueDouble
    Get
      Return _RMS

    End Get
    Set(ByVal value As cValueDouble)
      _RMS = value

      Dim newCase As Integer
      Dim comboNumber As Integer
      If CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber) AndAlso comboNumber = 0 Then
        Dim stepIndex = CallBackDefinitions.ConvertCaseXToStepNumber(newCase, Me.RMS.Value)
        Me.RMS.Value = CallBackDefinitions.ConvertCaseStepNumberToX(newCase, stepIndex)
      End If

      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueDouble)(Function(obj) obj.RMS))
    End Set
  End Property

  ''' <summary>
  ''' True only when the selection resolves to an analysis case whose casetype is 11; combos and
  ''' unresolved names give False. Casetype 11 is also the one IsFrequency tests.
  ''' </summary>
  Public ReadOnly Property SteadyStateCaseSelected() As Boolean
    Get
      Dim newCase As Integer
      Dim comboNumber As Integer
      If (CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber) AndAlso comboNumber = 0 AndAlso _
              SAPData.AnalysisCase(newCase).casetype = 11) Then
        Return True
      End If
      Return False
    End Get
  End Property

  Public Property SteadyStateMagnitudeSelected() As Boolean
    Get
      ' Both steady-state checkbox flags are False whenever SteadyStateCaseSelected is False,
      ' whatever _SteadyStateType holds.
      Return SteadyStateCaseSelected AndAlso _SteadyStateType = eSteadyStateType.Magnitude
    End Get
    Set(ByVal value As Boolean)
      ' Only a check (True) takes effect, and only while SteadyStateCaseSelected is True.
      ' Otherwise the write is dropped and no notice is raised.
      If (SteadyStateCaseSelected AndAlso value) Then
        _SteadyStateType = eSteadyStateType.Magnitude
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, eSteadyStateType)(Function(obj) obj.SteadyStateType))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.SteadyStateMagnitudeSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.SteadyStatePhaseAngleSelected))
      End If
    End Set
  End Property

  Public Property SteadyStatePhaseAngleSelected() As Boolean
    Get
      Return SteadyStateCaseSelected AndAlso _SteadyStateType = eSteadyStateType.PhaseAngle
    End Get
    Set(ByVal value As Boolean)
      ' Same rule as the magnitude setter: only a True write while a steady-state case is selected
      ' changes the type and raises notices.
      If (SteadyStateCaseSelected AndAlso value) Then
        _SteadyStateType = eSteadyStateType.PhaseAngle
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, eSteadyStateType)(Function(obj) obj.SteadyStateType))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.SteadyStateMagnitudeSelected))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.SteadyStatePhaseAngleSelected))
      End If
    End Set
  End Property

  ''' <summary>
  ''' True only for an analysis case with casetype 2 and atype 3; StepNumberPropertyChanged repeats
  ''' this exact test to decide when the step label needs refreshing.
  ''' </summary>
  Public ReadOnly Property StagedConstructionCaseSelected() As Boolean
    Get
      Dim newCase As Integer
      Dim comboNumber As Integer
      If (CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber) AndAlso comboNumber = 0 AndAlso _
              SAPData.AnalysisCase(newCase).casetype = 2 AndAlso _
              SAPData.AnalysisCase(newCase).atype = 3) Then
        Return True
      End If
      Return False
    End Get
  End Property

  Public ReadOnly Property StagedConstructionEnvelopesSelected() As Boolean
    Get
      ' These two flags also need StagedConstructionCaseSelected, so they stay False for other
      ' cases even when _MultiValueType is Envelope or Steps.
      Return StagedConstructionCaseSelected AndAlso _MultiValueType = eMultiValueType.Envelope
    End Get
  End Property

  Public ReadOnly Property StagedConstructionStepsSelected() As Boolean
    Get
      Return StagedConstructionCaseSelected AndAlso _MultiValueType = eMultiValueType.Steps
    End Get
  End Property

  ''' <summary>
  ''' Casetypes 2 and 13 count as multivalued only when their step range holds more than one step;
  ''' casetypes 3, 5, 6, 7, 8, 10 and 11 always do; other casetypes and unresolved names give False;
  ''' combos use their doublevalue flag.
  ''' </summary>
  Public ReadOnly Property IsMultivalued() As Boolean
    Get
      Dim newCase As Integer
      Dim comboNumber As Integer
      If (CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber)) Then
        If (comboNumber = 0) Then
          ' For an analysis case the index goes into SAPData.AnalysisCase. When comboNumber is not
          ' zero, newCase indexes SAPData.Combo instead.
          Select Case SAPData.AnalysisCase(newCase).casetype
            Case 2, 13
              ' For example j1Step 1 and j2Step 1 give False, while j1Step 1 and j2Step 5 give
              ' True.
              Return (SAPData.AnalysisCase(newCase).j1Step <> SAPData.AnalysisCase(newCase).j2Step)
            Case 3, 5, 6, 7, 8, 10, 11
              Return True
            Case Else
              Return False
          End Select
        Else
          Return (SAPData.Combo(newCase).doublevalue)
        End If
      End If
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Combos never enable the group box, even double-valued ones; for analysis cases it needs both
  ''' IsMultivalued and a non-empty selection.
  ''' </summary>
  Public ReadOnly Property MultivaluedGroupBoxEnabled() As Boolean
    Get
      Dim newCase As Integer
      Dim comboNumber As Integer
      If CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber) Then
        If comboNumber = 0 Then
          Return (Me.IsMultivalued() AndAlso Me.CaseOrComboExists())
        End If
        Return False
      End If
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Requires IsMultivalued first; then casetype 3 alone among analysis cases gives False, and
  ''' every multivalued combo gives True.
  ''' </summary>
  Public ReadOnly Property IsEnvelopes() As Boolean
    Get
      Dim newCase As Integer
      Dim comboNumber As Integer
      If (Me.IsMultivalued) Then
        If (CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber)) Then
          If (comboNumber = 0) Then
            Select Case SAPData.AnalysisCase(newCase).casetype
              Case 3
                Return False
              Case Else
                Return True
            End Select
          Else
            'If you are here, then you are dealing with combo which are Add, Absolute Add, SRSS, Range, and Envelope.
            Return True
          End If
        End If
      End If
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Analysis cases with casetype 1, 2, 4, 9, 13 or 14 fall into the step branch; other casetypes
  ''' leave the Select without returning and reach the final False. Every resolved combo gives True.
  ''' </summary>
  Public ReadOnly Property IsStepNumber() As Boolean
    Get
      Dim newCase As Integer
      Dim comboNumber As Integer
      If (CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber)) Then
        If (comboNumber = 0) Then
          Select Case SAPData.AnalysisCase(newCase).casetype
            Case 1, 2, 4, 9, 13, 14
              Return True
          End Select
        Else
          Return True
        End If
      End If
      Return False
    End Get
  End Property

  ''' <summary>
  ''' IsStepNumber, IsModeNumber, IsTimeStep, IsFrequency and IsRMS cover disjoint casetype sets
  ''' ({1,2,4,9,13,14}, {3,10}, {5,6,7,8}, {11}, {12}) and only IsStepNumber is True for combos, so
  ''' at most one of them is True for any selection.
  ''' </summary>
  Public ReadOnly Property IsModeNumber() As Boolean
    Get
      Dim newCase As Integer
      Dim comboNumber As Integer
      If (CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber)) Then
        If (comboNumber = 0) Then
          Select Case SAPData.AnalysisCase(newCase).casetype
            Case 3, 10
              Return True
            Case Else
              Return False
          End Select
        Else
          Return False
        End If
      End If
      Return False
    End Get
  End Property

  Public ReadOnly Property IsTimeStep() As Boolean
    Get
      Dim newCase As Integer
      Dim comboNumber As Integer
      If (CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber)) Then
        If (comboNumber = 0) Then
          Select Case SAPData.AnalysisCase(newCase).casetype
            Case 5, 6, 7, 8
              Return True
            Case Else
              Return False
          End Select
        Else
          Return False
        End If
      End If
      Return False
    End Get
  End Property

  Public ReadOnly Property IsFrequency() As Boolean
    Get
      Dim newCase As Integer
      Dim comboNumber As Integer
      If (CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber)) Then
        If (comboNumber = 0) Then
          Select Case SAPData.AnalysisCase(newCase).casetype
            Case 11
              Return True
            Case Else
              Return False
          End Select
        Else
          Return False
        End If
      End If
      Return False
    End Get
  End Property

  Public ReadOnly Property IsRMS() As Boolean
    Get
      Dim newCase As Integer
      Dim comboNumber As Integer
      If (CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber)) Then
        If (comboNumber = 0) Then
          Select Case SAPData.AnalysisCase(newCase).casetype
            Case 12
              Return True
            Case Else
              Return False
          End Select
        Else
          Return False
        End If
      End If
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Defaults to True: only an analysis case with casetype 3 gives False, and an unresolved or
  ''' empty selection gives True.
  ''' </summary>
  Public ReadOnly Property IsNotModalCase() As Boolean
    Get
      Dim newCase As Integer
      Dim comboNumber As Integer
      If (CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber)) Then
        If (comboNumber = 0) Then
          Select Case SAPData.AnalysisCase(newCase).casetype
            Case 3
              Return False
            Case Else
              Return True
          End Select
        Else
          Return True
        End If
      Else
        Return True
      End If
    End Get
  End Property

  Public ReadOnly Property ShowStepNumberTextBox() As Boolean
    Get
      ' Each Show* text-box flag pairs its Is* flag with the Steps type, so at most one step-style
      ' text box is visible at a time.
      Return (Me.IsStepNumber AndAlso _MultiValueType = eMultiValueType.Steps)
    End Get
  End Property

  Public ReadOnly Property ShowModeNumberTextBox() As Boolean
    Get
      Return (Me.IsModeNumber AndAlso _MultiValueType = eMultiValueType.Steps)
    End Get
  End Property

  Public ReadOnly Property ShowTimeStepTextBox() As Boolean
    Get
      Return (Me.IsTimeStep AndAlso _MultiValueType = eMultiValueType.Steps)
    End Get
  End Property

  Public ReadOnly Property ShowFrequencyTextBox() As Boolean
    Get
      Return (Me.IsFrequency AndAlso _MultiValueType = eMultiValueType.Steps)
    End Get
  End Property

  Public ReadOnly Property ShowRMSTextBox() As Boolean
    Get
      Return (Me.IsRMS AndAlso _MultiValueType = eMultiValueType.Steps)
    End Get
  End Property

  Public ReadOnly Property ShowUpDownButton() As Boolean
    Get
      ' Equivalent to any Show*TextBox flag being True, since each Is* flag is tested under the
      ' same Steps condition.
      If (_MultiValueType = eMultiValueType.Steps) Then
        If (IsStepNumber() OrElse IsModeNumber() OrElse IsTimeStep() OrElse IsFrequency() OrElse IsRMS()) Then
          Return True
        End If
      End If
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Because at most one Is* flag is True, the order of tests only matters for the fallback: with
  ''' no resolvable selection the label is the translated "Step".
  ''' </summary>
  Public ReadOnly Property StepText() As String
    Get
      If (IsStepNumber) Then Return GetTranslation("Step", txtViewModelBaseDisplayWithCaseComboSelection)
      If (IsModeNumber) Then Return GetTranslation("Mode Number", txtViewModelBaseDisplayWithCaseComboSelection)
      If (IsTimeStep) Then Return GetTranslation("Time", txtViewModelBaseDisplayWithCaseComboSelection)
      If (IsFrequency) Then Return GetTranslation("Frequency", txtViewModelBaseDisplayWithCaseComboSelection)
      If (IsRMS) Then Return GetTranslation("RMS", txtViewModelBaseDisplayWithCaseComboSelection)
      Return GetTranslation("Step", txtViewModelBaseDisplayWithCaseComboSelection)
    End Get
  End Property

  ''' <summary>
  ''' Mirrors StepText; the fallback reads StepNumber.UnitsText, so the StepNumber holder must exist
  ''' even when nothing is selected.
  ''' </summary>
  Public ReadOnly Property StepUnitsText() As String
    Get
      If (IsStepNumber) Then Return StepNumber.UnitsText
      If (IsModeNumber) Then Return ModeNumber.UnitsText
      If (IsTimeStep) Then Return TimeStep.UnitsText
      If (IsFrequency) Then Return Frequency.UnitsText
      If (IsRMS) Then Return RMS.UnitsText
      Return StepNumber.UnitsText
    End Get
  End Property

  ''' <summary>
  ''' Units are shown only for the time and frequency text boxes, and only while the Steps type is
  ''' chosen; step, mode and RMS never show units here.
  ''' </summary>
  Public ReadOnly Property StepUnitsTextIsVisible() As Boolean
    Get
      If (IsTimeStep) Then Return _MultiValueType = eMultiValueType.Steps
      If (IsFrequency) Then Return _MultiValueType = eMultiValueType.Steps
      Return False
    End Get
  End Property

  Public Property StagedConstructionStepLabel() As String
    Get
      If (StagedConstructionStepsSelected()) Then
        ' Uses the raw field value, so the label follows whatever StepNumber holds after any
        ' snapping in its setter or clamping in MoveUpDown.
        Return CallBackDefinitions.GetStagedConstructionStepLabel(_SelectedCaseComboName, _StepNumber.Value)
      Else
        Return ""
      End If
    End Get
    Set(ByVal value As String)
      'StagedConstructionStepLabel is only a property for binding purposes.  It should not be set.
    End Set
  End Property

  Public ReadOnly Property CaseOrComboExists() As Boolean
    Get
      ' CaseOrComboExists and NoCaseOrComboExists are exact complements; both treat Nothing and an
      ' empty string as no selection.
      Return (SelectedCaseComboName IsNot Nothing AndAlso SelectedCaseComboName <> "")
    End Get
  End Property

  Public ReadOnly Property NoCaseOrComboExists() As Boolean
    Get
      Return (SelectedCaseComboName Is Nothing OrElse SelectedCaseComboName = "")
    End Get
  End Property

  Public Property CurrentPWDataIsForForm() As Boolean
    Get
      Return _CurrentPWDataIsForForm
    End Get
    Set(ByVal value As Boolean)
      ' ResetFormtoCurrentWindowSettingsIsEnabled depends on this value, so it is re-notified with
      ' it.
      _CurrentPWDataIsForForm = value
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.CurrentPWDataIsForForm))
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.ResetFormtoCurrentWindowSettingsIsEnabled))
    End Set
  End Property

  Public ReadOnly Property ResetFormtoCurrentWindowSettingsIsEnabled() As Boolean
    Get
      ' Needs a non-empty selection as well, so the reset stays disabled when the list is empty
      ' even if CurrentPWDataIsForForm is True.
      Return (CaseOrComboExists() AndAlso CurrentPWDataIsForForm)
    End Get
  End Property

#End Region

#Region " Move Up/Down Command "

  ''' <summary>
  ''' CanExecute is fixed when the delegate is built and ignores its parameter; a changed enablement
  ''' needs a new delegate, which the MoveUpCommand and MoveDownCommand getters supply on each read.
  ''' </summary>
  Public Class MoveUpDownCommandDelegate
    Inherits DelegateCommand

    Private _IsMultivalued As Boolean

    Public Sub New(ByVal action As Action, ByVal isMultivalued As Boolean)
      MyBase.New(action)
      _IsMultivalued = isMultivalued

    End Sub

    Public Overrides Function CanExecute(parameter As Object) As Boolean
      Return (_IsMultivalued)
    End Function

  End Class

  Public ReadOnly Property MoveUpCommand() As MoveUpDownCommandDelegate
    Get
      ' A new delegate is built on every read, capturing IsMultivalued at that moment; the
      ' SelectedCaseComboName setter re-notifies this property so bindings pick up a fresh one.
      Return New MoveUpDownCommandDelegate(AddressOf MoveUp, Me.IsMultivalued())
    End Get
  End Property

  Public ReadOnly Property MoveDownCommand() As MoveUpDownCommandDelegate
    Get
      Return New MoveUpDownCommandDelegate(AddressOf MoveDown, Me.IsMultivalued())
    End Get
  End Property

#End Region

#Region " Apply Command "

  ''' <summary>
  ''' ApplyCommandDelegate and OKCommandDelegate work like MoveUpDownCommandDelegate but capture
  ''' whether a non-empty case or combo name is selected.
  ''' </summary>
  Public Class ApplyCommandDelegate
    Inherits DelegateCommand

    Private _IsCaseOrComboSelected As Boolean

    Public Sub New(ByVal action As Action, ByVal isCaseOrComboSelected As Boolean)
      MyBase.New(action)
      _IsCaseOrComboSelected = isCaseOrComboSelected

    End Sub

    Public Overrides Function CanExecute(parameter As Object) As Boolean
      Return (_IsCaseOrComboSelected)
    End Function

  End Class

  Public Class OKCommandDelegate
    Inherits DelegateCommand

    Private _IsCaseOrComboSelected As Boolean

    Public Sub New(ByVal action As Action, ByVal isCaseOrComboSelected As Boolean)
      MyBase.New(action)
      _IsCaseOrComboSelected = isCaseOrComboSelected

    End Sub
    Public Overrides Function CanExecute(parameter As Object) As Boolean
      Return (_IsCaseOrComboSelected)
    End Function

  End Class

  Public ReadOnly Property OKCommand() As OKCommandDelegate
    Get
      ' Same test as CaseOrComboExists; the delegate is rebuilt on each read, so enablement
      ' follows the selection at the time the binding reads it.
      Dim caseOrComboAndSelected As Boolean = (SelectedCaseComboName IsNot Nothing AndAlso SelectedCaseComboName <> "")
      Return New OKCommandDelegate(AddressOf OK, caseOrComboAndSelected)
    End Get
  End Property

  ''' <summary>
  ''' Overridable so a subclass can supply a different enablement rule for Apply while OKCommand
  ''' keeps this one.
  ''' </summary>
  Public Overridable ReadOnly Property ApplyCommand() As ApplyCommandDelegate
    Get
      Dim caseOrComboAndSelected As Boolean = (SelectedCaseComboName IsNot Nothing AndAlso SelectedCaseComboName <> "")
      Return New ApplyCommandDelegate(AddressOf Apply, caseOrComboAndSelected)
    End Get
  End Property

#End Region

#Region " Translatable Items "

  Public Overrides ReadOnly Property TranslationKey() As String
    Get
      ' Returns the same string as txtViewModelBaseDisplayWithCaseComboSelection, which every
      ' GetTranslation call in this class passes as its context.
      Return "ViewModelBaseDisplayWithCaseComboSelection"
    End Get
  End Property

  Public ReadOnly Property txtViewModelBaseDisplayWithCaseComboSelection() As String
    Get
      Return "ViewModelBaseDisplayWithCaseComboSelection"
    End Get
  End Property

  Public ReadOnly Property txtCaseCombo() As String
    Get
      ' Each txt* property translates a fixed English label in this class's translation context,
      ' so the view binds to translated text.
      Return GetTranslation("Case/Combo", txtViewModelBaseDisplayWithCaseComboSelection)
    End Get
  End Property

  Public ReadOnly Property txtNoCaseComboWithResultsExists() As String
    Get
      Return GetTranslation("No Case/Combo With Results Exists", txtViewModelBaseDisplayWithCaseComboSelection)
    End Get
  End Property

  Public ReadOnly Property txtCaseComboName() As String
    Get
      Return GetTranslation("Case/Combo Name", txtViewModelBaseDisplayWithCaseComboSelection)
    End Get
  End Property

  Public ReadOnly Property txtMagnitude() As String
    Get
      Return GetTranslation("Magnitude", txtViewModelBaseDisplayWithCaseComboSelection)
    End Get
  End Property

  Public ReadOnly Property txtPhaseAngle() As String
    Get
      Return GetTranslation("Phase Angle", txtViewModelBaseDisplayWithCaseComboSelection)
    End Get
  End Property


  Public ReadOnly Property txtMultivaluedOptions() As String
    Get
      Return GetTranslation("Multivalued Options", txtViewModelBaseDisplayWithCaseComboSelection)
    End Get
  End Property

  Public ReadOnly Property txtEnvelopeMaxorMin() As String
    Get
      Return GetTranslation("Envelope (Max or Min)", txtViewModelBaseDisplayWithCaseComboSelection)
    End Get
  End Property

  Public ReadOnly Property txtEnvelopeMax() As String
    Get
      Return GetTranslation("Envelope Max", txtViewModelBaseDisplayWithCaseComboSelection)
    End Get
  End Property

  Public ReadOnly Property txtEnvelopeMin() As String
    Get
      Return GetTranslation("Envelope Min", txtViewModelBaseDisplayWithCaseComboSelection)
    End Get
  End Property

  Public ReadOnly Property txtStepLabel() As String
    Get
      Return GetTranslation("Step Label", txtViewModelBaseDisplayWithCaseComboSelection)
    End Get
  End Property

  Public ReadOnly Property txtResetFormtoCurrentWindowSettings() As String
    Get
      Return GetTranslation("Reset Form to Current Window Settings", txtViewModelBaseDisplayWithCaseComboSelection)
    End Get
  End Property

#End Region

#Region " Common Event Handlers and Methods "

  ''' <summary>
  ''' Raised by the StepNumber holder itself, so the label updates even when its Value is changed
  ''' without going through the StepNumber setter, for example by MoveUpDown or
  ''' SetMultiValueTypeWhenNewCaseComboSelected.
  ''' </summary>
  Private Sub StepNumberPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
    Dim newCase As Integer
    Dim comboNumber As Integer
    If (CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber) AndAlso comboNumber = 0 AndAlso _
            SAPData.AnalysisCase(newCase).casetype = 2 AndAlso _
            SAPData.AnalysisCase(newCase).atype = 3) Then
      OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, String)(Function(obj) obj.StagedConstructionStepLabel))
    End If

  End Sub

  Private Sub CaseComboChanged()
    ' Passing the current name as the desired name keeps the selection across a model change
    ' whenever that case or combo still has results.
    UpdateCaseComboNameList(_SelectedCaseComboName)
  End Sub

  Protected Sub UpdateCaseComboNameList(Optional ByVal desiredSelectedName As String = "")

    'Update the CaseComboNameList with Analysis Case and Combo names.
    _CaseComboNameList.Clear()

    ' The SAPData arrays are refreshed from the callbacks first, so the loops below and every
    ' later flag lookup read current case and combo data.
    CallBackDefinitions.GetAnalysisCases(SAPData.NumberAnalysisCases, SAPData.AnalysisCase)
    CallBackDefinitions.GetCombos(SAPData.NumberCombos, SAPData.Combo)

    ' Both arrays are read from index 1 to their counts; only entries that are alive and have
    ' results available are listed, analysis cases first, then combos.
    For i As Integer = 1 To SAPData.NumberAnalysisCases
      If (SAPData.AnalysisCase(i).alive AndAlso SAPData.AnalysisCase(i).resultsavailable) Then
        _CaseComboNameList.Add(SAPData.AnalysisCase(i).name)
      End If
    Next i
    For i As Integer = 1 To SAPData.NumberCombos
      If (SAPData.Combo(i).alive AndAlso SAPData.Combo(i).resultsavailable) Then
        _CaseComboNameList.Add(SAPData.Combo(i).Name)
      End If
    Next i

    'Attempt to set _SelectedCaseComboName based on desiredSelectedName.  If you cannot find desiredSelectedName in the list, than set it to the saved name,
    'and if that is not in the list then set it to the first name in the list.
    If (_CaseComboNameList.Count > 0) Then
      Dim newSelectedName As String = ""
      If (desiredSelectedName <> "" AndAlso _CaseComboNameList.Contains(desiredSelectedName)) Then
        newSelectedName = desiredSelectedName
      ElseIf (GetSavedSelectedCaseComboName() <> "" AndAlso _CaseComboNameList.Contains(GetSavedSelectedCaseComboName())) Then
        newSelectedName = GetSavedSelectedCaseComboName()
      End If

      If (newSelectedName <> "") Then
        ' During form loading the field is set without the setter, so no change cascade or
        ' multi-value defaulting runs before CreateViewNow; DoNewActions calls
        ' SetMultiValueTypeWhenNewCaseComboSelected itself afterwards.
        If (_FormLoading) Then
          _SelectedCaseComboName = newSelectedName
        Else
          Me.SelectedCaseComboName = newSelectedName
        End If
      Else
        If (_FormLoading) Then
          _SelectedCaseComboName = _CaseComboNameList(0)
        Else
          Me.SelectedCaseComboName = _CaseComboNameList(0)    'NOTE that this automatically calls a property change for _SelectedCaseComboName and all the other boolean properties derived from _SelectedCaseComboName.
        End If
      End If
    Else
      ' With no listed names the selection becomes Nothing through the field, so the setter's
      ' cascade does not run; only the notices below are raised.
      _SelectedCaseComboName = Nothing
    End If
    ' Raised on every path, including the loading and empty paths that bypass the setter, so
    ' bindings always see the final selection and the rebuilt list.
    OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, String)(Function(obj) obj.SelectedCaseComboName))

    OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, List(Of String))(Function(obj) obj.CaseComboNameList))
    OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.CaseOrComboExists))
    OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.NoCaseOrComboExists))
    OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.MultivaluedGroupBoxEnabled))
    OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, Boolean)(Function(obj) obj.ResetFormtoCurrentWindowSettingsIsEnabled))

    ' The hook runs after all list notices, followed by UpdateOK and UpdateApply, so those see the
    ' final selection.
    CaseComboNameListWasUpdated()

    Me.UpdateOK()
    Me.UpdateApply()

  End Sub

  ''' <summary>
  ''' Empty here; subclasses can override it to react after each list rebuild, during form loading
  ''' as well.
  ''' </summary>
  Protected Overridable Sub CaseComboNameListWasUpdated()


  End Sub

#End Region

#Region " Move Up/Down Methods "

  ''' <summary>
  ''' MoveUp raises the value by one step and MoveDown lowers it by one; both go through the same
  ''' clamping in MoveUpDown.
  ''' </summary>
  Private Sub MoveUp()
    MoveUpDown(1)
  End Sub

  Private Sub MoveDown()
    MoveUpDown(-1)
  End Sub

  ''' <summary>
  ''' Moves the value of the selected analysis case by one output step and keeps it within j1Step
  ''' to j2Step. Combos are never moved, because the branch requires comboNumber = 0.
  ''' </summary>
  Private Sub MoveUpDown(ByVal offset As Integer)

    ' Any offset is reduced to -1, 0 or 1; for example an offset of 5 moves one step, and an
    ' offset of 0 moves nothing but still clamps.
    If (offset < 0) Then
      offset = -1
    End If
    If (offset > 0) Then
      offset = 1
    End If

    Dim newCase As Integer
    Dim comboNumber As Integer
    If (CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber) AndAlso comboNumber = 0) Then
      Dim stepIndex As Integer
      Select Case SAPData.AnalysisCase(newCase).casetype
        Case 1, 2, 4, 9, 13, 14
          ' Step and mode values are clamped directly to the case's j1Step..j2Step range; for
          ' example with j1Step 1 and j2Step 10, a step of 10 moved up becomes 11 and is clamped
          ' back to 10.
          _StepNumber.Value += offset
          If (_StepNumber.Value < SAPData.AnalysisCase(newCase).j1Step) Then _StepNumber.Value = SAPData.AnalysisCase(newCase).j1Step
          If (_StepNumber.Value > SAPData.AnalysisCase(newCase).j2Step) Then _StepNumber.Value = SAPData.AnalysisCase(newCase).j2Step
          OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueInteger)(Function(obj) obj.StepNumber))

        Case 3, 10
          _ModeNumber.Value += offset
          If (_ModeNumber.Value < SAPData.AnalysisCase(newCase).j1Step) Then _ModeNumber.Value = SAPData.AnalysisCase(newCase).j1Step
          If (_ModeNumber.Value > SAPData.AnalysisCase(newCase).j2Step) Then _ModeNumber.Value = SAPData.AnalysisCase(newCase).j2Step
          OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueInteger)(Function(obj) obj.ModeNumber))

        Case 5, 6, 7, 8
          ' Time, frequency and RMS are converted to a step index, moved and clamped on the index,
          ' then converted back, so the stored value always lands on one the case has output for.
          stepIndex = CallBackDefinitions.ConvertCaseXToStepNumber(newCase, _TimeStep.Value)
          stepIndex += offset
          If (stepIndex < SAPData.AnalysisCase(newCase).j1Step) Then stepIndex = SAPData.AnalysisCase(newCase).j1Step
          If (stepIndex > SAPData.AnalysisCase(newCase).j2Step) Then stepIndex = SAPData.AnalysisCase(newCase).j2Step
          _TimeStep.Value = CallBackDefinitions.ConvertCaseStepNumberToX(newCase, stepIndex)
          OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueDouble)(Function(obj) obj.TimeStep))

        Case 11
          stepIndex = CallBackDefinitions.ConvertCaseXToStepNumber(newCase, _Frequency.Value)
          stepIndex += offset
          If (stepIndex < SAPData.AnalysisCase(newCase).j1Step) Then stepIndex = SAPData.AnalysisCase(newCase).j1Step
          If (stepIndex > SAPData.AnalysisCase(newCase).j2Step) Then stepIndex = SAPData.AnalysisCase(newCase).j2Step
          _Frequency.Value = CallBackDefinitions.ConvertCaseStepNumberToX(newCase, stepIndex)
          OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueDouble)(Function(obj) obj.Frequency))

        Case 12
          stepIndex = CallBackDefinitions.ConvertCaseXToStepNumber(newCase, _RMS.Value)
          stepIndex += offset
          If (stepIndex < SAPData.AnalysisCase(newCase).j1Step) Then stepIndex = SAPData.AnalysisCase(newCase).j1Step
          If (stepIndex > SAPData.AnalysisCase(newCase).j2Step) Then stepIndex = SAPData.AnalysisCase(newCase).j2Step
          _RMS.Value = CallBackDefinitions.ConvertCaseStepNumberToX(newCase, stepIndex)
          OnPropertyChanged(cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueDouble)(Function(obj) obj.RMS))

      End Select

    End If
  End Sub

  Protected Sub CheckStepNumber()
    ' An offset of 0 leaves the value unchanged except for clamping to the case's step range, so
    ' this only corrects an out-of-range value.
    MoveUpDown(0)
  End Sub

#End Region

#Region " Multi Value Type "

  ''' <summary>
  ''' Values start at 1; the cDescriptionAttribute text on each member comes from this class's
  ''' nested attribute type.
  ''' </summary>
  Public Enum eMultiValueType
    <cDescriptionAttribute("Envelope")> Envelope = 1
    <cDescriptionAttribute("Envelope Maximum")> EnvelopeMax = 2
    <cDescriptionAttribute("Envelope Minimum")> EnvelopeMin = 3
    <cDescriptionAttribute("Step")> Steps = 4
  End Enum

  ''' <summary>
  ''' Casetypes 1, 2, 3, 12 and 14 force Steps; 4 and 9 pick an envelope type; 5 to 8, 10, 11 and 13
  ''' keep the current type and only snap their value; unlisted casetypes and unresolved names
  ''' change nothing. Values are written through the holders' Value, so the property setters'
  ''' snapping does not run.
  ''' </summary>
  Protected Sub SetMultiValueTypeWhenNewCaseComboSelected()
    Dim newCase As Integer
    Dim comboNumber As Integer
    If (CallBackDefinitions.GetCaseOrCombo(_SelectedCaseComboName, newCase, comboNumber)) Then
      If (comboNumber = 0) Then
        Select Case SAPData.AnalysisCase(newCase).casetype
          ' Casetypes 1 and 14 always restart at step 1, rather than keeping the previous step as
          ' casetypes 2 and 13 do.
          Case 1
            Me.MultiValueType = eMultiValueType.Steps
            _StepNumber.Value = 1

          Case 2
            Me.MultiValueType = eMultiValueType.Steps
            Dim stepIndex = CallBackDefinitions.ConvertCaseXToStepNumber(newCase, _StepNumber.Value)
            ' The previous step is converted to an index and back, so a value carried over from
            ' another case snaps to one this case has output for.
            _StepNumber.Value = CInt(CallBackDefinitions.ConvertCaseStepNumberToX(newCase, stepIndex))

          Case 13
            Dim stepIndex = CallBackDefinitions.ConvertCaseXToStepNumber(newCase, _StepNumber.Value)
            _StepNumber.Value = CInt(CallBackDefinitions.ConvertCaseStepNumberToX(newCase, stepIndex))

          Case 3
            Me.MultiValueType = eMultiValueType.Steps
            Dim stepIndex = CallBackDefinitions.ConvertCaseXToStepNumber(newCase, _ModeNumber.Value)
            _ModeNumber.Value = CInt(CallBackDefinitions.ConvertCaseStepNumberToX(newCase, stepIndex))

          Case 4
            ' For example, when IncludesEnvelopeMaxAndEnvelopeMin returns True a casetype 4 case
            ' opens on EnvelopeMax; otherwise it opens on Envelope.
            If (Me.IncludesEnvelopeMaxAndEnvelopeMin()) Then
              Me.MultiValueType = eMultiValueType.EnvelopeMax
            Else
              Me.MultiValueType = eMultiValueType.Envelope
            End If

          Case 5, 6, 7, 8
            Dim stepIndex = CallBackDefinitions.ConvertCaseXToStepNumber(newCase, _TimeStep.Value)
            _TimeStep.Value = CallBackDefinitions.ConvertCaseStepNumberToX(newCase, stepIndex)

          Case 10
            Dim stepIndex = CallBackDefinitions.ConvertCaseXToStepNumber(newCase, _ModeNumber.Value)
            _ModeNumber.Value = CInt(CallBackDefinitions.ConvertCaseStepNumberToX(newCase, stepIndex))

          Case 11
            Dim stepIndex = CallBackDefinitions.ConvertCaseXToStepNumber(newCase, _Frequency.Value)
            _Frequency.Value = CallBackDefinitions.ConvertCaseStepNumberToX(newCase, stepIndex)

          Case 12
            Me.MultiValueType = eMultiValueType.Steps
            ' RMS always restarts at 1.0 for casetype 12 instead of being snapped from its
            ' previous value.
            _RMS.Value = 1.0

          Case 9
            If Me.IncludesEnvelopeMaxAndEnvelopeMin Then
              MultiValueType = eMultiValueType.EnvelopeMax
            Else
              MultiValueType = eMultiValueType.Envelope
            End If

          Case 14
            Me.MultiValueType = eMultiValueType.Steps
            _StepNumber.Value = 1

        End Select
      Else
        'If you are here, then you are dealing with combo which are Add, Absolute Add, SRSS, Range, and Envelope.
        If (SAPData.Combo(newCase).doublevalue) Then
          If (Me.IncludesEnvelopeMaxAndEnvelopeMin()) Then
            Me.MultiValueType = eMultiValueType.EnvelopeMax
          Else
            Me.MultiValueType = eMultiValueType.Envelope
          End If
        Else
          Me.MultiValueType = eMultiValueType.Steps
        End If
      End If
    End If

  End Sub


  ''' <summary>
  ''' Returns this class from MyType so the base attribute can tie each description to
  ''' ViewModelBaseDisplayWithCaseComboSelection.
  ''' </summary>
  Public Class cDescriptionAttribute
    Inherits cDescriptionAttributeBase
    Public Sub New(ByVal Description As String)
      MyBase.New(Description)
    End Sub
    Protected Overrides ReadOnly Property MyType() As Type
      Get
        Return GetType(ViewModelBaseDisplayWithCaseComboSelection)
      End Get
    End Property
  End Class

#End Region

#Region " Steady State Type "

  ''' <summary>
  ''' No explicit values, so Magnitude is 0 and is the default of _SteadyStateType.
  ''' </summary>
  Public Enum eSteadyStateType
    <cDescriptionAttribute("Magnitude")> Magnitude
    <cDescriptionAttribute("Phase Angle")> PhaseAngle
  End Enum

#End Region

#Region " Model Unlocked "

  Private Sub ModelWasUnlocked()
    ' Cancels the form only while a view exists; without a view the event is ignored.
    If (_View IsNot Nothing) Then
      Cancel()
    End If

  End Sub

  Private Sub PWChanged()
    ' Re-runs the subclass check so CurrentPWDataIsForForm and the reset button follow each PW
    ' change.
    CheckCurrentPWDataIsForForm()
  End Sub

#End Region

#Region " SetTextBox "

  ''' <summary>
  ''' Returns False for a Nothing text box or an unknown property name; for each handled name it
  ''' passes the property name, this type, the saved value from the matching GetSaved* member and
  ''' the backing field to the base helper, then returns True.
  ''' </summary>
  Public Overrides Function SetTextBox(ByRef oneTextBox As TextBox, ByVal propertyName As String) As Boolean
    If (oneTextBox Is Nothing) Then Return False
    Dim type As Type = GetType(ViewModelBaseDisplayWithCaseComboSelection)
    Select Case propertyName
      Case "PhaseAngle"
        SetTextBoxDouble(oneTextBox, propertyName, type, cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueDouble)(Function(obj) obj.PhaseAngle), GetSavedPhaseAngle(), _PhaseAngle)
        Return True
      Case "StepNumber"
        SetTextBoxInteger(oneTextBox, propertyName, type, cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueInteger)(Function(obj) obj.StepNumber), GetSavedStepNumber(), _StepNumber)
        Return True
      Case "ModeNumber"
        SetTextBoxInteger(oneTextBox, propertyName, type, cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueInteger)(Function(obj) obj.ModeNumber), GetSavedModeNumber(), _ModeNumber)
        Return True
      Case "TimeStep"
        SetTextBoxDouble(oneTextBox, propertyName, type, cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueDouble)(Function(obj) obj.TimeStep), GetSavedTimeStep(), _TimeStep)
        Return True
      Case "Frequency"
        SetTextBoxDouble(oneTextBox, propertyName, type, cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueDouble)(Function(obj) obj.Frequency), GetSavedFrequency(), _Frequency)
        Return True
      Case "RMS"
        SetTextBoxDouble(oneTextBox, propertyName, type, cReflectionHelper.GetPropertyName(Of ViewModelBaseDisplayWithCaseComboSelection, cValueDouble)(Function(obj) obj.RMS), GetSavedRMS(), _RMS)
        Return True
    End Select
    Return False

  End Function

#End Region

#End Region


End Class
