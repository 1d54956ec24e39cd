''' <summary>
''' Holds a date range with change notification and validation that start_date is not after
''' end_date. Without arguments, the range runs from construction time to one day later. The
''' two-argument constructor overrides only the dates it is given.
''' </summary>
Public Class cls_timeframe_defined : Inherits model_base

    Public Sub New()

    End Sub

    Public Sub New(DateStart As Date, DateEnd As Date)
        ' A Date compared with Nothing is compared with Date.MinValue, so passing Nothing keeps
        ' the default for that end only.
        If DateStart <> Nothing Then
            start_date = DateStart
        End If
        If DateEnd <> Nothing Then
            end_date = DateEnd
        End If
    End Sub

    Private v_start_date As Date = DateTime.Now
    Public Property start_date As Date
        Get
            Return v_start_date
        End Get
        Set(value As Date)
            If v_start_date <> value Then
                v_start_date = value
                NotifyPropertyChanged("start_date")
            End If
        End Set
    End Property

    Private v_end_date As Date = DateTime.Now.AddDays(1)
    Public Property end_date As Date
        Get
            Return v_end_date
        End Get
        Set(value As Date)
            If v_end_date <> value Then
                v_end_date = value
                NotifyPropertyChanged("end_date")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both date columns are checked, and an order problem is reported on both, since each case
    ''' compares the pair. When both apply, the order message replaces the missing-date message.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get

            Dim strError As String = String.Empty

            Select Case columnName

                Case "start_date"

                    If start_date = Nothing Then
                        strError = "Startdatum ist nicht gewählt oder ungültig"
                    End If
                    If end_date <> Nothing Then
                        If start_date > end_date Then
                            strError = "Startdatum darf nicht größer als Enddatum sein"
                        End If
                    End If


                ' For example, an end_date at Date.MinValue with a start set fails the first
                ' check, but end_date < start_date also holds, so the ordering message is the one
                ' reported.
                Case "end_date"

                    If end_date = Nothing Then
                        strError = "Enddatum ist nicht gewählt oder ungültig"
                    End If
                    If start_date <> Nothing Then
                        If end_date < start_date Then
                            strError = "Enddatum darf nicht kleiner als Startdatum sein"
                        End If
                    End If

                Case Else
                    Return strError
            End Select

            If String.IsNullOrEmpty(strError) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If

            NotifyPropertyChanged("hasErrors")
            Return strError
        End Get
    End Property

End Class
