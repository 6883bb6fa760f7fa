' Saves tab names, a startup flag and per-tab icon paths to two indented XML files under
' Common.xmlPath, and reads them back into arrays the caller passes by reference. The readers step
' through each file once and add one array slot for each matching element. The writers rebuild
' each file from frmMain's tab control, skip its last tab page, and share FormatXml for layout.
' Each icon is tied to its tab by a TabIndex attribute, which holds the tab page's position when
' the file is written.
Imports System.Xml

Public Class XmlReadWrite

    ' Reads all of the icon details from xml file and places them into array
    Friend Sub ReadIconDetails(ByRef icons() As Common.IconDetails)
        ' Dir returns an empty string for a missing file, so icons is then left unchanged.
        If Dir(Common.xmlPath & BACKSLASH & TABDETAILS) <> "" Then
            Dim r As XmlTextReader
            r = New XmlTextReader(Common.xmlPath & BACKSLASH & TABDETAILS)
            r.WhitespaceHandling = WhitespaceHandling.None

            Do While r.Read
                Dim strCurrentElement As String, strAttribute As String
                strCurrentElement = r.Name.ToLower

                Select Case strCurrentElement

                    Case "path"
                        ' The slot is added before the empty and attribute checks, so an empty or
                        ' attribute-less Path element still leaves a default entry at the end of
                        ' the array.
                        If icons Is Nothing Then
                            ReDim icons(0)
                        Else
                            ReDim Preserve icons(UBound(icons) + 1)
                        End If

                        If Not r.IsEmptyElement Then
                            If r.HasAttributes Then
                                ' The first attribute is read by position, not by name, and must
                                ' parse as an integer. For example, TabIndex="2" with text abc
                                ' gives an entry with TabIndex 2 and Path abc.
                                strAttribute = r.GetAttribute(0)
                                If strAttribute <> "" Then
                                    icons(UBound(icons)).TabIndex = Convert.ToInt32(strAttribute)
                                    icons(UBound(icons)).Path = r.ReadString
                                End If
                            End If
                        End If

                End Select
            Loop
            r.Close()
            r = Nothing
        End If
    End Sub

    Public Sub ReadTabs(ByRef strArrTabs() As String, ByRef blnStartup As Boolean)
        If Dir(Common.xmlPath & BACKSLASH & TABHEADER) <> "" Then
            Dim r As XmlTextReader
            r = New XmlTextReader(Common.xmlPath & BACKSLASH & TABHEADER)
            r.WhitespaceHandling = WhitespaceHandling.None

            Do While r.Read
                Dim strCurrentElement As String
                strCurrentElement = r.Name.ToLower
                Select Case strCurrentElement
                    Case "tabname"
                        If Not r.IsEmptyElement Then
                            ' The array grows by one for each non-empty TabName, so tabs keep the
                            ' order they have in the file.
                            If strArrTabs Is Nothing Then
                                ReDim strArrTabs(0)
                            Else
                                ReDim Preserve strArrTabs(UBound(strArrTabs) + 1)
                            End If

                            strArrTabs(UBound(strArrTabs)) = r.ReadString
                        End If

                    Case "startup"
                        If Not r.IsEmptyElement Then
                            ' If the file has more than one Startup element, the last one read
                            ' wins.
                            blnStartup = CBool(r.ReadString)
                        Else
                            blnStartup = False
                        End If
                End Select
            Loop
            r.Close()
            r = Nothing
        End If

        'If default or loading of details fails then set to default
        If strArrTabs Is Nothing Then
            ' This also covers a missing file, so callers always get at least one tab name.
            ReDim strArrTabs(0)
            strArrTabs(0) = "Programs"
        End If
    End Sub
    Public Sub WriteTabs(ByRef main As frmMain)
        Dim w As XmlTextWriter
        Dim x As Integer
        Try
            w = New XmlTextWriter(Common.xmlPath & BACKSLASH & TABHEADER, Nothing)
            FormatXml(w)
            w.WriteStartDocument(True)
            w.WriteStartElement("Tab")
            ' Count - 2 leaves out the final tab page: with three pages, only indices 0 and 1 are
            ' written.
            For x = 0 To main.tbcMain.TabPages.Count - 2
                Try
                    ' A failure on one tab is swallowed, so the remaining tabs are still written.
                    w.WriteElementString("TabName", main.tbcMain.TabPages(x).Text)
                Catch ex As Exception
                End Try
            Next
            'startup settings
            w.WriteElementString("Startup", main.chkStartup.Checked.ToString)
            w.WriteEndElement()

        Catch ex As Exception
        Finally
            ' Finally closes the writer even after an exception, so whatever was written so far is
            ' flushed.
            If w IsNot Nothing Then w.Close()
            w = Nothing
        End Try

    End Sub

    Private Sub FormatXml(ByRef objXmlTextWriter As XmlTextWriter)
        objXmlTextWriter.Formatting = Formatting.Indented
        objXmlTextWriter.Indentation = 4
        objXmlTextWriter.IndentChar = " "c
    End Sub

    Public Sub WriteIconDetails(ByRef main As frmMain)
        Dim w As XmlTextWriter
        Dim ctrl As Control
        Dim x As Integer
        Try
            w = New XmlTextWriter(Common.xmlPath & BACKSLASH & TABDETAILS, Nothing)
            FormatXml(w)
            w.WriteStartDocument(True)
            w.WriteStartElement("Programs")

            For x = 0 To main.tbcMain.TabPages.Count - 2
                For Each ctrl In main.tbcMain.TabPages(x).Controls
                    Try
                        ' Only TextBox controls are saved, and their Tag holds the path. A null
                        ' Tag throws, and the inner Catch skips that control.
                        If TypeOf ctrl Is TextBox Then
                            w.WriteStartElement("Path")
                            ' x is the tab page's position, and ReadIconDetails reads it back as
                            ' TabIndex.
                            w.WriteAttributeString("TabIndex", x.ToString)
                            w.WriteString(ctrl.Tag.ToString)
                            w.WriteEndElement()
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Next
            w.WriteEndElement()

        Catch ex As Exception
        Finally
            If w IsNot Nothing Then w.Close()
            w = Nothing
        End Try
    End Sub

End Class
