Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel

''' <summary>
''' Dashboard widget settings. The para_ fields are generic slots with no meaning assigned in this
''' class. widgettype_str and sortorder are the only validated fields.
''' </summary>
Public Class widgets_v01
    Inherits model_base

    Private v_id As Int32
    ''' <summary>
    ''' Key marks Id as the entity key for any framework that reads DataAnnotations, while the
    ''' setter itself accepts any value, including 0 and negatives.
    ''' </summary>
    <Key>
    Public Property Id As Int32
        Get
            Return v_id
        End Get
        Set(value As Int32)
            ' Every setter in this class except the two date setters stores the value and notifies
            ' only on a real change, so writing the same value again causes no refresh in
            ' listeners.
            If v_id <> value Then
                v_id = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_sortorder As Int32
    ''' <summary>
    ''' The default is 0, which ErrorItem treats as missing, so a new instance fails sortorder
    ''' validation until a nonzero value is assigned.
    ''' </summary>
    Public Property sortorder As Int32
        Get
            Return v_sortorder
        End Get
        Set(value As Int32)
            If v_sortorder <> value Then
                v_sortorder = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_widgettype_str As String
    ''' <summary>
    ''' The default is Nothing, so a new instance also fails widgettype_str validation; ErrorItem
    ''' treats Nothing and "" alike, just as the setter's comparison does.
    ''' </summary>
    Public Property widgettype_str As String
        Get
            Return v_widgettype_str
        End Get
        Set(value As String)
            ' Nothing and "" compare equal here, so changing between them is not stored and raises
            ' nothing.
            If v_widgettype_str <> value Then
                v_widgettype_str = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_para_str1 As String
    ''' <summary>
    ''' The four para_str setters use the same change check as widgettype_str, so switching a slot
    ''' between Nothing and "" is likewise neither stored nor announced.
    ''' </summary>
    Public Property para_str1 As String
        Get
            Return v_para_str1
        End Get
        Set(value As String)
            If v_para_str1 <> value Then
                v_para_str1 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_para_str2 As String
    Public Property para_str2 As String
        Get
            Return v_para_str2
        End Get
        Set(value As String)
            If v_para_str2 <> value Then
                v_para_str2 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_para_str3 As String
    Public Property para_str3 As String
        Get
            Return v_para_str3
        End Get
        Set(value As String)
            If v_para_str3 <> value Then
                v_para_str3 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_para_str4 As String
    Public Property para_str4 As String
        Get
            Return v_para_str4
        End Get
        Set(value As String)
            If v_para_str4 <> value Then
                v_para_str4 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts at 1, while para_dec2 and para_dec3 start at 0. All para_int slots also start at 1.
    ''' </summary>
    Private v_para_dec1 As Decimal = 1
    Public Property para_dec1 As Decimal
        Get
            Return v_para_dec1
        End Get
        Set(value As Decimal)
            ' Decimal compares by value, so 1.0 and 1.00 count as equal; assigning 1.00 over a
            ' stored 1.0 is skipped and the old scale is kept.
            If v_para_dec1 <> value Then
                v_para_dec1 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_para_dec2 As Decimal
    Public Property para_dec2 As Decimal
        Get
            Return v_para_dec2
        End Get
        Set(value As Decimal)
            If v_para_dec2 <> value Then
                v_para_dec2 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_para_dec3 As Decimal
    Public Property para_dec3 As Decimal
        Get
            Return v_para_dec3
        End Get
        Set(value As Decimal)
            If v_para_dec3 <> value Then
                v_para_dec3 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Defaults to the construction time. This setter and the one for para_date2 always raise
    ''' PropertyChanged, even when the value is unchanged.
    ''' </summary>
    Private v_para_date1 As DateTime = DateTime.Now
    Public Property para_date1 As DateTime
        Get
            Return v_para_date1
        End Get
        Set(value As DateTime)
            v_para_date1 = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private v_para_date2 As DateTime = DateTime.Now
    ''' <summary>
    ''' This default is taken with its own DateTime.Now call, separate from para_date1's, so the two
    ''' defaults of one instance can differ slightly.
    ''' </summary>
    Public Property para_date2 As DateTime
        Get
            Return v_para_date2
        End Get
        Set(value As DateTime)
            v_para_date2 = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private v_para_int1 As Integer = 1
    Public Property para_int1 As Integer
        Get
            Return v_para_int1
        End Get
        Set(value As Integer)
            ' Like the other int slots, this starts at 1, so assigning 1 to a new instance raises
            ' no notification.
            If v_para_int1 <> value Then
                v_para_int1 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_para_int2 As Integer = 1
    Public Property para_int2 As Integer
        Get
            Return v_para_int2
        End Get
        Set(value As Integer)
            If v_para_int2 <> value Then
                v_para_int2 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_para_int3 As Integer = 1
    Public Property para_int3 As Integer
        Get
            Return v_para_int3
        End Get
        Set(value As Integer)
            If v_para_int3 <> value Then
                v_para_int3 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_para_int4 As Integer = 1
    Public Property para_int4 As Integer
        Get
            Return v_para_int4
        End Get
        Set(value As Integer)
            If v_para_int4 <> value Then
                v_para_int4 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_para_int5 As Integer = 1
    Public Property para_int5 As Integer
        Get
            Return v_para_int5
        End Get
        Set(value As Integer)
            If v_para_int5 <> value Then
                v_para_int5 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property


    ''' <summary>
    ''' A sortorder of 0 counts as missing, and negative values pass. Columns other than these two
    ''' return at once without touching hasErrors.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            ' An empty string means valid; only the two recognised column names can replace it
            ' with a message.
            Dim result As String = String.Empty
            ' Column names must match exactly; under the default Option Compare Binary the match
            ' is case-sensitive, so "SortOrder" falls through to Case Else.
            Select Case columnName
                Case "widgettype_str"
                    ' Only Nothing and "" fail here; a value of spaces, such as "  ", passes
                    ' validation.
                    If String.IsNullOrEmpty(widgettype_str) Then
                        result = "Widgettype darf nicht leer sein"
                    End If
                Case "sortorder"
                    ' Example: a new instance has sortorder 0 and gets the message; after setting
                    ' 5 or -3 the check returns an empty string.
                    If Me.sortorder = 0 Then
                        result = "Sortierung muss angegeben werden"
                    End If
                Case Else
                    ' Leaving early skips the flag update and notification below, so asking about
                    ' any other column cannot clear a flag set by an earlier sortorder or
                    ' widgettype_str check.
                    Return result
            End Select


            ' hasErrors reflects only the column checked last. A failing sortorder followed by a
            ' passing widgettype_str leaves it False.
            If String.IsNullOrEmpty(result) Then
                ' Each validated call overwrites the flag outright instead of combining it with
                ' earlier results.
                v_haserrors = False
            Else
                v_haserrors = True
            End If
            ' Raised explicitly because v_haserrors is written directly rather than through a
            ' setter.
            NotifyPropertyChanged("hasErrors")
            ' The result is always either empty or one of the two fixed messages above, and that
            ' message is what a caller shows for the column.
            Return result
        End Get
    End Property

End Class
