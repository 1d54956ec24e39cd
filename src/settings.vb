Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Einstellungen, one row per computer (computername). A new row takes this computer's name and
''' the default values below.
''' </summary>
Public Class settings
    Inherits model_base

    <Key()>
    Public Property Id As Integer
    Public Property computername As String = Environment.MachineName

    'Felder der Buchungen ein- oder ausblenden
    Public Property active_status As Boolean = True
    Public Property active_person As Boolean = True
    Public Property active_receiver As Boolean = True
    Public Property active_templates As Boolean = True

    'Sicherung
    Public Property backup_path As String
    Public Property backup_onstartup As Boolean? = False
    Public Property backup_onshutdown As Boolean? = False
    Public Property backup_count As Integer = 5

    'Dokumente
    Public Property doc_path As String
    Public Property doc_watcher_path As String
    Public Property doc_watcher_use As Boolean = False

    Public Property basic_transaction_sound As Boolean = False

    'Druck und Darstellung
    Public Property header_fontsize As Integer = 30
    Public Property row_fontsize As Integer = 16
    Public Property color_pos_value As String = "Green"
    Public Property color_neg_value As String = "Red"
    Public Property color_background_oddrow As String = "White"
    Public Property color_background_justrow As String = "WhiteSmoke"
    Public Property color_background_header As String = "LightGray"

    Public ReadOnly Property color_pos_value_brush As Brush
        Get
            Return ToBrush(color_pos_value)
        End Get
    End Property
    Public ReadOnly Property color_neg_value_brush As Brush
        Get
            Return ToBrush(color_neg_value)
        End Get
    End Property
    Public ReadOnly Property color_background_oddrow_brush As Brush
        Get
            Return ToBrush(color_background_oddrow)
        End Get
    End Property
    Public ReadOnly Property color_background_justrow_brush As Brush
        Get
            Return ToBrush(color_background_justrow)
        End Get
    End Property
    Public ReadOnly Property color_background_header_brush As Brush
        Get
            Return ToBrush(color_background_header)
        End Get
    End Property

    ''' <summary>A colour name or hex value as a brush; an empty or unknown value gives Transparent.</summary>
    Private Shared Function ToBrush(v_color As String) As Brush
        Try
            Return CType(New BrushConverter().ConvertFromString(v_color), Brush)
        Catch ex As Exception
            Return Brushes.Transparent
        End Try
    End Function

End Class
