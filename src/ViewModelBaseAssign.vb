''' <summary>
''' Base view model of the Assign dialogs: the sibling of ViewModelBaseDisplay for dialogs that
''' assign to the selected objects. OK applies and closes; OK and Apply are enabled while the
''' model is unlocked and objects are selected.
''' </summary>
Public MustInherit Class ViewModelBaseAssign
    Inherits ViewModelBase

    Public Sub New(ByVal viewAction As eViewAction)

        Me._ActualViewAction = viewAction

        AddHandler UnitsChanged, AddressOf UnitsWereChanged
        AddHandler Events.SelectionChanged, AddressOf SelectionWasChanged

    End Sub

#Region " OK Command "

    Public Class OKCommandDelegate
        Inherits DelegateCommand

        Private _ObjectsSelected As Boolean

        Public Sub New(ByVal action As Action, ByVal objectsSelected As Boolean)
            MyBase.New(action)
            _ObjectsSelected = objectsSelected
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return ModelIsUnlockedShared AndAlso _ObjectsSelected
        End Function

    End Class

    Public ReadOnly Property OKCommand() As OKCommandDelegate
        Get
            Return New OKCommandDelegate(AddressOf OK, NumberSelectedObjects() > 0)
        End Get
    End Property

#End Region

#Region " Functions and Subroutines "

    ''' <summary>
    ''' Called when the host's selection changes: the OK and Apply commands are asked again.
    ''' </summary>
    Protected Overridable Sub SelectionWasChanged()
        OnPropertyChanged("OKCommand")
        Me.UpdateApply()
    End Sub

    Protected Overrides Sub OK()
        If Me._View Is Nothing OrElse Me.ValidateView(Me._View) Then
            Me.Apply(True)
            MyBase.OK()
        End If
    End Sub

#End Region

#Region " MustOverride Functions and Subroutines "

    Protected MustOverride Function NumberSelectedObjects() As Integer
    Protected MustOverride Sub SaveSharedData()
    Protected MustOverride Sub UpdateApply()
    Protected MustOverride Sub Apply(Optional ByVal fromOK As Boolean = False)
    Protected MustOverride Sub UnitsWereChanged()

#End Region

End Class
