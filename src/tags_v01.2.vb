' Defines a tag record that notifies bound views when its values change and validates that its
' name is not empty. Each setter raises a change notice only when the new value differs from the
' stored one. Changing color or symbol also raises a notice for its derived property, so views
' bound to solid_color or symbol_ever refresh. ErrorItem supplies the validation message and
' updates the inherited error flag on every lookup.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations

Public Class tags_v01
    Inherits model_base


    Sub New()



    End Sub

#Region "Properties"
    Private v_tag_id As Integer
    Private v_bezeichnung As String
    ''' <summary>
    ''' New tags start black, and solid_color turns this into an opaque black brush.
    ''' </summary>
    Private v_color As String = "#000000"
    Private v_symbol As Byte()
    Private v_aktiv As Boolean? = True

    ''' <summary>
    ''' Only bezeichnung gets a message, and every other column returns an empty string.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get

            Dim result As String = String.Empty

            Select Case columnName
                Case NameOf(bezeichnung)
                    If String.IsNullOrEmpty(bezeichnung) Then result = "Bezeichnung darf nicht leer sein"
            End Select

            ' The flag reflects the current bezeichnung, whichever column is checked.
            If Not String.IsNullOrEmpty(bezeichnung) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If
            NotifyPropertyChanged("hasErrors")
            Return result

        End Get
    End Property


    <Key()>
    Public Property tag_id As Integer
        Get
            Return v_tag_id
        End Get
        Set(ByVal value As Integer)

            ' Because it compares against the getter, assigning the same id raises no notice.
            If tag_id <> value Then
                v_tag_id = value
                NotifyPropertyChanged(NameOf(tag_id))
            End If

        End Set
    End Property
    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(ByVal value As String)

            ' VB's string inequality treats Nothing and "" as equal, so switching between them
            ' raises no notice.
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged(NameOf(bezeichnung))
            End If

        End Set
    End Property
    Public Property color As String
        Get
            Return v_color
        End Get
        Set(ByVal value As String)

            If v_color <> value Then
                v_color = value
                NotifyPropertyChanged(NameOf(color))

                ' solid_color has no backing field, so it must be announced whenever color
                ' changes.
                NotifyPropertyChanged(NameOf(solid_color))
            End If

        End Set
    End Property
    <MaxLength()>
    Public Property symbol As Byte()
        Get
            Return v_symbol
        End Get
        Set(ByVal value As Byte())

            ' This is a reference check, so a new array with the same bytes still notifies, while
            ' editing the current array in place does not.
            If Not v_symbol Is value Then
                v_symbol = value
                NotifyPropertyChanged(NameOf(symbol))
                NotifyPropertyChanged(NameOf(symbol_ever))
            End If

        End Set
    End Property
    Public Property aktiv As Boolean?
        Get
            Return v_aktiv
        End Get
        Set(ByVal value As Boolean?)

            ' Nullable Equals also covers Nothing, so setting Nothing twice raises no second
            ' notice.
            If Not v_aktiv.Equals(value) Then
                v_aktiv = value
                NotifyPropertyChanged(NameOf(aktiv))
            End If

        End Set
    End Property
    Public Overridable Property nv_tag_tt As New ObservableCollection(Of trans_tag_v01)

    Public ReadOnly Property solid_color As Windows.Media.SolidColorBrush
        Get
            If color Is Nothing Then
                Return ColorBrushFromResources("IdealForegroundColorBrush")
            End If
            ' A color string that FromHtml cannot parse throws, and the catch falls back to the
            ' resource brush.
            Try
                Dim my_col = System.Drawing.ColorTranslator.FromHtml(color)
                Dim mediaColor = System.Windows.Media.Color.FromArgb(my_col.A, my_col.R, my_col.G, my_col.B)
                Return New Windows.Media.SolidColorBrush(mediaColor)
            Catch ex As Exception
                Return ColorBrushFromResources("IdealForegroundColorBrush")
            End Try

        End Get
    End Property

    Public ReadOnly Property symbol_ever As Byte()
        Get
            ' Without its own image, the tag shows the shared "Tag" resource image.
            If symbol Is Nothing Then Return ResourceDictionaryImagetoByte("Tag")
            Return symbol
        End Get
    End Property
#End Region

#Region "Commands"
#End Region


End Class
