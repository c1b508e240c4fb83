' Builds and edits Word packages in one fixed folder with the Open XML SDK, one button handler per
' example, and most handlers then open the result in Word through COM automation. New documents
' get their body either from a raw XML string or from a nested Body/Paragraph/Run/Text tree,
' chosen by Inhalt_Mode in WordDok_Erstellen or WordDokPart_Erstellen. Other handlers open an
' existing package for editing and append content from text files, a glossary building block or a
' whole imported package, two of them first dropping an empty trailing paragraph. The settings
' part is created on demand, and its compatibility, separator, tab stop and zoom elements are
' changed in place or added.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Wordprocessing
Imports DocumentFormat.OpenXml.Packaging

Imports System.IO
Imports System.Linq
Imports System.Reflection

Public Class frmOpenXMLSDK_04

#Region "Members"

    ''' <summary>
    ''' Used only to declare the w prefix in the settings XML string built in
    ''' CompatibilityModeSettingErstellen_XML.
    ''' </summary>
    Private m_sWordNamensraum As String = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"
    ''' <summary>
    ''' Every file name is joined to this folder by plain concatenation, so the trailing backslash
    ''' is required.
    ''' </summary>
    Private m_sPaketPfad = "C:\Test\"
    ''' <summary>
    ''' Carriage return: TextInhaltZufuegen splits text files on it, so each piece becomes its own
    ''' paragraph.
    ''' </summary>
    Private m_sAbsatzZeichen = Chr(13)

#End Region

#Region "Hilfunktionen"

