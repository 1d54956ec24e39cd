''' <summary>
''' Models a date range whose start defaults to now and whose end defaults to one day later, and
''' validates both dates per column through ErrorItem. Each validated lookup also updates the shared
''' hasErrors state from model_base and raises its notification, so the flag reflects the most
''' recently checked date column.
''' </summary>
Public Class cls_timeframe_defined
    Inherits model_base
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim result = String.Empty
            Select Case columnName

                Case "start_date"
                    ' Nothing for a DateTime is DateTime.MinValue, so an unset date fails here.
                    ' The ordering check below runs afterwards and replaces this message when it
                    ' also fails.
                    If start_date = Nothing Then
                        result = "Startdatum ist nicht gewählt oder ungültig"
                    End If
                    If end_date <> Nothing Then
                        ' For example, a start one day after the end yields the ordering message
                        ' for both columns, while equal dates pass.
                        If start_date > end_date Then
                            result = "Startdatum darf nicht größer als Enddatum sein"
                        End If
                    End If

                Case "end_date"
                    If end_date = Nothing Then
                        result = "Enddatum ist nicht gewählt oder ungültig"
                    End If
                    If start_date <> Nothing Then
                        If end_date < start_date Then
                            result = "Enddatum darf nicht kleiner als Startdatum sein"
                        End If
                    End If

                ' Other columns return an empty message without touching hasErrors.
                Case Else
                    Return result

            End Select

            If String.IsNullOrEmpty(result) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If

            NotifyPropertyChanged("hasErrors")
            Return result
        End Get
    End Property

    Private v_start_date As DateTime = DateTime.Now
    Public Property start_date As DateTime
        Set(value As DateTime)
            If v_start_date = value Then Exit Property
            v_start_date = value
            NotifyPropertyChanged("start_date")
        End Set
        Get
            Return v_start_date
        End Get
    End Property

    Private v_end_date As DateTime = DateTime.Now.AddDays(1)
    Public Property end_date As DateTime
        Set(value As DateTime)
            If v_end_date = value Then Exit Property
            v_end_date = value
            NotifyPropertyChanged("end_date")
        End Set
        Get
            Return v_end_date
        End Get
    End Property


    Public Sub New()

    End Sub

    Public Sub New(DateStart As DateTime, DateEnd As DateTime)
        ' A Nothing argument keeps the field default instead of writing DateTime.MinValue.
        If DateStart <> Nothing Then start_date = DateStart
        If DateEnd <> Nothing Then end_date = DateEnd
    End Sub


End Class
