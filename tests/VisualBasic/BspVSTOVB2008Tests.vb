Imports System.Reflection
Imports System.Windows.Forms
Imports Word = Microsoft.Office.Interop.Word

''' <summary>007_BspVSTOVB2008: the letter customization in both versions, loaded by the Word host on its template as ./run does.</summary>
Public Class BspVSTOVB2008Tests

    ''' <summary>
    ''' Entry type names: each selects the ThisDocument class of one version of the customization.
    ''' </summary>
    Private Const V2008 As String = "Bsp_VSTO_VB2008.ThisDocument"
    Private Const V2005 As String = "Bsp_VSTO_VB.ThisDocument"

    Private Shared Function StartHost(entry As String, Optional document As String = Nothing) As WordHost.Host
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        ' Without a document, V2005 opens Brief2005.dotx and every other entry opens Brief.dotx. A
        ' passed file, such as one saved by an earlier host, takes precedence.
        Dim host As New WordHost.Host("App.dll", If(document, If(entry = V2005, "C:/Beispiele/Brief2005.dotx", "C:/Beispiele/Brief.dotx")), entry)
        ' The host is started with no answers prepared, and Assert.Empty fails the test if loading
        ' shows any dialog.
        Using mb As New MessageBoxes()
            host.Start()
            Assert.Empty(mb.Texts)
        End Using
        Return host
    End Function

    ''' <summary>Closes Word; the write-once Globals of the loaded customization are emptied for the next load.</summary>
    Private Shared Sub Quit(host As WordHost.Host)
        host.Word.Quit(Word.WdSaveOptions.wdDoNotSaveChanges)
        ' The Globals type is found from the customization's own namespace, so one Quit serves
        ' both versions.
        Dim globals = host.Customization.GetType().Assembly.GetType(host.Customization.GetType().Namespace & ".Globals")
        For Each name In {"_ThisDocument", "_factory", "_ThisRibbonCollection"}
            ' ?. skips a field name the loaded version's Globals does not declare instead of
            ' throwing.
            globals.GetField(name, BindingFlags.NonPublic Or BindingFlags.Static)?.SetValue(Nothing, Nothing)
        Next
    End Sub

    Private Shared Function Find(host As WordHost.Host, name As String) As Control
        Return host.Window.Controls.Find(name, True).Single()
    End Function

    ''' <summary>A person's click on a host button (ribbon toggle, toolbar button).</summary>
    Private Shared Sub Click(control As Control)
        ' Toolbar buttons are check boxes without PerformClick, so the protected OnClick is
        ' invoked to raise Click.
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {EventArgs.Empty})
    End Sub

    Private Shared Function ToolbarButton(host As WordHost.Host, caption As String) As CheckBox
        ' Single throws when no button, or more than one, on the toolbars has the caption.
        Return Find(host, "toolbars").Controls.OfType(Of CheckBox)().Single(Function(b) b.Text = caption)
    End Function

    Private Shared Sub PickCustomer(host As WordHost.Host, contact As String)
        Dim combo = CType(Find(host, "KontaktpersonComboBox"), ComboBox)
        ' GetItemText gives each item's displayed text, so the customer is matched by what the
        ' user sees. First throws when no item shows the contact.
        combo.SelectedIndex = Enumerable.Range(0, combo.Items.Count).First(Function(i) combo.GetItemText(combo.Items(i)) = contact)
    End Sub

    Private Shared Function Lines(host As WordHost.Host) As String()
        ' Word ends each paragraph with a CR, so element i is paragraph i + 1, and an empty
        ' element follows the last mark.
        Return host.Document.Content.Text.Split(ControlChars.Cr)
    End Function

    Private Shared Function PaneShown(host As WordHost.Host) As Boolean
        ' SyncOfficeUi runs first so that Word's Document Actions task pane and the window's
        ' control both reflect the last change. The assert then requires both to agree.
        host.SyncOfficeUi()
        Assert.Equal(host.Word.TaskPanes(Word.WdTaskPanes.wdTaskPaneDocumentActions).Visible, Find(host, "documentActions").Visible)
        Return Find(host, "documentActions").Visible
    End Function

    ''' <summary>The user puts the cursor in the Word window at the end of the bookmark (or at the start of the text).</summary>
    Private Shared Sub PutCursor(host As WordHost.Host, bookmark As String)
        ' A bookmark that does not exist, such as "(Textanfang)", puts the cursor at position 0.
        Dim pos = If(host.Document.Bookmarks.Exists(bookmark), host.Document.Bookmarks(bookmark).End, 0)
        ' The cursor is placed through the window's non-public Choose, as a user's click would
        ' place it, rather than by setting Word's selection directly.
        host.Window.GetType().GetMethod("Choose", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(host.Window, {pos, pos})
    End Sub

    Private Shared Function BookmarkText(host As WordHost.Host, name As String) As String
        Return host.Document.Bookmarks(name).Range.Text
    End Function

    Private Shared Function TempFile() As String
        ' The "N" format gives 32 hex digits without hyphens, so each call names a new file in the
        ' temp folder.
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".docx")
    End Function

    <Fact>
    Public Sub Opening_lists_the_customers_by_contact_and_picking_one_fills_the_boxes()
        Dim host = StartHost(V2008)
        Try
            Assert.True(PaneShown(host))
            Dim combo = CType(Find(host, "KontaktpersonComboBox"), ComboBox)
            ' The customers are listed by contact person in alphabetical order.
            Assert.Equal({"Elizabeth Lincoln", "Maria Anders", "Peter Franken", "Sven Ottlieb"}, combo.Items.Cast(Of Object)().Select(Function(x) combo.GetItemText(x)))
            PickCustomer(host, "Peter Franken")
            Assert.Equal("Frankenversand", Find(host, "FirmaTextBox").Text)
            Assert.Equal("80805", Find(host, "PLZTextBox").Text)
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Uebernehmen_writes_the_customer_into_the_content_controls_and_hides_an_empty_region()
        Dim host = StartHost(V2008)
        Try
            PickCustomer(host, "Peter Franken")
            CType(Find(host, "btnDatenUebernehmen"), Button).PerformClick()
            ' Skip(1) passes over the first paragraph. The next five are contact, street, PLZ with
            ' Ort, region and country.
            Assert.Equal({"Peter Franken", "Berliner Platz 43", "80805 München", "Bayern", "Deutschland"}, Lines(host).Skip(1).Take(5))
            ' Font.Hidden 0 means visible, and -1 (Word's True) means hidden.
            Assert.Equal(0, host.Document.Paragraphs(5).Range.Font.Hidden)
            PickCustomer(host, "Maria Anders")
            CType(Find(host, "btnDatenUebernehmen"), Button).PerformClick()
            Assert.Equal({"Maria Anders", "Obere Str. 57", "12209 Berlin", "Bayern", "Deutschland"}, Lines(host).Skip(1).Take(5))
            ' Maria Anders has no region, so the region paragraph is hidden while it still reads
            ' "Bayern" from the previous customer.
            Assert.Equal(-1, host.Document.Paragraphs(5).Range.Font.Hidden)
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Schliessen_hides_the_pane_and_the_ribbon_toggle_shows_and_hides_it()
        Dim host = StartHost(V2008)
        Try
            CType(Find(host, "btnSchliessen"), Button).PerformClick()
            Assert.False(PaneShown(host))
            Click(Find(host, "tglDokumentAktionen"))
            Assert.True(PaneShown(host))
            Click(Find(host, "tglDokumentAktionen"))
            Assert.False(PaneShown(host))
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub VSTO_entfernen_removes_the_customization_and_hides_the_group()
        Dim host = StartHost(V2008)
        Try
            ' The two custom document properties exist only while the customization is attached.
            Assert.Equal(2, host.Document.CustomDocumentProperties.Count)
            CType(Find(host, "btnVSTOEntfernen"), Button).PerformClick()
            ' Syncs the UI so the group's visibility reflects the removal.
            host.SyncOfficeUi()
            Assert.False(Find(host, "grpBsp_VSTO").Visible)
            Assert.Equal(0, host.Document.XMLSchemaReferences.Count)
            Assert.Equal(0, host.Document.CustomDocumentProperties.Count)
            ' The actions pane is emptied along with the schema reference and the properties.
            Assert.Empty(Find(host, "ActionsPane").Controls.Cast(Of Control)())
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Saving_caches_the_control_texts_and_reopening_restores_them()
        Dim file = TempFile()
        Dim host = StartHost(V2008)
        Try
            ' Before any customer is taken, the cache holds the default recipient text.
            Assert.Equal("Empfänger nicht bekannt", host.Customization.CachedEmpfänger)
            PickCustomer(host, "Maria Anders")
            CType(Find(host, "btnDatenUebernehmen"), Button).PerformClick()
            host.Document.SaveAs(file)
            host.Save()
        Finally
            Quit(host)
        End Try
        ' Reopens the saved file with the same entry, so the customization reads back the cached
        ' values.
        host = StartHost(V2008, file)
        Try
            Assert.Equal("Maria Anders", host.Customization.CachedEmpfänger)
            Assert.Equal("Berlin", host.Customization.CachedOrt)
            Assert.Equal("Betreff", host.Customization.CachedBetreff)
            Assert.Equal("Maria Anders", Lines(host)(1))
            Assert.True(PaneShown(host))
        Finally
            Quit(host)
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub Speichern_cancelled_in_the_save_dialog_leaves_the_new_letter_open_and_unsaved()
        Dim host = StartHost(V2008)
        Try
            ' Cancel answers the save dialog, and Single requires that no other dialog appears.
            Using mb As New MessageBoxes(DialogResult.Cancel)
                CType(Find(host, "save"), Button).PerformClick()
                Assert.Single(mb.Texts)
            End Using
            ' The letter was never saved, so it still has no full name, and it stays the only open
            ' document.
            Assert.Null(host.Document.FullName)
            Assert.Equal(1, host.Word.Documents.Count)
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Version2005_closing_the_document_shuts_the_customization_down_and_deletes_its_toolbar()
        Dim host = StartHost(V2005)
        Try
            host.Document.Close(Word.WdSaveOptions.wdDoNotSaveChanges)
            ' Closing the document shuts the customization down, which removes its toolbar from
            ' Word's command bars.
            Assert.DoesNotContain("Bsp_VSTO_VB", host.Word.CommandBars.Cast(Of Microsoft.Office.Core.CommandBar)().Select(Function(b) b.Name))
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Version2005_toolbar_button_toggles_the_pane_and_shows_its_state()
        Dim host = StartHost(V2005)
        Try
            Assert.True(PaneShown(host))
            ' The Aufgabenbereich button is checked while the pane is shown and follows each
            ' toggle.
            Assert.True(ToolbarButton(host, "Aufgabenbereich").Checked)
            Click(ToolbarButton(host, "Aufgabenbereich"))
            Assert.False(PaneShown(host))
            Assert.False(ToolbarButton(host, "Aufgabenbereich").Checked)
            Click(ToolbarButton(host, "Aufgabenbereich"))
            Assert.True(PaneShown(host))
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Version2005_In_normales_Dok_umwandeln_removes_the_customization_and_disables_the_toolbar()
        Dim host = StartHost(V2005)
        Try
            Click(ToolbarButton(host, "In normales Dok umwandeln"))
            host.SyncOfficeUi()
            Assert.Equal(0, host.Document.XMLSchemaReferences.Count)
            Assert.Equal(0, host.Document.CustomDocumentProperties.Count)
            ' After the customization is removed, the pane button is disabled and the pane holds
            ' no controls.
            Assert.False(ToolbarButton(host, "Aufgabenbereich").Enabled)
            Assert.Empty(Find(host, "ActionsPane").Controls.Cast(Of Control)())
        Finally
            Quit(host)
        End Try
    End Sub

    ''' <summary>Leaving a bookmark for one made before it raises its Selected first, for one made after it its Deselected first.</summary>
    <Fact>
    Public Sub Version2005_a_selected_bookmark_is_lengthened_so_typed_text_stays_inside_and_leaving_shortens_it()
        Dim host = StartHost(V2005)
        Try
            PutCursor(host, "bkmEmpfänger")
            ' With the cursor at its end, the bookmark is lengthened over the paragraph mark, so
            ' text typed there becomes part of it.
            Assert.Equal("Empfänger" & vbCr, BookmarkText(host, "bkmEmpfänger"))
            host.Word.Selection.TypeText(" Meier")
            PutCursor(host, "bkmAdresse")
            ' Moving to bkmAdresse shortens bkmEmpfänger to exclude the mark again, and lengthens
            ' bkmAdresse.
            Assert.Equal("Empfänger Meier", BookmarkText(host, "bkmEmpfänger"))
            Assert.Equal("Adresse" & vbCr, BookmarkText(host, "bkmAdresse"))
            PutCursor(host, "bkmEmpfänger")
            ' Going back to the earlier bookmark shortens bkmAdresse before bkmEmpfänger is
            ' lengthened, as the summary describes.
            Assert.Equal("Adresse", BookmarkText(host, "bkmAdresse"))
            Assert.Equal("Empfänger Meier" & vbCr, BookmarkText(host, "bkmEmpfänger"))
            PutCursor(host, "(Textanfang)")
            ' A position outside every bookmark leaves both shortened.
            Assert.Equal("Empfänger Meier", BookmarkText(host, "bkmEmpfänger"))
            Assert.Equal("Adresse", BookmarkText(host, "bkmAdresse"))
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Version2005_saving_caches_the_bookmark_texts_and_reopening_restores_them()
        Dim file = TempFile()
        Dim host = StartHost(V2005)
        Try
            Assert.Equal("Empfägner nicht bekannt", host.Customization.CachedEmpfänger)
            PutCursor(host, "bkmOrt")
            ' Typing at the end of the lengthened bkmOrt turns "Ort" into "Ortsname".
            host.Word.Selection.TypeText("sname")
            ' The cursor leaves the bookmark before saving, so it is saved shortened.
            PutCursor(host, "(Textanfang)")
            host.Document.SaveAs(file)
            host.Save()
        Finally
            Quit(host)
        End Try
        host = StartHost(V2005, file)
        Try
            Assert.Equal("Ortsname", host.Customization.CachedOrt)
            ' After reopening, the cache holds the bookmark texts as saved.
            Assert.Equal("Empfänger", host.Customization.CachedEmpfänger)
            Assert.Equal("Ortsname", BookmarkText(host, "bkmOrt"))
        Finally
            Quit(host)
            IO.File.Delete(file)
        End Try
    End Sub
End Class
