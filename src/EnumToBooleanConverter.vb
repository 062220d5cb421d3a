Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' Binds a radio button to an enum property: checked when the property holds the value named by
''' ConverterParameter; checking it sets the property to that value.
''' </summary>
Public Class EnumToBooleanConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value IsNot Nothing AndAlso value.ToString() = CStr(parameter)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If CBool(value) Then Return [Enum].Parse(targetType, CStr(parameter))
        Return Binding.DoNothing
    End Function

End Class
