' Windows Forms window that opens one fixed Word document read-only with the Open XML SDK and
' shows different views of it in a web browser control. The views are the raw main-part XML
' written to a temp file, the XML of each paragraph, the plain text with or without paragraph
' breaks, a simple HTML rendering with headings, and an HTML table of the styles the document
' uses. Each handler opens and disposes its own WordprocessingDocument, so the handlers share only
' the string fields below. The style listing calls GetThemeFont, GetFormatVorlagenRefs and
' GetFV_Info in turn. GetFV_Info passes pPr and rPr contents to two formatters that turn
' measurement attributes into readable numbers.
Imports System.Text
Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DW = DocumentFormat.OpenXml.Wordprocessing

Public Class OpenXMLSDK_03

    ''' <summary>
    ''' Every handler reads this one document, so all views always show the same file.
    ''' </summary>
    Dim filePath As String = "C:\Beispiele\Kap23\Bsp23_05.docx"

    ''' <summary>
    ''' Target of the raw XML export; btnDokXML_Click deletes it first, so each export starts from
    ''' an empty file.
    ''' </summary>
    Dim tempXmlPath As String = Path.Combine(System.Environment.GetEnvironmentVariable("Temp"), "Bsp23_doc.xml")

    ''' <summary>
    ''' Exact attribute text that a paragraph carries in its OuterXml when serialized on its own;
    ''' the Replace in btnXmlPerAbsatz_Click only removes this spelling, including the doubled
    ''' quotes that become single quotes.
    ''' </summary>
    Dim w_Namespace As String = "xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main"""

    ''' <summary>
    ''' Row and cell fragments used by GetFV_Info to build the style table; the cell fragment fixes
    ''' the first column at 30% width.
    ''' </summary>
    Dim htmlStartTR As String = "<tr valign='top' >"
    Dim endTR As String = "</tr>"
    Dim htmlStartTD As String = "<td width='30%' >" ' Tabellenzelle mit 30% breit 
    Dim endTD As String = "</td>"

    ''' <summary>
    ''' Document frame and table header shared by the two HTML views; htmlEnd closes what htmlStart
    ''' opens.
    ''' </summary>
    Dim htmlStart As String = "<html><body>"
    Dim htmlStartTable As String = "<table><tr><td><b>Formatvorlage</b></td><td><b>Definition</b></td></tr>"
    Dim htmlEnd As String = "</body></html>"


    Private Sub btnDokXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDokXML.Click
        ' Word-Dokument mit dem SDK öffnen und die Beschreibung der XML-Teile ausgeben
        Dim temp As FileInfo = New FileInfo(tempXmlPath)
        ' AppendText in XML_DateiErstellen would add to an existing file, so deleting here keeps
        ' the temp file to one declaration plus one document.
        If (temp.Exists) Then temp.Delete()
        Try
            ' The False argument opens the package read-only, so none of the views can change the
            ' document.
            Using wordDok As WordprocessingDocument = WordprocessingDocument.Open(filePath, False)
                ' Hauptdokument abrufen
                Dim mainDok As MainDocumentPart = wordDok.MainDocumentPart
                'Inhalt des Teile Dokuments aufrufen
                Dim doc As DW.Document = mainDok.Document
                ' XML in Datei speichern
                XML_DateiErstellen(temp, doc)
            End Using
            temp = Nothing ' wg. Dateilock freigeben
            ' XML im Browser anzeigen
            wbDokumentInhalt.Navigate(tempXmlPath)
        Catch ex As Exception
            ' Any failure while opening, writing or navigating is only reported, and the browser
            ' keeps its previous content.
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Writes an XML declaration and then the InnerXml of the document root, which is the body and
    ''' its contents without the root element itself.
    ''' </summary>
    Private Sub XML_DateiErstellen(ByVal temp As System.IO.FileInfo, ByVal wordDok As DW.Document)


        ' Text in eine Datei schreiben
        Dim writer As StreamWriter = temp.AppendText()
        ' XM-Deklaration durchreichen
        writer.WriteLine("<?xml version='1.0' encoding='UTF-8' standalone='yes'?>")
        ' Den Inhalt mit innerXml schnell ausgeben 
        writer.WriteLine(wordDok.InnerXml)
        ' Flush and Close must run before the caller navigates to the file, otherwise the browser
        ' could read a partial file or find it locked.
        writer.Flush()
        writer.Close()
    End Sub

    ''' <summary>
    ''' Shows the OuterXml of every paragraph, one per line, as literal text.
    ''' </summary>
    Private Sub btnXmlPerAbsatz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtXmlPerAbsatz.Click

        Dim textAbsatz As String = String.Empty
        ' String-Builder in der absatzweise den Text in den Textbereich des Webbrowsers übertragen wird 
        Dim stringWriter As New StringBuilder()

        ' Descendants also finds paragraphs nested inside other paragraphs, for example in text
        ' boxes, so their XML appears both inside the outer paragraph and on its own line.
        Using wordDok As WordprocessingDocument = WordprocessingDocument.Open(filePath, False)
            Dim mainDok As MainDocumentPart = wordDok.MainDocumentPart
            Dim doc As DW.Document = mainDok.Document

            ' Alle Absätze als Abfrageergebnis zwischenspeichern 
            Dim absaetze As IEnumerable(Of DW.Paragraph) = doc.Descendants(Of DW.Paragraph)()
            ' Absatzweise lesen
            For Each absatz As DW.Paragraph In absaetze
                ' Inhalt des Absatzes lesen 
                stringWriter.Append(absatz.OuterXml).Append(vbNewLine)
            Next

            ' Namespace entfernen 
            textAbsatz = stringWriter.ToString().Replace(w_Namespace, "")

            ' Text an den HTML-Browser übergeben 
            wbDokumentInhalt.Document.Body.InnerText = textAbsatz
        End Using
    End Sub

    ''' <summary>
    ''' Joins the text of every Text element in document order with no separators, so paragraphs run
    ''' together in the output.
    ''' </summary>
    Private Sub txtNurText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNurText.Click
        Dim textAusgabe As String = String.Empty

        Using wordDok As WordprocessingDocument = WordprocessingDocument.Open(filePath, False)
            Dim mainDok As MainDocumentPart = wordDok.MainDocumentPart
            Dim doc As DW.Document = mainDok.Document
            ' Alle Text-Elemente aus dem Dokument übernehmen  
            Dim text As IEnumerable(Of DW.Text) = doc.Descendants(Of DW.Text)()

            ' Repeated string concatenation copies the growing result on each element; the other
            ' handlers use a StringBuilder instead.
            For Each texte As DW.Text In text
                ' Aufzählen aller Texte im Dokument 
                textAusgabe &= texte.Text
            Next
        End Using

        ' Text an den HTML-Browser übergben 
        wbDokumentInhalt.Document.Body.InnerText = textAusgabe
    End Sub

    ''' <summary>
    ''' Same text extraction as txtNurText_Click but grouped by paragraph, with one line break after
    ''' each paragraph, including empty ones.
    ''' </summary>
    Private Sub btnTextMitParas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTextMitParas.Click
        Dim stringWriter As New StringBuilder()

        Using wordDok As WordprocessingDocument = WordprocessingDocument.Open(filePath, False)
            Dim mainDok As MainDocumentPart = wordDok.MainDocumentPart
            Dim doc As DW.Document = mainDok.Document

            ' Allle Absätze als Abfrageergebnis zwischenspeichern 
            Dim paras As IEnumerable(Of DW.Paragraph) = doc.Descendants(Of DW.Paragraph)()
            ' Absatzweise lesen
            For Each para As DW.Paragraph In paras
                ' Alle Text-Elemente aus dem Absatz übernehmen
                Dim texte As IEnumerable(Of DW.Text) = para.Descendants(Of DW.Text)()

                ' Text elements are the w:t runs of text; tabs and breaks are separate elements
                ' and add nothing here.
                For Each texte_ As DW.Text In texte
                    'Text ausgeben
                    stringWriter.Append(texte_.Text)
                Next
                ' Absatzumbruch einfügen 
                stringWriter.Append(Environment.NewLine)
            Next

            ' String-Builder  übergben 
            wbDokumentInhalt.Document.Body.InnerText = stringWriter.ToString()
        End Using

    End Sub

    ''' <summary>
    ''' Builds an HTML page with one heading or p element per body paragraph, choosing the tag from
    ''' the paragraph style ID.
    ''' </summary>
    Private Sub btnTextMitStruktur_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTextMitStruktur.Click

        Dim textAbsatz As New StringBuilder(htmlStart)
        Dim htmlTag As String = String.Empty

        ' pStyle and strStyle live outside the loop and are reset at its end, so each paragraph
        ' starts with no style.
        Dim pStyle As DW.ParagraphStyleId = Nothing
        Dim strStyle As String = String.Empty
    
        Using wordDok As WordprocessingDocument = WordprocessingDocument.Open(filePath, False)
            Dim mainDok As MainDocumentPart = wordDok.MainDocumentPart
            Dim doc As DW.Document = mainDok.Document
            ' Alle Absätze als Abfrageergebnis zwischenspeichern 
            Dim paras As IEnumerable(Of DW.Paragraph) = doc.Body.Descendants(Of DW.Paragraph)()
            ' Absatzweise lesen
            For Each para As DW.Paragraph In paras
                ' Absatzeigenschften lesen und abgleichen
                Dim oProps As DW.ParagraphProperties = para.ParagraphProperties

                ' abprüfen ob Formatvorlage gesetzt ist
                If Not oProps Is Nothing Then
                    ' A paragraph with properties but no pStyle yields Nothing here, which the
                    ' next check handles.
                    pStyle = oProps.ParagraphStyleId
                End If

                If Not pStyle Is Nothing Then
                    strStyle = pStyle.Val
                End If

                ' Only these three style IDs map to h1, h2 and h3; any other ID or an empty one
                ' becomes p. For example, a paragraph styled "berschrift2" with text a<b is output
                ' as <h2>a&lt;b</h2>.
                Select Case strStyle
                    Case "berschrift1"
                        htmlTag = "h1"

                    Case "berschrift2"
                        htmlTag = "h2"
                    Case "berschrift3"
                        htmlTag = "h3"
                    Case Else
                        htmlTag = "p"

                End Select

                ' Absatz beginnen 
                textAbsatz.Append("<" + htmlTag + ">")

                ' Alle Text-Elemente aus dem Absatz übernehmen
                Dim texte As IEnumerable(Of DW.Text) = para.Descendants(Of DW.Text)()
                ' Absatzweise lesen
                For Each texte_ As DW.Text In texte
                    'Text ausgeben (als HTML-Text: Zeichen wie < und & werden gezeigt, nicht ausgewertet)
                    textAbsatz.Append(Net.WebUtility.HtmlEncode(texte_.Text))
                Next
                ' Absatz abschließen 
                textAbsatz.Append("</" + htmlTag + ">" + Environment.NewLine)
                
                ' Without this reset a paragraph without properties would inherit the tag of the
                ' previous styled paragraph.
                strStyle = String.Empty
                pStyle = Nothing
                oProps = Nothing
            Next

            ' The whole page, including the html and body tags, is written into the existing body
            ' of the browser document.
            textAbsatz.Append(htmlEnd)

            ' Text an den HTML-Browser übergben 
            wbDokumentInhalt.Document.Body.InnerHtml = textAbsatz.ToString()
        End Using
    End Sub

    ''' <summary>
    ''' Builds an HTML page with the theme fonts for headings and body text, then a table of every
    ''' style the document references together with its definition from the styles part.
    ''' </summary>
    Private Sub btnFV_Auflisten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFV_Auflisten.Click
        Dim FV_Info As StringBuilder = New StringBuilder(htmlStart) ' Info zu allen FVs als Html 

        Dim schriftUeberschrift As String = String.Empty
        Dim schriftText As String = String.Empty
        Dim FV_Liste As List(Of String) = Nothing

        ' Word-Dokument mit dem SDK öffnen 
        Using wordDok As WordprocessingDocument = WordprocessingDocument.Open(filePath, False)

            ' Haupt-Teil 
            Dim wordMainTeil As MainDocumentPart = wordDok.MainDocumentPart
            ' "major" is the theme font used for headings and "minor" the one used for body text.
            schriftUeberschrift = GetThemeFont("major", wordMainTeil)
            schriftText = GetThemeFont("minor", wordMainTeil)
            ' Infos zu den Fonts einfügen 
            FV_Info.Append("<p>Standardschriftart für Überschriften: ").Append(schriftUeberschrift)
            FV_Info.Append("<br/>Standardschriftart für Text: ").Append(schriftText).Append("</p>")

            ' Zugriff auf die FV-Definitions im Haupt-Dokument 
            Dim wDokument As DW.Document = wordMainTeil.Document
            ' Ermittle Alle Formatvorlagen des Haupt-Doks
            FV_Liste = GetFormatVorlagenRefs(wDokument)

            ' Zugriff auf die Styles des Dokuments
            Dim wStyle As StyleDefinitionsPart = wordMainTeil.GetPartsOfType(Of StyleDefinitionsPart).FirstOrDefault()
            ' Ermitteln, inwiefern die FV des Haupt-Doks in "styles.xml" definiert sind,
            ' und Zusammenfügung der Infos zu den FV-Definitions und den FV im Dokument
            FV_Info.Append(GetFV_Info(wStyle, FV_Liste)).Append(htmlEnd)

            ' Übergabe der StringBuilder an den WebBrowser 
            wbDokumentInhalt.Document.Body.InnerHtml = FV_Info.ToString()
        End Using

    End Sub

    ' Name der Thema-FV  
    Private Function GetThemeFont(ByVal scheme As String, ByVal wordMainDok As MainDocumentPart) As String
        ' Returns the Latin typeface of the theme's minor or major font, or an empty string for
        ' any other scheme value. It expects the main part to have a theme part whose font scheme
        ' has a Latin entry.
        Dim font As String = String.Empty

        Dim theme = wordMainDok.GetPartsOfType(Of ThemePart)().FirstOrDefault()
        Dim lpm As DocumentFormat.OpenXml.Drawing.Theme = theme.Theme

        Select Case scheme
            Case "minor"
                ' The first MinorFont in the theme and its first LatinFont decide the result.
                Dim lfm As Drawing.LatinFont = lpm.Descendants(Of Drawing.MinorFont)().FirstOrDefault().Descendants(Of Drawing.LatinFont)().FirstOrDefault()
                font = lfm.Typeface.Value
            Case "major"
                Dim lfj As Drawing.LatinFont = lpm.Descendants(Of Drawing.MajorFont)().FirstOrDefault().Descendants(Of Drawing.LatinFont)().FirstOrDefault()
                font = lfj.Typeface.Value
            Case Else
        End Select

        Return font
    End Function


    ' Ermittel dem Dokumet verwendeten FVs
    Private Function GetFormatVorlagenRefs(ByVal dok As DW.Document) As List(Of String)
        ' Liste erzeugen um doppelte Nennungen zu vermeiden
        Dim DocFVList As New List(Of String)

        ' Absatz-Formatierungen
        Dim absFormate As IEnumerable(Of DW.ParagraphStyleId) = dok.Descendants(Of DW.ParagraphStyleId)()
        ' Paragraph style IDs are collected first, in document order, so they come before any
        ' character style ID.
        For Each fv As DW.ParagraphStyleId In absFormate
            Dim s As String = fv.Val
            ' Doppelte Werte vermeiden
            If Not DocFVList.Contains(s) Then
                ' Contains is a linear search, which keeps the first position of each ID. For
                ' example, pStyle A, A, then rStyle B and A give the list A, B.
                DocFVList.Add(s)
            End If
        Next

        'Zeichenformatierungen
        Dim kFormate As IEnumerable(Of DW.RunStyle) = dok.Descendants(Of DW.RunStyle)()
        ' A character style whose ID already appeared as a paragraph style is listed only once.
        For Each fv As DW.RunStyle In kFormate
            Dim s As String = fv.Val
            ' Doppelte Werte vermeiden
            If Not DocFVList.Contains(s) Then
                DocFVList.Add(s)
            End If
        Next
        Return DocFVList
    End Function

    ' Infos zur Vorlage erzeugen 
    Private Function GetFV_Info(ByVal stylePart As StyleDefinitionsPart, ByVal FV_Liste As List(Of String)) As String
        ' Returns an HTML table: a row for the document defaults, then one row per style name with
        ' its ID, name and type in the first cell and its properties in the second.
        Dim defStyles As StringBuilder = New StringBuilder()

        Dim absAtz As String = String.Empty
        Dim zeichen As String = String.Empty

        Dim styleDef As DW.Style = Nothing

        ' Info in die Tabelle übertragen 
        defStyles.Append(htmlStartTable).Append(htmlStartTR).Append(htmlStartTD)

        ' Um die Standardformatierungen im Style "default" zu berücksichtigen 
        ' Standartabsatz in die FV-Liste übernehmen 
        FV_Liste.Insert(0, "Standard")

        ' docDefaults holds the formatting that applies before any style; its pPrDefault and
        ' rPrDefault contents are formatted by the same helpers as the styles.
        Dim docDef As DW.DocDefaults = stylePart.Styles.Descendants(Of DW.DocDefaults)().FirstOrDefault()
        defStyles.Append(htmlStartTR).Append(htmlStartTD).Append("Standardformatierung: <br/></td><td>")
        absAtz = AbsatzEigenschaftenErmitteln(docDef.Descendants(Of DW.ParagraphPropertiesBaseStyle)().FirstOrDefault())
        defStyles.Append(absAtz)
        zeichen = TextEigenschaftenErmitteln(docDef.Descendants(Of DW.RunPropertiesBaseStyle)().FirstOrDefault())
        defStyles.Append(zeichen).Append("</td>")

        ' Über die FV-Liste aus dem Dokument die definitionen ermitteln 

        For Each FV_UsedName As String In FV_Liste
            'exakte Übereinstimmung in den Style-Definitions akur. landen  
            styleDef = stylePart.Styles.Descendants(Of DW.Style)().Where( _
                Function(s) s.StyleId = FV_UsedName _
                ).FirstOrDefault()

            ' The code reads styleDef without checking it, so each name has to match a StyleId
            ' exactly, including case.
            defStyles.Append(htmlStartTR).Append(htmlStartTD)

            defStyles.Append(styleDef.StyleId.ToString() + "<br/>")
            defStyles.Append(styleDef.StyleName.Val.ToString() + "<br/>")
            defStyles.Append("Art: " + styleDef.Type.Value.ToString()).Append(endTD)

            defStyles.Append(htmlStartTD)

            ' Kindelemente durchlaufen
            For i As Integer = 0 To styleDef.ChildElements.Count - 1
                ' The name child is skipped because StyleName was already written to the first
                ' cell; pPr and rPr go to the formatters.
                Select Case styleDef.ChildElements(i).LocalName
                    Case "name"
                    Case "pPr"
                        ' The child is converted to the typed properties class at run time.
                        Dim pPrDef As DW.StyleParagraphProperties = styleDef.ChildElements(i)
                        absAtz = AbsatzEigenschaftenErmitteln(pPrDef)
                        defStyles.Append(absAtz)
                    Case "rPr"
                        Dim rPrDef As DW.StyleRunProperties = styleDef.ChildElements(i)
                        zeichen = TextEigenschaftenErmitteln(rPrDef)
                        defStyles.Append(zeichen)
                    Case Else
                        ' Other children show their local name and first attribute only. For
                        ' example, basedOn with val Normal becomes "basedOn: Normal". Children
                        ' without attributes, such as qFormat, are left out.
                        If styleDef.ChildElements(i).HasAttributes() Then
                            defStyles.Append(styleDef.ChildElements(i).LocalName & ": " & styleDef.ChildElements(i).GetAttributes.Item(0).Value & "<br/>")
                        End If
                End Select

            Next
            defStyles.Append("</td>")
        Next
        defStyles.Append("</table>")
        Return defStyles.ToString()
    End Function

    ' Die relevanten Eigensachten der Absatzebene in HTML konvertieren 
    Private Function AbsatzEigenschaftenErmitteln(ByVal oprops) As String
        Dim txt As New StringBuilder
        Dim oPropListe As OpenXmlElementList = oprops.Elements()

        If Not oPropListe Is Nothing Then
            For Each propItem As OpenXmlElement In oPropListe
                Dim ElementName As String = propItem.GetType.ToString()
                ' The element label is the SDK class name without its namespace, such as
                ' SpacingBetweenLines.
                ElementName = ElementName.Substring(ElementName.LastIndexOf(".") + 1)
                txt.Append(ElementName).Append("<br/>")

                ' Attribute für die Absatzausrichtung, Zeilenabtand 
                '  und Abstand zum nachfolgaende Absatz erzordern besondere Berechnungen
                If propItem.HasAttributes Then
                    Dim attrs As IEnumerable(Of OpenXmlAttribute) = propItem.GetAttributes()
                    Dim val As String = String.Empty
                    For Each attr As OpenXmlAttribute In attrs
                        Dim AttrName As String = attr.LocalName
                        Select Case AttrName
                            ' Spacing before and after is stored in twentieths of a point, so
                            ' dividing by 20 gives points; after=200 becomes 10.
                            Case "after", "before"
                                'Abstände werden in /20 umgerechnet
                                val = attr.Value / 20
                            Case "line"
                                ' Zeilenabstand wird /240 umegrecnet
                                val = System.Math.Round(attr.Value / 240, 2)
                            Case Else
                                val = attr.Value
                        End Select
                        ' Every attribute is listed, indented with two non-breaking spaces under
                        ' its element name.
                        txt.Append("&nbsp;&nbsp;").Append(attr.LocalName).Append(": ").Append(val).Append("<br/>")

                    Next
                End If
            Next
        End If
        Return txt.ToString()
    End Function

    ' Die Eigensachten für Textebene analysieren und in HTML konvertieren
    Private Function TextEigenschaftenErmitteln(ByVal oProps) As String
        Dim txt As New StringBuilder
        Dim oPropListe As OpenXmlElementList = oProps.Elements()

        If Not oPropListe Is Nothing Then
            For Each propItem As OpenXmlElement In oPropListe
                Dim ElementName As String = propItem.GetType.ToString()
                ElementName = ElementName.Substring(ElementName.LastIndexOf(".") + 1)
                txt.Append(ElementName).Append("<br/>")
                ' Attribute für Schriftgröße und Farben erzeugen besondere Berechnungen
                If propItem.HasAttributes Then
                    Dim attrs As IEnumerable(Of OpenXmlAttribute) = propItem.GetAttributes()
                    Dim wert As String = String.Empty
                    For Each attr As OpenXmlAttribute In attrs
                        ' The case is chosen by the element's class name rather than the
                        ' attribute, so every attribute of a Color or FontSize element goes
                        ' through the conversion.
                        Select Case ElementName
                            Case "Color"
                                ' Val reads only the leading number of the value; values it reads
                                ' as above zero are parsed as a hex RGB color with a leading #.
                                ' Values such as auto give 0 and are shown unchanged.
                                If Val(attr.Value()) > 0 Then
                                    Dim col As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml("#" + attr.Value())
                                    ' A known color gives its KnownColor value; any other color
                                    ' gives the Color.ToString text.
                                    If col.IsKnownColor Then
                                        wert = col.ToKnownColor
                                    Else
                                        wert = col.ToString()
                                    End If
                                Else
                                    wert = attr.Value
                                End If
                            Case "FontSize", "FontSizeComplexScript"
                                ' Font sizes are stored in half-points, so sz=24 is shown as 12.
                                wert = attr.Value / 2
                            Case Else
                                wert = attr.Value()
                        End Select
                        txt.Append("&nbsp;&nbsp;").Append(attr.LocalName).Append(": ").Append(wert).Append("<br/>")

                    Next
                End If
            Next
        End If

        Return txt.ToString()
    End Function

    Private Sub OpenXMLSDK_03_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Closing the form ends this window; no document is held open between clicks.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
