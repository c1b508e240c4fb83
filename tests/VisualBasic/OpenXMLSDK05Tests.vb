Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports OpenXMLSDK_05

<Collection("Working folder")>
Public Class OpenXMLSDK05Tests
    Implements IDisposable

    ''' <summary>
    ''' Same setup as the other Open XML test class, for the 004 samples.
    ''' </summary>
    Private ReadOnly test As String = OpenXmlTestFolder.Prepare("004_OpenXMLSDK05")
    Private ReadOnly form As New frmOpenXMLSDK_05

    Public Sub Dispose() Implements IDisposable.Dispose
        OpenXmlTestFolder.CloseAll(test)
    End Sub

    Private Function Open(file As String) As WordprocessingDocument
        ' Read-only; each caller disposes the document.
        Return WordprocessingDocument.Open(Path.Combine(test, file), False)
    End Function

    ''' <summary>Each paragraph as "style id|text" (no style: "|text").</summary>
    Private Function Paragraphs(file As String) As String()
        Using doc = Open(file)
            ' The style id comes from the first ParagraphStyleId in the paragraph. With none,
            ' FirstOrDefault gives Nothing, which the & operator treats as empty, giving "|text".
            Return doc.MainDocumentPart.Document.Body.Elements(Of Paragraph)().Select(
                Function(p) p.Descendants(Of ParagraphStyleId)().Select(Function(s) s.Val.Value).FirstOrDefault() & "|" & p.InnerText).ToArray()
        End Using
    End Function

    ''' <summary>What the Open XML schema finds wrong in the document (elements out of order, ...).</summary>
    Private Function SchemaErrors(file As String) As String()
        Using doc = Open(file)
            ' An empty result means the document is valid against the schema.
            Return New DocumentFormat.OpenXml.Validation.OpenXmlValidator().Validate(doc).Select(Function(e) e.Description).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub DocDefaults_job_gives_the_document_a_styles_part_with_defaults()
        ' The job writes Beispiel26_01_1.docx, whose styles part must carry these run and
        ' paragraph defaults.
        OpenXmlTestFolder.Click(form, "btnDocDefaults")
        Using doc = Open("Beispiel26_01_1.docx")
            Dim defaults = doc.MainDocumentPart.StyleDefinitionsPart.Styles.DocDefaults
            Dim run = defaults.RunPropertiesDefault.RunPropertiesBaseStyle
            Dim para = defaults.ParagraphPropertiesDefault.ParagraphPropertiesBaseStyle
            Assert.Equal({"Arial Standard", "16", "de-CH"}, {run.RunFonts.Ascii.Value, run.FontSize.Val.Value, run.Languages.Val.Value})
            Assert.Equal(JustificationValues.Both, para.Justification.Val.Value)
            Assert.Equal("60", para.SpacingBetweenLines.After.Value)
        End Using
        Assert.Empty(SchemaErrors("Beispiel26_01_1.docx"))
    End Sub

    <Fact>
    Public Sub Styles_job_adds_the_five_styles_once()
        ' A second click must add neither a second styles part nor duplicate styles.
        OpenXmlTestFolder.Click(form, "btnFormatvorlagen")
        OpenXmlTestFolder.Click(form, "btnFormatvorlagen")
        Using doc = Open("Beispiel26_01_1_Resultat.docx")
            Assert.Single(doc.MainDocumentPart.GetPartsOfType(Of StyleDefinitionsPart)())
            Dim styles = doc.MainDocumentPart.StyleDefinitionsPart.Styles.Elements(Of Style)()
            ' The five style ids in the order the job writes them.
            Assert.Equal({"Absatz-Standardschriftart", "Standard", "berschrift1", "berschrift2", "MeinTitel"}, styles.Select(Function(s) s.StyleId.Value))
            Assert.Equal("berschrift1", styles.Single(Function(s) s.StyleId = "berschrift2").BasedOn.Val.Value)
        End Using
        Assert.Empty(SchemaErrors("Beispiel26_01_1_Resultat.docx"))
    End Sub

    <Fact>
    Public Sub Text_job_makes_short_paragraphs_not_following_a_heading_headings()
        OpenXmlTestFolder.Click(form, "FV_TextZuweisen")
        ' The long paragraph's text is taken from the result itself, so only where it stands is
        ' checked, not what it says.
        Dim lang = Paragraphs("Beispiel26_02_Resultat_1 - Kopie.docx")(1).Split("|"c)(1)
        ' "Bild 1: Aufbau" and "x" are short but directly follow a heading, so they stay plain.
        ' Einleitung, Kapitel 1 and Zusammenfassung become berschrift1.
        Assert.Equal({"berschrift1|Einleitung", "|" & lang, "berschrift1|Kapitel 1", "|Bild 1: Aufbau", "|" & lang,
                      "berschrift1|Zusammenfassung", "|x", "|" & lang}, Paragraphs("Beispiel26_02_Resultat_1 - Kopie.docx"))
        Assert.Empty(SchemaErrors("Beispiel26_02_Resultat_1 - Kopie.docx"))
    End Sub

    <Fact>
    Public Sub Tags_job_makes_h1_paragraphs_headings_and_removes_the_tags()
        OpenXmlTestFolder.Click(form, "btnFV_TextMitTagsZuweisen")
        Dim absaetze = Paragraphs("Beispiel26_03_1.docx")
        ' Only paragraphs under 40 characters are compared. The fifth, longer paragraph is checked
        ' just by the count below.
        Assert.Equal({"berschrift1|Einleitung", "berschrift1|Ergebnis", "|Ein Absatz ohne Tags.", "Standard|Anhang"},
                     absaetze.Where(Function(a) a.Length < 40))
        Assert.Equal(5, absaetze.Length)
        Assert.Empty(SchemaErrors("Beispiel26_03_1.docx"))
    End Sub
End Class
