' Replacement of the maker's common library (ZENLELIX.ZENLELIXCommon): reflection, enum
' description, display unit, geometry, list and message helpers, written from their callers in src/.

Imports System.Linq.Expressions
Imports System.Reflection

Namespace ZENLELIX.ZENLELIXCommon

    Public NotInheritable Class cReflectionHelper

        ''' <summary>
        ''' The name of the member that the lambda's body reads, e.g. "Mass" for obj.Mass.
        ''' </summary>
        Public Shared Function GetPropertyName(Of T, TResult)(ByVal expression As Expression(Of Func(Of T, TResult))) As String
            Return MemberName(expression.Body)
        End Function

        Public Shared Function GetPropertyName(Of T)(ByVal expression As Expression(Of Func(Of T, Object))) As String
            Return MemberName(expression.Body)
        End Function

        Private Shared Function MemberName(ByVal body As Expression) As String
            ' A value type read into an Object is wrapped in a conversion.
            If TypeOf body Is UnaryExpression Then body = CType(body, UnaryExpression).Operand
            Return CType(body, MemberExpression).Member.Name
        End Function

    End Class

    ''' <summary>
    ''' Base of the description attributes that the dialogs put on enum values; MyType names the
    ''' class whose values they describe.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field)>
    Public MustInherit Class cDescriptionAttributeBase
        Inherits Attribute

        Public Sub New(ByVal description As String)
            Me.Description = description
        End Sub

        Public ReadOnly Property Description As String

        Protected MustOverride ReadOnly Property MyType As Type

    End Class

    Public NotInheritable Class cEnumTypeConverter

        ''' <summary>
        ''' The description on the enum value, or its name where it has none.
        ''' </summary>
        Public Shared Function GetEnumDescription(ByVal value As [Enum]) As String
            Dim field As FieldInfo = value.GetType().GetField(value.ToString())
            Dim attribute = If(field Is Nothing, Nothing, field.GetCustomAttribute(Of cDescriptionAttributeBase)())
            Return If(attribute Is Nothing, value.ToString(), attribute.Description)
        End Function

        ''' <summary>
        ''' The value of enumType whose description (or name) is description.
        ''' </summary>
        Public Shared Function GetEnumIntegerValueFromDescription(ByVal enumType As Type, ByVal description As String) As Integer
            For Each value As [Enum] In [Enum].GetValues(enumType)
                If GetEnumDescription(value) = description Then Return Convert.ToInt32(value)
            Next
            Return Convert.ToInt32([Enum].Parse(enumType, description))
        End Function

    End Class

    ''' <summary>
    ''' Display units. The host's values are shown as they are, labelled with their unit.
    ''' </summary>
    Public NotInheritable Class cDisplayUnit

        Public Enum eType
            None = 0
            Length = 1
            LengthUnits = 2
            SectionName = 3
            Angle = 5
            Stress = 43
            Frequency = 63
            Time = 68
            StepNumber = 146
            RMS = 148
        End Enum

        Private Shared ReadOnly UnitsLabel As New Dictionary(Of eType, String) From {
            {eType.Length, "m"}, {eType.LengthUnits, "m"}, {eType.Angle, "deg"}, {eType.Stress, "kN/m2"},
            {eType.Frequency, "Cyc/sec"}, {eType.Time, "sec"}}

        Public Shared Function GetUnitsText(ByVal unitType As eType) As String
            Dim label As String = ""
            UnitsLabel.TryGetValue(unitType, label)
            Return label
        End Function

        ''' <summary>
        ''' The value as shown in a form, followed by its unit when withUnits is True.
        ''' </summary>
        Public Shared Function GetDisplayValue(ByVal value As Double, ByVal unitType As eType, Optional ByVal withUnits As Boolean = False) As String
            Dim text As String = value.ToString("G6")
            If withUnits AndAlso GetUnitsText(unitType) <> "" Then text &= " " & GetUnitsText(unitType)
            Return text
        End Function

    End Class

    Public NotInheritable Class xMath

        ''' <summary>
        ''' Intersection of the segments (x1,y1)-(x2,y2) and (x3,y3)-(x4,y4). s and t are the
        ''' fractions along each segment where they meet; True when both points lie on their
        ''' segments within the distance tol. Parallel segments give False.
        ''' </summary>
        Public Shared Function FindIntersectionPointWithTol(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double,
                                                            ByVal x3 As Double, ByVal y3 As Double, ByVal x4 As Double, ByVal y4 As Double,
                                                            ByVal tol As Double, ByRef s As Double, ByRef t As Double) As Boolean
            Dim dx1 = x2 - x1, dy1 = y2 - y1, dx2 = x4 - x3, dy2 = y4 - y3
            Dim denominator = dx1 * dy2 - dy1 * dx2
            If denominator = 0 Then Return False
            s = ((x3 - x1) * dy2 - (y3 - y1) * dx2) / denominator
            t = ((x3 - x1) * dy1 - (y3 - y1) * dx1) / denominator
            Dim sTol = tol / Math.Sqrt(dx1 * dx1 + dy1 * dy1), tTol = tol / Math.Sqrt(dx2 * dx2 + dy2 * dy2)
            Return s >= -sTol AndAlso s <= 1 + sTol AndAlso t >= -tTol AndAlso t <= 1 + tTol
        End Function

    End Class

    Public NotInheritable Class fFormBaseZero

        ''' <summary>
        ''' Sorts the labels in place, ignoring case.
        ''' </summary>
        Public Shared Sub SortListBoxLabels(ByVal labels As List(Of String))
            labels.Sort(StringComparer.CurrentCultureIgnoreCase)
        End Sub

    End Class

    Public NotInheritable Class cPgmMsgBox

        ''' <summary>
        ''' Shows the message and returns the button clicked; beep sounds the system beep first.
        ''' </summary>
        Public Shared Function Display(ByVal message As String, ByVal style As MsgBoxStyle, ByVal title As String, ByVal beep As Boolean) As MsgBoxResult
            If beep Then Microsoft.VisualBasic.Beep()
            Return MsgBox(message, style, title)
        End Function

    End Class

End Namespace
