' Pairs two column names, ColnameImport and ColnameSelected, for binding in views. Both start as
' empty strings rather than Nothing. Each setter raises a change through the MVVM Light
' ObservableObject base only when the new value differs.
Imports System.Runtime.CompilerServices
Imports GalaSoft.MvvmLight
Public Class cls_search_column_helper
    Inherits ObservableObject

    Private v_colname_import As String = String.Empty
    Private v_colname_selected As String = String.Empty

    Public Property ColnameImport As String
        Get
            Return v_colname_import
        End Get
        Set(value As String)
            If v_colname_import <> value Then
                v_colname_import = value
                RaisePropertyChanged("ColnameImport")
            End If
        End Set
    End Property
    Public Property ColnameSelected As String
        Get
            Return v_colname_selected
        End Get
        Set(value As String)
            If v_colname_selected <> value Then
                v_colname_selected = value
                RaisePropertyChanged("ColnameSelected")
            End If
        End Set
    End Property
End Class
