Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
''' <summary>
''' Booking type. internal_name selects the symbol and sign shown for it.
''' </summary>
Public Class trans_typ_v01
    Inherits model_base
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            ' Raises ValidStatus on every column check, so the overall valid state is re-read by
            ' bindings.
            NotifyPropertyChanged("ValidStatus")
            Return MyBase.GetPropertyValidationError(columnName)
        End Get
    End Property
    Private v_typ_id As Integer
    <Key()>
    Public Property typ_id() As Integer
        Get
            Return v_typ_id
        End Get
        Set(value As Integer)
            If v_typ_id = value Then Exit Property
            v_typ_id = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' symbol_ever and typ_str match this against "ein", "aus" and "transfer". Any other value gets
    ''' the error symbol and an empty sign.
    ''' </summary>
    Private v_internal_name As String
    Public Property internal_name() As String
        Get
            Return v_internal_name
        End Get
        Set(value As String)
            If v_internal_name = value Then Exit Property
            v_internal_name = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_multiplier As Int16
    Public Property multiplier() As Int16
        Get
            Return v_multiplier
        End Get
        Set(value As Int16)
            If v_multiplier = value Then Exit Property
            v_multiplier = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_bezeichnung As String
    ''' <summary>
    ''' Null, empty and whitespace-only names fail validation.
    ''' </summary>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property bezeichnung() As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            If v_bezeichnung = value Then Exit Property
            v_bezeichnung = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_color As String = "#000000"
    Public Property color() As String
        Get
            Return v_color
        End Get
        Set(value As String)
            If v_color = value Then Exit Property
            v_color = value
            NotifyPropertyChanged()
            ' solid_color is derived from color, so it is re-announced on every change.
            NotifyPropertyChanged(NameOf(solid_color))
        End Set
    End Property
    Private v_shortcut_key As String
    Public Property shortcut_key() As String
        Get
            Return v_shortcut_key
        End Get
        Set(value As String)
            If v_shortcut_key = value Then Exit Property
            v_shortcut_key = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Overridable for Entity Framework lazy loading. Replacing the collection raises no
    ''' notification.
    ''' </summary>
    Private _nv_transtyp_trans As New ObservableCollection(Of transactions_v01)
    Public Overridable Property nv_transtyp_trans() As ObservableCollection(Of transactions_v01)
        Get
            Return _nv_transtyp_trans
        End Get
        Set(value As ObservableCollection(Of transactions_v01))
            _nv_transtyp_trans = value
        End Set
    End Property
    Private _trans_rep As New ObservableCollection(Of transactions_repeat_v01)
    Public Overridable Property trans_rep() As ObservableCollection(Of transactions_repeat_v01)
        Get
            Return _trans_rep
        End Get
        Set(value As ObservableCollection(Of transactions_repeat_v01))
            _trans_rep = value
        End Set
    End Property
    Private _nv_transtyp_2_transtemp As New ObservableCollection(Of transactions_template_v01)
    Public Overridable Property nv_transtyp_2_transtemp() As ObservableCollection(Of transactions_template_v01)
        Get
            Return _nv_transtyp_2_transtemp
        End Get
        Set(value As ObservableCollection(Of transactions_template_v01))
            _nv_transtyp_2_transtemp = value
        End Set
    End Property

    Public ReadOnly Property solid_color() As System.Windows.Media.SolidColorBrush
        Get
            ' Missing or unparsable colours fall back to the theme foreground brush.
            If color Is Nothing Then
                Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            End If
            Try
                Dim col As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(color)
                ' Copies the System.Drawing colour into a WPF colour, keeping alpha.
                Dim colw As System.Windows.Media.Color = System.Windows.Media.Color.FromArgb(col.A, col.R, col.G, col.B)
                Return New System.Windows.Media.SolidColorBrush(colw)
            Catch ex As Exception
                Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            End Try
        End Get
    End Property

    Public ReadOnly Property symbol_ever() As Byte()
        Get

            ' Each known internal name maps to its own resource image. Unknown names show "Error"
            ' rather than nothing.
            Select Case internal_name
                Case "ein"
                    Return mod_help.ResourceDictionaryImagetoByte("typ_plus")
                Case "aus"
                    Return mod_help.ResourceDictionaryImagetoByte("typ_minus")
                Case "transfer"
                    Return mod_help.ResourceDictionaryImagetoByte("typ_transfer")
                Case Else
                    Return mod_help.ResourceDictionaryImagetoByte("Error")
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Sign for display: "ein" gives "+", "aus" gives "-", "transfer" gives "+/-", and anything
    ''' else gives an empty string.
    ''' </summary>
    Public ReadOnly Property typ_str() As String
        Get
            Select Case internal_name
                Case "ein"
                    Return "+"
                Case "aus"
                    Return "-"
                Case "transfer"
                    Return "+/-"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
End Class


''' <summary>
''' Runs the data-annotation rules of any model_base entity and returns the failures.
''' </summary>
Public Class model_validation(Of t As model_base)
    Public Function Validate(entity As t) As IEnumerable(Of ValidationResult)
        Dim validationResults As List(Of ValidationResult) = New List(Of ValidationResult)()
        Dim context As ValidationContext = New ValidationContext(entity, Nothing, Nothing)
        Try
            ' With validateAllProperties False, only Required attributes are evaluated. Range
            ' rules such as category_id >= 1 are not checked by this call.
            Validator.TryValidateObject(entity, context, validationResults, False)
        Catch e As Exception
            ' An exception is logged and swallowed. The caller then gets whatever results were
            ' collected, possibly an empty list.
            cls_logger.v_logger.Error($"model_vaidation: FEHLER Validate: {e.ToString}")
        End Try

        Return validationResults
    End Function


End Class
