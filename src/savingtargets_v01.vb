' Models a persisted savings target linked to one account through kto_id, with a name, a comment,
' a period choice and a target amount whose sign follows track_income. The target_value setter
' enforces that sign rule, and the track_income setter re-runs it, so the stored amount stays
' positive for income targets and negative otherwise. current_value, RealStartDate and RealEndDate
' are not mapped to storage, and current_value_perc derives progress from current_value and
' target_value. ErrorItem validates the required fields for binding and maintains the whole-object
' hasErrors flag.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema


Partial Public Class savingtargets_v01
    Inherits model_base

    Sub New()
        ' The defaults are: created now, a free period from now to the same time one day later,
        ' income tracking and progress notification on, and zero target and current values.
        ' v_target_value is written directly, bypassing the sign rule, which has no effect on 0.
        v_creation_date = Date.Now
        v_scope_free_start = Date.Now
        v_scope_free_end = Date.Now.AddDays(1)
        v_track_income = True
        v_target_value = 0
        v_notify_progress = True
        v_current_value = 0
    End Sub

#Region "I-Data Error"

    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim ret As String = String.Empty
            Select Case columnName
                Case "kto_id"
                    If kto_id = 0 Then ret = "Konto muss ausgewählt sein"
                Case "scope"
                    If scope = 0 Then ret = "Zeitraum muss ausgewählt sein"
                Case "target_value"
                    If target_value = 0 Then ret = "Zielbetrag muss angegeben sein"
                Case "bezeichnung"
                    If String.IsNullOrEmpty(bezeichnung) Then ret = "Bezeichnung darf nicht leer sein"
                Case Else
                    ' Unchecked columns return at once and leave hasErrors unchanged.
                    Return ret
            End Select
            ' hasErrors reflects every checked column of the whole object, not only this one.
            If String.IsNullOrEmpty(ret) AndAlso kto_id <> 0 AndAlso scope <> 0 AndAlso target_value <> 0 AndAlso Not String.IsNullOrEmpty(bezeichnung) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If
            NotifyPropertyChanged("hasErrors")
            Debug.Print("KontoErrorItem hasErrors " & v_haserrors.ToString)
            Return ret
        End Get
    End Property
#End Region


#Region "I-Ident"

    <Key()>
    Public Property Id As Integer
        Get
            Return v_id
        End Get
        Set(value As Integer)
            If Not v_id = value Then
                v_id = value
                NotifyPropertyChanged("Id")
            End If
        End Set
    End Property
