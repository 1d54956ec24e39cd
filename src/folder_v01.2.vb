' Models a persisted folder that groups account records (konto_v01) and exposes them both as a raw
' collection and as a filtered view for binding. The constructor builds the collection first and
' then wraps it in a ListCollectionView whose filter delegates to Filters.ObjAktiv;
' refresh_konto_filter later reassigns that delegate so the view re-evaluates. Totals over a date
' range are summed across all contained accounts. The color string is turned into a WPF brush on
' demand, falling back to a resource brush.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Windows
Imports Microsoft.WindowsAPICodePack.Shell
Imports System.Drawing
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Collections.ObjectModel
Imports HHHB3.HHHB3.Filters

Partial Public Class folder_v01
    Inherits model_base

#Disable Warning BC40000 ' "ErrorItem" : Unterkomponente wird ausgeblendet.
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
#Enable Warning BC40000 ' "ErrorItem" : Unterkomponente wird ausgeblendet.
        Get
            Dim ret As String = String.Empty
            Select Case columnName
                Case "bezeichnung"

                    If String.IsNullOrEmpty(bezeichnung) Then ret = "Bezeichnung darf nicht leer sein"
                Case Else
            End Select
            If String.IsNullOrEmpty(ret) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If
            Debug.Print("v_haserrors: " & v_haserrors.ToString)
            NotifyPropertyChanged("hasErrors")
            Return ret
        End Get
    End Property

    <Key()>
    Public Property fol_id As Integer
        Get
            Return v_fol_id
        End Get
        Set(value As Integer)
            If Not v_fol_id = value Then
                v_fol_id = value
                NotifyPropertyChanged("fol_id")
            End If
        End Set
    End Property
    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            If Not v_bezeichnung = value Then
                v_bezeichnung = value
                NotifyPropertyChanged("bezeichnung")
            End If
        End Set
    End Property
    Public Property color As String
        Get
            Return v_color
        End Get
        Set(value As String)
            If Not v_color = value Then
                v_color = value
                NotifyPropertyChanged("color")
            End If
        End Set
    End Property

    Public Property aktiv As Boolean?
        Get
            Return v_aktiv
        End Get
        Set(value As Boolean?)
            ' Equals is used because comparing two nullable Booleans with = yields Nothing when
            ' either is Nothing, which If treats as False, so a change to or from Nothing would
            ' otherwise raise no notification.
            If Not v_aktiv.Equals(value) Then
                v_aktiv = value
                NotifyPropertyChanged("aktiv")
            End If
        End Set
    End Property

    Public Overridable Property nv_folder_2_konto As ObservableCollection(Of konto_v01)

    <NotMapped()>
    Public Property nv_folder_2_aktiv_kontos As ListCollectionView

    Public ReadOnly Property solid_color As SolidColorBrush
        Get

            If color Is Nothing Then Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            Try
                ' Any color string FromHtml accepts works; for example "#000000" gives A=255 and
                ' R=G=B=0, an opaque black brush. Nothing or an unparseable string yields the
                ' resource brush instead of an exception.
                Dim s_color As Drawing.Color = System.Drawing.ColorTranslator.FromHtml(color)
                Dim s_media_color As System.Windows.Media.Color = System.Windows.Media.Color.FromArgb(s_color.A, s_color.R, s_color.G, s_color.B)
                Return New SolidColorBrush(s_media_color)
            Catch ex As Exception
                Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            End Try
        End Get
    End Property
    Public ReadOnly Property symbol_ever As Byte()

        Get
            Return mod_help.ResourceDictionaryImagetoByte("Folder")
        End Get
    End Property
    Public Function TotalamountTimeFrame(v_begin As Date, v_end As Date) As Decimal
        ' Date.MinValue is treated as an unset bound, so either missing bound gives 0 without
        ' touching the accounts; an empty account collection also sums to 0.
        If v_begin = Date.MinValue OrElse v_end = Date.MinValue Then
            Return 0
        Else
            Dim amount As Decimal = 0
            Dim konto As konto_v01

            For Each konto In Me.nv_folder_2_konto
                amount += konto.TotalamountTimeFrame(v_begin, v_end, True)
            Next
            Return amount
        End If
    End Function

    Sub New()
        v_color = "#000000"
        v_aktiv = True
        nv_folder_2_konto = New ObservableCollection(Of konto_v01)
        Filters = New HHHB3.Filters.all_filters
        _Collections = New Specialized.INotifyCollectionChanged() _
            {nv_folder_2_konto, nv_folder_2_aktiv_kontos}

        nv_folder_2_aktiv_kontos = New ListCollectionView(nv_folder_2_konto)
        nv_folder_2_aktiv_kontos.Filter = AddressOf Filters.ObjAktiv
    End Sub
    Sub refresh_konto_filter()

        If Not nv_folder_2_aktiv_kontos Is Nothing Then
            ' Shifts the current item forward. At the last item MoveCurrentToNext passes the end
            ' and returns False, so MoveCurrentToPrevious steps back onto the last item.
            If Not nv_folder_2_aktiv_kontos.MoveCurrentToNext Then nv_folder_2_aktiv_kontos.MoveCurrentToPrevious()
            ' Reassigning Filter makes the view refresh, which WPF rejects with an exception while
            ' a new item is being added or an item is being edited, hence the guard.
            If nv_folder_2_aktiv_kontos.IsAddingNew = False AndAlso Not nv_folder_2_aktiv_kontos.IsEditingItem Then
                nv_folder_2_aktiv_kontos.Filter = AddressOf Filters.ObjAktiv
            End If
        End If

    End Sub

    <NotMapped>
    Public ReadOnly Property object_type As String
        Get
            Return "Ordner"
        End Get
    End Property


End Class
