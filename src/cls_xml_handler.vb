' Saves and loads the list of recently used databases as an XML file: a Databases root that holds
' one Database element per entry, with the values stored as attributes. create_new_xml_config_file
' writes the whole list in one pass and reports ok or nok. read_config_file parses such a file
' back into cls_lastdb objects, keeping only the path and the pinned flag, and returns Nothing on
' failure.
Imports System.Xml
Imports MahApps.Metro.Controls.Dialogs

Public Class cls_xml_handler

    Public Enum e_status
        ok = 0
        nok = 1
    End Enum


    Function create_new_xml_config_file(v_filename As String, v_pfad As String, v_dbs As ObjectModel.ObservableCollection(Of cls_lastdb)) As e_status

        ' Any runtime error from here on jumps to L0, which closes the writer if there is one and
        ' reports nok.
        On Error GoTo L0

        If v_filename = "" Then
            Return e_status.nok
        End If

        If v_pfad = "" Then
            Return e_status.nok
        End If

        Dim v_encoding As New System.Text.UTF8Encoding
        ' The target is the plain concatenation of folder and name, so v_pfad must end with a
        ' separator: "C:\data\" plus "lastdb.xml" gives C:\data\lastdb.xml, and an existing file
        ' there is overwritten.
        Dim v_xml As New XmlTextWriter(v_pfad & v_filename, v_encoding)

        With v_xml
            .Formatting = Formatting.Indented
            .Indentation = 4

            'begin build doc
            .WriteStartDocument()

            ' Schreiben Sie das Start-Element.
            .WriteStartElement("Databases")

            'items
            For Each l In v_dbs
                .WriteStartElement("Database")
                .WriteAttributeString("DBName", l.dbname)
                .WriteAttributeString("Path", l.pfad)
                ' Pinned is written with Boolean.ToString, which gives "True" or "False", the
                ' exact text that read_config_file compares against.
                .WriteAttributeString("Pinned", l.pinned.ToString)
                .WriteAttributeString("Add_Date", l.add_date.ToString)
                .WriteAttributeString("Sorter", l.sorter.ToString)

                .WriteEndElement()
            Next

            .WriteEndElement()

            ' to avoid lock
            .Close()

            'release
            v_xml = Nothing
        End With

        Return e_status.ok

L0:
        ' GoTo -1 clears the active error so that Resume Next can take over, letting the cleanup
        ' Close fail silently instead of raising again.
        On Error GoTo -1
        On Error Resume Next
        If v_xml IsNot Nothing Then v_xml.Close()
        Return e_status.nok

    End Function

    'POST: nothing in error case
    Function read_config_file(v_file As String) As List(Of cls_lastdb)

        Dim f_out As New List(Of cls_lastdb)

        If v_file = "" Then Return Nothing

        Dim v_xml As New Xml.XmlDocument

        Try
            With v_xml
                'load the file
                .XmlResolver = Nothing
                ' With XmlResolver cleared, Load fetches no external DTDs or entities; a missing
                ' file or malformed XML throws into the Catch below.
                .Load(v_file)
                Dim elem_root As XmlElement

                ' We have the root !
                elem_root = .DocumentElement()
                ' Any other root element name means the file is not this format, and Nothing is
                ' returned rather than an empty list.
                If elem_root.Name = "Databases" Then
                    ' This is our XML document
                Else
                    ' The XML file is not a valid format... exit sub
                    Return Nothing
                End If

                ' Before notepad to play the malicious fool
                If Not .DocumentElement.HasChildNodes Then
                    Return Nothing
                End If

                For v_node = 0 To .DocumentElement.ChildNodes.Count - 1 ' Loop in all items
                    If .DocumentElement.ChildNodes(v_node).Name = "Database" Then 'Indeed an Item
                        Dim v_pfad As String = ""
                        Dim v_pinned As Boolean = False

                        For v_att = 0 To .DocumentElement.ChildNodes(v_node).Attributes.Count - 1 'Loop in all the attributes
                            ' Only Path and Pinned are read; DBName, Add_Date and Sorter are
                            ' ignored. A Database element that lacks Path is still added, with an
                            ' empty path.
                            Select Case .DocumentElement.ChildNodes(v_node).Attributes(v_att).Name

                                Case "Path"
                                    v_pfad = .DocumentElement.ChildNodes(v_node).Attributes(v_att).InnerText.ToString

                                Case "Pinned"
                                    ' The comparison is case-sensitive, so any text other than
                                    ' exactly "True" leaves the entry unpinned.
                                    If .DocumentElement.ChildNodes(v_node).Attributes(v_att).InnerText.ToString = "True" Then
                                        v_pinned = True
                                    Else
                                        v_pinned = False
                                    End If

                            End Select
                        Next

                        f_out.Add(New cls_lastdb With {.pfad = v_pfad, .pinned = v_pinned})

                        'reset
                        v_pfad = ""
                        v_pinned = False

                    End If
                Next

                Return f_out
            End With
        Catch ex As Exception
            ' The dialog call is not awaited, so the method returns Nothing at once while the
            ' message shows on the main window.
            DialogManager.ShowMessageAsync(CType(Application.Current.MainWindow, MahApps.Metro.Controls.MetroWindow), "Fehler", ex.Message)
            Return Nothing
        End Try
    End Function

End Class
