' Manages the lookup lists for transaction statuses and transaction types, and turns their ids
' into display names, internal names or symbols. Types are loaded from the database context and
' wrapped in a ListCollectionView. A check then makes sure there is exactly one "ein", "aus" and
' "transfer" entry, with multipliers 1, -1 and 0, adding or correcting rows and saving them; if
' the check fails, the error is logged and an exception is thrown. Collection-change handlers keep
' each bound view on a valid current item, and the status handler also reapplies the active filter
' and refreshes account states. The class also exposes a busy flag and the last-used database
' path.
Imports System.IO.StringReader
Imports System
Imports System.Linq
Imports System.Printing

Imports System.Xml.XPath

Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.CommandWpf
Imports GalaSoft.MvvmLight.Messaging

Imports HHHB3.HHHB3.Interfaces

Imports LiveCharts
Imports LiveCharts.Wpf

Imports System.Collections.Specialized.StringCollection

Imports System.Net.Mail

Imports System.Dynamic
Imports System.Windows.Forms
Imports System.Windows.Data
Imports Xceed.Wpf.Toolkit

Imports NLog

Imports updateSystemDotNet
Imports System.Data.Entity
Imports System.Collections.ObjectModel
Imports HHHB3.HHHB3.Filters

Imports Microsoft.WindowsAPICodePack.Shell


Namespace HHHB3.ViewModel
Partial Public Class MainViewModel
    Inherits ViewModelBase

#Region "shortcuts in application window"


#End Region

#Region "InitializationSectionLoadDataAtAppStart"

#End Region

#Region "trans_status"

    ''' <summary>
    ''' After any change to the status collection, each view moves its current item forward by one.
    ''' If that runs past the end, MoveCurrentToNext returns False and the view steps back to the
    ''' last item, so the view keeps pointing at an item after adds or removals.
    ''' </summary>
    Private Sub __status_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles __status.CollectionChanged
        If TransStatus IsNot Nothing Then
            If TransStatus.MoveCurrentToNext = False Then
                TransStatus.MoveCurrentToPrevious()
            End If
        End If

        If TransStatus_Aktiv IsNot Nothing Then
            If TransStatus_Aktiv.MoveCurrentToNext = False Then
                TransStatus_Aktiv.MoveCurrentToPrevious()
            End If
            ' ListCollectionView throws if Filter is changed while an AddNew or EditItem
            ' transaction is open, so the filter is reapplied only outside those transactions.
            If Not (TransStatus_Aktiv.IsAddingNew Or TransStatus_Aktiv.IsEditingItem) Then
                TransStatus_Aktiv.Filter = New Predicate(Of Object)(AddressOf Me.Filters.ObjAktiv)
            End If
        End If

        ' This runs on every status collection change, including removals and resets, after both
        ' views have been repositioned.
        Konto_set_stati_all()
    End Sub


    ''' <summary>
    ''' The current symbol is kept when the item is Nothing or when the dialog returns Nothing.
    ''' </summary>
    Private Sub TransStatusImage(ByVal v_tt As trans_status_v01)
        If v_tt IsNot Nothing Then
            Dim v_symbol As Byte() = mod_help.get_symbol_from_dialog()
            If v_symbol IsNot Nothing Then
                v_tt.symbol = v_symbol
            End If
        End If
    End Sub


    ''' <summary>
    ''' Id 0 returns an empty string, but an id with no match returns Nothing, so callers can tell
    ''' "no status" apart from "unknown status". If ids are duplicated, the first match wins.
    ''' </summary>
    Public Function GetStatusBezeichnungById(ByVal vStatusId As Integer) As String
        If vStatusId = 0 Then
            Return String.Empty
        Else
            Dim StatusByID = (From s In __status
                              Where s.status_id = vStatusId).FirstOrDefault

            If StatusByID Is Nothing Then
                Return Nothing
            Else
                Return StatusByID.bezeichnung
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns symbol_ever rather than symbol. Both id 0 and an unknown id give Nothing.
    ''' </summary>
    Public Function GetStatusSymbolById(ByVal vStatusId As Integer) As Byte()
        If vStatusId = 0 Then
            Return Nothing
        Else
            Dim StatusByID = (From s In __status
                              Where s.status_id = vStatusId).FirstOrDefault

            If StatusByID Is Nothing Then
                Return Nothing
            Else
                Return StatusByID.symbol_ever
            End If
        End If
    End Function

#End Region

#Region "stack_transactions"




    ''' <summary>
    ''' Returns True for two or more entries. With exactly one entry, the loop runs once and tests
    ''' the view's CurrentItem, not the loop variable, so a single entry counts only when the
    ''' current item is a transactions_stack. If the current item is Nothing, the TypeOf test fails
    ''' and the result is False.
    ''' </summary>
    Private Function TransactionsStackExecuteResetCanExecute() As Boolean
        If Me.StackTransactions Is Nothing Then
            Return False
        End If

        If Me.StackTransactions.StackTransactions.Count() = 0 Then
            Return False
        End If

        If Me.StackTransactions.StackTransactions.Count() = 1 Then
            For Each v_item In Me.StackTransactions.StackTransactions
                If (TypeOf Me.StackTransactions.StackTransactions.CurrentItem Is transactions_stack) Then
                    ' do nothing
                Else
                    Return False
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only sets the tag id to 0 on the object; nothing is saved here.
    ''' </summary>
    Private Sub TransStackTagDelete(ByVal v_transstack As transactions_stack)
        If v_transstack IsNot Nothing Then
            v_transstack.cont_tag_id = 0
        End If
    End Sub

