' Holds one tag record for data binding. Each field sits in a backing variable, and change
' notifications fire only when the value really changes. Color is layered: color returns the
' stored hex string only while color_use is True, and solid_color turns whatever color yields into
' a brush, with a resource brush as the fallback. symbol_ever likewise falls back to a resource
' image when no symbol bytes are stored.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.Windows.Media
Public Class tags_v01
    Inherits model_base
    Sub New()
    End Sub
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            ' Raising ValidStatus on every column lookup makes a bound validity indicator re-read
            ' after each field check.
            NotifyPropertyChanged("ValidStatus")
            Return GetPropertyValidationError(columnName)
        End Get
    End Property
    <Key()>
    Public Property tag_id As Integer
        Get
            Return v_tag_id
        End Get
        Set(value As Integer)
            If tag_id <> value Then
                v_tag_id = value
                NotifyPropertyChanged(NameOf(tag_id))
            End If
        End Set
    End Property
    Private v_tag_id As Integer

    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            ' VB string <> treats Nothing and "" as equal, so switching between them raises no
            ' notification.
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged(NameOf(bezeichnung))
            End If
        End Set
    End Property
    Private v_bezeichnung As String

    Private v_color As String = "#000000"
    Public Property color As String
        Get
            Dim color_ As String = ""
            ' While color_use is False the stored v_color is kept but hidden, so switching
            ' color_use back restores it.
            If color_use = True Then
                color_ = v_color
            Else
                color_ = ColorBrushFromResources("TextBrush").ToString
            End If
            Return color_
        End Get
        Set(value As String)
            If v_color <> value Then
                v_color = value
                NotifyPropertyChanged(NameOf(color))
                ' solid_color is derived from color, so it must be re-announced as well.
                NotifyPropertyChanged(NameOf(solid_color))
            End If
        End Set
    End Property
    Private v_color_use As Boolean = False
    Public Property color_use As Boolean
        Get
            Return v_color_use
        End Get
        Set(value As Boolean)
            If v_color_use <> value Then
                v_color_use = value
                NotifyPropertyChanged(NameOf(color_use))
                ' The color getter depends on color_use, so both derived properties change with
                ' it.
                NotifyPropertyChanged(NameOf(color))
                NotifyPropertyChanged(NameOf(solid_color))
            End If
        End Set
    End Property
    Private v_symbol As Byte()
    <MaxLength()>
    Public Property symbol As Byte()
        Get
            Return v_symbol
        End Get
        Set(ByVal value As Byte())
            ' IsNot compares references, so a new array with identical bytes still notifies, while
            ' editing the same array in place does not.
            If v_symbol IsNot value Then
                v_symbol = value
                NotifyPropertyChanged(NameOf(symbol))
                NotifyPropertyChanged(NameOf(symbol_ever))
            End If
        End Set
    End Property
    Private v_aktiv As Boolean? = True
    Public Property aktiv As Boolean?
        Get
            Return v_aktiv
        End Get
        Set(value As Boolean?)
            ' Equals is used because <> on Nullable yields Nothing when either side is Nothing;
            ' two Nothing values compare equal here.
            If v_aktiv.Equals(value) = False Then
                v_aktiv = value
                NotifyPropertyChanged(NameOf(aktiv))
            End If
        End Set
    End Property
    Public Overridable Property nv_tag_tt() As ObservableCollection(Of trans_tag_v01) = New ObservableCollection(Of trans_tag_v01)

    Public ReadOnly Property solid_color As SolidColorBrush
        Get
            If color Is Nothing Then Return ColorBrushFromResources("IdealForegroundColorBrush")
            Try
                ' For example, "#000000" parses to A=255, R=G=B=0, which is opaque black. A string
                ' that cannot be parsed throws and is caught below.
                Dim clra As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(color)
                Dim set_bg As System.Windows.Media.Color = System.Windows.Media.Color.FromArgb(clra.A, clra.R, clra.G, clra.B)
                Return New SolidColorBrush(set_bg)
            Catch ex As Exception
                Return ColorBrushFromResources("IdealForegroundColorBrush")
            End Try
        End Get
    End Property
    Public ReadOnly Property symbol_ever As Byte()
        Get
            If symbol Is Nothing Then
                Return ResourceDictionaryImagetoByte("Tag")
            End If
            Return symbol
        End Get
    End Property

End Class
