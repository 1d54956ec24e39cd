' Supplies WPF binding converters that turn stored IDs, amounts and objects into display text,
' images, brushes and visibility values. The single-value ID converters look up names or symbols
' through the MainModel of the ViewModelLocator kept in the application resources under "Locator".
' The account converter and CodeToDescriptionConverter instead search a ListCollectionView that
' the MultiBinding passes in as its second value. The amount and colour converters read a booking
' together with the account being displayed, and take sign and brush from the booking type's
' multiplier. Every ConvertBack throws, so these converters only serve one-way bindings.
Option Strict On
Imports System.Windows
Imports GalaSoft.MvvmLight.Ioc
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Globalization
Imports System.Reflection
Imports HHHB3.HHHB3.ViewModel


'Konvertiert einen DB Wert in einen neuen Wert. Typ.
Public Class typ_id_converter
    Implements System.Windows.Data.IValueConverter
    Private v_returnsymbol As Boolean = False

    ''' <summary>
    ''' When True, Convert returns the type's symbol as an image; when False, the default, it
    ''' returns the type's name.
    ''' </summary>
    Public Property ReturnSymbol() As Boolean
        Get
            Return v_returnsymbol
        End Get
        Set(ByVal value As Boolean)
            v_returnsymbol = value
        End Set
    End Property

    ''' <summary>
    ''' Only a boxed Integer is looked up; a Long, a String such as "5", or Nothing gives Nothing,
    ''' so the bound property must be Integer. The "Locator" resource must exist and be a
    ''' ViewModelLocator, or the CType cast throws.
    ''' </summary>
    Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        ' value ist der WERT, der gebunden wird (values(0))
        If value Is Nothing OrElse TypeOf value Is Integer = False Then Return Nothing

        If ReturnSymbol = True Then
            ' The symbol from MainModel goes through ByteToImage, so the binding target receives
            ' the converted image and not the raw stored value.
            Return ByteToImage(CType(Application.Current.Resources("Locator"), ViewModelLocator).MainModel.GetTypeSymbolById(CInt(value)))
        Else
            ' Unlike the status, tag and person lookups, the type lookup takes a second Boolean
            ' argument, passed here as False.
            Return CType(Application.Current.Resources("Locator"), ViewModelLocator).MainModel.GetTypeBezeichnungById(CInt(value), False)
        End If

    End Function
    ''' <summary>
    ''' Writing a value back through this converter throws, so the binding must not be two-way.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
'Konvertiert einen DB Wert in einen neuen Wert. Konto Multibinding.
Public Class konto_id_converter
    Implements System.Windows.Data.IMultiValueConverter

    ''' <summary>
    ''' Both flags default to False; with both False, Convert returns just the account's
    ''' bezeichnung.
    ''' </summary>
    Private v_returnsymbol As Boolean = False
    Private v_returnfullname As Boolean = False


    Public Property ReturnSymbol() As Boolean
        Get
            Return v_returnsymbol
        End Get
        Set(ByVal value As Boolean)
            v_returnsymbol = value
        End Set
    End Property
    ''' <summary>
    ''' If ReturnSymbol is also True, the symbol wins, because Convert checks it first.
    ''' </summary>
    Public Property ReturnFullname() As Boolean
        Get
            Return v_returnfullname
        End Get
        Set(ByVal value As Boolean)
            v_returnfullname = value
        End Set
    End Property

    ''' <summary>
    ''' Expects exactly two values: the account ID and a ListCollectionView of konto_v01 items to
    ''' search. An ID whose text is "0" counts as no account and gives Nothing.
    ''' </summary>
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert

        ' values(0) ist der WERT, der gebunden wird (DB), 
        ' values(1) ist die LISTCOLLECTION mit den Konten, die die ID nachschlägt.
        ' daher wird gefiltert. Der übergabewert ist values(0).
        If values(0) Is Nothing Then Return Nothing
        ' CollectionView ist noch nicht geladen.
        If values.Length <> 2 OrElse values(0).ToString() = "0" OrElse values(0) Is DependencyProperty.UnsetValue OrElse values(0) Is Nothing OrElse values(1) Is Nothing OrElse values(1) Is DependencyProperty.UnsetValue Then Return Nothing

        ' Convert.ToInt32 accepts any Integer ID; a non-numeric value throws FormatException.
        Dim v_kto_id As Integer = System.Convert.ToInt32(values(0))

        ' The second binding must supply a ListCollectionView, because the filter is set on the
        ' TryCast result without a check.
        Dim temp_view_konten As ListCollectionView = TryCast(values(1), ListCollectionView)
        ' The predicate narrows the view to items with the wanted kto_id; every item in the view
        ' must be a konto_v01, or the cast inside the predicate throws.
        temp_view_konten.Filter = Function(p)
                                      Return CType(p, konto_v01).kto_id = v_kto_id
                                  End Function
        ' The account is read from the view's current item while the filter is still in effect.
        Dim temp_konto As konto_v01 = CType(temp_view_konten.CurrentItem, konto_v01)

        ' The filter is always cleared again. With no match or with duplicates, Nothing is
        ' returned.
        Dim match_count As Integer = temp_view_konten.Count
        ' Clearing the filter before any return gives other controls bound to the same view the
        ' full list back.
        temp_view_konten.Filter = Nothing
        ' Example: with accounts 3, 7 and 9 in the view and ID 7 bound, the filtered count is 1
        ' and account 7 is formatted; an ID missing from the view leaves a count of 0 and gives
        ' Nothing.
        If match_count = 1 Then
            If ReturnSymbol = True Then
                Return ByteToImage(temp_konto.symbol_ever)
            ElseIf ReturnFullname = True Then
                ' The full name joins the parent folder's bezeichnung and the account's with " -
                ' ", so folder "Bank" and account "Giro" give "Bank - Giro".
                Return temp_konto.nv_folder_2_konto_back.bezeichnung & " - " & temp_konto.bezeichnung
            Else
                Return temp_konto.bezeichnung
            End If

        End If
        Return Nothing

    End Function
    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
