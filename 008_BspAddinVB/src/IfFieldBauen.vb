' Builds a Word IF field code from the task pane's controls and inserts it at the current
' selection. IfFieldInitialisieren must run first: it stores the document, pane and application
' and fills three combo boxes with the document's merge field names. Picking a name in the "then"
' or "else" box splices a MergeField code into the matching text box at the caret. OK assembles
' the IF code, inserts it through FieldTools and updates it. OK and Cancel then hide the pane and
' clear the stored references.
Imports Word = Microsoft.Office.Interop.Word


Public Class IfFieldBauen
    Private m_doc As Word.Document
    Private m_ctp As Microsoft.Office.Tools.CustomTaskPane
    Private wdApp As Word.Application
    Private m_FeldNamenListe As ArrayList

    Public Sub IfFieldInitialisieren(ByVal doc As Word.Document, ByVal ctp As Microsoft.Office.Tools.CustomTaskPane)
        m_doc = doc
        m_ctp = ctp
        wdApp = doc.Application
        ' The same list feeds all three boxes: cboFeldname1 picks the field being tested, and the
        ' other two insert fields into the clause texts.
        m_FeldNamenListe = FieldTools.MergeFieldListeHolen(m_doc)
        Me.cboFeldname1.Items.AddRange(m_FeldNamenListe.ToArray)
        Me.cboDann.Items.AddRange(m_FeldNamenListe.ToArray)
        Me.cboSonst.Items.AddRange(m_FeldNamenListe.ToArray)
    End Sub

    ''' <summary>
    ''' Only cboDann and cboSonst are wired here. The Select on the control's Name routes the code
    ''' to the matching text box, and any other name does nothing.
    ''' </summary>
    Private Sub cboFeldnamenListe_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDann.SelectedIndexChanged, cboSonst.SelectedIndexChanged
        Dim cbo As ComboBox = CType(sender, ComboBox)

        Dim MergeFieldCode As String = MergeFieldText(cbo)

        Select Case cbo.Name
            Case "cboDann"
                Me.txtDann.Text = TextKlauselZusammenstellen(Me.txtDann, MergeFieldCode)

            Case "cboSonst"
                Me.txtSonst.Text = TextKlauselZusammenstellen(Me.txtSonst, MergeFieldCode)

            Case Else
                'nichts unternehmen
        End Select
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        IfFunktionEinfügen()
        ' The order matters: insertion uses wdApp, which ReleaseTaskPane sets to Nothing.
        ReleaseTaskPane()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ReleaseTaskPane()
    End Sub

    Private Sub ReleaseTaskPane()
        m_ctp.Visible = False
        m_ctp = Nothing
        m_doc = Nothing
        wdApp = Nothing
    End Sub

    ''' <summary>
    ''' Inserts FeldText at the caret without replacing any selected text. For example, with text
    ''' "Hallo Welt", caret 6 and the field "{ MergeField Name }", the result is "Hallo { MergeField
    ''' Name }Welt". At caret 0 the field is put in front of the text.
    ''' </summary>
    Private Function TextKlauselZusammenstellen(ByVal control As TextBox, ByVal FeldText As String) As String
        Dim rueckgabe As String = ""
        Dim einfügenPos As Integer = control.SelectionStart
        rueckgabe = control.Text
        If einfügenPos > 0 Then
            rueckgabe = rueckgabe.Substring(0, einfügenPos) + FeldText + rueckgabe.Substring(einfügenPos)
        Else
            rueckgabe = FeldText + rueckgabe.Substring(einfügenPos)
        End If
        Return rueckgabe
    End Function

    Private Function MergeFieldText(ByVal ActionControl As System.Windows.Forms.Control) As String
        Dim MergeFieldCode As String = ""
        Try
            MergeFieldCode = "{ MergeField " & ActionControl.Text & " }"
        Catch ex As Exception
            ' After the message an empty string is returned.
            MessageBox.Show(ex.Message)
        End Try
        Return MergeFieldCode
    End Function

    Public Sub IfFunktionEinfügen()
        Dim IfRange As Word.Range
        ' The field goes at the application's current selection, not a range taken from m_doc.
        IfRange = wdApp.Selection.Range
        Dim IfCode As String = IfFeldCodeZusammensetzen()
        IfRange = FieldTools.FeldCodeEinfuegen(IfCode, IfRange)
        ' Updating computes the new field's result.
        IfRange.Fields.Update()
    End Sub

    ''' <summary>
    ''' For example, with field Ort, "Gleich", Berlin, then A and else B, the result is { If "{
    ''' Mergefield Ort }" = "Berlin" "A" "B" }.
    ''' </summary>
    Public Function IfFeldCodeZusammensetzen() As String
        Dim Rueckgabe As String = ""
        Try
            'Zusammensetzen
            ' "Ist leer" and "Ist nicht leer" compare with an empty text, whatever the box holds.
            Rueckgabe = "{ If " & Chr(34) & "{ Mergefield " & Me.cboFeldname1.Text & " }" & Chr(34) & " " & VergleichSymbolHolen(Me.cboVergleich.Text) & " " & Chr(34) & If(Me.cboVergleich.Text.StartsWith("Ist "), "", Me.txtVergleichenMit.Text) & Chr(34) _
                                & " " & Chr(34) & Me.txtDann.Text & Chr(34) & " " & Chr(34) & Me.txtSonst.Text & Chr(34) & " }"
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return Rueckgabe
    End Function

    ''' <summary>
    ''' Maps the German comparison labels to Word operators. The two "Ist" labels reuse = and
    ''' &lt;&gt; and are compared against an empty text, and an unknown label yields an empty
    ''' operator.
    ''' </summary>
    Private Function VergleichSymbolHolen(ByVal symbol As String) As String
        Dim fRückgabe As String = ""
        Select Case symbol
            Case "Gleich"
                fRückgabe = "="

            Case "Ungleich"
                fRückgabe = "<>"

            Case "Größer als"
                fRückgabe = ">"

            Case "Kleiner als"
                fRückgabe = "<"

            Case "Kleiner oder gleich"
                fRückgabe = "<="

            Case "Größer oder gleich"
                fRückgabe = ">="

            Case "Ist leer"
                fRückgabe = "="

            Case "Ist nicht leer"
                fRückgabe = "<>"

            Case Else
                'keine Aktion

        End Select

        Return fRückgabe
    End Function
End Class
