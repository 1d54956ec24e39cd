Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' Einstellungen, one row per computer (computername). A new row takes this computer's name and
''' the default values below.
''' </summary>
Public Class settings
    Inherits model_base

    <Key()>
    Public Property Id As Integer
    ''' <summary>
    ''' The initializer runs whenever an instance is constructed, so a fresh row carries this
    ''' machine's name. When Entity Framework loads a stored row, it sets the stored name over it.
    ''' </summary>
    Public Property computername As String = Environment.MachineName

    'Felder der Buchungen ein- oder ausblenden
    Public Property active_status As Boolean
        Get
            Return v_active_status
        End Get
        Set(value As Boolean)
            ' As in every setter of this class, the change is announced only when the value really
            ' differs, so assigning the same value again raises no PropertyChanged.
            If v_active_status <> value Then
                v_active_status = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' The four visibility flags default to True, so a new row shows the status, person, receiver
    ''' and template fields.
    ''' </summary>
    Private v_active_status As Boolean = True
    Public Property active_person As Boolean
        Get
            Return v_active_person
        End Get
        Set(value As Boolean)
            If v_active_person <> value Then
                v_active_person = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_active_person As Boolean = True
    Public Property active_receiver As Boolean
        Get
            Return v_active_receiver
        End Get
        Set(value As Boolean)
            If v_active_receiver <> value Then
                v_active_receiver = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_active_receiver As Boolean = True
    Public Property active_templates As Boolean
        Get
            Return v_active_templates
        End Get
        Set(value As Boolean)
            If v_active_templates <> value Then
                v_active_templates = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_active_templates As Boolean = True

    'Sicherung
    Public Property backup_path As String
        Get
            Return v_backup_path
        End Get
        Set(value As String)
            ' VB's string <> treats Nothing and "" as equal, so switching the path between Nothing
            ' and an empty string announces no change.
            If v_backup_path <> value Then
                v_backup_path = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_backup_path As String
    Public Property backup_onstartup As Boolean?
        Get
            Return v_backup_onstartup
        End Get
        Set(value As Boolean?)
            ' Equals is used instead of <> because <> on Boolean? gives Nothing when either side
            ' is Nothing, and If reads that as False. With Equals, a change from Nothing to True
            ' or back is still announced, while Nothing to Nothing counts as equal.
            If Not v_backup_onstartup.Equals(value) Then
                v_backup_onstartup = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Both backup flags start at False rather than Nothing, so a new row has a definite value.
    ''' </summary>
    Private v_backup_onstartup As Boolean? = False
    Public Property backup_onshutdown As Boolean?
        Get
            Return v_backup_onshutdown
        End Get
        Set(value As Boolean?)
            If Not v_backup_onshutdown.Equals(value) Then
                v_backup_onshutdown = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_backup_onshutdown As Boolean? = False
    Public Property backup_count As Integer
        Get
            Return v_backup_count
        End Get
        Set(value As Integer)
            If v_backup_count <> value Then
                v_backup_count = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' A new row gets 5. The setter accepts any Integer, zero and negatives included, and announces
    ''' every real change.
    ''' </summary>
    Private v_backup_count As Integer = 5

    'Dokumente
    Public Property doc_path As String
        Get
            Return v_doc_path
        End Get
        Set(value As String)
            If v_doc_path <> value Then
                v_doc_path = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_doc_path As String
    Public Property doc_watcher_path As String
        Get
            Return v_doc_watcher_path
        End Get
        Set(value As String)
            If v_doc_watcher_path <> value Then
                v_doc_watcher_path = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_doc_watcher_path As String
    Public Property doc_watcher_use As Boolean
        Get
            Return v_doc_watcher_use
        End Get
        Set(value As Boolean)
            If v_doc_watcher_use <> value Then
                v_doc_watcher_use = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' The document watcher is off on a new row, whatever doc_watcher_path holds.
    ''' </summary>
    Private v_doc_watcher_use As Boolean = False

    ''' <summary>
    ''' This is off on a new row. Like the other flags outside the backup group, it is a plain
    ''' Boolean, not a nullable one.
    ''' </summary>
    Public Property basic_transaction_sound As Boolean
        Get
            Return v_basic_transaction_sound
        End Get
        Set(value As Boolean)
            If v_basic_transaction_sound <> value Then
                v_basic_transaction_sound = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_basic_transaction_sound As Boolean = False

    'Druck und Darstellung
    Public Property header_fontsize As Integer
        Get
            Return v_header_fontsize
        End Get
        Set(value As Integer)
            If v_header_fontsize <> value Then
                v_header_fontsize = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Font sizes start at 30 for headers and 16 for rows. As with backup_count, no range is
    ''' enforced here.
    ''' </summary>
    Private v_header_fontsize As Integer = 30
    Public Property row_fontsize As Integer
        Get
            Return v_row_fontsize
        End Get
        Set(value As Integer)
            If v_row_fontsize <> value Then
                v_row_fontsize = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_row_fontsize As Integer = 16
    Public Property color_pos_value As String
        Get
            Return v_color_pos_value
        End Get
        Set(value As String)
            ' Each colour setter also announces its derived _brush property, so a view bound to
            ' the brush repaints without re-reading the string.
            If v_color_pos_value <> value Then
                v_color_pos_value = value
                NotifyPropertyChanged()
                NotifyPropertyChanged("color_pos_value_brush")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Colours are stored as strings that BrushConverter understands, such as a named colour like
    ''' "Green" or a hex value like "#FF008000".
    ''' </summary>
    Private v_color_pos_value As String = "Green"
    Public Property color_neg_value As String
        Get
            Return v_color_neg_value
        End Get
        Set(value As String)
            If v_color_neg_value <> value Then
                v_color_neg_value = value
                NotifyPropertyChanged()
                NotifyPropertyChanged("color_neg_value_brush")
            End If
        End Set
    End Property
    Private v_color_neg_value As String = "Red"
    ''' <summary>
    ''' An empty string stored in any of these colour fields shows as Transparent, because ToBrush
    ''' converts it.
    ''' </summary>
    Public Property color_background_oddrow As String
        Get
            Return v_color_background_oddrow
        End Get
        Set(value As String)
            If v_color_background_oddrow <> value Then
                v_color_background_oddrow = value
                NotifyPropertyChanged()
                NotifyPropertyChanged("color_background_oddrow_brush")
            End If
        End Set
    End Property
    Private v_color_background_oddrow As String = "White"
    Public Property color_background_justrow As String
        Get
            Return v_color_background_justrow
        End Get
        Set(value As String)
            If v_color_background_justrow <> value Then
                v_color_background_justrow = value
                NotifyPropertyChanged()
                NotifyPropertyChanged("color_background_justrow_brush")
            End If
        End Set
    End Property
    Private v_color_background_justrow As String = "WhiteSmoke"
    Public Property color_background_header As String
        Get
            Return v_color_background_header
        End Get
        Set(value As String)
            If v_color_background_header <> value Then
                v_color_background_header = value
                NotifyPropertyChanged()
                NotifyPropertyChanged("color_background_header_brush")
            End If
        End Set
    End Property
    Private v_color_background_header As String = "LightGray"

    ''' <summary>
    ''' The brush getters convert the string anew on every read and cache nothing. Each successful
    ''' read yields a new Brush, while failed conversions all return the shared Brushes.Transparent.
    ''' To change a brush, set its colour string; the brush follows through that setter's
    ''' notification.
    ''' </summary>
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
        ' Any exception from the converter, such as a stored value "Grren", is caught, so reading
        ' a brush property never throws because of a bad colour string.
        Try
            Return CType(New BrushConverter().ConvertFromString(v_color), Brush)
        Catch ex As Exception
            Return Brushes.Transparent
        End Try
    End Function

    ''' <summary>
    ''' The "x" of the settings tab: discards unsaved edits, as "Verwerfen" does, and closes the page
    ''' (MenuItemPropertyChanged removes a page that reports IsClosed).
    ''' </summary>
    <NotMapped>
    Public ReadOnly Property cmdClose As New GalaSoft.MvvmLight.CommandWpf.RelayCommand(Sub()
                                                                                          ' The discard runs before the IsClosed notification,
                                                                                          ' so by the time a listener reacts to IsClosed, the
                                                                                          ' row already holds its restored values rather than
                                                                                          ' the unsaved edits.
                                                                                          CancelEdit()
                                                                                          NotifyPropertyChanged("IsClosed")
                                                                                      End Sub)

End Class