#Region "Gemeinsam..."

    ''' <summary>
    ''' Late-bound COM: CreateObject starts a new Word instance on each call. Clearing the reference
    ''' leaves that instance running and visible with the document open.
    ''' </summary>
    Private Sub ErstelltesDok_Oeffnen(sPfad As String)

        Dim appWord = CreateObject("Word.Application")
        appWord.Visible = True
        appWord.Documents.Open(sPfad)
        appWord.ActiveWindow.Activate()
        appWord = Nothing

    End Sub


    ''' <summary>
    ''' Returns False only for an unknown mode. In that case the package file has already been
    ''' created with an empty main part. Any other mode returns True.
    ''' </summary>
    Private Function WordDok_Erstellen(sDatei As String, sInhalt As String, mode As Inhalt_Mode) As Boolean

        Dim bResult As Boolean = True

        ' Create writes a new package at the folder path, replacing any file of that name.
        Using pkg = WordprocessingDocument.Create(m_sPaketPfad & sDatei, WordprocessingDocumentType.Document)

            Dim partMainDok As MainDocumentPart = pkg.AddMainDocumentPart()
            Dim docXML As New Document

            Select Case mode

                Case Inhalt_Mode.XML
                    DokInhalt_Erstellen_XML(docXML, sInhalt)

                Case Inhalt_Mode.LinqSchrittweise
                    DokInhalt_Erstellen_LINQ1(docXML, sInhalt)

                Case Inhalt_Mode.LinqEinSchritt
                    DokInhalt_Erstellen_LINQ2(docXML, sInhalt, Inhalt_Mode.LinqEinSchritt)

                Case Else

                    MessageBox.Show("Unbekannter Modus. Abbruch.")
                    Return False

            End Select

            ' Serialises the built tree into the main part. This must happen before End Using
            ' disposes the package, or the part stays empty.
            docXML.Save(partMainDok)

        End Using

        Return bResult

    End Function

    ''' <summary>
    ''' Takes the body's last paragraph and removes it when it has no Text element, or when its
    ''' first Text is empty or one character long. Example: a trailing paragraph holding only one
    ''' space is removed.
    ''' </summary>
    Private Sub LeerenLetztenAbsatzEntfernen(ByRef Doc As Document)

        Dim lastParagraph = Doc.Body.Elements(Of Paragraph).LastOrDefault()
        Dim aText = lastParagraph.Descendants(Of Text).FirstOrDefault()

        If IsNothing(aText) And Not IsNothing(lastParagraph) Then

            lastParagraph.Remove()

            Exit Sub
        End If

        If aText.InnerText.Length = 0 Or aText.Text.Length = 1 Then lastParagraph.Remove() ' Leeren letzten Absatz entfernen


    End Sub

#End Region

#Region "... Inhalt erstellen"

    ''' <summary>
    ''' The string is a complete w:body element. DokInhalt_Erstellen_XML sets it as the document
    ''' element's inner XML.
    ''' </summary>
    Private Sub btnDokumenttext_XML_Click(sender As Object, e As EventArgs) Handles btnDokumenttext_XML.Click

        Dim sPacketName As String = "Dok_XML.docx"
        Dim sDokInhalt As String = "<w:body><w:p><w:r><w:t>Dieser Inhalt wurde als XML-Zeichenkette in das Dokument geschrieben.</w:t></w:r></w:p></w:body>"

        WordDok_Erstellen(sPacketName, sDokInhalt, Inhalt_Mode.XML)
        ErstelltesDok_Oeffnen(m_sPaketPfad & sPacketName)

    End Sub

    Private Sub btnDokumenttext_LINQ1_Click(sender As Object, e As EventArgs) Handles btnDokumenttext_LINQ1.Click

        Dim sPacketName As String = "Dok_LINQ1.docx"
        Dim sDokInhalt As String = "Dieser Inhalt wurde mit LINQ in das Dokument geschrieben."

        WordDok_Erstellen(sPacketName, sDokInhalt, Inhalt_Mode.LinqSchrittweise)
        ErstelltesDok_Oeffnen(m_sPaketPfad & sPacketName)

    End Sub


    Private Sub btnDokumenttext_LINQ2_Click(sender As Object, e As EventArgs) Handles btnDokumenttext_LINQ2.Click

        Dim sPacketName As String = "Dok_LINQ2.docx"
        Dim sDokInhalt As String = "Dieser Inhalt wurde mit LINQ in das Dokument geschrieben."

        ' Word is opened only when WordDok_Erstellen reports success, unlike the two handlers
        ' above.
        If WordDok_Erstellen(sPacketName, sDokInhalt, Inhalt_Mode.LinqEinSchritt) Then

            ErstelltesDok_Oeffnen(m_sPaketPfad & sPacketName)

        End If

    End Sub

    ''' <summary>
    ''' Setting InnerXml parses the string and replaces every child of the document element, so the
    ''' string must be valid body-level WordprocessingML using the w prefix.
    ''' </summary>
    Private Sub DokInhalt_Erstellen_XML(ByRef doc As Document, sXml As String)


        doc.InnerXml = sXml

    End Sub

    ''' <summary>
    ''' Builds the same Body/Paragraph/Run/Text chain as DokInhalt_Erstellen_LINQ2, but one object
    ''' at a time, linking each child to its parent with Append.
    ''' </summary>
    Private Sub DokInhalt_Erstellen_LINQ1(doc As Document, sTextInhalt As String)

        Dim dokBody As New Body
        Dim para As New Paragraph
        Dim runElement As New Run
        Dim textElement As New Text

        textElement.Text = sTextInhalt

        runElement.Append(textElement)
        para.Append(runElement)
        dokBody.Append(para)
        doc.Append(dokBody)

    End Sub

    ''' <summary>
    ''' The nested constructors take their children as arguments, so the whole tree is built in one
    ''' expression.
    ''' </summary>
    Private Sub DokInhalt_Erstellen_LINQ2(doc As Document, sTextInhalt As String, mode As Inhalt_Mode)

        doc.Append(New Body(
                       New Paragraph(
                            New Run(
                                New Text(sTextInhalt)))))

    End Sub


#End Region

#Region "... Inhalt aus Textdateien"

    ''' <summary>
    ''' Flow: read the XML text file, cut it down to the body, create the package from that body,
    ''' then add one paragraph per text-file line. Nothing is written if the XML file is missing or
    ''' empty, or if the remaining text has no body element.
    ''' </summary>
    Private Sub btnInhaltAusTextDateien_Click(sender As Object, e As EventArgs) Handles btnInhaltAusTextDateien.Click

        Dim sPackageOutput As String = "WordOpenXMLZufuegen.docx"
        Dim sWordOpenXML As String = "WordOpenXML.txt"
        Dim sTextInhalt As String = "TextInhalt.txt"

        Dim strOpenXML = GetTextAusDatei(m_sPaketPfad + sWordOpenXML)

        If strOpenXML <> String.Empty Then

            VoranstehendenElementeEntfernen(strOpenXML)

            If strOpenXML.Contains("<w:body") Then

                Using pkg = WordprocessingDocument.Create(m_sPaketPfad & sPackageOutput, WordprocessingDocumentType.Document)

                    Dim partMainDok = WordDokPart_Erstellen(pkg, strOpenXML, Inhalt_Mode.XML)

                    If Not IsNothing(partMainDok) Then

                        Dim strTextInhalt = GetTextAusDatei(m_sPaketPfad + sTextInhalt)

                        TextInhaltZufuegen(strTextInhalt, partMainDok)

                    End If


                End Using

                ' Runs after End Using, so Word opens the file only after the package has been
                ' saved and closed.
                ErstelltesDok_Oeffnen(m_sPaketPfad & sPackageOutput)


            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string when the file does not exist. The reader starts from UTF-8 but
    ''' switches to another encoding if the file begins with a byte order mark.
    ''' </summary>
    Private Function GetTextAusDatei(sDateipfad As String) As String


        Dim strErgebnis As String = String.Empty
        Dim infoTextDatei As New FileInfo(sDateipfad)

        If infoTextDatei.Exists Then


            Using textDatei As New StreamReader(sDateipfad, System.Text.UTF8Encoding.UTF8, True)

                strErgebnis = textDatei.ReadToEnd()

            End Using

        End If

        Return strErgebnis

    End Function


    ''' <summary>
    ''' Same mode dispatch as WordDok_Erstellen, but it works on a package the caller already opened
    ''' and returns the saved main part, or Nothing for an unknown mode. This lets the caller keep
    ''' adding to the part before disposing the package.
    ''' </summary>
    Private Function WordDokPart_Erstellen(pkg As WordprocessingDocument, sInhalt As String, mode As Inhalt_Mode) As MainDocumentPart

        Dim partMainDok = pkg.AddMainDocumentPart()
        Dim documentXML As New Document

        Select Case mode

            Case Inhalt_Mode.XML
                DokInhalt_Erstellen_XML(documentXML, sInhalt)

            Case Inhalt_Mode.LinqSchrittweise
                DokInhalt_Erstellen_LINQ1(documentXML, sInhalt)

            Case Inhalt_Mode.LinqEinSchritt
                DokInhalt_Erstellen_LINQ2(documentXML, sInhalt, Inhalt_Mode.LinqEinSchritt)

            Case Else

                MessageBox.Show("Unbekannter Modus. Abbruch.")
                Return Nothing

        End Select

        documentXML.Save(partMainDok)

        Return partMainDok

    End Function

    ''' <summary>
    ''' Each piece of the split text is appended as its own paragraph after the body content already
    ''' in the part. Example: "A" CR "B" CR CR gives the pieces "A" and "B", because
    ''' RemoveEmptyEntries drops the empty piece between the two CRs.
    ''' </summary>
    Private Sub TextInhaltZufuegen(sTextInhalt As String, partMainDok As MainDocumentPart)

        Dim dokument = partMainDok.Document
        Dim dokBody = dokument.Body
        Dim PVorherige As Paragraph = Nothing

        Dim aTextArr = sTextInhalt.Split({CStr(m_sAbsatzZeichen)}, StringSplitOptions.RemoveEmptyEntries)

        For i = 0 To UBound(aTextArr)

            PVorherige = New Paragraph(
                    New Run(
                                New Text(aTextArr(i))))

            dokBody.Append(PVorherige)

        Next

        ' Writes the changed tree back into the main part. Otherwise the appended paragraphs would
        ' exist only in memory.
        dokument.Save()

    End Sub


    ''' <summary>
    ''' Keeps only the content between the w:document start and end tags. Example: "&lt;?xml
    ''' ...?&gt;&lt;w:document xmlns:w='...'&gt;&lt;w:body&gt;x&lt;/w:body&gt;&lt;/w:document&gt;"
    ''' becomes "&lt;w:body&gt;x&lt;/w:body&gt;". Text without "&lt;w:document" is left unchanged.
    ''' </summary>
    Private Sub VoranstehendenElementeEntfernen(ByRef sXML As String)

        Dim endswith = "<w:document"

        If sXML.Contains(endswith) = True Then

            Dim indexStart = sXML.IndexOf(endswith)

            sXML = sXML.Substring(indexStart)

            ' The first ">" after the tag name is taken as the end of the start tag with its
            ' namespace attributes.
            Dim indexEnd = sXML.IndexOf(">")

            sXML = sXML.Substring(indexEnd + 1)

            endswith = "</w:document"

            indexStart = sXML.IndexOf(endswith)

            sXML = sXML.Substring(0, indexStart)

        End If

    End Sub


#End Region


#Region "... Bausteine als Dokumentinhalt"

    ''' <summary>
    ''' Appends the body of the building block named "DokumentInhalt" from the template's glossary
    ''' to the end of an existing result package. Each click appends another copy.
    ''' </summary>
    Private Sub btn_BausteineAlsDokInhalt_Click(sender As Object, e As EventArgs) Handles btn_BausteineAlsDokInhalt.Click

        Dim strPaketErgebnis As String = "Beispiel25_02_Resultat.docx"
        Dim strPaketBausteine As String = "Beispiel25_01.dotx"

        Using pkgErgebnis As WordprocessingDocument = WordprocessingDocument.Open(m_sPaketPfad & strPaketErgebnis, True)


            Dim docErgebnis = pkgErgebnis.MainDocumentPart.Document


            LeerenLetztenAbsatzEntfernen(docErgebnis)

            ' Opened read-only. Only the glossary part of the template is read.
            Using pkgBausteine As WordprocessingDocument = WordprocessingDocument.Open(m_sPaketPfad & strPaketBausteine, False)

                Dim partBausteinOK = pkgBausteine.MainDocumentPart.GlossaryDocumentPart

                If Not IsNothing(partBausteinOK) Then

                    Dim glossaryDoc = partBausteinOK.GlossaryDocument

                    Dim bausteinDokInhalt = glossaryDoc.DocParts.Descendants(Of DocPart)().Where(
                        Function(dp)
                            ' Matches building blocks by their name property. The first match
                            ' wins.
                            Return CStr(dp.DocPartProperties.DocPartName.Val) = "DokumentInhalt"
                        End Function).FirstOrDefault()

                    If Not IsNothing(bausteinDokInhalt) Then

                        Dim strInhaltBaustein = bausteinDokInhalt.Descendants(Of DocPartBody).FirstOrDefault().InnerXml

                        ' Inserting at Length appends the block's XML after the current body
                        ' content. Assigning InnerXml then re-parses the whole body, so existing
                        ' child objects are replaced by new ones.
                        docErgebnis.Body.InnerXml = docErgebnis.Body.InnerXml.Insert(docErgebnis.Body.InnerXml.Length, strInhaltBaustein)

                    End If

                End If

            End Using

            ' Save runs after the template package is closed, and the string it copied keeps the
            ' content.
            docErgebnis.Save()

        End Using

        ErstelltesDok_Oeffnen(m_sPaketPfad & strPaketErgebnis)

    End Sub

    ''' <summary>
    ''' Embeds the whole package ExtenernerInhalt.docx as an AltChunk after the last paragraph. Word
    ''' merges the chunk into the text when it opens the file. Each click adds another chunk with
    ''' the next relationship id.
    ''' </summary>
    Private Sub btnExternesDokument_Click(sender As Object, e As EventArgs) Handles btnExternesDokument.Click

        Dim sPackageOutput As String = "ExtenernerInhalt.docx"
        Dim sPackageDok As String = "Beispiel25_03_Resultat.docx"
        ' This relationship id links the AltChunk to its import part, so it must not already be in
        ' use in the main part: "ac1" on the first run, the next number on the same saved result.
        Dim sRelId = "ac1"

        Using pkg As WordprocessingDocument = WordprocessingDocument.Open(m_sPaketPfad & sPackageDok, True)

            Dim partMainDok = pkg.MainDocumentPart
            ' Example: with two import parts already present, the id becomes "ac3".
            sRelId = "ac" & (partMainDok.AlternativeFormatImportParts.Count() + 1)
            Dim dok = partMainDok.Document

            LeerenLetztenAbsatzEntfernen(dok)

            Dim chunk As New AltChunk

            Dim partAltChunk = partMainDok.AddAlternativeFormatImportPart(
                 AlternativeFormatImportPartType.WordprocessingML, sRelId)

            Using fs = System.IO.File.Open(m_sPaketPfad & sPackageOutput, IO.FileMode.Open)

                ' FeedData copies the external file's bytes into the new import part. The file
                ' stream is closed right after.
                partAltChunk.FeedData(fs)
            End Using

            ' The AltChunk element refers to its import part only through this relationship id.
            chunk.Id = sRelId

            dok.Body.InsertAfter(Of AltChunk)(chunk,
                  dok.Body.Elements(Of Paragraph).Last())

            dok.Save()
        End Using

        ErstelltesDok_Oeffnen(m_sPaketPfad & sPackageDok)

    End Sub

