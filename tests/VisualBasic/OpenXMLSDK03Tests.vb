Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml
Imports DW = DocumentFormat.OpenXml.Wordprocessing
Imports Form03 = OpenXMLSDK_03.OpenXMLSDK_03

''' <summary>
''' 003 reads C:\Beispiele\Kap23\Bsp23_05.docx from its own output folder and writes to %Temp%. Each job shows its
''' result in the WebBrowser, whose engine is the stand-in (MONO_BROWSER_ENGINE=webkit): the tests read its body.
''' </summary>
<Collection("Working folder")>
Public Class OpenXMLSDK03Tests
    Implements IDisposable

    ''' <summary>
    ''' A fresh folder per test instance; the constructor points the Temp variable at it, and
    ''' Dispose deletes it.
    ''' </summary>
    Private ReadOnly temp As String = Path.Combine(Path.GetTempPath(), "OpenXMLSDK03-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly form As Form03

    Public Sub New()
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        ' Climbs from the test output folder one parent per pass until the 003_OpenXMLSDK03 folder
        ' is found, as in the other test classes.
        While Not Directory.Exists(Path.Combine(root, "003_OpenXMLSDK03"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        ' The working directory becomes the program's Debug net48 output folder, where the sample
        ' document is read from.
        Environment.CurrentDirectory = Path.Combine(root, "003_OpenXMLSDK03", "src", "bin", "Debug", "net48")
        Directory.CreateDirectory(temp)
        ' Set for this process only, and before the form exists, so whatever the form reads from
        ' Temp during construction or a job points into this test's folder.
        Environment.SetEnvironmentVariable("Temp", temp)
        form = New Form03()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Directory.Delete(temp, True)
    End Sub

    Private Function [Call](name As String, ParamArray args As Object()) As Object
        ' Invokes a non-public instance method by name; the brackets are needed because Call is a
        ' keyword. An exception inside the method reaches the test wrapped in a
        ' TargetInvocationException.
        Return GetType(Form03).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, args)
    End Function

    ''' <summary>The body of the form's browser, after a click on the button if one is named.</summary>
    Private Function Body(Optional button As String = Nothing) As HtmlElement
        ' Click shows the form first if it is hidden, so PerformClick takes effect.
        If button IsNot Nothing Then OpenXmlTestFolder.Click(form, button)
        ' Reads the browser through its non-public property, as Ctl does in the other test class.
        Dim browser = GetType(Form03).GetProperty("wbDokumentInhalt", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form)
        Return DirectCast(browser, WebBrowser).Document.Body
    End Function

    ''' <summary>
    ''' The six paragraph texts of the sample in document order. Several tests build their expected
    ''' output from this list.
    ''' </summary>
    Private Shared ReadOnly Paragraphs As String() = {"Kapitel 23: Open XML", "Ein Standardabsatz mit einem hervorgehobenen Wort.",
        "Das Paket", "Ein zentrierter Absatz ohne Formatvorlage.", "Die Teile", "Der letzte Absatz."}

    <Fact>
    Public Sub XML_job_writes_the_document_xml_to_Temp_anew_each_time()
        Using mb As New MessageBoxes()
            ' Running the handler twice checks that the second run writes the file anew, with no
            ' duplicated content and no message box.
            [Call]("btnDokXML_Click", Nothing, EventArgs.Empty)
            [Call]("btnDokXML_Click", Nothing, EventArgs.Empty)
            Assert.Empty(mb.Texts)
        End Using
        Dim xml As New XmlDocument()
        xml.Load(Path.Combine(temp, "Bsp23_doc.xml"))
        Assert.Equal("w:body", xml.DocumentElement.Name)
        ' Six w:p elements, one per entry in Paragraphs.
        Assert.Equal(6, xml.GetElementsByTagName("w:p").Count)
        Assert.StartsWith("Kapitel 23: Open XML", xml.DocumentElement.InnerText)
        ' The browser shows exactly the text of the file the job wrote.
        Assert.Equal(File.ReadAllText(Path.Combine(temp, "Bsp23_doc.xml")), Body().InnerText)
    End Sub

    <Fact>
    Public Sub XML_Absatzweise_shows_each_paragraphs_xml_a_line_without_the_w_namespace_declaration()
        ' The split keeps empty entries. Six lines, each ending in a newline, give seven pieces,
        ' the last one empty.
        Dim lines = Body("txtXmlPerAbsatz").InnerText.Split({vbNewLine}, StringSplitOptions.None)
        Assert.Equal(7, lines.Length)
        Assert.Equal("<w:p ><w:pPr><w:pStyle w:val=""berschrift1"" /></w:pPr><w:r><w:t>Kapitel 23: Open XML</w:t></w:r></w:p>", lines(0))
        Assert.DoesNotContain("xmlns", String.Concat(lines))
    End Sub

    <Fact>
    Public Sub Text_eines_Dokuments_shows_all_text_joined()
        Assert.Equal(String.Concat(Paragraphs), Body("txtNurText").InnerText)
    End Sub

    <Fact>
    Public Sub Text_Absaetzeweise_shows_one_paragraph_a_line()
        ' Each paragraph is followed by a newline, the last one included.
        Assert.Equal(String.Concat(Paragraphs.Select(Function(p) p & Environment.NewLine)), Body("btnTextMitParas").InnerText)
    End Sub

    <Fact>
    Public Sub Text_als_HTML_makes_the_three_heading_styles_h1_to_h3_and_every_other_paragraph_p()
        Dim tags = {"h1", "p", "h2", "p", "h3", "p"}
        ' Zip pairs tags with paragraphs in order. For example, "h1" with "Kapitel 23: Open XML"
        ' gives "<h1>Kapitel 23: Open XML</h1>" plus a newline, and the six lines sit between the
        ' html and body tags.
        Assert.Equal("<html><body>" & String.Concat(tags.Zip(Paragraphs, Function(t, p) $"<{t}>{p}</{t}>" & Environment.NewLine)) &
                     "</body></html>", Body("btnTextMitStruktur").InnerHtml)
    End Sub

    <Fact>
    Public Sub Formatvorlagen_auflisten_shows_the_theme_fonts_then_the_defaults_and_each_used_style_with_its_definition()
        Dim html = Body("btnFV_Auflisten").InnerHtml
        Assert.StartsWith("<html><body><p>Standardschriftart für Überschriften: Cambria<br/>Standardschriftart für Text: Calibri</p><table>", html)
        ' CStr uses the current culture, so the expected 1.15 gets the same decimal separator the
        ' form writes under that culture.
        Dim rows = {"Standardformatierung", "SpacingBetweenLines<br/>&nbsp;&nbsp;after: 10<br/>&nbsp;&nbsp;line: " & CStr(1.15),
                    "FontSize<br/>&nbsp;&nbsp;val: 11", "Standard<br/>Normal<br/>Art: Paragraph",
                    "berschrift1<br/>heading 1<br/>Art: Paragraph", "basedOn: Standard<br/>next: Standard<br/>",
                    "&nbsp;&nbsp;before: 24<br/>&nbsp;&nbsp;after: 0<br/>Justification<br/>&nbsp;&nbsp;val: center",
                    "Color<br/>&nbsp;&nbsp;val: Color [A=255, R=54, G=95, B=145]<br/>FontSize<br/>&nbsp;&nbsp;val: 14",
                    "berschrift2<br/>", "berschrift3<br/>", "Color<br/>&nbsp;&nbsp;val: FF0000",
                    "Hervorhebung<br/>Emphasis<br/>Art: Character", "Color<br/>&nbsp;&nbsp;val: auto", "</table></body></html>"}
        ' The fragments must appear in this order. Each search starts where the previous fragment
        ' began, so a fragment may not precede its predecessor.
        Dim at = 0
        For Each row In rows
            Dim found = html.IndexOf(row, at, StringComparison.Ordinal)
            Assert.True(found >= 0, row & " missing after " & at & " in " & html)
            ' Moving to the start, not the end, of a match lets the next search still find text
            ' inside the previous fragment.
            at = found
        Next
    End Sub

    <Fact>
    Public Sub Schliessen_closes_the_form()
        ' The form is shown first, so Visible being False afterwards proves the handler closed it.
        form.Show()
        [Call]("btnOK_Click", Nothing, EventArgs.Empty)
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Public Sub Style_list_has_paragraph_styles_then_run_styles_each_once()
        ' Builds a paragraph with one paragraph style id and one run carrying one run style.
        Dim para = Function(style As String, runStyle As String) New DW.Paragraph(
            New DW.ParagraphProperties(New DW.ParagraphStyleId With {.Val = style}),
            New DW.Run(New DW.RunProperties(New DW.RunStyle With {.Val = runStyle})))
        ' Paragraph styles B, A, B, A and run styles X, B, Y, X.
        Dim doc As New DW.Document(New DW.Body(para("B", "X"), para("A", "B"), para("B", "Y"), para("A", "X")))
        ' Expected B, A, X, Y: paragraph styles come first in first-seen order, then run styles
        ' not already listed. So the run style B is not repeated, and X appears once.
        Assert.Equal({"B", "A", "X", "Y"}, DirectCast([Call]("GetFormatVorlagenRefs", doc), List(Of String)))
    End Sub
End Class
