Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing

Public Class frmOpenXMLSDK_05
    ''' <summary>
    ''' File names are appended directly to this path, so it must end with a backslash.
    ''' </summary>
    Dim m_sDateiPfad As String = "C:\Test\"

    Private Sub btnDocDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDocDefaults.Click
        ' The file must already exist, because Open throws when it is missing.
        Dim sDocName As String = "Beispiel26_01_1.docx"

        '1. Zugriff auf das Dokument
        Using WordprocessingDocument As WordprocessingDocument = WordprocessingDocument.Open(m_sDateiPfad & sDocName, True)

            Dim docMainPart As MainDocumentPart = WordprocessingDocument.MainDocumentPart
            ' An existing styles part is left unchanged. The defaults are only written when the
            ' document has no styles part, but the file is opened in Word either way.
            Dim partStyleDefinitions As StyleDefinitionsPart = docMainPart.GetPartsOfType(Of StyleDefinitionsPart)().FirstOrDefault

            '2. Wenn der Formatvorlagenteil des Dokuments noch nicht existiert, dann ...
            If partStyleDefinitions Is Nothing Then
                'Formatvorlagenteil hinzufügen
                partStyleDefinitions = CType(DokumentFormat_Festlegen(docMainPart), StyleDefinitionsPart)
            End If

        End Using

        ' Word is started only after the Using block has ended, because the package is saved when
        ' it is disposed. If Word opened the file while it was still held open for editing, the
        ' changes would not be there yet.
        ErstelltesDok_Oeffnen(m_sDateiPfad & sDocName)
    End Sub

    ''' <summary>
    ''' This function is declared without a return type, so callers must cast the result to
    ''' StyleDefinitionsPart.
    ''' </summary>
    Private Function DokumentFormat_Festlegen(ByVal partDok As MainDocumentPart)

        '0. Formatvorlagenteil hinzufügen
        Dim partFormatvorlagenteil As StyleDefinitionsPart = partDok.AddNewPart(Of StyleDefinitionsPart)()

        '1. Formatvorlagen (Styles Element) anlegen
        Dim FV As New Wordprocessing.Styles

        '2. ParagraphProperties - Ausrichtung festlegen
        Dim ParaAusrichtung As EnumValue(Of JustificationValues)
        ' Both means justified on both margins.
        ParaAusrichtung = JustificationValues.Both

        '3. Dokumentstandardformatierung festlegen
        DocDefaults_Zufuegen(FV, "Arial Standard", 16, "de-CH", ParaAusrichtung, 60)

        '4. Formatvorlagenteil (Styles Element) ergänzen
        partFormatvorlagenteil.Styles = FV

        Return partFormatvorlagenteil
    End Function

    Private Sub btnFormatvorlagen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFormatvorlagen.Click
        Dim sDocName As String = "Beispiel26_01_1_Resultat.docx"

        '1. Zugriff auf das Dokument
        Using WordprocessingDocument As WordprocessingDocument = WordprocessingDocument.Open(m_sDateiPfad & sDocName, True)

            Dim docMainPart As MainDocumentPart = WordprocessingDocument.MainDocumentPart

            ' As with the defaults, nothing is added when the document already has a styles part.
            Dim partStyleDefinitions As StyleDefinitionsPart = docMainPart.GetPartsOfType(Of StyleDefinitionsPart)().FirstOrDefault

            '2. Wenn der Formatvorlagenteil des Dokuments noch nicht existiert, dann ...
            If partStyleDefinitions Is Nothing Then
                'Formatvorlagenteil hinzufügen
                partStyleDefinitions = CType(Formatvorlagenteil_Erstellen(docMainPart), StyleDefinitionsPart)
            End If

        End Using

        ErstelltesDok_Oeffnen(m_sDateiPfad & sDocName)
    End Sub
    Private Function Formatvorlagenteil_Erstellen(ByVal partDok As MainDocumentPart)

        '0. Formatvorlagenteil hinzufügen
        Dim partFormatvorlagenteil As StyleDefinitionsPart = partDok.AddNewPart(Of StyleDefinitionsPart)()

        '1. Formatvorlagen (Styles Element) anlegen
        Dim FV As New Wordprocessing.Styles

        '2. Gliederungsebene und Abstand vor - Werte festlegen
        Dim iGliederungsEbene1 As Integer = 0
        ' Outline levels count from zero, so 1 here is heading level 2.
        Dim iGliederungsEbene2 As Integer = 1
        ' 120 twentieths of a point gives 6 pt of space before the paragraph.
        Dim iParaAbstandVor As Integer = 120

        '3. ParagraphProperties - Ausrichtung festlegen
        Dim ParaAusrichtungLinks As EnumValue(Of JustificationValues)
        Dim ParaAusrichtungMitte As EnumValue(Of JustificationValues)
        ParaAusrichtungLinks = JustificationValues.Start
        ParaAusrichtungMitte = JustificationValues.Center

        '4. RunProperties - StyleValues (Typ der Formatvorlage) festlegen
        Dim TypAbsatzF As EnumValue(Of StyleValues)
        Dim TypAbsatzS As EnumValue(Of StyleValues)

        TypAbsatzF = StyleValues.Paragraph
        ' The default paragraph font is a character style, while all other styles created here are
        ' paragraph styles.
        TypAbsatzS = StyleValues.Character

        '5. Formatvorlage: Absatzschriftart - FV_DefParaFont
        FV_DefParaFont_Zufuegen(FV, TypAbsatzS)

        '6. Formatvorlage: Normal - FV_Normal
        FV_Normal_Zufuegen(FV, "Times New Roman", 24, "de-DE", ParaAusrichtungLinks, TypAbsatzF)

        '7. Formatvorlage: überschrift 1 - FV_H1
        FV_H1_Zufuegen(FV, "Calibri", 32, iGliederungsEbene1, iParaAbstandVor, ParaAusrichtungLinks, TypAbsatzF)

        '8. Formatvorlage: überschrift 2 - FV_H2
        FV_H2_Zufuegen(FV, 24, iGliederungsEbene2, 60, TypAbsatzF)

        '9. Formatvorlage: MeinTitel - FV_Titel
        FV_MeinTitel_Zufuegen(FV, "Cambria", 40, ParaAusrichtungMitte, 200, TypAbsatzF)

        '10. Formatvorlagenteil (Styles Element) ergänzen
        partFormatvorlagenteil.Styles = FV

        Return partFormatvorlagenteil
    End Function
    ''' <summary>
    ''' FontSize is given in half-points and spacing in twentieths of a point. The values passed in,
    ''' 16 and 60, give 8 pt text and 3 pt space after each paragraph.
    ''' </summary>
    Private Sub DocDefaults_Zufuegen(ByRef FV As Wordprocessing.Styles, ByVal Schriftart As String, ByVal Schriftgroesse As Integer, ByVal Sprache As String, ByVal ParaAusrichtung As EnumValue(Of JustificationValues), ByVal ParaAbstandNach As Integer)

        '1. DocDefaults (Dokumentstandardformatierung anlegen
        Dim ddDocDefaults As New DocDefaults(
            New RunPropertiesDefault(New RunPropertiesBaseStyle(
                   New RunFonts() With {.Ascii = Schriftart},
                   New FontSize() With {.Val = Schriftgroesse},
                   New Languages() With {.Val = Sprache})),
            New ParagraphPropertiesDefault(New ParagraphPropertiesBaseStyle(
                   New SpacingBetweenLines() With {.After = ParaAbstandNach},
                   New Justification() With {.Val = ParaAusrichtung}))
            )

        '2. DocDefaults im Format anfügen
        FV.Append(ddDocDefaults)
    End Sub
    ''' <summary>
    ''' Default = True makes this the default character style of the document.
    ''' </summary>
    Private Sub FV_DefParaFont_Zufuegen(ByVal FV As Wordprocessing.Styles, ByVal StyleType As EnumValue(Of StyleValues))

        '1. FV anlegen
        Dim stDefParaFont As New Style(
            New Name() With {.Val = "Default Paragraph Font"}
             ) With {.StyleId = "Absatz-Standardschriftart", .Type = StyleType, .Default = New OnOffValue() With {.Value = True}}

        '2. FV im Format anfügen
        FV.Append(stDefParaFont)
    End Sub
    ''' <summary>
    ''' The StyleId "Standard" is the key that BasedOn refers to in H1 and MeinTitel. Renaming it
    ''' breaks that inheritance. 24 half-points is 12 pt.
    ''' </summary>
    Private Sub FV_Normal_Zufuegen(ByVal FV As Wordprocessing.Styles, ByVal Schriftart As String, ByVal Schriftgroesse As Integer, ByVal Sprache As String, ByVal ParaAusrichtung As EnumValue(Of JustificationValues), ByVal StyleType As EnumValue(Of StyleValues))

        '1. FV anlegen
        Dim Normal As New Style(
            New Name() With {.Val = "normal"},
            New StyleParagraphProperties(New Justification() With {.Val = ParaAusrichtung}),
            New StyleRunProperties(
                   New RunFonts() With {.Ascii = Schriftart},
                   New FontSize() With {.Val = Schriftgroesse},
                   New Languages() With {.Val = Sprache})
            ) With {.StyleId = "Standard",
                    .Type = StyleType,
                    .Default = True}

        '2. FV im Format anfügen
        FV.Append(Normal)
    End Sub
    ''' <summary>
    ''' This is 16 pt bold. The StyleId "berschrift1" must stay equal to the id that the click
    ''' handlers assign to paragraphs.
    ''' </summary>
    Private Sub FV_H1_Zufuegen(ByVal FV As Wordprocessing.Styles, ByVal Schriftart As String, ByVal Schriftgroesse As Integer, ByVal GliederungsEbene As Integer, ByVal ParaAbstandVor As Integer, ByVal ParaAusrichtung As EnumValue(Of JustificationValues), ByVal StyleType As EnumValue(Of StyleValues))

        '1. FV anlegen
        Dim H1 As New Style(
            New Name() With {.Val = "heading 1"},
            New BasedOn() With {.Val = "Standard"},
            New StyleParagraphProperties(
                New SpacingBetweenLines() With {.Before = ParaAbstandVor},
                New Justification() With {.Val = ParaAusrichtung},
                New OutlineLevel() With {.Val = GliederungsEbene}
                ),
            New StyleRunProperties(
                New RunFonts() With {.Ascii = Schriftart},
                New Bold() With {.Val = True},
                New FontSize() With {.Val = Schriftgroesse})
            ) With {.StyleId = "berschrift1", .Type = StyleType}

        '2. FV im Format anfügen
        FV.Append(H1)
    End Sub

    ''' <summary>
    ''' This style inherits font, bold and alignment from "berschrift1" and overrides only the size
    ''' (12 pt) and the space before (3 pt).
    ''' </summary>
    Private Sub FV_H2_Zufuegen(ByVal FV As Wordprocessing.Styles, ByVal Schriftgroesse As Integer, ByVal GliederungsEbene As Integer, ByVal ParaAbstandVor As Integer, ByVal StyleType As EnumValue(Of StyleValues))

        '1. FV anlegen
        Dim H2 As New Style(
            New Name() With {.Val = "heading 2"},
            New BasedOn() With {.Val = "berschrift1"},
            New StyleParagraphProperties(
                New SpacingBetweenLines() With {.Before = ParaAbstandVor},
                New OutlineLevel() With {.Val = GliederungsEbene}
                ),
            New StyleRunProperties(
                New FontSize() With {.Val = Schriftgroesse})
            ) With {.StyleId = "berschrift2", .Type = StyleType}

        '2. FV im Format anfügen
        FV.Append(H2)
    End Sub

    ''' <summary>
    ''' 40 half-points is 20 pt, and 200 twentieths gives 10 pt of space after. CustomStyle marks it
    ''' as a user style, not a built-in one.
    ''' </summary>
    Private Sub FV_MeinTitel_Zufuegen(ByVal FV As Wordprocessing.Styles, ByVal Schriftart As String, ByVal Schriftgroesse As Integer, ByVal ParaAusrichtung As EnumValue(Of JustificationValues), ByVal ParaAbstandNach As Integer, ByVal StyleType As EnumValue(Of StyleValues))

        '1. FV anlegen
        Dim MeinTitel As New Style(
           New Name() With {.Val = "MeinTitel"},
           New BasedOn() With {.Val = "Standard"},
           New StyleParagraphProperties(
               New SpacingBetweenLines() With {.After = ParaAbstandNach},
               New Justification() With {.Val = ParaAusrichtung}),
           New StyleRunProperties(
               New RunFonts() With {.Ascii = Schriftart},
               New Bold() With {.Val = True},
               New FontSize() With {.Val = Schriftgroesse})
           ) With {.StyleId = "MeinTitel", .Type = StyleType, .CustomStyle = True}

        '2. FV im Format anfügen
        FV.Append(MeinTitel)
    End Sub

    Private Sub FV_TextMitTagsZuweisen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFV_TextMitTagsZuweisen.Click
        Dim sDocName As String = "Beispiel26_03_1.docx"

        ' Paragraphs are given this id even if the document does not define a style with it.
        Dim sFormatvorlagenName As New StringValue("berschrift1")
        Dim sSuchText As String
        Dim sTextMitFV_Anfang As String
        Dim sTextMitFV_Ende As String
        sSuchText = "<h1>"
        sTextMitFV_Anfang = "&lt;h1&gt;"
        sTextMitFV_Ende = "&lt;/h1&gt;"

        '1. Zugriff auf das Dokument
        Using Docx As WordprocessingDocument = WordprocessingDocument.Open(m_sDateiPfad & sDocName, True)

            '2. Alle Absätze im Text mit Suchtext in Pararaph Objekte anlegen
            Dim DokumenttextKopf As Wordprocessing.Document = Docx.MainDocumentPart.Document
            ' Where is lazy, so the filter runs while the loop below is already changing
            ' paragraphs.
            Dim DokumenttextAbsaetze As IEnumerable(Of Paragraph) = DokumenttextKopf.Body.Descendants(Of Paragraph)().Where(
                Function(p) p.InnerText.Contains(sSuchText))

            '3. Sleifenanweisung 
            Dim Absatz As Paragraph = Nothing

            ' Paragraphs that already have a style id anywhere among their descendants keep it.
            For Each Absatz In DokumenttextAbsaetze

                '4. Variable selStyleId: Absatz nach selStyleId durchsuchen
                Dim selStyleId As ParagraphStyleId = Absatz.Descendants(Of ParagraphStyleId)().FirstOrDefault()
                '5. Prüfung: Absatz ohne Formatvorlage?
                If (selStyleId Is Nothing) Then

                    '6. Variable selParagProp: Absatz nach selParagProp durchsuchen
                    Dim selParagProp As ParagraphProperties = Absatz.ParagraphProperties()

                    '7. Prüfung: Absatz ohne selParagProp?
                    If (selParagProp Is Nothing) Then
                        selParagProp = New ParagraphProperties({New ParagraphStyleId With {.Val = sFormatvorlagenName}})
                        ' The new properties go in at index 0 because paragraph properties must be
                        ' the first child of a paragraph.
                        Absatz.InsertAt(selParagProp, 0)
                    Else
                        selStyleId = New ParagraphStyleId With {.Val = sFormatvorlagenName}
                        ' The style id must be the first of the paragraph properties.
                        selParagProp.PrependChild(selStyleId)
                    End If

                End If

            Next

            '8. Im kompletten Dokumententext die Tags entfernen
            DokumenttextKopf.InnerXml = DokumenttextKopf.InnerXml.Replace(sTextMitFV_Anfang, String.Empty)
            ' This must run after the loop. Setting InnerXml rebuilds the body from text, so
            ' Paragraph objects taken earlier no longer belong to the document. The tags are
            ' matched in escaped form here because InnerXml holds "&lt;", while InnerText in the
            ' filter holds "<".
            DokumenttextKopf.InnerXml = DokumenttextKopf.InnerXml.Replace(sTextMitFV_Ende, String.Empty)

        End Using

        ErstelltesDok_Oeffnen(m_sDateiPfad & sDocName)
    End Sub

    Private Sub FV_TextZuweisen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FV_TextZuweisen.Click
        ' The file must already exist, because Open throws when it is missing.
        Dim sDocName As String = "Beispiel26_02_Resultat_1 - Kopie.docx"

        '1. String Objekt sFormatvorlagenName sammt Wert anlegen
        Dim sFormatvorlagenName As New StringValue("berschrift1")

        '2. Boolen Objekt BildnamenLadeUeberpruefen auf False setzen
        Dim BildnamenLadeUeberpruefen As Boolean = False

        '3. Zugriff auf das Dokument
        Using Docx As WordprocessingDocument = WordprocessingDocument.Open(m_sDateiPfad & sDocName, True)

            '4. Alle Absätze im Text mit Suchtext in Pararaph Objekte anlegen
            Dim DokumenttextKopf As Wordprocessing.Document = Docx.MainDocumentPart.Document
            ' Only paragraphs with 2 to 20 characters of text are treated as headings. Empty and
            ' one-character paragraphs are never styled.
            Dim DokumenttextAbsaetze As IEnumerable(Of Paragraph) = DokumenttextKopf.Body.Descendants(Of Paragraph)().Where(
            Function(p) p.InnerText.Length > 1 And p.InnerText.Length <= 20)

            '5. Sleifenanweisung 
            Dim Absatz As Paragraph = Nothing

            For Each Absatz In DokumenttextAbsaetze

                '6. BildnamenLadeUeberpruefen: Wert ermitteln
                BildnamenLadeUeberpruefen = FolgtAbsatz_AbsatzMitFV(Absatz, "berschrift")

                '7. Variable selStyleId: Absatz nach selStyleId durchsuchen
                Dim selStyleId As ParagraphStyleId = Absatz.Descendants(Of ParagraphStyleId)().FirstOrDefault()

                '8. Prüfung: Absatz ohne Formatvorlage?
                If (selStyleId Is Nothing And BildnamenLadeUeberpruefen = False) Then

                    '9. Variable selParagProp: Absatz nach selParagProp durchsuchen
                    Dim selParagProp As ParagraphProperties = Absatz.ParagraphProperties()

                    '10. Prüfung: Absatz ohne selParagProp?
                    If (selParagProp Is Nothing) Then
                        selParagProp = New ParagraphProperties({New ParagraphStyleId With {.Val = sFormatvorlagenName}})
                        ' The new properties go in at index 0 because paragraph properties must be
                        ' the first child of a paragraph.
                        Absatz.InsertAt(selParagProp, 0)
                    Else
                        selStyleId = New ParagraphStyleId With {.Val = sFormatvorlagenName}
                        ' The style id must be the first of the paragraph properties.
                        selParagProp.PrependChild(selStyleId)
                    End If

                End If

            Next

        End Using

        ErstelltesDok_Oeffnen(m_sDateiPfad & sDocName)
    End Sub
    ''' <summary>
    ''' Returns True only when the directly preceding sibling is also a Paragraph whose first style
    ''' id contains FVName. Because Contains is used, "berschrift2" matches "berschrift" too. A
    ''' preceding table or other element gives False.
    ''' </summary>
    Private Function FolgtAbsatz_AbsatzMitFV(ByVal Absatz As Wordprocessing.Paragraph, ByVal FVName As String) As Boolean

        '1. Boolen Objekt FolgtAbsatz anlegen
        Dim FolgtAbsatz As Boolean = False

        '2. Prüfung: Absatz hat einen Vorgänger
        If (Absatz.PreviousSibling() IsNot Nothing) Then
            '3. Prüfung: Absatz ist vom gleichen Typ
            If (Absatz.PreviousSibling().[GetType]() Is Absatz.[GetType]()) Then
                '4. Prüfung: Absatz hat Formatvorlage
                If (Absatz.PreviousSibling().Descendants(Of Wordprocessing.ParagraphStyleId)().FirstOrDefault() IsNot Nothing) Then
                    '5. Prüfung: Absatz beeinhaltet Formatvorlageninformation FVName
                    If (Absatz.PreviousSibling().Descendants(Of Wordprocessing.ParagraphStyleId)().FirstOrDefault().Val.ToString().Contains(FVName) = True) Then
                        '6. Boolen Objekt FolgtAbsatz auf True setzen
                        FolgtAbsatz = True
                    End If
                End If
            End If
        End If

        Return FolgtAbsatz
    End Function

    Private Sub ErstelltesDok_Oeffnen(ByVal sPfad As String)

        ' Word is driven through late-bound COM, so it must be installed. Making it visible shows
        ' the document to the user.
        Dim appWD = CreateObject("Word.Application")
        With appWD
            .Visible = True
            .Documents.Open(sPfad)
            .ActiveWindow.Activate()
        End With
        ' This only drops the reference to Word. Word itself stays open with the document.
        appWD = Nothing
    End Sub

    Private Sub btnFertig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFertig.Click
        Me.Close()
    End Sub

End Class
