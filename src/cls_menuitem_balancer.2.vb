' Holds the criteria and results for a balance view: a date range, a selection of persons, a
' selection of accounts, and the computed Results with their Average and TotAmount. Every change
' to a criterion empties Results: either date setter, ClearAll, or any add or remove on either
' selection collection. A caller therefore has to rebuild Results after the criteria settle. Each
' selection is a private ObservableCollection exposed through a ListCollectionView, and its
' CollectionChanged handler keeps the view's current item moving.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows.Data

Public Class cls_menuitem_balancer
    Inherits avalon_menuitem_base
    Public Overrides ReadOnly Property bezeichnung As String
        Get
            Return "Abrechnung"
        End Get
    End Property

    ''' <summary>
    ''' The range defaults to the first day of the current month, taken from the clock when the
    ''' instance is created.
    ''' </summary>
    Dim v_startdate As Date = New Date(Date.Now.Year, Date.Now.Month, 1)
    Public Property Start_date As Date
        Get
            Return v_startdate
        End Get
        Set(value As Date)
            ' Results is emptied only on a real change, so assigning the same date again keeps the
            ' computed rows.
            If v_startdate <> value Then
                v_startdate = value
                If Results IsNot Nothing AndAlso Results.Count > 0 Then
                    Results.Clear()
                End If
                NotifyPropertyChanged("Start_date")
            End If
        End Set
    End Property

    ''' <summary>
    ''' First day of next month minus one day gives the last day of the current month, whatever its
    ''' length. For a 30-day month, day 1 plus one month is day 1 of the next month, and minus one
    ''' day is day 30.
    ''' </summary>
    Dim v_enddate As Date = New Date(Date.Now.Year, Date.Now.Month, 1).AddMonths(1).AddDays(-1)
    Public Property [End_date] As Date
        Get
            Return v_enddate
        End Get
        Set(value As Date)
            If v_enddate <> value Then
                v_enddate = value
                If Results IsNot Nothing AndAlso Results.Count > 0 Then
                    Results.Clear()
                End If
                NotifyPropertyChanged("End_Date")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The flags choose which selections to empty, and Results is cleared in every case. With both
    ''' flags False, only Results is emptied.
    ''' </summary>
    Public Sub ClearAll(ByVal v_person As Boolean, v_konto As Boolean)
        If v_person Then
            __selected_persons.Clear()
        End If
        If v_konto Then
            __selected_kontos.Clear()
        End If
        If Results IsNot Nothing AndAlso Results.Count > 0 Then
            Results.Clear()
        End If
    End Sub


    Private WithEvents __selected_persons As New ObservableCollection(Of person_v01)
    Private WithEvents __selected_kontos As New ObservableCollection(Of konto_v01)

    ''' <summary>
    ''' Field initializers run in declaration order, so the collections declared above already exist
    ''' when these views wrap them. Items are added through the private collections, which raise the
    ''' change events handled below.
    ''' </summary>
    Public Property Selected_Persons As ListCollectionView = New ListCollectionView(__selected_persons)
    Public Property Selected_Kontos As ListCollectionView = New ListCollectionView(__selected_kontos)

    Private Sub __selected_persons_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles __selected_persons.CollectionChanged
        If Not Selected_Persons Is Nothing AndAlso Selected_Persons.Count > 0 Then
            ' MoveCurrentToNext returns False once it passes the last item; stepping back then
            ' leaves the last item current.
            If Not Selected_Persons.MoveCurrentToNext Then
                Selected_Persons.MoveCurrentToPrevious()
            End If
        End If

        If Results IsNot Nothing AndAlso Results.Count > 0 Then
            Results.Clear()
        End If
    End Sub

    Private Sub __selected_kontos_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles __selected_kontos.CollectionChanged
        If Not Selected_Kontos Is Nothing AndAlso Selected_Kontos.Count > 0 Then
            If Not Selected_Kontos.MoveCurrentToNext Then
                Selected_Kontos.MoveCurrentToPrevious()
            End If
        End If

        If Results IsNot Nothing AndAlso Results.Count > 0 Then
            Results.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Results is a public, settable property and may be replaced or set to Nothing, which is why
    ''' every clear first checks it.
    ''' </summary>
    Public Property Results As ObservableCollection(Of person_v01_balance) = New ObservableCollection(Of person_v01_balance)

    Dim v_average As Decimal = 0
    Public Property Average As Decimal
        Get
            Return v_average
        End Get
        Set(value As Decimal)
            ' Notification is raised only when the value actually differs, so rewriting the same
            ' total does not refresh bindings.
            If Not v_average = value Then
                v_average = value
                NotifyPropertyChanged("Average")
            End If
        End Set
    End Property

    Dim v_totamount As Decimal = 0
    Public Property TotAmount As Decimal
        Get
            Return v_totamount
        End Get
        Set(value As Decimal)
            If Not v_totamount = value Then
                v_totamount = value
                NotifyPropertyChanged("TotAmount")
            End If
        End Set
    End Property

End Class
