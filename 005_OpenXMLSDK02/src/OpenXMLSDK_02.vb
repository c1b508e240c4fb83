Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml
Imports System.IO ' für DokumentEndung Hochstufen

Public Class OpenXMLSDK_02

    ''' <summary>
    ''' This is the start folder for the first file dialog. It is replaced after each successful
    ''' choice.
    ''' </summary>
    Private startPfad As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    Private meldung As String = ""
    Private dateiWurdeBearbeitet As Boolean = True

    Private Sub btnTeileKopieren_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTeileKopieren.Click
        Dim sPfadQuelle As String = txtQuelle_Pfad.Text
        Dim sPfadZiel As String = txtZiel_Pfad.Text
        Dim DokTyp As DocumentFormat.OpenXml.WordprocessingDocumentType = Nothing
        Dim weitermachenMitMakro As Boolean = False
        meldung = ""
        ' Both fields are shared with the helper methods, which append to meldung and clear
        ' dateiWurdeBearbeitet, so they are reset at the start of every run.
        dateiWurdeBearbeitet = True
        txtMeldungen.Text = meldung

        'Quell- und Zieldokument öffnen
        Try
            Using pkgSource As WordprocessingDocument = WordprocessingDocument.Open(sPfadQuelle, False)

                'Quelle prüfen, ob es überhaupt als Quelle für den Kopiervorgang verwendet werden kann.
                If pkgSource.DocumentType <> WordprocessingDocumentType.MacroEnabledDocument And pkgSource.DocumentType <> WordprocessingDocumentType.MacroEnabledTemplate Then
                    txtMeldungen.Text = "Das Quelle-Dokument enthält keine Makros. Es ist keine *.docm oder *.dotm Datei."
                    Exit Sub  ' Sub verlassen, da Quelle keine Makros enthält, weil kein korrekter Dokumenttyp angegeben ist.
                End If

                'Vorbereitung: Hole RibbonPart, Vba und RibbonBackStage der Quelle
                Dim ribbonExtensibilityPartQuelle As RibbonExtensibilityPart = pkgSource.RibbonExtensibilityPart
                Dim ribbonAndBackstageCustomizationsPartQuelle As RibbonAndBackstageCustomizationsPart = pkgSource.RibbonAndBackstageCustomizationsPart
                Dim MainDocumentPartQuelle As MainDocumentPart = pkgSource.MainDocumentPart
                Dim VbaProjectPartQuelle As VbaProjectPart = MainDocumentPartQuelle.VbaProjectPart

                'Vorbereitung: Zieldokument erstmal die Erlaubnis geben, Makros zu speichern.
                'Dieser Zustand wird aber nur gespeichert, wenn eine Makrokopie wirklich stattfindet!
                ' The target is changed in memory and written back only at the end, so a cancel leaves
                ' the file as it was.
                Dim zielDaten As New MemoryStream()
                Dim zielBytes As Byte() = File.ReadAllBytes(sPfadZiel)
                zielDaten.Write(zielBytes, 0, zielBytes.Length)
                Using pkgTarget As WordprocessingDocument = WordprocessingDocument.Open(zielDaten, True)

                    ' DokTyp keeps the type from before FuerMakrosBefaehigen runs, so
                    ' DateiEndungAnpassen can still tell a document from a template. For example,
                    ' Document leads to "docm".
                    DokTyp = pkgTarget.DocumentType
                    weitermachenMitMakro = FuerMakrosBefaehigen(pkgTarget, DokTyp)

                    'falls noch kein Ribbon für 2007 in der Quelle gab... vergiss es... aber nicht bei 2010, vielleicht nur da
                    If Not (ribbonExtensibilityPartQuelle Is Nothing) Then
                        ' Cancel in a helper returns False and leaves this Sub at once. Later parts
                        ' are not copied, the target is not written back, no rename happens, and the
                        ' success text at the end is not shown.
                        If Ribbon2007Ersetzen(pkgTarget, ribbonExtensibilityPartQuelle) = False Then Exit Sub 'abbrechen, falls der Benutzer das so will
                    End If

                    If Not (ribbonAndBackstageCustomizationsPartQuelle Is Nothing) Then
                        If Ribbon2010Ersetzen(pkgTarget, ribbonAndBackstageCustomizationsPartQuelle) = False Then Exit Sub 'abbrechen, falls der Benutzer das so will
                    End If

                    If Not (VbaProjectPartQuelle Is Nothing) Then
                        If VbaProjectErsetzen(pkgTarget, VbaProjectPartQuelle) = False Then Exit Sub 'abbrechen, falls der Benutzer das so will
                    End If

                End Using 'Zieldokument abschließen
                File.WriteAllBytes(sPfadZiel, zielDaten.ToArray())

            End Using 'Quelldokument abschließen
        Catch ex As Exception
            ' An empty or wrong path, or a file that is no Word document, cannot be opened.
            txtMeldungen.Text = "Die Bearbeitung des Dokuments ist fehlgeschlagen: " + ex.Message
            Exit Sub
        End Try

        'Dateiendung nur anpassen, wenn der Dokumenttyp geändert wurde.
        If weitermachenMitMakro = False Then
            ' This runs only after both Using blocks have closed the packages, because the target
            ' file cannot be moved while it is still open. A No answer on a prompt keeps that part
            ' only: the target was saved macro-enabled all the same, so it gets the new extension.
            DateiEndungAnpassen(DokTyp, sPfadZiel)
        End If

        meldung = "Die Bearbeitung des Dokuments wurde erfolgreich abgeschlossen! " + meldung
        txtMeldungen.Text = meldung
    End Sub

    Private Function Ribbon2007Ersetzen(ByVal pkg As WordprocessingDocument,
                                        ByVal partQuelle As RibbonExtensibilityPart) As Boolean

        Dim ergDialog As System.Windows.Forms.DialogResult = Nothing
        Dim weitermachenMitKopieren As Boolean = True

        Dim ribbonExtensibilityPartZiel As RibbonExtensibilityPart = pkg.RibbonExtensibilityPart

        ' The caller never passes partQuelle as Nothing. Only the presence of a target part
        ' decides between asking the user and simply adding the part.
        If Not (ribbonExtensibilityPartZiel Is Nothing) And Not (partQuelle Is Nothing) Then

            ergDialog = MessageBox.Show("Das Ziel Dokument enthält bereits ein Ribbon für Version 2007. " +
                                        "Wollen Sie es trotzdem ersetzen?", "Ribbon & VBA kopieren", _
                                        MessageBoxButtons.YesNoCancel)
            'Ja = 6 bzw. Yes
            'Nein = 7 bzw. No
            'Abbrechen = 2 bzw. Cancel

            Select Case ergDialog
                Case System.Windows.Forms.DialogResult.Yes
                    ribbonExtensibilityPartZiel.FeedData(partQuelle.GetStream())
                    meldung = meldung + "Das 2007 Menüband wurde ersetzt. "
                Case System.Windows.Forms.DialogResult.No
                    ' No keeps the existing target part and clears dateiWurdeBearbeitet.
                    dateiWurdeBearbeitet = False
                    meldung = meldung + "Das 2007 Menüband wurde auf Wunsch des Benutzers nicht ersetzt. "
                Case System.Windows.Forms.DialogResult.Cancel
                    dateiWurdeBearbeitet = False
                    ' Cancel writes the box directly instead of appending to meldung, because the
                    ' caller exits before meldung would be shown.
                    txtMeldungen.Text = "Der Vorgang wurde abgebrochen, weil das 2007 Menüband nicht ersetzt werden sollte. "
                    weitermachenMitKopieren = False
            End Select
        Else
            If ribbonExtensibilityPartZiel Is Nothing Then
                ribbonExtensibilityPartZiel = pkg.AddRibbonExtensibilityPart()
                ribbonExtensibilityPartZiel.FeedData(partQuelle.GetStream())
            End If
        End If

        Return weitermachenMitKopieren

    End Function

    Private Function Ribbon2010Ersetzen(ByVal pkg As WordprocessingDocument,
                                        ByVal partQuelle As RibbonAndBackstageCustomizationsPart) As Boolean

        Dim ergDialog As System.Windows.Forms.DialogResult = Nothing
        Dim weitermachenMitKopieren As Boolean = True

        Dim ribbonAndBackstageCustomizationsPartZiel As RibbonAndBackstageCustomizationsPart = pkg.RibbonAndBackstageCustomizationsPart

        ' Unlike the 2007 variant, the source part is tested only in the else branch. The caller
        ' already guarantees it is not Nothing.
        If Not (ribbonAndBackstageCustomizationsPartZiel Is Nothing) Then

            ergDialog = MessageBox.Show("Das Ziel Dokument enthält bereits ein Ribbon für Version 2010. " +
                                        "Wollen Sie es trotzdem ersetzen?", "Ribbon & VBA kopieren", _
                                        MessageBoxButtons.YesNoCancel)
            'Ja = 6 bzw. Yes
            'Nein = 7 bzw. No
            'Abbrechen = 2 bzw. Cancel

            Select Case ergDialog
                Case System.Windows.Forms.DialogResult.Yes
                    ribbonAndBackstageCustomizationsPartZiel.FeedData(partQuelle.GetStream())
                    meldung = meldung + "Das 2010 Menüband wurde ersetzt. "
                Case System.Windows.Forms.DialogResult.No
                    dateiWurdeBearbeitet = False
                    meldung = meldung + "Das 2010 Menüband wurde auf Wunsch des Benutzers nicht ersetzt. "
                Case System.Windows.Forms.DialogResult.Cancel
                    dateiWurdeBearbeitet = False
                    txtMeldungen.Text = "Der Vorgang wurde abgebrochen, weil das 2010 Menüband nicht ersetzt werden sollte. "
                    weitermachenMitKopieren = False
            End Select

        Else
            If ribbonAndBackstageCustomizationsPartZiel Is Nothing And Not (partQuelle Is Nothing) Then
                ribbonAndBackstageCustomizationsPartZiel = pkg.AddRibbonAndBackstageCustomizationsPart()
                ribbonAndBackstageCustomizationsPartZiel.FeedData(partQuelle.GetStream())
            End If
        End If

        Return weitermachenMitKopieren

    End Function

    Private Function VbaProjectErsetzen(ByVal pkg As WordprocessingDocument,
                                        ByVal partQuelle As VbaProjectPart) As Boolean

        Dim ergDialog As System.Windows.Forms.DialogResult = Nothing
        Dim weitermachenMitKopieren As Boolean = True

        Dim mainDocumentPartZiel As MainDocumentPart = pkg.MainDocumentPart
        Dim vbaProjectPartZiel As VbaProjectPart = mainDocumentPartZiel.VbaProjectPart
        Dim vbaDataPartQuelle As VbaDataPart = partQuelle.VbaDataPart
        Dim vbaDataPartZiel As VbaDataPart = Nothing

        'Wenn es ein VbaProject im Dokument gibt.
        If Not (vbaProjectPartZiel Is Nothing) Then

            ergDialog = MessageBox.Show("Das Ziel Dokument enthält bereits ein VBA-Projekt. " +
                                       "Wollen Sie es trotzdem ersetzen?", "Ribbon & VBA kopieren", _
                                       MessageBoxButtons.YesNoCancel)
            'Ja = 6 bzw. Yes
            'Nein = 7 bzw. No
            'Abbrechen = 2 bzw. Cancel

            Select Case ergDialog
                ' Yes overwrites the project stream in place and then copies the data part, if the
                ' source has one.
                Case System.Windows.Forms.DialogResult.Yes

                    'Wenn der Benutzer es so will, wird das VBA ersetzt
                    vbaProjectPartZiel.FeedData(partQuelle.GetStream())

                    If Not (vbaDataPartQuelle Is Nothing) Then  ' Wenn es Quelle Datenanteil gibt
                        vbaDataPartZiel = vbaProjectPartZiel.VbaDataPart ' Hole Ziel DatenPart
                        If (vbaDataPartZiel Is Nothing) Then ' Wenn es in Ziel keinen DatenPart gibt, erstell einen
                            vbaDataPartZiel = vbaProjectPartZiel.AddNewPart(Of VbaDataPart)()
                        End If
                        vbaDataPartZiel.FeedData(vbaDataPartQuelle.GetStream()) ' Fülle Daten
                    End If
                    meldung = meldung + "Das VBA Projekt wurde ersetzt. "

                Case System.Windows.Forms.DialogResult.No
                    dateiWurdeBearbeitet = False
                    meldung = meldung + "Das VBA Projekt wurde auf Wunsch des Benutzers nicht ersetzt. "
                Case System.Windows.Forms.DialogResult.Cancel
                    dateiWurdeBearbeitet = False
                    txtMeldungen.Text = "Der Vorgang wurde abgebrochen, weil das VBA Projekt nicht ersetzt werden sollte. "
                    weitermachenMitKopieren = False
            End Select

        Else
            If (vbaProjectPartZiel Is Nothing) Then
                'Wenn Ziel kein VbaProjekt hat, aber die Quelle schon, kann einfach kopiert werden
                vbaProjectPartZiel = pkg.MainDocumentPart.AddNewPart(Of VbaProjectPart)()
                vbaProjectPartZiel.FeedData(partQuelle.GetStream())

                If Not (vbaDataPartQuelle Is Nothing) Then 'falls die Quelle daten enthält

                    ' A freshly added project part has no data part yet, so one is always created
                    ' here.
                    vbaDataPartZiel = vbaProjectPartZiel.AddNewPart(Of VbaDataPart)()
                    vbaDataPartZiel.FeedData(vbaDataPartQuelle.GetStream())

                End If
            End If

        End If

        Return weitermachenMitKopieren

    End Function

    Private Function FuerMakrosBefaehigen(ByVal pkg As WordprocessingDocument,
                                          ByVal DokTyp As WordprocessingDocumentType) As Boolean

        ' Returns False only when the type was switched here (Document or Template). A target that
        ' is already macro-enabled keeps its type and yields True. The caller reads False as "the
        ' extension must change".
        Dim makroKopieErfolgt As Boolean = True

        Select Case DokTyp
            Case WordprocessingDocumentType.Document
                pkg.ChangeDocumentType(WordprocessingDocumentType.MacroEnabledDocument)
                makroKopieErfolgt = False
            Case WordprocessingDocumentType.Template
                pkg.ChangeDocumentType(WordprocessingDocumentType.MacroEnabledTemplate)
                makroKopieErfolgt = False
        End Select
        Return makroKopieErfolgt
    End Function

    Private Sub DateiEndungAnpassen(ByVal DokTyp As WordprocessingDocumentType,
                               ByVal sPfadZiel As String)
        Dim endung As String = ""
        If DokTyp = WordprocessingDocumentType.Document Then
            endung = "docm"
        ElseIf DokTyp = WordprocessingDocumentType.Template Then
            endung = "dotm"
        End If

        ' This is reached only for Document or Template, so endung is never empty here. For
        ' example, "Brief.docx" becomes "Brief.docm" in the same folder.
        Dim sNeuerPfadUndName As String = Path.ChangeExtension(sPfadZiel, endung)

        ' A file with the new name is never overwritten. The target then keeps its macro-enabled
        ' content under its old extension, and the user has to rename it.
        If File.Exists(sNeuerPfadUndName) Then
            MessageBox.Show("Der Dateiname " + sNeuerPfadUndName + " ist schon vorhanden. " +
                            "Sie müssen die Ziel-Datei manuell in *.docm bzw. *.dotm umbenennen.")
        Else
            Dim fi As New FileInfo(sPfadZiel)
            fi.MoveTo(sNeuerPfadUndName)
            meldung += "Die Ziel-Datei wurde in " + sNeuerPfadUndName + " umbenannt. "
        End If
    End Sub


    Private Sub btnDurchsuchenQuelle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDurchsuchenQuelle.Click
        Dim sDateiPfad As String = GetDateiPfad()

        txtMeldungen.Text = ""
        If sDateiPfad.Length > 0 Then
            txtQuelle_Pfad.Text = sDateiPfad
        Else
            txtMeldungen.Text = "Keine Quelldatei wurde ausgewählt!"
        End If
    End Sub

    Private Sub btnDurchsuchenZiel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDurchsuchenZiel.Click
        Dim sDateiPfad As String = GetDateiPfad()

        txtMeldungen.Text = ""
        If sDateiPfad.Length > 0 Then
            txtZiel_Pfad.Text = sDateiPfad
        Else
            txtMeldungen.Text = "Keine Zieldatei wurde ausgewählt!"
        End If
    End Sub

    Private Function GetDateiPfad()
        Dim ofdGetDotm As New Windows.Forms.OpenFileDialog()

        With ofdGetDotm
            .Title = "Officedatei auswählen"
            .InitialDirectory = startPfad
            .Filter = "Word Dokumente (*.docx;*.docm;*.dotx;*.dotm)|*.docx;*.docm;*.dotx;*.dotm|" +
                      "Excel Arbeitsmappen (*.xlsx;*.xlsm;*.xltx;*.xltm)|*.xlsx;*.xlsm;*.xltx;*.xltm|" +
                      "PowerPoint Präsentationen (*.pptx;*.pptm;*.potx;*.potm)|*.pptx;*.pptm;*.potx;*.potm"

            ' Any result other than Cancel counts as a choice. An empty string signals that
            ' nothing was chosen, which the callers test by length.
            If .ShowDialog() <> System.Windows.Forms.DialogResult.Cancel Then
                ' The folder of the last chosen file becomes the start folder for the next dialog,
                ' for source and target alike.
                startPfad = Path.GetDirectoryName(ofdGetDotm.FileName)
                Return .FileName
            Else
                Return String.Empty
            End If
        End With
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Close()
    End Sub

End Class
