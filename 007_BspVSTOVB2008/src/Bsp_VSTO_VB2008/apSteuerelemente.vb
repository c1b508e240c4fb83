Imports Microsoft.Office.Interop.Word


Namespace Bsp_VSTO_VB2008
Public Class apSteuerelemente

    Private dvComboList As DataView

    Private Sub btnSchliessen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSchliessen.Click
        Dim blnMPSaved As Boolean = True
        ' Saved is read before the panel is hidden, so only changes made earlier count; resetting
        ' it afterwards is limited to a template that was already saved, so real pending changes
        ' still prompt.
        Dim objTemp As Template = Globals.ThisDocument.ThisApplication.NormalTemplate
        'NormalTemplate.Saved wäre für Bindung an Word nicht hier nicht erforderlich, der Word-Text für das Speichern der Änderungen könnte aber nicht an die Benutzeranwendung angepasst werden.
        'Deshalb zunächst noch in neue booleansche Variable speichern
        blnMPSaved = objTemp.Saved

        ' Visible-Eigenschaft der Aktionsbereichssteuerung auf Falsch festlegen
        Globals.ThisDocument.tp.Visible = False

        ' Speicherung der Vorlage verhindern, wenn blnMPSaved=True
        If blnMPSaved Then objTemp.Saved = True
    End Sub

    Private Sub btnDatenUebernehmen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDatenUebernehmen.Click
        ' Inhaltssteuerelemente füllen:
        Dim strValue As String
        With Globals.ThisDocument
            .ptCC_Empfänger.Text = Me.KontaktpersonTextBox.Text
            .ptCC_Adresse.Text = Me.StraßeTextBox.Text
            .ptCC_PLZ.Text = Me.PLZTextBox.Text
            .ptCC_Ort.Text = Me.OrtTextBox.Text
            .ptCC_Land.Text = Me.LandTextBox.Text

            strValue = Me.RegionTextBox.Text
            ' An empty region hides the control's range instead of clearing it, so earlier text
            ' remains but is not shown.
            If strValue.Length > 0 Then
                ' Unhide before writing so the new text shows.
                .ptCC_Region.Range.Font.Hidden = 0
                .ptCC_Region.Range.Text = strValue
            Else
                .ptCC_Region.Range.Font.Hidden = True
            End If
        End With


    End Sub

End Class
End Namespace
