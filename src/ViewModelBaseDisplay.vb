' Base view model for display dialogs. The constructor fixes the view action, replacing None with
' the default. The Cancel text, the Cancel margin and the Apply visibility all follow from that
' action. OK validates the attached view, applies with fromOK True, saves shared data, clears the
' cancelled flag and closes the window. Subclasses supply Apply, UpdateApply, SaveSharedData and
' the units-changed handler.
Imports System.Windows
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.Core.UI

Public MustInherit Class ViewModelBaseDisplay
    Inherits ViewModelBase


    ''' <summary>
    ''' DefaultViewAction is overridable and runs here before any subclass constructor body does, so
    ''' an override must not depend on subclass fields.
    ''' </summary>
    Public Sub New(ByVal viewAction As eViewAction)

        'if this is being called not having a view action can only be an information only display
        If viewAction = eViewAction.None Then
            viewAction = DefaultViewAction()
        End If

        Me._ActualViewAction = viewAction

        ' Each instance hooks its own UnitsWereChanged to UnitsChanged, so every concrete
        ' subclass's handler runs whenever units change.
        AddHandler UnitsChanged, AddressOf UnitsWereChanged

    End Sub

#Region " Display Properties "

    Public ReadOnly Property CancelButtonText As String
        Get
            If Me._ActualViewAction = eViewAction.InformationOnly Then
                Return "Close"
            Else
                Return "Cancel"
            End If
        End Get
    End Property
    Public ReadOnly Property CancelButtonMargin As Thickness
        Get
            ' Both cases keep a left margin of 20; only the modes other than information-only add
            ' a right margin of 30.
            If Me._ActualViewAction = eViewAction.InformationOnly Then
                Return New Thickness(20, 0, 0, 0)
            Else
                Return New Thickness(20, 0, 30, 0)
            End If
        End Get
    End Property
    Public ReadOnly Property ApplyButtonVisibility As Visibility
        Get
            ' Apply is shown only in information-only mode and is collapsed for every other
            ' action.
            If Me._ActualViewAction = eViewAction.InformationOnly Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

#End Region

#Region " Functions and Subroutines "

    Protected Overrides Function DefaultViewAction() As eViewAction
        Return eViewAction.InformationOnly
    End Function

    Protected Overrides Sub ShowViewValidationErrorMessage()
        Validation.ShowValidationErrorMessageForTextBoxOKAndApply()
    End Sub

    Protected Overrides Sub OK()
        ' With no view attached, validation is skipped; if validation fails, nothing is applied
        ' and the window stays open.
        If Me._View Is Nothing OrElse Me.ValidateView(Me._View) Then
            Me.Apply(True)
            Me.SaveSharedData()
            MyBase.ViewCancelled = False
            If Me._View IsNot Nothing Then
                ' The view must be a Window here, otherwise CType throws.
                CType(Me._View, Window).Close()
            End If
        End If
    End Sub

#End Region

#Region " MustOverride Functions and Subroutines "

    Protected MustOverride Sub SaveSharedData()

#End Region

#Region " Machine Generated (to call the correct overridable) "

#Region " Can be overriden "


    Protected MustOverride Sub UpdateApply()
    Protected MustOverride Sub Apply(Optional ByVal fromOK As Boolean = False)

#End Region

#Region " Must be overriden "

    Protected MustOverride Sub UnitsWereChanged()

#End Region

#End Region

#Region " Description "

    Public Class cDescriptionAttribute
        Inherits ZENLELIX.ZENLELIXCommon.cDescriptionAttributeBase

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        ''' <summary>
        ''' Ties this description attribute to ViewModelBaseDisplay as its owning type.
        ''' </summary>
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(ViewModelBaseDisplay)
            End Get
        End Property

    End Class

#End Region

End Class
