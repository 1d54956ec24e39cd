' Maps a bound value to True when it equals the converter parameter, and maps True back to that
' parameter, so each bound control stands for one value.
Imports System.Windows.Data

Public Class EnumBooleanConverter
    Implements IValueConverter

    Public Function Convert(value As Object,
            targetType As Type, parameter As Object,
            culture As Globalization.CultureInfo) As Object _
            Implements IValueConverter.Convert
        Return value.Equals(parameter)
    End Function

    Public Function ConvertBack(value As Object,
            targetType As Type, parameter As Object,
            culture As Globalization.CultureInfo) As Object _
            Implements IValueConverter.ConvertBack
        If CBool(value) = True Then
            Return parameter
        Else
            ' False returns Binding.DoNothing so the source keeps its value, and unchecking one
            ' option never overwrites the value another option set.
            Return Binding.DoNothing
        End If
    End Function

End Class
