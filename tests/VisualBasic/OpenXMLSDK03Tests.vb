Imports System.Reflection
Imports System.Xml
Imports DocumentFormat.OpenXml.Packaging
Imports DW = DocumentFormat.OpenXml.Wordprocessing
Imports Form03 = OpenXMLSDK_03.OpenXMLSDK_03

''' <summary>
''' 003 reads C:\Beispiele\Kap23\Bsp23_05.docx from its own output folder and writes to %Temp%. The WebBrowser
''' has no engine under Mono (Document is Nothing), so the jobs that show their result there are followed up to
''' that point and their computing methods are checked directly.
''' </summary>
<Collection("Working folder")>
Public Class OpenXMLSDK03Tests
    Implements IDisposable

    Private Const Sample As String = "C:/Beispiele/Kap23/Bsp23_05.docx"
    Private ReadOnly temp As String = Path.Combine(Path.GetTempPath(), "OpenXMLSDK03-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly form As Form03

    Public Sub New()
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(root, "003_OpenXMLSDK03"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Environment.CurrentDirectory = Path.Combine(root, "003_OpenXMLSDK03", "src", "bin", "Debug", "net48")
        Directory.CreateDirectory(temp)
        Environment.SetEnvironmentVariable("Temp", temp)
        form = New Form03()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Directory.Delete(temp, True)
    End Sub

    Private Function [Call](name As String, ParamArray args As Object()) As Object
        Return GetType(Form03).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, args)
    End Function

    <Fact>
    Public Sub XML_job_writes_the_document_xml_to_Temp_anew_each_time()
        Using mb As New MessageBoxes()
            [Call]("btnDokXML_Click", Nothing, EventArgs.Empty)
            [Call]("btnDokXML_Click", Nothing, EventArgs.Empty)
            Assert.Empty(mb.Texts)
        End Using
        Dim xml As New XmlDocument()
        xml.Load(Path.Combine(temp, "Bsp23_doc.xml"))
        Assert.Equal("w:body", xml.DocumentElement.Name)
        Assert.Equal(6, xml.GetElementsByTagName("w:p").Count)
        Assert.StartsWith("Kapitel 23: Open XML", xml.DocumentElement.InnerText)
    End Sub

    <Theory>
    <InlineData("btnXmlPerAbsatz_Click")>
    <InlineData("txtNurText_Click")>
    <InlineData("btnTextMitParas_Click")>
    <InlineData("btnTextMitStruktur_Click")>
    <InlineData("btnFV_Auflisten_Click")>
    Public Sub Browser_jobs_read_the_whole_document_and_stop_only_at_the_browser_without_engine(handler As String)
        Dim ex = Assert.Throws(Of TargetInvocationException)(Sub() [Call](handler, Nothing, EventArgs.Empty)).InnerException
        Assert.IsType(Of NullReferenceException)(ex)
        Assert.Equal(handler, ex.TargetSite.Name)
    End Sub

    <Fact>
    Public Sub Schliessen_closes_the_form()
        form.Show()
        [Call]("btnOK_Click", Nothing, EventArgs.Empty)
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Public Sub Theme_fonts_are_major_for_headings_minor_for_text_and_empty_otherwise()
        Using doc = WordprocessingDocument.Open(Sample, False)
            Assert.Equal("Cambria", [Call]("GetThemeFont", "major", doc.MainDocumentPart))
            Assert.Equal("Calibri", [Call]("GetThemeFont", "minor", doc.MainDocumentPart))
            Assert.Equal("", [Call]("GetThemeFont", "Major", doc.MainDocumentPart))
        End Using
    End Sub

    <Fact>
    Public Sub Style_list_has_paragraph_styles_then_run_styles_each_once()
        Dim para = Function(style As String, runStyle As String) New DW.Paragraph(
            New DW.ParagraphProperties(New DW.ParagraphStyleId With {.Val = style}),
            New DW.Run(New DW.RunProperties(New DW.RunStyle With {.Val = runStyle})))
        Dim doc As New DW.Document(New DW.Body(para("B", "X"), para("A", "B"), para("B", "Y"), para("A", "X")))
        Assert.Equal({"B", "A", "X", "Y"}, DirectCast([Call]("GetFormatVorlagenRefs", doc), List(Of String)))
    End Sub

    <Fact>
    Public Sub Style_table_shows_the_defaults_then_each_used_style_with_its_definition()
        Dim html As String
        Using doc = WordprocessingDocument.Open(Sample, False)
            Dim used = DirectCast([Call]("GetFormatVorlagenRefs", doc.MainDocumentPart.Document), List(Of String))
            html = CStr([Call]("GetFV_Info", doc.MainDocumentPart.StyleDefinitionsPart, used))
        End Using
        Dim rows = {"Standardformatierung", "SpacingBetweenLines<br/>&nbsp;&nbsp;after: 10<br/>&nbsp;&nbsp;line: " & CStr(1.15),
                    "FontSize<br/>&nbsp;&nbsp;val: 11", "Standard<br/>Normal<br/>Art: Paragraph",
                    "berschrift1<br/>heading 1<br/>Art: Paragraph", "basedOn: Standard<br/>next: Standard<br/>",
                    "&nbsp;&nbsp;before: 24<br/>&nbsp;&nbsp;after: 0<br/>Justification<br/>&nbsp;&nbsp;val: center",
                    "berschrift2<br/>", "berschrift3<br/>", "Hervorhebung<br/>Emphasis<br/>Art: Character", "</table>"}
        Dim at = 0
        For Each row In rows
            Dim found = html.IndexOf(row, at, StringComparison.Ordinal)
            Assert.True(found >= 0, row & " missing after " & at & " in " & html)
            at = found
        Next
    End Sub

    <Fact>
    Public Sub Run_properties_show_hex_colors_as_colors_other_values_as_they_are_and_sizes_in_points()
        Dim rPr As New DW.RunProperties(New DW.Bold(), New DW.Color With {.Val = "365F91"}, New DW.Color With {.Val = "FF0000"},
                                        New DW.Color With {.Val = "auto"}, New DW.FontSize With {.Val = "21"})
        Assert.Equal("Bold<br/>Color<br/>&nbsp;&nbsp;val: Color [A=255, R=54, G=95, B=145]<br/>" &
                     "Color<br/>&nbsp;&nbsp;val: FF0000<br/>Color<br/>&nbsp;&nbsp;val: auto<br/>" &
                     "FontSize<br/>&nbsp;&nbsp;val: " & CStr(10.5) & "<br/>", [Call]("TextEigenschaftenErmitteln", rPr))
    End Sub
End Class
