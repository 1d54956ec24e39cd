' A XAML markup extension that returns the full text of a file compiled into the application as a
' resource, so markup can pull in long text by file name. Any failure is logged and yields
' Nothing.
Imports System.Windows.Markup
Imports System.IO
Imports System.Windows

Public Class TextExtension
    Inherits MarkupExtension

    Private ReadOnly fileName As String

    Public Sub New(fileName As String)
        Me.fileName = fileName
    End Sub

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object

        Dim uri As New Uri("pack://application:,,,/" & fileName)
        Try
            Using v_stream As Stream = Application.GetResourceStream(uri).Stream
                ' The resource bytes are decoded with the Windows-1252 code page, not with the
                ' StreamReader default.
                Dim encode As Text.Encoding = Text.Encoding.GetEncoding("Windows-1252")

                Using reader As New StreamReader(v_stream, encode)
                    Return reader.ReadToEnd()
                End Using

            End Using
        Catch ex As Exception
            cls_logger.v_logger.Error(String.Format("Error in ProvideValue with URI: {0}", uri.AbsolutePath.ToString))
            Return Nothing
        End Try

    End Function

End Class