#End Region


    Public Property kto_id As Integer
        Get
            Return v_kto_id
        End Get
        Set(value As Integer)
            ' Assigns and notifies unconditionally, even when the id is the same.
            v_kto_id = value
            NotifyPropertyChanged("kto_id")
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
    Public Property comment As String
        Get
            Return v_comment
        End Get
        Set(value As String)

            If Not v_comment = value Then
                v_comment = value
                NotifyPropertyChanged("comment")
                ' short_comment is derived from comment, so its binding is told to refresh too.
                NotifyPropertyChanged("short_comment")
            End If
        End Set
    End Property

    Public Property creation_datum As Date
        Get
            Return v_creation_date
        End Get
        Set(value As Date)
            If Not v_creation_date = value Then
                v_creation_date = value
                NotifyPropertyChanged("creation_datum")
            End If
        End Set
    End Property

    Public Property scope As Integer
        Get
            Return v_scope
        End Get
        Set(value As Integer)
            If Not v_scope = value Then
                v_scope = value
                NotifyPropertyChanged("scope")
            End If
        End Set
    End Property
    Public Property scope_free_start As Date
        Get
            Return v_scope_free_start
        End Get
        Set(value As Date)
            If Not v_scope_free_start = value Then
                v_scope_free_start = value
                NotifyPropertyChanged("scope_free_start")
            End If
        End Set
    End Property
    Public Property scope_free_end As Date
        Get
            Return v_scope_free_end
        End Get
        Set(value As Date)
            If Not v_scope_free_end = value Then
                v_scope_free_end = value
                NotifyPropertyChanged("scope_free_end")
            End If
        End Set
    End Property
    Public Property track_income As Boolean
        Get
            Return v_track_income
        End Get
        Set(value As Boolean)
            ' Switching track_income re-signs the stored target amount by setting target_value
            ' again with the new sign rule.
            If Not v_track_income = value Then
                v_track_income = value
                NotifyPropertyChanged("track_income")
                ' Example: a target of 50 becomes -50 when track_income is switched to False, and
                ' switching back gives 50 again.
                target_value = v_target_value
            End If
        End Set
    End Property

    Public Property target_value As Decimal
        Get
            Return v_target_value
        End Get
        Set(value As Decimal)
            ' The raw value is stored first and flipped only when its sign disagrees with
            ' track_income. With income tracking, -20 becomes 20; without it, 20 becomes -20; and
            ' 0 stays 0.
            v_target_value = value
            'if it is an income, then make it plus
            If track_income Then
                If value < 0 Then
                    v_target_value = value * -1
                End If
            Else
                If value > 0 Then
                    v_target_value = value * -1
                End If
            End If


            ' Notifies on every set, even when the value is unchanged, and also refreshes
            ' current_value_perc, which divides by this value.
            NotifyPropertyChanged("target_value")
            NotifyPropertyChanged("current_value_perc")
        End Set
    End Property
    Public Property notify_progress As Boolean
        Get
            Return v_notify_progress
        End Get
        Set(value As Boolean)
            If Not v_notify_progress = value Then
                v_notify_progress = value
                NotifyPropertyChanged("notify_progress")
            End If

        End Set
    End Property

    <ForeignKey("kto_id")>
    Public Property nv_target_2_konto As konto_v01
        Get
            Return v_nv_target_2_konto
        End Get
        Set(value As konto_v01)
            If Not v_nv_target_2_konto Is value Then
                v_nv_target_2_konto = value
                NotifyPropertyChanged("nv_target_2_konto")
            End If

        End Set
    End Property

    Public ReadOnly Property short_comment As String
        Get
            ' In VB, comparing with "" is also True for Nothing, so a missing comment returns an
            ' empty string without calling Replace on Nothing.
            If comment = "" Then
                Return ""
            Else

                ' Only Environment.NewLine sequences become spaces before the length check.
                Dim m_shorty As String = comment.Replace(Environment.NewLine, " ")
                ' Strings under 40 characters are returned whole. A 45-character comment becomes
                ' its first 39 characters plus "...", 42 characters in all, and one of exactly 40
                ' characters is also cut to 39.
                If m_shorty.Length < 40 Then
                    Return m_shorty
                Else
                    Return m_shorty.Substring(0, 39) & "..."
                End If
            End If
        End Get
    End Property

    <NotMapped>
    Public Property current_value As Decimal
        Get
            Return v_current_value
        End Get
        Set(value As Decimal)
            If Not v_current_value = value Then
                v_current_value = value
                NotifyPropertyChanged("current_value")
                NotifyPropertyChanged("current_value_perc")
            End If
        End Set
    End Property

    Public ReadOnly Property current_value_perc As Decimal
        Get
            ' The zero checks avoid a division by zero. The result is a plain ratio, not a
            ' percentage: current 25 against target 100 gives 0.25, and -30 against -60 for a
            ' non-income target gives 0.5.
            If current_value = 0 OrElse target_value = 0 Then
                Return 0
            Else
                Return current_value / target_value
            End If
        End Get
    End Property
    ''' <summary>
    ''' This value is not stored, so it holds only what is assigned at run time and keeps the Date
    ''' default until then.
    ''' </summary>
    <NotMapped>
    Public Property RealStartDate As Date
        Get
            Return v_realstartdate
        End Get
        Set(value As Date)
            If Not v_realstartdate = value Then
                v_realstartdate = value
                NotifyPropertyChanged("RealStartDate")
            End If
        End Set
    End Property
    <NotMapped>
    Public Property RealEndDate As Date
        Get
            Return v_realenddate
        End Get
        Set(value As Date)
            If Not v_realenddate = value Then
                v_realenddate = value
                NotifyPropertyChanged("RealEndDate")
            End If
        End Set
    End Property
End Class
