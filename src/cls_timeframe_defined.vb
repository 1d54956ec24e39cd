' Holds the start and end dates of a time range and validates them both by attributes and as a
' pair. The ErrorItem indexer handles start_date and end_date itself by comparing them. It sends
' every other column to attribute-based validation and raises a ValidStatus notification on each
' lookup.
Imports System.ComponentModel.DataAnnotations

Public Class cls_timeframe_defined
  Inherits model_base

#Region " Error Propertys "


  Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
    Get
      Select Case columnName
        Case "end_date", "start_date"
          ' Equal dates pass; only an end strictly before the start fails. For example, a start on
          ' one day and an end on the day before returns the message for whichever of the two
          ' columns is asked.
          If Me.end_date < Me.start_date Then
            NotifyPropertyChanged("ValidStatus")
            Return "Datumsbereich nicht korrekt"
          Else
            NotifyPropertyChanged("ValidStatus")
            Return String.Empty
          End If

        Case Else
          NotifyPropertyChanged("ValidStatus")
          Return GetPropertyValidationError(columnName)

      End Select
    End Get
  End Property


#End Region

#Region " Properties "
  <Range(GetType(DateTime),
         "1/2/2004",
         "3/4/2004",
         ErrorMessage:="Value for {0} must be between {1} and {2}")>
  Property Something As DateTime

  <Required()>
  <Range(GetType(DateTime),
         "1/1/1900",
         "31/12/9999",
         ErrorMessage:="Startdatum ist nicht gewählt oder ungültig")>
  Public Property start_date() As Date
    Get
      Return v_start_date
    End Get
    Set(ByVal value As Date)
      If v_start_date <> value Then
        v_start_date = value
        Me.NotifyPropertyChanged("start_date")
      End If
    End Set
  End Property
  Private v_start_date As Date = Now

  <Required()>
  <Range(GetType(DateTime),
         "1/1/1900",
         "31/12/9999",
         ErrorMessage:="Enddatum ist nicht gewählt oder ungültig")>
  Public Property end_date() As Date
    Get
      Return v_end_date
    End Get
    Set(ByVal value As Date)
      If v_end_date <> value Then
        v_end_date = value
        Me.NotifyPropertyChanged("end_date")
      End If
    End Set
  End Property
  ''' <summary>
  ''' The defaults span from now to one day later, so a new instance passes the pair check.
  ''' </summary>
  Private v_end_date As Date = Now.AddDays(1)
#End Region


#Region " Construktor "

  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(DateStart As Date, DateEnd As Date)
    ' Nothing for a Date is its default value, so passing Nothing for either argument keeps that
    ' field's initializer value.
    If DateStart <> Nothing Then
      Me.start_date = DateStart
    End If
    If DateEnd <> Nothing Then
      Me.end_date = DateEnd
    End If

  End Sub


#End Region




End Class
