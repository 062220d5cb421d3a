' Backs the dialog that assigns a mass per unit length to the selected cable objects, which is
' added to existing masses, replaces them, or deletes them instead. Construction restores only the
' last apply option and builds the view; the mass box is linked through SetTextBox together with
' the saved mass. Apply copies the form into shared fields and sends those to the assignment
' callback, so the next instance opens with the same entries.
Imports ZENLELIX.Core.UI
Imports cReflectionHelper = ZENLELIX.ZENLELIXCommon.cReflectionHelper
Imports cValueDouble = ZENLELIX.Core.UI.ViewModelBase.cValueDouble
Imports SAP2000Form = CSIMDIForm.SAP2000Form

Public Class AssignCableMassViewModel
    Inherits ViewModelBaseAssign
    Private _Mass As cValueDouble
    ''' <summary>
    ''' Add, replace or delete; Delete also disables the mass entry through DeleteOptionNotSelected.
    ''' </summary>
    Private _ApplyOption As eApplyOption

    Public Sub New()
        MyBase.New(eViewAction.CreateNew)

        DoNewActions()
    End Sub

    Public Sub New(viewAction As eViewAction)
        MyBase.New(viewAction)

        DoNewActions()
    End Sub

    ''' <summary>
    ''' Only the apply option is restored here; the mass reaches its text box through SetTextBox.
    ''' </summary>
    Private Sub DoNewActions()
        'get saved selections
        _ApplyOption = savedApplyOption

        'create view
        CreateView(ViewEnum.AssignCableMass)

    End Sub

    Public Property Mass As cValueDouble
        Get
            Return _Mass
        End Get
        Set(ByVal value As cValueDouble)
            _Mass = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableMassViewModel) obj.Mass))
        End Set
    End Property

    Public Property ApplyOption As eApplyOption
        Get
            Return _ApplyOption
        End Get
        Set(ByVal value As eApplyOption)
            _ApplyOption = value
            ' DeleteOptionNotSelected is raised too, so the mass box's enabled state stays in step
            ' with the option.
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableMassViewModel) obj.ApplyOption))
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableMassViewModel) obj.DeleteOptionNotSelected))
        End Set
    End Property

    ''' <summary>
    ''' A new command is created on each read; its CanExecute checks the model lock and cable
    ''' selection at that moment.
    ''' </summary>
    Public ReadOnly Property ApplyCommand() As AssignCommandDelegate
        Get
            Return New AssignCommandDelegate(Sub()
                                                     Apply()
                                                 End Sub)
        End Get
    End Property

    Public ReadOnly Property DeleteOptionNotSelected As Boolean 'used to disable mass textbox
        Get
            ' False only for Delete; Add and Replace leave the box enabled.
            Return ApplyOption <> eApplyOption.Delete
        End Get
    End Property

#Region " Translated Text "
    Public Overrides ReadOnly Property TranslationKey As String
        Get
            Return "AssignCableMass"
        End Get
    End Property
    Public ReadOnly Property txtAssignCableMass As String
        Get
            Return GetTranslation("Assign Cable Mass")
        End Get
    End Property
    Public ReadOnly Property txtMass As String
        Get
            Return GetTranslation("Mass")
        End Get
    End Property
    Public ReadOnly Property txtMassperUnitLength As String
        Get
            Return GetTranslation("Mass per Unit Length")
        End Get
    End Property
    Public ReadOnly Property txtAddtoExistingMasses As String
        Get
            Return GetTranslation("Add to Existing Masses")
        End Get
    End Property
    Public ReadOnly Property txtReplaceExistingMasses As String
        Get
            Return GetTranslation("Replace Existing Masses")
        End Get
    End Property
    Public ReadOnly Property txtDeleteExistingMasses As String
        Get
            Return GetTranslation("Delete Existing Masses")
        End Get
    End Property

#End Region

    Public Overrides ReadOnly Property SAP2000HelpTopic() As eSAP2000HelpTopic
        Get
            Return eSAP2000HelpTopic.Help_Assign_Objects_Cables_Mass
        End Get
    End Property

    Public Overrides ReadOnly Property ZENLELIXBridgeHelpTopic As eZENLELIXBridgeHelpTopic
        Get
            Return eZENLELIXBridgeHelpTopic.ZenlelixHelp_AssignObjects_CableMass
        End Get
    End Property

    ''' <summary>
    ''' Raises a change on the mass value so the box can redisplay in the new units.
    ''' </summary>
    Protected Overrides Sub UnitsWereChanged()
        OnPropertyChanged(Me.Mass)
    End Sub

    Protected Overrides Function NumberSelectedObjects() As Integer
        Return SAPData.NumberSelectedCableObjects
    End Function

    ''' <summary>
    ''' Stored in shared fields so they carry over to the next instance of this view model.
    ''' </summary>
    Protected Overrides Sub SaveSharedData()
        savedMass = _Mass.Value
        savedApplyOption = _ApplyOption
    End Sub

    Protected Overrides Sub UpdateApply()
        ApplyCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Function(obj As AssignCableMassViewModel) obj.ApplyCommand))
    End Sub

    ''' <summary>
    ''' SaveSharedData runs first because the callback receives the shared fields; with no view
    ''' attached, validation is skipped.
    ''' </summary>
    Protected Overrides Sub Apply(Optional ByVal fromOK As Boolean = False)
        'If called from view ViewMode is set before calling
        If _View Is Nothing OrElse ValidateView(_View) Then
            SaveSharedData()
            CallBackDefinitions.AssignCableMass(savedMass, savedApplyOption)
        End If
    End Sub

    ''' <summary>
    ''' Only Mass maps to a box, bound to TYFMass's mpl property with the saved mass as its starting
    ''' value; other names or a null box return False.
    ''' </summary>
    Public Overrides Function SetTextBox(ByRef oneTextBox As System.Windows.Controls.TextBox, ByVal propertyName As String) As Boolean
        If oneTextBox Is Nothing Then Return False

        Dim ParentObjectType As Type = GetType(SAP2000Form.TYFMass)

        Select Case propertyName
            Case "Mass"
                Dim PropertyId As String = cReflectionHelper.GetPropertyName(Of SAP2000Form.TYFMass)(Function(obj As SAP2000Form.TYFMass) obj.mpl)
                SetTextBoxDouble(oneTextBox, propertyName, ParentObjectType, PropertyId, savedMass, _Mass)
            Case Else
                Return False
        End Select

        Return True
    End Function

#Region " Type Declarations "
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
    ''' Shared defaults: zero mass and the Replace option.
    ''' </summary>
    Private Shared savedMass As Double = 0
    Private Shared savedApplyOption As eApplyOption = eApplyOption.Replace

#End Region
End Class