'Konvertiert einen DB Wert in einen neuen Wert. Status.
Public Class status_id_converter
    Implements System.Windows.Data.IValueConverter

    Private v_returnsymbol As Boolean = False
    ''' <summary>
    ''' When True, Convert returns the status symbol as an image instead of the status name.
    ''' </summary>
    Public Property ReturnSymbol() As Boolean
        Get
            Return v_returnsymbol
        End Get
        Set(ByVal value As Boolean)
            v_returnsymbol = value
        End Set
    End Property

    ''' <summary>
    ''' Same rules as the type converter: only a boxed Integer is resolved, through the MainModel of
    ''' the "Locator" resource.
    ''' </summary>
    Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        ' value ist der WERT, der gebunden wird (values(0))
        If value Is Nothing OrElse TypeOf value Is Integer = False Then Return Nothing

        If ReturnSymbol = True Then
            Return ByteToImage(CType(Application.Current.Resources("Locator"), ViewModelLocator).MainModel.GetStatusSymbolById(CInt(value)))
        Else
            Return CType(Application.Current.Resources("Locator"), ViewModelLocator).MainModel.GetStatusBezeichnungById(CInt(value))
        End If

    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
'Konvertiert einen DB Wert in einen neuen Wert. Tag.
Public Class tag_id_converter
    Implements System.Windows.Data.IValueConverter

    Private v_returnsymbol As Boolean = False
    ''' <summary>
    ''' When True, Convert returns the tag symbol as an image instead of the tag name.
    ''' </summary>
    Public Property ReturnSymbol() As Boolean
        Get
            Return v_returnsymbol
        End Get
        Set(ByVal value As Boolean)
            v_returnsymbol = value
        End Set
    End Property

    ''' <summary>
    ''' Only a boxed Integer is resolved; anything else, including Nothing, gives Nothing.
    ''' </summary>
    Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        ' value ist der WERT, der gebunden wird (values(0))
        If value Is Nothing OrElse TypeOf value Is Integer = False Then Return Nothing

        If ReturnSymbol = True Then
            Return ByteToImage(CType(Application.Current.Resources("Locator"), ViewModelLocator).MainModel.GetTagSymbolById(CInt(value)))
        Else
            Return CType(Application.Current.Resources("Locator"), ViewModelLocator).MainModel.GetTagBezeichnungById(CInt(value))
        End If

    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
'Konvertiert einen DB Wert in einen neuen Wert. Person.
Public Class person_id_converter
    Implements System.Windows.Data.IValueConverter

    Private v_returnsymbol As Boolean = False
    ''' <summary>
    ''' When True, Convert returns the person's symbol as an image instead of the name.
    ''' </summary>
    Public Property ReturnSymbol() As Boolean
        Get
            Return v_returnsymbol
        End Get
        Set(ByVal value As Boolean)
            v_returnsymbol = value
        End Set
    End Property

    ''' <summary>
    ''' Only a boxed Integer is resolved through the "Locator" resource; other types give Nothing.
    ''' </summary>
    Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        ' value ist der WERT, der gebunden wird (values(0))
        If value Is Nothing OrElse TypeOf value Is Integer = False Then Return Nothing

        If ReturnSymbol = True Then
            Return ByteToImage(CType(Application.Current.Resources("Locator"), ViewModelLocator).MainModel.GetPersonSymbolById(CInt(value)))
        Else
            Return CType(Application.Current.Resources("Locator"), ViewModelLocator).MainModel.GetPersonBezeichnungById(CInt(value))
        End If

    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

End Class
'Konvertiert einen Text Wert in eine Visibility.
Public Class emptystringtovisibilityconverter
    Implements IValueConverter

    ''' <summary>
    ''' Text made only of spaces, such as " ", counts as non-empty and stays Visible.
    ''' </summary>
    Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Nothing or an empty String collapses; another type throws.
        If String.IsNullOrEmpty(DirectCast(value, String)) Then
            Return Visibility.Collapsed
        Else
            Return Visibility.Visible
        End If
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
''' <summary>
''' Hides an element while its bound number is zero.
''' </summary>
Public Class integer_to_visibility_converter
    Implements IValueConverter

    Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' CInt turns Nothing into 0, so an unset value collapses; a numeric String such as "3" is
        ' parsed and stays Visible, while text that is not a number throws.
        If CInt(value) = 0 Then
            Return Visibility.Collapsed
        Else
            Return Visibility.Visible
        End If
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
'Konvertiert einen Zeitraum in eine Visibility.
Public Class timeframe_visibility_converter
    Implements IValueConverter

    Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Any value that is not a cls_timeframe, including Nothing, collapses.
        If Not TypeOf value Is cls_timeframe Then Return Visibility.Collapsed

        ' Only a time frame whose userdef_count is true makes the element visible.
        If CType(value, cls_timeframe).userdef_count Then
            Return Visibility.Visible
        Else
            Return Visibility.Collapsed
        End If
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
'Konvertiert einen nothing Wert in einen Boolean. 
Public Class NothingtoBooleanConverter
    Implements IValueConverter

    ''' <summary>
    ''' Without a parameter, Nothing gives False and any other value True; a parameter that converts
    ''' to True flips both results, so "True" gives True for Nothing and False for a set value.
    ''' </summary>
    Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        Dim compare = False

        If parameter IsNot Nothing Then
            ' Convert.ToBoolean accepts Boolean values and the strings "True" and "False" in any
            ' letter case; other text throws FormatException.
            compare = System.Convert.ToBoolean(parameter)
        End If


        If value Is Nothing Then
            Return compare
        Else
            Return Not compare
        End If

    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
'Konvertiert einen Betrag abhängig vom Transtyp in einen formatierten Text.
Public Class multi_converter_amount
    Implements IMultiValueConverter

    ''' <summary>
    ''' All three values must be non-null; values(1) is the booking and values(2) the account the
    ''' list is shown for.
    ''' </summary>
    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert

        If values(0) Is Nothing Then Return String.Empty
        If values(1) Is Nothing Then Return String.Empty
        If values(2) Is Nothing Then Return String.Empty

        ' values(1) must be a transactions_v01 and values(2) a konto_v01. Anything else, such as
        ' DependencyProperty.UnsetValue while a binding is not resolved yet, gives an empty text.
        Dim v_trans As transactions_v01 = TryCast(values(1), transactions_v01)
        Dim b_konto As konto_v01 = TryCast(values(2), konto_v01)
        If v_trans Is Nothing OrElse b_konto Is Nothing Then Return String.Empty

        ' A booking without a loaded type yields the Integer 0 instead of text.
        If v_trans.nv_transtyp_trans_back Is Nothing Then Return 0
        ' A multiplier of -1 or 1 already carries the sign, so real_totamount is shown unchanged;
        ' any other multiplier, such as 0, takes its sign from the booking's direction.
        Select Case v_trans.nv_transtyp_trans_back.multiplier
            Case -1, 1
                ' {0:C2} formats as currency with two decimals in the thread's current culture,
                ' not the culture passed to Convert.
                Return String.Format("{0:C2}", v_trans.real_totamount)
            Case Else
                ' On the booking's own account the amount is shown negated: totamount 50 with
                ' konto_id 3 gives minus 50 on account 3 and plus 50 on any other account.
                If v_trans.konto_id = b_konto.kto_id Then
                    Return String.Format("{0:C2}", v_trans.totamount * -1)
                Else
                    Return String.Format("{0:C2}", v_trans.totamount)
                End If
        End Select

    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
'Konvertiert eine Transaktion und ein Konto in einen neuen Brush.
Public Class multi_converter_amount_color
    Implements IMultiValueConverter


    ''' <summary>
    ''' values(0) is the booking and values(1) the account shown; a missing ConverterParameter also
    ''' gives no brush.
    ''' </summary>
    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert

        If values(0) Is Nothing Then Return Nothing
        If values(1) Is Nothing Then Return Nothing
        If parameter Is Nothing Then Return Nothing
        ' Both brushes are read from SettingsCurrent at every conversion, so they follow whatever
        ' the settings hold at that moment.
        Dim v_vm = SimpleIoc.Default.GetInstance(Of MainViewModel)
        Dim color_pos_brush As Brush = v_vm.SettingsCurrent.color_pos_value_brush
        Dim color_neg_brush As Brush = v_vm.SettingsCurrent.color_neg_value_brush

        Dim v_trans = TryCast(values(0), transactions_v01)
        Dim b_konto As konto_v01 = TryCast(values(1), konto_v01)
        ' Anything but a booking and an account (e.g. DependencyProperty.UnsetValue while a binding
        ' is not resolved yet) gives no brush.
        If v_trans Is Nothing OrElse b_konto Is Nothing Then Return Nothing

        ' Follows multi_converter_amount: -1 gives the negative brush, 1 the positive, and any
        ' other multiplier is negative only on the booking's own account. nv_transtyp_trans_back
        ' must be loaded, because it is read without a check.
        Select Case v_trans.nv_transtyp_trans_back.multiplier

            Case -1
                Return color_neg_brush
            Case 1
                Return color_pos_brush
            Case Else
                If v_trans.konto_id = b_konto.kto_id Then
                    Return color_neg_brush
                Else
                    Return color_pos_brush
                End If

        End Select

    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
'Konvertiert eine wiederkehrende Transaktion in einen formatierten Betrag. IstTransrep.
Public Class multi_converter_amount_transrep
    Implements IMultiValueConverter

    ''' <summary>
    ''' The parameter picks a column: "-1" for the negative column, "1" for the positive one. An
    ''' amount appears only in the column that matches its sign, and every other combination gives
    ''' empty text.
    ''' </summary>
    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert

        If values(0) Is Nothing Then Return String.Empty
        If values(1) Is Nothing Then Return String.Empty
        If parameter Is Nothing Then Return String.Empty

        Dim v_transrep = TryCast(values(0), transactions_repeat_v01)
        Dim b_konto As konto_v01 = TryCast(values(1), konto_v01)
        ' Anything else (e.g. DependencyProperty.UnsetValue while a binding is not resolved yet) gives
        ' empty text.
        If v_transrep Is Nothing OrElse b_konto Is Nothing Then Return String.Empty
        ' ToInt16 parses the parameter text; text that is not a number, or a number outside the
        ' Int16 range, throws.
        Dim i_real_neutral As Integer = System.Convert.ToInt16(parameter.ToString)

        Select Case v_transrep.transtyp.multiplier

            ' Types with a fixed sign show real_totamount unchanged, and only in the column of
            ' that sign.
            Case -1
                If i_real_neutral = -1 Then
                    Return String.Format("{0:C2}", v_transrep.real_totamount)
                Else
                    Return String.Empty
                End If

            Case 1
                If i_real_neutral = 1 Then
                    Return String.Format("{0:C2}", v_transrep.real_totamount)
                Else
                    Return String.Empty
                End If

            ' Example: multiplier 0 and konto_id 4 shown on account 4 put the negated
            ' neutral_totamount in the "-1" column and leave the "1" column empty; shown on
            ' account 5, the unnegated amount goes to the "1" column.
            Case Else
                If v_transrep.konto_id = b_konto.kto_id Then
                    If i_real_neutral = -1 Then
                        Return String.Format("{0:C2}", v_transrep.neutral_totamount * -1)
                    Else
                        Return String.Empty
                    End If
                Else
                    If i_real_neutral = 1 Then
                        Return String.Format("{0:C2}", v_transrep.neutral_totamount)
                    Else
                        Return String.Empty
                    End If
                End If

        End Select

    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
