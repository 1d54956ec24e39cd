' Passes the values of a MultiBinding on as one Object array, so a single binding target receives
' all of them.
Option Strict On
Imports System.Globalization
Imports HHHB3.HHHB3.ViewModel
Imports System.Windows
Imports GalaSoft.MvvmLight.Ioc
Imports System.Windows.Data


Public Class MultiConverter
    Implements System.Windows.Data.IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        ' Clone makes a shallow copy of the array, so the caller gets its own array holding the
        ' same items.
        Return values.Clone
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