#End Region


#Region "Kompatibilitätsmodus festlegen..."


    ''' <summary>
    ''' Sets compatibilityMode in the settings part, covering three cases: no settings part (built
    ''' from an XML string), no compat element (built from objects), or an existing compat element
    ''' (setting added or its value overwritten).
    ''' </summary>
    Private Sub btnKompatibilitätsmodus_Click(sender As Object, e As EventArgs) Handles btnKompatibilitätsmodus.Click

        Dim sPackage As String = "Beispiel25_04_Resultat.docx"
        Dim sCompatibilityModeVersion As String = "15" 'Office 2013

        Using pkg As WordprocessingDocument = WordprocessingDocument.Open(m_sPaketPfad & sPackage, True)

            Dim partMainDok As MainDocumentPart = pkg.MainDocumentPart
            Dim partSettings As DocumentSettingsPart
            partSettings = partMainDok.GetPartsOfType(Of DocumentSettingsPart)().FirstOrDefault()

            If partSettings Is Nothing Then

                partSettings = partMainDok.AddNewPart(Of DocumentSettingsPart)()

                partSettings.Settings = CompatibilityModeSettingErstellen_XML(sCompatibilityModeVersion)
            Else

                Dim einstellungen = partSettings.Settings
                Dim compat As Compatibility = einstellungen.Elements(Of Compatibility)().FirstOrDefault()

                If compat Is Nothing Then

                    compat = New Compatibility

                    CompatibilityModeSettingErstellen_Linq(compat, sCompatibilityModeVersion)

                    einstellungen.Append(compat)

                Else

                    Dim compatSetting As CompatibilitySetting = Nothing

                    compatSetting = compat.Elements(Of CompatibilitySetting)().Where(
                        Function(cs)
                            ' CStr yields the XML name of the enum value, so this matches a
                            ' setting written as w:name='compatibilityMode'.
                            Return CStr(cs.Name) = "compatibilityMode"
                        End Function).FirstOrDefault()

                    If compatSetting Is Nothing Then

                        compatSetting = New CompatibilitySetting

                        compatSettingFestlegen(compatSetting, sCompatibilityModeVersion)

                        compat.Append(compatSetting)

                    Else

                        compatSetting.Val = sCompatibilityModeVersion

                    End If

                End If

            End If

        End Using
        ' There is no explicit Save here. The edits reach the file when End Using disposes the
        ' package, because packages opened for editing save on close by default.
        ErstelltesDok_Oeffnen(m_sPaketPfad & sPackage)

    End Sub

    Private Function CompatibilityModeSettingErstellen_XML(s_Version As String) As Settings

        Dim sUri As String = "http://schemas.microsoft.com/office/word"

        ' Each nested element declares the w namespace again. This is redundant but harmless,
        ' since the declarations repeat the same URI.
        Dim sXML = "<w:settings xmlns:w='" & m_sWordNamensraum & "'><w:compat xmlns:w='" & m_sWordNamensraum & "'><w:compatSetting xmlns:w='" & m_sWordNamensraum &
                   "' w:val='" & s_Version & "' w:uri='" & sUri & "' w:name='compatibilityMode'/></w:compat></w:settings>"

        ' The Settings constructor that takes a string parses it as the element's outer XML.
        Return New Settings(sXML)

    End Function

    Private Sub CompatibilityModeSettingErstellen_Linq(ByRef compat As Compatibility, s_Version As String)

        Dim compatSetting As CompatibilitySetting = New CompatibilitySetting

        compatSettingFestlegen(compatSetting, s_Version)

        compat.Append(compatSetting)

    End Sub

    ''' <summary>
    ''' Used by both object-based paths, so a new setting always gets the same name, version and
    ''' URI.
    ''' </summary>
    Private Sub compatSettingFestlegen(ByRef compatSetting As CompatibilitySetting, s_Version As String)

        compatSetting.Name = New EnumValue(Of CompatSettingNameValues)(CompatSettingNameValues.CompatibilityMode)
        compatSetting.Val = s_Version
        compatSetting.Uri = "http://schemas.microsoft.com/office/word"

    End Sub

#End Region

#Region "Weitere Einstellungen festlegen..."
    ''' <summary>
    ''' Updates the decimal symbol, list separator, default tab stop and zoom, creating any missing
    ''' element. This handler does not open Word, and the changes are saved when End Using disposes
    ''' the package.
    ''' </summary>
    Private Sub btnWeitereEinstellungen_Click(sender As Object, e As EventArgs) Handles btnWeitereEinstellungen.Click


        Dim sPackagePath = "Beispiel25_05_Resultat.docx"


        Dim sTrennzeichen As StringValue = "."
        Dim sTrennzeichenListing As StringValue = ","
        ' Default tab stop in twentieths of a point, the unit the settings schema uses, so 567 is
        ' about one centimetre.
        Dim sTabstop As Int16Value = 567S
        Dim sZoom As StringValue = "100%"

        Using pkgWordDoku As WordprocessingDocument = WordprocessingDocument.Open(m_sPaketPfad & sPackagePath, True)

            Dim partMainDokument = pkgWordDoku.MainDocumentPart

            Dim partSettings = partMainDokument.GetPartsOfType(Of DocumentSettingsPart)().FirstOrDefault()

            If partSettings Is Nothing Then

                partSettings = partMainDokument.AddNewPart(Of DocumentSettingsPart)()
                partSettings.Settings = New Settings

            End If

            Dim einstellungen = partSettings.Settings

            TrennzeichenFestlegen(einstellungen, sTrennzeichen, sTrennzeichenListing)

            TabstoppFestlegen(einstellungen, sTabstop)

            ZoomFestlegen(einstellungen, sZoom)

        End Using

    End Sub

    ''' <summary>
    ''' Each value is set on the first matching element if there is one. Otherwise a new element is
    ''' created by type name and appended.
    ''' </summary>
    Private Sub TrennzeichenFestlegen(einstellungen As Settings, Trennzeichen As StringValue, Listingtrennzeichen As StringValue)

        Dim decimalZeichen = einstellungen.Elements(Of DecimalSymbol)().FirstOrDefault()
        Dim listTrenner = einstellungen.Elements(Of ListSeparator)().FirstOrDefault()

        If decimalZeichen Is Nothing Then

            CreateNewElementWithVal(einstellungen, "DocumentFormat.OpenXml.Wordprocessing.DecimalSymbol", "Val", Trennzeichen)

        Else

            decimalZeichen.Val = Trennzeichen

        End If

        If listTrenner Is Nothing Then

            CreateNewElementWithVal(einstellungen, "DocumentFormat.OpenXml.Wordprocessing.ListSeparator", "Val", Listingtrennzeichen)

        Else

            listTrenner.Val = Listingtrennzeichen

        End If

    End Sub

    Private Sub TabstoppFestlegen(einstellungen As Settings, Tabstopp As Int16Value)

        Dim element = einstellungen.Elements(Of DefaultTabStop)().FirstOrDefault()

        If element Is Nothing Then

            CreateNewElementWithVal(einstellungen, "DocumentFormat.OpenXml.Wordprocessing.DefaultTabStop", "Val", Tabstopp)

        Else

            element.Val = Tabstopp

        End If

    End Sub

    ''' <summary>
    ''' Zoom stores its value in Percent, not Val, so the property name passed on creation differs
    ''' from the other setters.
    ''' </summary>
    Private Sub ZoomFestlegen(einstellungen As Settings, ZoomFaktor As StringValue)

        Dim element = einstellungen.Elements(Of Zoom)().FirstOrDefault()

        If element Is Nothing Then

            CreateNewElementWithVal(einstellungen, "DocumentFormat.OpenXml.Wordprocessing.Zoom", "Percent", ZoomFaktor)

        Else

            element.Percent = ZoomFaktor

        End If

    End Sub

    ''' <summary>
    ''' typName must be the full type name of an element in the SDK assembly. The value must fit the
    ''' property's declared type, for example StringValue or Int16Value. The new element goes at the
    ''' end of the settings, not at its schema position.
    ''' </summary>
    Private Function CreateNewElementWithVal(einstellungen As Settings, typName As String, propName As String, propval As Object) As Object


        ' Looks the type up in the assembly that defines Settings, so typName must be a type from
        ' that same assembly.
        Dim asm = Reflection.Assembly.GetAssembly(einstellungen.[GetType]())
        Dim elementTyp = asm.[GetType](typName)
        ' Activator needs a public parameterless constructor, which the element type must provide.
        Dim neuesElement = Activator.CreateInstance(elementTyp)
        Dim prop = elementTyp.GetProperty(propName)

        ' The value is assigned as an object, so its runtime type must match the property type or
        ' SetValue throws.
        prop.SetValue(neuesElement, propval, Nothing)

        ' Typed as an element, so that Append(ParamArray) adds it: bound late, an element (itself a list of its
        ' children) would go to Append(IEnumerable) and add nothing.
        einstellungen.Append(CType(neuesElement, OpenXmlElement))

        Return neuesElement

    End Function

    Private Sub btnFertig_Click(sender As Object, e As EventArgs) Handles btnFertig.Click

        Me.Close()

    End Sub

#End Region

#End Region

#Region "Enumerationen"
    ''' <summary>
    ''' The values start at 1. A mode of 0, or any value not listed here, falls into Case Else in
    ''' both builders.
    ''' </summary>
    Private Enum Inhalt_Mode
        XML = 1
        LinqSchrittweise = 2
        LinqEinSchritt = 3
    End Enum
#End Region

End Class