'Konvertiert einen value in einen neuen Brush - NeutralAmount
Public Class multi_converter_neutralamount_color
    Implements IValueConverter

    ''' <summary>
    ''' Brush returned for the value 0; it defaults to black and can be replaced by setting
    ''' ForeGroundColorBrush.
    ''' </summary>
    Private v_foreground As Brush = Brushes.Black
    Public Property ForeGroundColorBrush() As Brush
        Get
            Return v_foreground
        End Get
        Set(v As Brush)
            v_foreground = v
        End Set
    End Property

    ''' <summary>
    ''' Matches on the text of the bound value: Integer -1 gives the negative brush, 1 the positive
    ''' one, 0 ForeGroundColorBrush, and anything else, such as 2, gives Nothing.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        If value Is Nothing Then Return Nothing
        Dim v_vm = SimpleIoc.Default.GetInstance(Of MainViewModel)
        Dim color_pos_brush As Brush = v_vm.SettingsCurrent.color_pos_value_brush
        Dim color_neg_brush As Brush = v_vm.SettingsCurrent.color_neg_value_brush

        Select Case value.ToString
            Case "-1"
                Return color_neg_brush
            Case "1"
                Return color_pos_brush
            Case "0"
                Return ForeGroundColorBrush
        End Select

        Return Nothing

    End Function


    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
'Konvertiert einen value in einen neuen Brush. Vergleich.
Public Class cls_value_to_color
    Implements System.Windows.Data.IMultiValueConverter

    ''' <summary>
    ''' The parameter "+" treats a positive amount as good and shows it with values(1); any other
    ''' parameter text treats a negative amount as good.
    ''' </summary>
    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' values(1) - switch_positiv
        ' values(2) - switch_negativ
        If values Is Nothing OrElse parameter Is Nothing Then Return Nothing
        ' A binding not resolved yet passes DependencyProperty.UnsetValue; then there is no brush.
        If values.Contains(DependencyProperty.UnsetValue) Then Return Nothing

        ' CDec and the SolidColorBrush casts throw if the bound values have other types, for
        ' example a LinearGradientBrush.
        Dim betrag As Decimal = CDec(values(0)) : Dim brush_pos As SolidColorBrush = CType(values(1), SolidColorBrush)
        Dim brush_neg As SolidColorBrush = CType(values(2), SolidColorBrush)
        ' A zero amount gets the IdealForegroundColorBrush resource in both modes.
        Dim ideal_color As SolidColorBrush = ColorBrushFromResources("IdealForegroundColorBrush")

        If parameter.ToString = "+" Then
            Select Case betrag
                Case Is > 0 : Return brush_pos
                Case Is < 0 : Return brush_neg
                Case Else : Return ideal_color
            End Select
        Else
            ' Example: betrag -5 with a parameter other than "+" returns brush_pos; with "+" it
            ' returns brush_neg.
            Select Case betrag
                Case Is < 0 : Return brush_pos
                Case Is > 0 : Return brush_neg
                Case Else : Return ideal_color
            End Select
        End If
    End Function
    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
'Konvertiert Code in Description.
Public Class CodeToDescriptionConverter
    Implements IMultiValueConverter
    ' Stellt die Code Eigenschaft bereit, die die Aus Property bestimmt. 
    ' Die Property hält den Namen der Property, 
    ' die den Wert referenziert um die Adresse zu finden. 
    ' Es ist eine Property mit Eingeschaften, aber kein DependencyProperty! 
    ' Die Einschaften/ Properties müssen alle auf dem schon exitierenden Datencontext aufbaun. 
    Public Property CodeAttribute() As String
        Get
            Return m_CodeAttribute
        End Get
        Set(ByVal value As String)
            m_CodeAttribute = value
        End Set
    End Property
    Private m_CodeAttribute As String

    ' Bestimmt das Ausgabeformat 
    Public Property StringFormat() As String
        Get
            Return m_StringFormat
        End Get
        Set(ByVal value As String)
            m_StringFormat = value
        End Set
    End Property
    Private m_StringFormat As String

    ' Die Liste mit den Namen der Eigenschaften, die 
    ' die Formatierung des Strings bestimmen.
    Public Property DescriptionAttributes() As List(Of String)
        Get
            Return m_DescriptionAttributes
        End Get
        Set(ByVal value As List(Of String))
            m_DescriptionAttributes = value
        End Set
    End Property
    Private m_DescriptionAttributes As List(Of String)

    Private v_returnparent As Boolean = False
    Public Property ReturnParent() As Boolean
        Get
            Return v_returnparent
        End Get
        Set(value As Boolean)
            v_returnparent = value
        End Set
    End Property

    'Initialisiert die Standardwerte.
    Public Sub New()
        ' DescriptionAttributes starts empty, so at least one name must be added before the
        ' default "{0}" can be filled; otherwise String.Format throws FormatException.
        StringFormat = "{0}"
        DescriptionAttributes = New List(Of String)
    End Sub
    Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert


        ' Expects exactly two values: the code and, last, the ListCollectionView to search. A code
        ' whose text is "0" means nothing is selected and gives Nothing.
        If values(0) Is Nothing OrElse values.Length <> 2 OrElse values(0).ToString = "0" OrElse values(0) Is DependencyProperty.UnsetValue OrElse values(1) Is DependencyProperty.UnsetValue OrElse values(0) Is Nothing OrElse values(1) Is Nothing Then Return Nothing

        ' The code is compared as text, so an Integer 5 matches an item whose code property holds
        ' either the Integer 5 or the String "5".
        Dim code = values(0).ToString
        ' Die ItemsSource die als letztes an den Konverter übergeben wird.
        Dim systemType = TryCast(values(values.Length - 1), ListCollectionView)

        ' There is one slot per description property. The slots stay Nothing when no item matches,
        ' and String.Format renders Nothing as empty text.
        Dim attrValues(DescriptionAttributes.Count - 1) As Object
        ' Iteriert durch alle Eingäge der List.
        For Each currentItem In systemType

            ' Typ wird über Reflection bestimmt.
            ' Der übergebene Name muss existieren!
            Dim pCodeInfo = currentItem.GetType.GetProperty(CodeAttribute)
            If pCodeInfo Is Nothing Then Throw New ArgumentException("Code Property " & CodeAttribute & " not found")

            ' The property is looked up on each item's own runtime type, so the view may hold
            ' different types as long as each one has the property.
            Dim lcode = pCodeInfo.GetValue(currentItem, Nothing).ToString
            ' The first matching item wins: Exit For ends the search, so later items with the same
            ' code are ignored.
            If code = lcode Then
                ' Iteriert durch alle Description Attribute und ließt deren Values aus. 
                ' Diese werden dann später vereint.
                For i As Integer = 0 To DescriptionAttributes.Count - 1
                    Dim attrName = DescriptionAttributes(i)

                    ' Typ wird über Reflection bestimmt.
                    ' Der übergebene Name muss existieren!
                    Dim pInfo = currentItem.GetType.GetProperty(attrName)
                    If pInfo Is Nothing Then Throw New ArgumentException("Description Property " & attrName & " not found")


                    Dim pValue = pInfo.GetValue(currentItem, Nothing)

                    ' Wenn null, bleibt der Wert leer.
                    Dim lvalue As String = ""
                    If pValue IsNot Nothing Then lvalue = pInfo.GetValue(currentItem, Nothing).ToString

                    attrValues(i) = lvalue


                Next
                Exit For
            End If
        Next


        ' StringFormat must not use more placeholders than DescriptionAttributes has entries.
        ' Example: "{0} ({1})" with name and city, for an item with name "Main" and city Nothing,
        ' gives "Main ()".
        Return String.Format(StringFormat, attrValues)

    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
