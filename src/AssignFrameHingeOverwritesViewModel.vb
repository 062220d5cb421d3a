' Backs the form that assigns hinge overwrite settings to the selected frame objects: an
' auto-subdivide choice, a relative element length at hinges, and a flag that stops hinges from
' dropping load. Shared fields carry the last saved values across openings of the form, and the
' constructors seed the instance from them before the view is created. Setters raise change
' notifications, including one for the derived IsNotAutoSubdivide, so bound controls refresh
' together. Apply validates the view when one exists, copies the instance values into the shared
' fields, then hands those shared values to the assignment callback.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.Core.UI

''' <summary>
''' The view model for the Assign Frame Hinge Overwrites form.
''' </summary>
Public Class AssignFrameHingeOverwritesViewModel : Inherits ViewModelBaseAssign

    'define the properties and command
    Private _IsAutoSubdivide As Boolean
    Private _RelativeLength As ViewModelBase.cValueDouble
    Private _IsDoNotDropLoad As Boolean

    'these static members act as a cache between the open and close of the form
    Private Shared SavedIsAutoSubdivide As Boolean = False
    ''' <summary>
    ''' The default length of 0.02 matches the value ResetFormToDefaultValues writes back.
    ''' </summary>
    Private Shared SavedRelativeLength As Double = 0.02
    Private Shared SavedIsDoNotDropLoad As Boolean = False

    ''' <summary>
    ''' Defaults to the Assign action; both constructors finish through DoNewActions so their setup
    ''' stays identical.
    ''' </summary>
    Public Sub New()
        MyBase.New(eViewAction.Assign)
        DoNewActions()
    End Sub

    Public Sub New(ViewAction As eViewAction)
        MyBase.New(ViewAction)
        DoNewActions()
    End Sub

    ''' <summary>
    ''' Seeds only the two Boolean fields from the cache; the relative length reaches the form
    ''' through SetTextBox, which receives SavedRelativeLength.
    ''' </summary>
    Private Sub DoNewActions()
        'load up the properties for the form with their initial value
        _IsAutoSubdivide = SavedIsAutoSubdivide
        _IsDoNotDropLoad = SavedIsDoNotDropLoad

        ' Called after the fields are seeded so the first binding pass reads the cached values.
        CreateView(ViewEnum.AssignFrameHingeOverwrites, Nothing)
    End Sub


    ''' <summary>
    ''' Formstate for both AutoSubdivide radio buttons
    ''' </summary>
    Public Property IsAutoSubdivide() As Boolean
        Get
            Return _IsAutoSubdivide
        End Get
        Set(ByVal value As Boolean)
            _IsAutoSubdivide = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of AssignFrameHingeOverwritesViewModel, Boolean)(Function(obj) obj.IsAutoSubdivide))
            ' IsNotAutoSubdivide has no setter, so its notification must be raised here whenever
            ' its source changes.
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of AssignFrameHingeOverwritesViewModel, Boolean)(Function(obj) obj.IsNotAutoSubdivide))
        End Set
    End Property

    ''' <summary>
    ''' Field for user input
    ''' </summary>
    Public Property RelativeLength() As ViewModelBase.cValueDouble
        Get
            Return _RelativeLength
        End Get
        Set(ByVal value As ViewModelBase.cValueDouble)
            _RelativeLength = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of AssignFrameHingeOverwritesViewModel, ViewModelBase.cValueDouble)(Function(obj) obj.RelativeLength))
        End Set
    End Property

    ''' <summary>
    ''' Formstate
    ''' </summary>
    Public Property IsDoNotDropLoad() As Boolean
        Get
            Return _IsDoNotDropLoad
        End Get
        Set(ByVal value As Boolean)
            _IsDoNotDropLoad = value
            OnPropertyChanged(cReflectionHelper.GetPropertyName(Of AssignFrameHingeOverwritesViewModel, Boolean)(Function(obj) obj.IsDoNotDropLoad))
        End Set
    End Property


    ''' <summary>
    ''' Apply is offered only when the model is unlocked and at least one frame object is selected;
    ''' with zero frames selected, CanExecute returns False.
    ''' </summary>
    Public Class AssignCommandDelegate : Inherits ViewModelBase.DelegateCommand

        Public Sub New(ByVal action As Action)
            MyBase.New(action)
        End Sub

        Public Overrides Function CanExecute(ByVal parameter As Object) As Boolean
            If ViewModelBase.ModelIsUnlockedShared AndAlso SAPData.NumberSelectedFrameObjects > 0 Then
                Return True
            End If
            Return False
        End Function

    End Class

    ''' <summary>
    ''' Each read builds a new command, so UpdateApply also notifies on this property to make
    ''' bindings fetch a fresh instance and re-query CanExecute.
    ''' </summary>
    Public ReadOnly Property ApplyCommand() As AssignCommandDelegate
        Get
            Return New AssignCommandDelegate(Sub()
                                                 Apply()
                                             End Sub)
        End Get
    End Property

    Public ReadOnly Property ResetFormToDefaultValuesCommand() As ViewModelBase.DelegateCommand
        Get
            Return New ViewModelBase.DelegateCommand(AddressOf ResetFormToDefaultValues)
        End Get
    End Property


    ''' <summary>
    ''' Needed so when there are changes to IsAutoSubdivide binding the Binding fields get the changes
    ''' like enabling/disabling items.
    ''' </summary>
    Public ReadOnly Property IsNotAutoSubdivide() As Boolean
        Get
            ' Always the inverse of the stored flag, for bindings that enable controls only when
            ' auto-subdivide is off.
            Return Not _IsAutoSubdivide
        End Get
    End Property


    Public Overrides ReadOnly Property TranslationKey() As String
        Get
            ' Key the base class uses for this form's translations; the txt properties below pass
            ' their English text to GetTranslation.
            Return "AssignFrameHingeOverwrites"
        End Get
    End Property

    Public ReadOnly Property txtAssignFrameHingeOverwrites() As String
        Get
            Return GetTranslation("Assign Frame Hinge Overwrites")
        End Get
    End Property

    Public ReadOnly Property txtAutoSubdivide() As String
        Get
            Return GetTranslation("Auto Subdivide")
        End Get
    End Property

    Public ReadOnly Property txtAutoSubdivideLineObjectsatHinges() As String
        Get
            Return GetTranslation("Auto Subdivide Line Objects at Hinges")
        End Get
    End Property

    Public ReadOnly Property txtRelativeLengthofLineElementatHinge() As String
        Get
            Return GetTranslation("Relative Length of Line Element at Hinge")
        End Get
    End Property


    Public ReadOnly Property txtHingeBehavior() As String
        Get
            Return GetTranslation("Hinge Behavior")
        End Get
    End Property

    Public ReadOnly Property txtDoNotAllowHingestoDropLoad() As String
        Get
            Return GetTranslation("Do Not Allow Hinges to Drop Load")
        End Get
    End Property

    Public ReadOnly Property txtDoesNotApplytoFiberHinges() As String
        Get
            Return GetTranslation("(Does Not Apply to Fiber Hinges)")
        End Get
    End Property


    Public Overrides ReadOnly Property SAP2000HelpTopic() As eSAP2000HelpTopic
        Get
            Return ZENLELIX.Core.UI.eSAP2000HelpTopic.AssignFrameHingeOverwritesAddEditHelp
        End Get
    End Property

    Public Overrides ReadOnly Property ZENLELIXBridgeHelpTopic() As eZENLELIXBridgeHelpTopic
        Get
            Return ZENLELIX.Core.UI.eZENLELIXBridgeHelpTopic.AssignFrameHingeOverwritesAddEditHelp
        End Get
    End Property

    ''' <summary>
    ''' Re-raises the relative length notification when the units change, so the bound value is
    ''' refreshed.
    ''' </summary>
    Protected Overrides Sub UnitsWereChanged()
        OnPropertyChanged(RelativeLength)
    End Sub

    Protected Overrides Function NumberSelectedObjects() As Integer
        ' Supplies the selection count the base class works with, counting frame objects only.
        Return SAPData.NumberSelectedFrameObjects
    End Function

    ''' <summary>
    ''' Puts the ViewModel back to its default state.
    ''' </summary>
    Private Sub ResetFormToDefaultValues()
        _IsAutoSubdivide = False
        ' Sets the value inside the existing cValueDouble rather than replacing it, then notifies
        ' all four bound properties, including the derived one.
        _RelativeLength.Value = 0.02
        _IsDoNotDropLoad = False
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of AssignFrameHingeOverwritesViewModel, Boolean)(Function(obj) obj.IsAutoSubdivide))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of AssignFrameHingeOverwritesViewModel, ViewModelBase.cValueDouble)(Function(obj) obj.RelativeLength))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of AssignFrameHingeOverwritesViewModel, Boolean)(Function(obj) obj.IsDoNotDropLoad))
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of AssignFrameHingeOverwritesViewModel, Boolean)(Function(obj) obj.IsNotAutoSubdivide))
    End Sub


    ''' <summary>
    ''' Save any values bound to the form in local statics.
    ''' </summary>
    Protected Overrides Sub SaveSharedData()
        ' After this runs, the shared fields hold the values from the last Apply, and later
        ' openings of the form start from them.
        SavedIsAutoSubdivide = _IsAutoSubdivide
        SavedRelativeLength = _RelativeLength.Value
        SavedIsDoNotDropLoad = _IsDoNotDropLoad
    End Sub

    ''' <summary>
    ''' Updates the context-sensitive apply button in the AddEdit form.
    ''' </summary>
    Protected Overrides Sub UpdateApply()
        ApplyCommand.RaiseCanExecuteChanged()
        OnPropertyChanged(cReflectionHelper.GetPropertyName(Of AssignFrameHingeOverwritesViewModel, AssignCommandDelegate)(Function(obj) obj.ApplyCommand))
    End Sub

    Protected Overrides Sub Apply(Optional ByVal fromOK As Boolean = False)
        ' With no view, validation is skipped; if the view fails validation, nothing is saved and
        ' the callback is not made.
        If _View Is Nothing OrElse ValidateView(_View) Then
            SaveSharedData()
            ' Passes the shared fields, which SaveSharedData has just filled from the instance.
            CallBackDefinitions.AssignFrameHingeOverwrites(SavedIsAutoSubdivide, SavedRelativeLength, SavedIsDoNotDropLoad)
        End If
    End Sub

    ''' <summary>
    ''' Returns False for a missing text box or any property other than RelativeLength, so the
    ''' caller can tell the box was not set up.
    ''' </summary>
    Public Overrides Function SetTextBox(ByRef oneTextBox As System.Windows.Controls.TextBox, ByVal propertyName As String) As Boolean
        If oneTextBox Is Nothing Then
            Return False
        End If

        ' The parent type and the AutoSubdivideRelLength property id tell SetTextBoxDouble which
        ' model field the text box maps to.
        Dim parentObjectType = GetType(CSIMDIForm.SAP2000Form.S_HingeOverwrites)

        Select Case propertyName
            Case "RelativeLength"
                Dim propertyId = cReflectionHelper.GetPropertyName(Of CSIMDIForm.SAP2000Form.S_HingeOverwrites, Double)(Function(obj) obj.AutoSubdivideRelLength)
                SetTextBoxDouble(oneTextBox, propertyName, parentObjectType, propertyId, SavedRelativeLength, _RelativeLength)
                Return True
            Case Else
                Return False
        End Select
    End Function

End Class
