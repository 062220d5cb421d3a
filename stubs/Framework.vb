' Replacement of the maker's UI framework (ZENLELIX.Core.UI): the view base, identifiers, enums,
' attributes, converter and validation rules the dialogs use, written from their callers in src/.

Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports ZENLELIX.ZENLELIXCommon

Namespace ZENLELIX.Core.UI

    ''' <summary>
    ''' Base of every dialog's view: a plain window whose DataContext is its view model.
    ''' </summary>
    Public Class ViewBase
        Inherits Window
    End Class

    ''' <summary>
    ''' A dialog identifier; two identifiers are equal when their values are.
    ''' </summary>
    Public Class ClassEnum

        Public Sub New(ByVal value As Integer)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Integer

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is ClassEnum AndAlso CType(obj, ClassEnum).Value = Value
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Value
        End Function

    End Class

    ''' <summary>
    ''' What a dialog is opened for. None asks the view model for its default action.
    ''' </summary>
    Public Enum eViewAction
        None = -1
        Undefined = 0
        CreateNew = 1
        Assign = 2
        InformationOnly = 3
        btnNone = -1
    End Enum

    Public Enum eApplyOption
        Add = 1
        Replace = 2
        Delete = 3
    End Enum

    Public Enum eEnabledStatus
        [False] = 0
        [True] = 1
    End Enum

    Public Enum eSAP2000HelpTopic
        Help_Assign_Objects_Cable_Joint_Offset = 1
        Help_Assign_Objects_Cables_Mass
        AssignFrameHingeOverwritesAddEditHelp
        FrameHingeAssignment
        menuDisplayShowDeformedShapeForm
        Display__Joint_Reactions
        SAP_Set_2D_View
        SetLimitsForm
    End Enum

    Public Enum eZENLELIXBridgeHelpTopic
        ZenlelixHelp_AssignObjects_CableInsertionPoint = 1
        ZenlelixHelp_AssignObjects_CableMass
        AssignFrameHingeOverwritesAddEditHelp
        FrameHingeAssignment
        menuDisplayShowDeformedShapeForm
        Display__Joint_Reactions
        ZENLELIX_Bridge_Set_2D_View
        SetLimitsForm
    End Enum

#Region " Attributes "

    ''' <summary>
    ''' The unit type of a value shown in a text box or grid column.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field)>
    Public Class UnitTypeAttribute
        Inherits Attribute

        Public Sub New(ByVal unitType As cDisplayUnit.eType)
            Me.UnitType = unitType
        End Sub

        Public ReadOnly Property UnitType As cDisplayUnit.eType

        ''' <summary>
        ''' The unit type on member, or None where it has none.
        ''' </summary>
        Public Shared Function GetUnitType(ByVal member As Reflection.MemberInfo) As cDisplayUnit.eType
            Dim found = CType(GetCustomAttribute(member, GetType(UnitTypeAttribute)), UnitTypeAttribute)
            Return If(found Is Nothing, cDisplayUnit.eType.None, found.UnitType)
        End Function

    End Class

    ''' <summary>
    ''' The IMultiValueConverter that shows the value in its text box.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field)>
    Public Class MultiValueConverterAttribute
        Inherits Attribute

        Public Sub New(ByVal converterType As Type)
            Me.ConverterType = converterType
        End Sub

        Public ReadOnly Property ConverterType As Type

    End Class

    ''' <summary>
    ''' The ValidationRule types that check the text typed for the value.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field)>
    Public Class ValidationAttribute
        Inherits Attribute

        Public Sub New(ByVal ParamArray ruleTypes As Type())
            Me.RuleTypes = ruleTypes
        End Sub

        Public ReadOnly Property RuleTypes As Type()

    End Class

#End Region

#Region " Converter and validation "

    ''' <summary>
    ''' Shows a cValueDouble or cValueInteger (second value) as display text, and reads the typed
    ''' text back into the value.
    ''' </summary>
    Public Class TextBoxUnitConverter
        Implements IMultiValueConverter

        Private _Target As Object

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            _Target = values(1)
            If TypeOf _Target Is ViewModelBase.cValueDouble Then
                Dim value = CType(_Target, ViewModelBase.cValueDouble)
                Return cDisplayUnit.GetDisplayValue(value.Value, value.UnitType)
            ElseIf TypeOf _Target Is ViewModelBase.cValueInteger Then
                Return CType(_Target, ViewModelBase.cValueInteger).Value.ToString(CultureInfo.CurrentCulture)
            End If
            Return ""
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            ' Read in the current culture, the one Convert shows the value in, as the rules check it.
            Dim number = Double.Parse(CStr(value), NumberFormatInfo.CurrentInfo)
            If TypeOf _Target Is ViewModelBase.cValueDouble Then Return {number, Binding.DoNothing}
            Return {CInt(Math.Round(number)), Binding.DoNothing}
        End Function

    End Class

    ''' <summary>
    ''' The text must not be empty.
    ''' </summary>
    Public Class ValueMustBeInput_ValidationRule
        Inherits ValidationRule

        Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
            If value Is Nothing OrElse Trim(CStr(value)) = "" Then Return New ValidationResult(False, "A value must be input")
            Return ValidationResult.ValidResult
        End Function

    End Class

    ''' <summary>
    ''' The text must be a number.
    ''' </summary>
    Public Class ValueMustPassCheckNum_ValidationRule
        Inherits ValidationRule

        Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
            Dim number As Double
            If Not Double.TryParse(CStr(value), NumberStyles.Float, NumberFormatInfo.CurrentInfo, number) Then Return New ValidationResult(False, "The value must be a number")
            Return ValidationResult.ValidResult
        End Function

    End Class

    ''' <summary>
    ''' The text must be a number from 0 to 360.
    ''' </summary>
    Public Class BetweenZeroAndThreeSixty_ValidationRule
        Inherits ValidationRule

        Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
            Dim number As Double
            If Not Double.TryParse(CStr(value), NumberStyles.Float, NumberFormatInfo.CurrentInfo, number) OrElse number < 0 OrElse number > 360 Then
                Return New ValidationResult(False, "The value must be between 0 and 360")
            End If
            Return ValidationResult.ValidResult
        End Function

    End Class

    ''' <summary>
    ''' The message shown when OK or Apply finds a text box with a validation error.
    ''' </summary>
    Public NotInheritable Class Validation

        Public Shared Sub ShowValidationErrorMessageForTextBoxOKAndApply()
            MessageBox.Show("One or more values are not valid. Correct the boxes marked in red, then click OK or Apply again.",
                            "Invalid Data", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Sub

    End Class

    ''' <summary>
    ''' What a data grid column shows: its row property, header, unit and whether it can be edited.
    ''' </summary>
    Public Class cDataGridColumnInfo

        Public Sub New(ByVal propertyName As String, ByVal header As String, ByVal unitType As cDisplayUnit.eType, ByVal enabled As Boolean)
            Me.PropertyName = propertyName
            Me.Header = header
            Me.UnitType = unitType
            Me.Enabled = enabled
        End Sub

        Public ReadOnly Property PropertyName As String
        Public ReadOnly Property Header As String
        Public ReadOnly Property UnitType As cDisplayUnit.eType
        Public ReadOnly Property Enabled As Boolean

    End Class

#End Region

End Namespace
