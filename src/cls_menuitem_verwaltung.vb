' Menu item with a fixed caption. Closing it resolves the main view model from the SimpleIoc
' container and calls its VerwaltungClose before the base Close runs.
Imports System.Data.Entity
Imports GalaSoft.MvvmLight.Ioc

Public Class cls_menuitem_verwaltung
    Inherits avalon_menuitem_base

    Public Overrides ReadOnly Property bezeichnung As String
        Get
            Return "Verwaltung"
        End Get
    End Property


    Public Overrides Sub Close()

        Dim vm = SimpleIoc.Default.GetInstance(Of Global.HHHB3.HHHB3.ViewModel.MainViewModel)()

        If Not vm Is Nothing Then
            vm.VerwaltungClose()
        End If
        ' The base close runs even when no view model is returned.
        MyBase.Close()
    End Sub

End Class
