' Holds the inputs and outputs of a billing view: a date range that defaults to the current
' calendar month, observable lists of selected persons and accounts exposed through collection
' views, result rows and two summary figures. Any change to either date or to either selection
' empties Results, so the rows never outlive the inputs they were computed for. ClearAll does the
' same for explicit resets. This class only clears Results and never fills it or computes Average
' or TotAmount.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows.Data
Public Class cls_menuitem_balancer
    Inherits avalon_menuitem_base
    Public Overrides ReadOnly Property bezeichnung As String
        Get
            Return "Abrechnung"
        End Get
    End Property

    ''' <summary>
    ''' The default range covers the whole current month: the start is day 1, and the end is the
    ''' first of next month minus one day. For a 30-day month the end is therefore day 30.
    ''' </summary>
    Private v_startdate As New Date(Date.Now.Year, Date.Now.Month, 1)
    Private v_enddate As Date = New Date(Date.Now.Year, Date.Now.Month, 1).AddMonths(1).AddDays(-1)

    Public Property Start_date() As Date
        Get
            Return v_startdate
        End Get
        Set(ByVal Value As Date)
            ' Only a real change clears Results and notifies, so setting the same date again keeps
            ' the existing rows.
            If v_startdate <> Value Then
                v_startdate = Value
                If Results IsNot Nothing AndAlso Results.Count > 0 Then Results.Clear()

                NotifyPropertyChanged(NameOf(Start_date))
            End If
        End Set
    End Property

    Public Property End_date() As Date
        Get
            Return v_enddate
        End Get
        Set(ByVal Value As Date)
            If v_enddate <> Value Then
                v_enddate = Value
                If Results IsNot Nothing AndAlso Results.Count > 0 Then Results.Clear()
                NotifyPropertyChanged(NameOf(End_date))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Empties either selection on request and always drops the results. Clearing a selection also
    ''' fires its CollectionChanged handler, which clears Results a second time.
    ''' </summary>
    Public Sub ClearAll(v_person As Boolean, v_konto As Boolean)
        If v_person Then
            __selected_persons.Clear()
        End If
        If v_konto Then
            __selected_kontos.Clear()
        End If
        If Results IsNot Nothing AndAlso Results.Count > 0 Then Results.Clear()
    End Sub


    Private WithEvents __selected_persons As New ObservableCollection(Of person_v01)
    Private WithEvents __selected_kontos As New ObservableCollection(Of konto_v01)
    ''' <summary>
    ''' Each view is built once over its private collection during construction, so it reflects
    ''' later adds and removes. A view assigned later would no longer be tied to __selected_persons.
    ''' </summary>
    Public Property Selected_Persons() As ListCollectionView = New ListCollectionView(__selected_persons)
    Public Property Selected_Kontos() As ListCollectionView = New ListCollectionView(__selected_kontos)
    ''' <summary>
    ''' After any change, the current item moves forward, or back when already at the end, so a
    ''' non-empty view keeps a current item. Results is then cleared because the selection it was
    ''' computed for has changed.
    ''' </summary>
    Private Sub __selected_persons_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles __selected_persons.CollectionChanged
        If Selected_Persons IsNot Nothing AndAlso Selected_Persons.Count > 0 Then
            If Not Selected_Persons.MoveCurrentToNext Then
                Selected_Persons.MoveCurrentToPrevious
            End If
        End If
        If Results IsNot Nothing AndAlso Results.Count > 0 Then Results.Clear()

    End Sub
    Private Sub __selected_kontos_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles __selected_kontos.CollectionChanged
        If Selected_Kontos IsNot Nothing AndAlso Selected_Kontos.Count > 0 Then
            If Not Selected_Kontos.MoveCurrentToNext Then
                Selected_Kontos.MoveCurrentToPrevious
            End If
        End If
        If Results IsNot Nothing AndAlso Results.Count > 0 Then Results.Clear()
    End Sub


    ''' <summary>
    ''' Rows from the last computation. Every date or selection change clears them, and this class
    ''' never reassigns the collection.
    ''' </summary>
    Public Property Results() As New ObservableCollection(Of person_v01_balance)
    Private v_average As Decimal = 0
    Public Property Average() As Decimal
        Get
            Return v_average
        End Get
        Set(ByVal Value As Decimal)
            If v_average <> Value Then
                v_average = Value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_totamount As Decimal = 0
    Public Property TotAmount() As Decimal
        Get
            Return v_totamount
        End Get
        Set(ByVal Value As Decimal)
            If v_totamount <> Value Then
                v_totamount = Value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
End Class
