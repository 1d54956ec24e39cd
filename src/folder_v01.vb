' Models a folder that groups konto_v01 accounts. It keeps an observable collection of all its
' accounts, plus a filtered ListCollectionView over that collection. The constructor builds the
' view with Filters.ObjAktiv as its predicate, and refresh_konto_filter applies that predicate
' again later. Every setter raises a change notification only when the value actually differs.
' Read-only members derive a brush from the hex colour string, an icon and a summed amount over
' all accounts for a date range.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media

''' <summary>
''' Folder-Tabelle um Konten zu ordnen
''' </summary>
Public Class folder_v01
    Inherits model_base


    ''' <summary>
    ''' Each lookup first raises a notification for "ValidStatus", then returns
    ''' GetPropertyValidationError for the column. A binding on ValidStatus is therefore refreshed
    ''' whenever any column is validated.
    ''' </summary>
    Public Overrides Default ReadOnly Property ErrorItem(ByVal columnName As String) As String
        Get
            NotifyPropertyChanged("ValidStatus")
            Return GetPropertyValidationError(columnName)

        End Get
    End Property

#Region "Eigenschaften"

    <Key()>
    Public Property fol_id() As Integer
        Get
            Return v_fol_id
        End Get
        Set(ByVal value As Integer)
            If v_fol_id <> value Then
                v_fol_id = value
                NotifyPropertyChanged("fol_id")
            End If
        End Set
    End Property
    Private v_fol_id As Integer
    ''' <summary>
    ''' With AllowEmptyStrings False, validation fails for Nothing, empty and whitespace-only text.
    ''' VB's string &lt;&gt; treats Nothing and "" as equal, so switching between them raises no
    ''' notification.
    ''' </summary>
    <Required(ErrorMessage:="Bezeichnung darf nicht leer sein", AllowEmptyStrings:=False)>
    Public Property bezeichnung() As String
        Get
            Return v_bezeichnung
        End Get
        Set(ByVal value As String)
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged("bezeichnung")
            End If
        End Set
    End Property
    Private v_bezeichnung As String
    Public Property color() As String
        Get
            Return v_color
        End Get
        Set(ByVal value As String)
            If v_color <> value Then
                v_color = value
                NotifyPropertyChanged("color")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Defaults to black, so a new folder renders "#000000" until a colour is set.
    ''' </summary>
    Private v_color As String = "#000000"
    Public Property aktiv() As Boolean?
        Get
            Return v_aktiv
        End Get
        Set(ByVal value As Boolean?)
            ' Uses Equals rather than <> because <> on Boolean? yields Nothing when either side is
            ' Nothing, and If treats that as False. A change to or from Nothing would then be
            ' missed.
            If Not v_aktiv.Equals(value) Then
                v_aktiv = value
                NotifyPropertyChanged("aktiv")
            End If
        End Set
    End Property
    Private v_aktiv As Boolean? = True

    ''' <summary>
    ''' Initialised inline so the collection already exists when the constructor wraps it in a
    ''' ListCollectionView.
    ''' </summary>
    Public Overridable Property nv_folder_2_konto As ObservableCollection(Of konto_v01) = New ObservableCollection(Of konto_v01)

    <NotMapped>
    Public Property nv_folder_2_aktiv_kontos As ListCollectionView

#End Region

#Region "Ableitungen"
    ''' <summary>
    ''' Nothing falls back to the resource brush. Otherwise FromHtml parses the string; for example
    ''' "#FF0000" gives A=255, R=255, G=0, B=0, a red brush. Any parse exception also falls back to
    ''' the resource brush.
    ''' </summary>
    Public ReadOnly Property solid_color As SolidColorBrush
        Get
            If color Is Nothing Then
                Return ColorBrushFromResources("IdealForegroundColorBrush")
            Else
                Try
                    Dim c As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(color)
                    Dim mediacolor = Media.Color.FromArgb(c.A, c.R, c.G, c.B)
                    Return New Media.SolidColorBrush(mediacolor)
                Catch ex As Exception
                    Return ColorBrushFromResources("IdealForegroundColorBrush")
                End Try

            End If
        End Get
    End Property
    Public ReadOnly Property symbol_ever As Byte()
        Get
            Return ResourceDictionaryImagetoByte("Folder")
        End Get
    End Property
    ''' <summary>
    ''' Returns 0 if either date equals Nothing (Date's default value). Otherwise it adds up each
    ''' account's TotalamountTimeFrame with True as the third argument. It iterates the full
    ''' collection, not the filtered view, and an empty folder yields 0.
    ''' </summary>
    Public Function TotalamountTimeFrame(v_begin As Date, v_end As Date) As Decimal
        If v_begin = Nothing OrElse v_end = Nothing Then
            Return 0
        Else
            Dim ret As Decimal = 0
            For Each kto In Me.nv_folder_2_konto
                ret += kto.TotalamountTimeFrame(v_begin, v_end, True)
            Next
            Return ret
        End If
    End Function

    <NotMapped()>
    Public ReadOnly Property object_type As String
        Get
            Return ("Ordner")
        End Get
    End Property

#End Region

#Region "Konten-Anpassungen"
    ''' <summary>
    ''' Filter für Kontoauswahl refreshen
    ''' </summary>
    Public Sub refresh_konto_filter()
        ' MoveCurrentToNext returns False when it steps past the last item, and
        ' MoveCurrentToPrevious then puts the position back on it. The filter is reassigned only
        ' outside an add or edit transaction, because ListCollectionView throws if Filter is set
        ' during one.
        If nv_folder_2_aktiv_kontos IsNot Nothing Then
            If nv_folder_2_aktiv_kontos.MoveCurrentToNext = False Then
                nv_folder_2_aktiv_kontos.MoveCurrentToPrevious()
            End If

            If nv_folder_2_aktiv_kontos.IsAddingNew = False AndAlso nv_folder_2_aktiv_kontos.IsEditingItem = False Then
                nv_folder_2_aktiv_kontos.Filter = AddressOf Filters.ObjAktiv
            End If
        End If

    End Sub

#End Region

#Region "All about FIXED"

    ''' <summary>
    ''' Instance supplying the ObjAktiv predicate for the account view.
    ''' </summary>
    Private Filters As Global.HHHB3.HHHB3.Filters.all_filters

    ''' <summary>
    ''' Filters must be created before AddressOf Filters.ObjAktiv, because building a delegate to an
    ''' instance method on Nothing throws. _Collections receives both the collection and its view.
    ''' </summary>
    Public Sub New()
        Filters = New Global.HHHB3.HHHB3.Filters.all_filters
        Dim tmp_view As New ListCollectionView(nv_folder_2_konto)
        tmp_view.Filter = AddressOf Filters.ObjAktiv
        Me.nv_folder_2_aktiv_kontos = tmp_view
        _Collections = New System.Collections.Specialized.INotifyCollectionChanged() {nv_folder_2_konto, nv_folder_2_aktiv_kontos}
    End Sub
#End Region


End Class