#End Region


#Region "trans_typen"

    ''' <summary>
    ''' Declared WithEvents so __typen_CollectionChanged is attached. When TypenLoad reassigns the
    ''' field, VB moves the handler to the new collection.
    ''' </summary>
    Private WithEvents __typen As ObservableCollection(Of trans_typ_v01) = New ObservableCollection(Of trans_typ_v01)

    Private _TransTypen As ListCollectionView

    Public Property TransTypen As ListCollectionView
        Get
            Return _TransTypen
        End Get
        Set(ByVal value As ListCollectionView)
            _TransTypen = value
        End Set
    End Property

    Private Sub TypenLoad()
        __typen.Clear()

        dbo.m_trans_typ_v01.Load()
        ' Local is the context's observable collection of tracked entities. Items added through
        ' TransTypen therefore become entity additions that SaveChanges in check_typ writes to the
        ' database.
        __typen = dbo.m_trans_typ_v01.Local

        ' Initialisieren und füllen der ListView in der Sicht
        TransTypen = New ListCollectionView(__typen)

        ' This must run after TransTypen is created, because check_typ adds missing types through
        ' TransTypen.AddNewItem.
        Dim v_bcheck = typen_consistency_check()
        If v_bcheck = False Then
            cls_logger.v_logger.Error("TypenLoad __typen.count Fehler count ist: " & __typen.Count.ToString & " Programm wird beendet")
            Throw New Exception("Die Datenbank scheint beschädigt zu sein, es gibt eine falsche Anzahl an Transaktions Typen.")
        End If


    End Sub


    ''' <summary>
    ''' Passes only when all three internal names are found or created successfully; any single
    ''' failure makes the count less than 3.
    ''' </summary>
    Private Function typen_consistency_check() As Boolean
        Dim v_max_typen = 0
        If check_typ("ein") = True Then
            v_max_typen += 1
        End If
        If check_typ("aus") = True Then
            v_max_typen += 1
        End If
        If check_typ("transfer") = True Then
            v_max_typen += 1
        End If
        If v_max_typen = 3 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sets the expected multiplier and display text, then looks for the entry. Unknown names fall
    ''' into the transfer case. For example, an "aus" row stored with multiplier 1 is changed to -1
    ''' inside an edit transaction and saved. More than one matching row returns False, and any
    ''' exception is logged and returns False.
    ''' </summary>
    Private Function check_typ(ByVal v_internal As String) As Boolean
        Try
            Dim v_m As Short
            Dim v_text As String
            Select Case v_internal
                Case "ein"
                    v_m = 1
                    v_text = "Eingang"
                Case "aus"
                    v_m = -1
                    v_text = "Ausgang"
                Case Else
                    v_m = 0
                    v_text = "Transfer"
            End Select
            Dim v_typ_etr = (From a In Me.__typen
                             Where a.internal_name = v_internal)
            If v_typ_etr.Count = 1 Then

                Dim v_item As trans_typ_v01
                v_item = v_typ_etr.First

                If v_item.multiplier <> v_m Then
                    v_item.BeginEdit()
                    v_item.multiplier = v_m
                    v_item.EndEdit()
                    dbo.SaveChanges()
                End If
                Return True
            ElseIf v_typ_etr.Count = 0 Then
                'Add a new Element
                Dim v_typ As trans_typ_v01
                v_typ = New trans_typ_v01
                v_typ.bezeichnung = v_text
                v_typ.internal_name = v_internal
                v_typ.multiplier = v_m
                ' AddNewItem followed by CommitNew puts the item into the underlying Local
                ' collection, so the context tracks it before SaveChanges.
                TransTypen.AddNewItem(v_typ)
                TransTypen.CommitNew()
                dbo.SaveChanges()
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            cls_logger.v_logger.Error("Beim Prüfen bzw. anlegen der Typen ist ein Fehler aufgetreten. Sub: check_typ mit internal: " & v_internal)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses the same current-item correction as the status handler, so the types view never rests
    ''' beyond its last item.
    ''' </summary>
    Private Sub __typen_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles __typen.CollectionChanged
        If TransTypen IsNot Nothing Then
            If TransTypen.MoveCurrentToNext = False Then
                TransTypen.MoveCurrentToPrevious()
            End If
        End If
    End Sub

    ''' <summary>
    ''' When returnInternal is True, the internal name ("ein", "aus" or "transfer") is returned
    ''' instead of the display text. Id 0 gives an empty string and an unknown id gives Nothing.
    ''' </summary>
    Public Function GetTypeBezeichnungById(ByVal vTypId As Integer, Optional ByVal returnInternal As Boolean = False) As String
        If vTypId = 0 Then
            Return String.Empty
        Else
            Dim TypById = (From s In __typen
                           Where s.typ_id = vTypId).FirstOrDefault

            If TypById Is Nothing Then
                Return Nothing
            Else
                If returnInternal = True Then
                    Return TypById.internal_name
                Else
                    Return TypById.bezeichnung
                End If
            End If
        End If
    End Function

    Public Function GetTypeSymbolById(ByVal vTypId As Integer) As Byte()
        If vTypId = 0 Then
            Return Nothing
        Else
            Dim TypById = (From s In __typen
                           Where s.typ_id = vTypId).FirstOrDefault

            If TypById Is Nothing Then
                Return Nothing
            Else
                Return TypById.symbol_ever
            End If
        End If
    End Function

#End Region

#Region "filter"

#End Region

#Region "busy"

    ''' <summary>
    ''' Starts as True, so the window is busy until something clears the flag. The setter raises
    ''' PropertyChanged only when the value actually changes.
    ''' </summary>
    Private v_isbusy As Boolean = True
    Public Property GlobalBusy() As Boolean
        Get

            Return v_isbusy
        End Get
        Set(ByVal value As Boolean)
            If v_isbusy <> value Then

                v_isbusy = value
                RaisePropertyChanged("GlobalBusy")
            End If
        End Set
    End Property

#End Region


#Region "Database"

    ''' <summary>
    ''' Read from the registry once, by the field initializer when the view model is constructed.
    ''' The property below exposes it read-only.
    ''' </summary>
    Private _CurrentDatabasePath As String = mod_help.GetValueFromRegistryKey("db_lastused")

    Public ReadOnly Property CurrentDatabasePath() As String
        Get
            Return _CurrentDatabasePath
        End Get
    End Property

#Region "database -old"

#End Region

#End Region

End Class
End Namespace
