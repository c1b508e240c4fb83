Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports OpenXMLSDK_04

<Collection("Working folder")>
Public Class OpenXMLSDK04Tests
    Implements IDisposable

    ''' <summary>
    ''' Prepare copies the samples into a fresh folder, makes it the working directory, and returns
    ''' the folder standing for C:\Test inside it. Dispose closes every open form and deletes that
    ''' folder.
    ''' </summary>
    Private ReadOnly test As String = OpenXmlTestFolder.Prepare("009_OpenXMLSDK04")
    ''' <summary>
    ''' Created per test instance. CloseAll in Dispose closes it along with any window a job left
    ''' open.
    ''' </summary>
    Private ReadOnly form As New frmOpenXMLSDK_04

    Public Sub Dispose() Implements IDisposable.Dispose
        OpenXmlTestFolder.CloseAll(test)
    End Sub

    Private Function Open(file As String, Optional edit As Boolean = False) As WordprocessingDocument
        ' Read-only unless edit is True, which tests use to change a sample before a job. The
        ' caller must dispose the document.
        Return WordprocessingDocument.Open(Path.Combine(test, file), edit)
    End Function

    Private Function Texts(file As String) As String()
        Using doc = Open(file)
            ' One entry per direct paragraph child of the body. InnerText joins the paragraph's
            ' runs, and paragraphs inside tables are not counted.
            Return doc.MainDocumentPart.Document.Body.Elements(Of Paragraph)().Select(Function(p) p.InnerText).ToArray()
        End Using
    End Function

    <Theory>
    <InlineData("btnDokumenttext_XML", "Dok_XML.docx", "Dieser Inhalt wurde als XML-Zeichenkette in das Dokument geschrieben.")>
    <InlineData("btnDokumenttext_LINQ1", "Dok_LINQ1.docx", "Dieser Inhalt wurde mit LINQ in das Dokument geschrieben.")>
    <InlineData("btnDokumenttext_LINQ2", "Dok_LINQ2.docx", "Dieser Inhalt wurde mit LINQ in das Dokument geschrieben.")>
    Public Sub Create_jobs_write_a_new_document(button As String, file As String, text As String)
        ' Each button writes its own file. Comparing with a one-element array requires exactly one
        ' paragraph with this text.
        OpenXmlTestFolder.Click(form, button)
        Assert.Equal({text}, Texts(file))
    End Sub

    <Fact>
    Public Sub Text_file_job_writes_the_xml_body_and_one_paragraph_per_text_line()
        OpenXmlTestFolder.Click(form, "btnInhaltAusTextDateien")
        ' The first two paragraphs come from the XML file's body and the last three from the three
        ' lines of TextInhalt.txt. The test below confirms this by counting two paragraphs without
        ' that file.
        Assert.Equal({"Dokumentinhalt aus WordOpenXML.txt", "Die folgenden Absätze stammen aus TextInhalt.txt.",
                      "Erster Absatz aus der Textdatei.", "Zweiter Absatz aus der Textdatei.", "Dritter Absatz aus der Textdatei."},
                     Texts("WordOpenXMLZufuegen.docx"))
    End Sub

    <Theory>
    <InlineData(Nothing)>
    <InlineData("<w:document xmlns:w='x'><w:p/></w:document>")>
    Public Sub Text_file_job_creates_nothing_without_a_body(xml As String)
        ' Nothing stands for a missing XML file, removed together with its link. The other case
        ' writes a document with no w:body. In both cases no result file may appear.
        If xml Is Nothing Then OpenXmlTestFolder.Delete(test, "WordOpenXML.txt") Else IO.File.WriteAllText(Path.Combine(test, "WordOpenXML.txt"), xml)
        OpenXmlTestFolder.Click(form, "btnInhaltAusTextDateien")
        Assert.False(IO.File.Exists(Path.Combine(test, "WordOpenXMLZufuegen.docx")))
    End Sub

    <Fact>
    Public Sub Text_file_job_without_text_file_keeps_the_xml_body_only()
        ' Removes both the copy and its link, so the program finds no such file.
        OpenXmlTestFolder.Delete(test, "TextInhalt.txt")
        OpenXmlTestFolder.Click(form, "btnInhaltAusTextDateien")
        Assert.Equal(2, Texts("WordOpenXMLZufuegen.docx").Length)
    End Sub

    <Fact>
    Public Sub Building_block_job_replaces_the_empty_last_paragraph_by_the_block()
        ' The result holds the template's building block in place of the sample's empty last
        ' paragraph.
        OpenXmlTestFolder.Click(form, "btn_BausteineAlsDokInhalt")
        Assert.Equal({"Dokument mit Bausteininhalt", "Baustein DokumentInhalt",
                      "Dieser Text stammt aus dem Baustein DokumentInhalt der Vorlage Beispiel25_01.dotx."},
                     Texts("Beispiel25_02_Resultat.docx"))
    End Sub

    <Fact>
    Public Sub External_document_job_embeds_the_file_after_the_last_paragraph()
        OpenXmlTestFolder.Click(form, "btnExternesDokument")
        Using doc = Open("Beispiel25_03_Resultat.docx")
            Dim main = doc.MainDocumentPart
            ' The body holds exactly one paragraph followed by the AltChunk.
            Assert.Equal({"Paragraph", "AltChunk"}, main.Document.Body.ChildElements.Select(Function(e) e.GetType().Name))
            Assert.Equal("ac1", main.Document.Body.GetFirstChild(Of AltChunk)().Id.Value)
            ' The embedded part is read through its id and must match the source file byte for
            ' byte.
            Using part = main.GetPartById("ac1").GetStream(), copy As New MemoryStream
                part.CopyTo(copy)
                Assert.Equal(IO.File.ReadAllBytes(Path.Combine(test, "ExtenernerInhalt.docx")), copy.ToArray())
            End Using
        End Using
        ' a second click on the saved result embeds the file once more, under the next id
        OpenXmlTestFolder.Click(form, "btnExternesDokument")
        Using doc = Open("Beispiel25_03_Resultat.docx")
            ' Sorted so the check holds wherever the second chunk lands in the body.
            Assert.Equal({"ac1", "ac2"}, doc.MainDocumentPart.Document.Body.Elements(Of AltChunk)().Select(Function(c) c.Id.Value).OrderBy(Function(id) id))
        End Using
    End Sub

    Private Function CompatibilityModes() As String()
        Using doc = Open("Beispiel25_04_Resultat.docx")
            ' Values of every compatSetting named compatibilityMode. Comparing with a one-element
            ' array checks that the job leaves exactly one such setting.
            Return doc.MainDocumentPart.DocumentSettingsPart.Settings.Descendants(Of CompatibilitySetting)().Where(
                Function(cs) cs.Name.Value = CompatSettingNameValues.CompatibilityMode).Select(Function(cs) cs.Val.Value).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub Compatibility_job_sets_mode_15()
        OpenXmlTestFolder.Click(form, "btnKompatibilitätsmodus")
        Assert.Equal({"15"}, CompatibilityModes())
    End Sub

    ''' <summary>The branches the shipped file (mode 14) does not take: no settings part, no compat element, a
    ''' compat element without the mode setting.</summary>
    <Theory>
    <InlineData("part")>
    <InlineData("compat")>
    <InlineData("setting")>
    Public Sub Compatibility_job_adds_what_is_missing(missing As String)
        ' Opened for editing; closing at End Using saves the removal before the job runs.
        Using doc = Open("Beispiel25_04_Resultat.docx", True)
            Dim settings = doc.MainDocumentPart.DocumentSettingsPart
            ' Each case removes one level: the whole settings part, the compat element, or only
            ' the compat element's children.
            Select Case missing
                Case "part" : doc.MainDocumentPart.DeletePart(settings)
                Case "compat" : settings.Settings.RemoveAllChildren(Of Compatibility)()
                Case "setting" : settings.Settings.GetFirstChild(Of Compatibility)().RemoveAllChildren()
            End Select
        End Using
        OpenXmlTestFolder.Click(form, "btnKompatibilitätsmodus")
        Assert.Equal({"15"}, CompatibilityModes())
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub Settings_job_sets_separators_tab_stop_and_zoom(withoutSettingsPart As Boolean)
        ' With the settings part deleted, the job must create one before writing into it.
        If withoutSettingsPart Then
            Using doc = Open("Beispiel25_05_Resultat.docx", True)
                doc.MainDocumentPart.DeletePart(doc.MainDocumentPart.DocumentSettingsPart)
            End Using
        End If
        OpenXmlTestFolder.Click(form, "btnWeitereEinstellungen")
        Using doc = Open("Beispiel25_05_Resultat.docx")
            Dim s = doc.MainDocumentPart.DocumentSettingsPart.Settings
            ' The four values are compared in this order: decimal symbol, list separator, default
            ' tab stop, zoom percent.
            Assert.Equal({".", ",", "567", "100%"}, {s.GetFirstChild(Of DecimalSymbol)().Val.Value, s.GetFirstChild(Of ListSeparator)().Val.Value,
                                                      s.GetFirstChild(Of DefaultTabStop)().Val.ToString(), s.GetFirstChild(Of Zoom)().Percent.Value})
            ' A single Zoom means the job replaced the existing element rather than adding a
            ' second one.
            Assert.Single(s.Elements(Of Zoom)())
        End Using
    End Sub
End Class
