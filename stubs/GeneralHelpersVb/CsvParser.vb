' Stand-in for GeneralHelpersVb's CSV reader (GeneralHelpersVb.CsvHelper), for the bank-statement import.
' Reads delimited text into records of fields: a field may be enclosed in the text qualifier, and then may
' hold delimiters and line breaks; a doubled qualifier inside it stands for one qualifier character.
' Lines end with CRLF, LF or CR; empty lines at the end of the text are ignored.
Imports System.IO
Imports System.Text

Namespace Global.GeneralHelpersVb.CsvHelper

    Public Class CsvParser

        ''' <summary>Reads the file with the encoding (Nothing = UTF-8; a byte order mark wins) and parses it like ParseText.</summary>
        Public Shared Function ParseFile(path As String, delimiter As String, textQualifier As String, encoding As Encoding) As List(Of String())
            Dim text As String = File.ReadAllText(path, If(encoding, Encoding.UTF8))
            Return ParseText(text, delimiter, textQualifier)
        End Function

        ''' <summary>Parses the text into one String() per record. An empty textQualifier means fields are never enclosed.</summary>
        Public Shared Function ParseText(text As String, delimiter As String, textQualifier As String) As List(Of String())
            If String.IsNullOrEmpty(delimiter) Then Throw New ArgumentException("Das Trennzeichen darf nicht leer sein.", NameOf(delimiter))
            Dim records As New List(Of String())
            If String.IsNullOrEmpty(text) Then Return records

            Dim useQualifier As Boolean = Not String.IsNullOrEmpty(textQualifier)
            Dim fields As New List(Of String)
            Dim field As New StringBuilder
            Dim inQualifier As Boolean = False
            Dim atFieldStart As Boolean = True
            ' Empty lines are held back until a later record follows, so those at the end are dropped.
            Dim pendingEmptyLines As Integer = 0
            Dim i As Integer = 0

            While i < text.Length
                If inQualifier Then
                    If IsAt(text, i, textQualifier) Then
                        If IsAt(text, i + textQualifier.Length, textQualifier) Then
                            field.Append(textQualifier)
                            i += 2 * textQualifier.Length
                        Else
                            inQualifier = False
                            i += textQualifier.Length
                        End If
                    Else
                        field.Append(text(i))
                        i += 1
                    End If

                ElseIf useQualifier AndAlso atFieldStart AndAlso IsAt(text, i, textQualifier) Then
                    inQualifier = True
                    atFieldStart = False
                    i += textQualifier.Length

                ElseIf IsAt(text, i, delimiter) Then
                    fields.Add(field.ToString())
                    field.Clear()
                    atFieldStart = True
                    i += delimiter.Length

                ElseIf text(i) = ControlChars.Cr OrElse text(i) = ControlChars.Lf Then
                    If fields.Count = 0 AndAlso atFieldStart Then
                        pendingEmptyLines += 1
                    Else
                        fields.Add(field.ToString())
                        AddRecord(records, fields, pendingEmptyLines)
                    End If
                    field.Clear()
                    atFieldStart = True
                    If text(i) = ControlChars.Cr AndAlso i + 1 < text.Length AndAlso text(i + 1) = ControlChars.Lf Then i += 2 Else i += 1

                Else
                    field.Append(text(i))
                    atFieldStart = False
                    i += 1
                End If
            End While

            ' The last record, when the text does not end with a line break.
            If fields.Count > 0 OrElse Not atFieldStart Then
                fields.Add(field.ToString())
                AddRecord(records, fields, pendingEmptyLines)
            End If
            Return records
        End Function

        ''' <summary>Adds the held-back empty lines (one empty field each), then the record; clears the fields.</summary>
        Private Shared Sub AddRecord(records As List(Of String()), fields As List(Of String), ByRef pendingEmptyLines As Integer)
            For n = 1 To pendingEmptyLines
                records.Add(New String() {""})
            Next
            pendingEmptyLines = 0
            records.Add(fields.ToArray())
            fields.Clear()
        End Sub

        Private Shared Function IsAt(text As String, index As Integer, token As String) As Boolean
            Return index + token.Length <= text.Length AndAlso String.CompareOrdinal(text, index, token, 0, token.Length) = 0
        End Function

    End Class

End Namespace
