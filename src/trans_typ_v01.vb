' Models a transaction type as a persisted entity: key, internal name, multiplier, display name,
' colour and shortcut, plus navigation collections to transactions, repeat rules and templates.
' internal_name controls the presentation: the values "ein", "aus" and "transfer" choose the
' symbol image and the sign text. Any other value gets the "Error" image and an empty sign.
' solid_color turns the colour string into a WPF brush, with a themed fallback. ErrorItem
' validates bezeichnung and keeps hasErrors tied to it.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Windows.Media

Public Class trans_typ_v01
    Inherits model_base

#Region "Properties"

    Public Sub New()
        MyBase.New
    End Sub

    Dim v_typ_id As Integer
    <Key>
    Public Property typ_id As Integer
        Get
            Return v_typ_id
        End Get
        Set(value As Integer)
            ' Notification is raised only when the key actually changes.
            If v_typ_id <> value Then
                v_typ_id = value
                NotifyPropertyChanged("typ_id")
            End If
        End Set
    End Property

    Dim v_internal_name As String
    Public Property internal_name As String
        Get
            Return v_internal_name
        End Get
        Set(value As String)
            If v_internal_name <> value Then
                v_internal_name = value
                NotifyPropertyChanged("internal_name")
            End If
        End Set
    End Property

    Dim v_multiplier As Int16
    Public Property multiplier As Int16
        Get
            Return v_multiplier
        End Get
        Set(value As Int16)
            If v_multiplier <> value Then
                v_multiplier = value
                NotifyPropertyChanged("multiplier")
            End If
        End Set
    End Property

    Dim v_bezeichnung As String
    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged("bezeichnung")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The "#000000" default parses to opaque black in solid_color.
    ''' </summary>
    Dim v_color As String = "#000000"
    Public Property color As String
        Get
            Return v_color
        End Get
        Set(value As String)
            If v_color <> value Then
                v_color = value
                NotifyPropertyChanged("color")
                ' solid_color is derived from color, so its binding is told to refresh too.
                NotifyPropertyChanged("solid_color")
            End If
        End Set
    End Property

    Public ReadOnly Property symbol_ever As Byte()
        Get
            ' The match is exact and case-sensitive, so "Ein" or Nothing falls through to the
            ' "Error" image.
            Select Case internal_name
                Case "ein"
                    Return ResourceDictionaryImagetoByte("typ_plus")
                Case "aus"
                    Return ResourceDictionaryImagetoByte("typ_minus")
                Case "transfer"
                    Return ResourceDictionaryImagetoByte("typ_transfer")
                Case Else
                    Return ResourceDictionaryImagetoByte("Error")
            End Select
        End Get
    End Property

    Dim v_shortcut_key As String
    Public Property shortcut_key As String
        Get
            Return v_shortcut_key
        End Get
        Set(value As String)
            If v_shortcut_key <> value Then
                v_shortcut_key = value
                NotifyPropertyChanged("shortcut_key")
            End If
        End Set
    End Property

    Public Overridable Property nv_transtyp_trans As ObservableCollection(Of transactions_v01) = New ObservableCollection(Of transactions_v01)

    Public Overridable Property trans_rep As ObservableCollection(Of transactions_repeat_v01) = New ObservableCollection(Of transactions_repeat_v01)

    Public Overridable Property nv_transtyp_2_transtemp As ObservableCollection(Of transactions_template_v01) = New ObservableCollection(Of transactions_template_v01)

    Public ReadOnly Property solid_color As SolidColorBrush
        Get
            ' A missing colour returns the themed foreground brush directly.
            If color Is Nothing Then Return ColorBrushFromResources("IdealForegroundColorBrush")
            Try
                'SystemColors siehe hier: https://www.codeproject.com/Tips/381273/Find-the-System-Color-from-its-Name
                Dim oSDrawingcolor = System.Drawing.ColorTranslator.FromHtml(color)
                Dim oSolidColor = System.Windows.Media.Color.FromArgb(oSDrawingcolor.A, oSDrawingcolor.R, oSDrawingcolor.G, oSDrawingcolor.B)
                Return New SolidColorBrush(oSolidColor)
            Catch ex As Exception
                Return ColorBrushFromResources("IdealForegroundColorBrush")
            End Try
        End Get
    End Property

    Public ReadOnly Property typ_str As String
        Get
            ' This uses the same three names as symbol_ever, mapping them to "+", "-" and "+/-".
            ' Any other name returns an empty string.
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

    ''' <summary>
    ''' Only bezeichnung is validated. v_haserrors is recomputed from bezeichnung on every call, so
    ''' hasErrors reflects the whole object, whichever column is queried.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim result As String = String.Empty
            ' Only the bezeichnung column receives a message; other columns return an empty
            ' string.
            Select Case columnName
                Case "bezeichnung"
                    If (String.IsNullOrEmpty(bezeichnung)) Then
                        result = "Bezeichnung darf nicht leer sein"
                    End If
            End Select
            Me.v_haserrors = String.IsNullOrEmpty(bezeichnung)
            ' The notification is raised on every query, including when the flag did not change.
            NotifyPropertyChanged("hasErrors")
            Return result
        End Get
    End Property


#End Region

End Class
