Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Word = Microsoft.Office.Interop.Word

''' <summary>008_BspAddinVB: the mail-merge add-in, loaded by the Word host on Serienbrief.docx as ./run does; each job
''' through the ribbon the host builds from the add-in's customUI XML.</summary>
Public Class BspAddinVBTests

    ''' <summary>
    ''' Each test starts its own Word host on the same letter and ends with Quit, so every test
    ''' begins from the document as it is on disk.
    ''' </summary>
    Private Shared Function StartHost() As WordHost.Host
        ' The add-in is named by a relative file name, so the current directory is moved to the
        ' test output folder first.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim host As New WordHost.Host("BspAddinVB.dll", "C:/Beispiele/Serienbrief.docx")
        host.Start()
        ' the cursor at the end of the empty third paragraph
        Dim pos As Integer = host.Document.Paragraphs(3).Range.End - 1
        ' SetRange with equal start and end collapses the selection to a cursor. End - 1 puts it
        ' before the paragraph mark, so insertions land inside the third paragraph, which the
        ' paragraph counts in later asserts rely on.
        host.Word.Selection.SetRange(pos, pos)
        Return host
    End Function

    ''' <summary>Closes Word; the add-in's write-once Globals.ThisAddIn and the shared toggle are emptied for the next load.</summary>
    Private Shared Sub Quit(host As WordHost.Host)
        ' Quits without saving, so the next test opens the unchanged letter.
        host.Word.Quit(Word.WdSaveOptions.wdDoNotSaveChanges)
        Dim asm As Assembly = host.Customization.GetType().Assembly
        ' Both fields are non-public and static, so they are reached by reflection and outlive the
        ' Word instance unless they are cleared here.
        asm.GetType("Bsp_Addin_VB.Globals").GetField("_ThisAddIn", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        ' Resetting the toggle to False lets the next load start with the insert-database check
        ' box cleared; the database test begins by checking that the query group is hidden.
        asm.GetType("Bsp_Addin_VB.Bsp_Addin_Vb_Ribbon").GetField("InsertDatabaseToggle", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, False)
    End Sub

    ''' <summary>A person clicking the ribbon control (button, toggle button or check box).</summary>
    Private Shared Sub Click(host As WordHost.Host, id As String)
        Dim c As Control = host.Ribbon.Controls(id)
        ' PerformClick exists only on buttons, so the protected OnClick is invoked instead. It
        ' raises Click on check boxes and toggle buttons too, as a mouse click would.
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>The box of a labelled ribbon control (edit box, drop-down).</summary>
    Private Shared Function Box(Of T As Control)(host As WordHost.Host, id As String) As T
        ' The labelled ribbon control carries its box in Tag. The cast throws when the tag holds
        ' another type of control.
        Return CType(host.Ribbon.Controls(id).Tag, T)
    End Function

    Private Shared Function Pane(Of T As Control)(host As WordHost.Host, name As String) As T
        ' Find searches nested children. Single throws when the name is missing or found twice, so
        ' a test fails at once on a renamed or duplicated pane control.
        Return CType(host.Window.Controls.Find(name, True).Single(), T)
    End Function

    Private Shared Function Fields(host As WordHost.Host, type As Word.WdFieldType) As Word.Field()
        ' The fields are filtered by type and kept in the order the Fields collection gives them.
        Return host.Document.Fields.Cast(Of Word.Field)().Where(Function(f) f.Type = type).ToArray()
    End Function

    ''' <summary>A field code as Word shows it: nested fields as { code }.</summary>
    Private Shared Function Shown(code As String) As String
        ' The regex drops each &H14 and the text after it up to the next &H13 or &H15, which
        ' removes a nested field's shown result. Then &H13 becomes "{" and &H15 becomes "}". So a
        ' code holding a nested Mergefield Ort with result Berlin reads If "{ Mergefield Ort }".
        Return Regex.Replace(code, ChrW(&H14) & "[^" & ChrW(&H13) & ChrW(&H15) & "]*", "").Replace(ChrW(&H13), "{").Replace(ChrW(&H15), "}").Trim()
    End Function

    ''' <summary>A person typing into the boxes of a mail-merge insert dialog (ask0, ask1, ...), one text each.</summary>
    Private Shared Function Typing(ParamArray texts As String()) As Action(Of Form)
        Return Sub(form)
                   ' Text i goes into every control named "ask" & i. Boxes without a text keep
                   ' what the dialog put there, and texts without a box are ignored.
                   For i = 0 To texts.Length - 1
                       For Each box As Control In form.Controls.Find("ask" & i, True)
                           box.Text = texts(i)
                       Next
                   Next
               End Sub
    End Function

    ''' <summary>The data source and the query typed into the insert-database box.</summary>
    Private Shared ReadOnly Database As Action(Of Form) = Typing("C:\Beispiele\Kunden.txt", "SELECT * FROM Kunden.txt")

    Private Shared Function Rows(f As Word.Field) As String()
        ' Reads the first table in the field's result. Each cell's text loses its trailing CR and
        ' BEL (Word's end-of-cell marker), and the cells of a row are joined with "|", giving for
        ' example "Name|Ort|PLZ".
        Return f.Result.Tables(1).Rows.Cast(Of Word.Row)().Select(Function(r) String.Join("|", r.Cells.Cast(Of Word.Cell)().Select(Function(c) c.Range.Text.TrimEnd(ChrW(13), ChrW(7))))).ToArray()
    End Function

    <Fact>
    Public Sub Datensatz_zusammenfuehren_inserts_a_MERGEREC_field_showing_the_record_number()
        Dim host = StartHost()
        Try
            Click(host, "MergeRecordField")
            Dim f = Fields(host, Word.WdFieldType.wdFieldMergeRec).Single()
            Assert.Equal("1", f.Result.Text)
            ' Counting the paragraphs from the document start to the field code's start gives the
            ' paragraph the field sits in. 3 is the paragraph where StartHost put the cursor.
            Assert.Equal(3, host.Document.Range(0, f.Code.Start).Paragraphs.Count)
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Fields_inserted_one_after_another_land_at_the_cursors_put()
        Dim host = StartHost()
        Try
            Click(host, "IfField")
            Pane(Of ComboBox)(host, "cboFeldname1").SelectedItem = "Ort"
            Pane(Of ComboBox)(host, "cboVergleich").SelectedItem = "Gleich"
            Pane(Of Button)(host, "btnOK").PerformClick()
            ' The cursor moves to paragraph 5 only after the IF pane has inserted its field, so
            ' the next two fields must follow the cursor as it is at each click.
            Dim pos As Integer = host.Document.Paragraphs(5).Range.End - 1
            host.Word.Selection.SetRange(pos, pos)
            Click(host, "MergeRecordField")
            Click(host, "MergeSeqField")
            ' The same paragraph count as above, applied to each field in turn.
            Dim para = Function(f As Word.Field) host.Document.Range(0, f.Code.Start).Paragraphs.Count
            Assert.Equal(3, para(Fields(host, Word.WdFieldType.wdFieldIf).Single()))
            Assert.Equal(5, para(Fields(host, Word.WdFieldType.wdFieldMergeRec).Single()))
            Assert.Equal(5, para(Fields(host, Word.WdFieldType.wdFieldMergeSeq).Single()))
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Naechster_Datensatz_inserts_a_NEXT_field_and_switches_field_codes_off()
        Dim host = StartHost()
        Try
            ' Field codes are switched on first, so the later assert shows that the command
            ' switched them off rather than finding them already off.
            host.Word.ActiveWindow.View.ShowFieldCodes = True
            Click(host, "MergeNextField")
            ' Trim removes the spaces around the code text before it is compared.
            Assert.Equal("NEXT", Fields(host, Word.WdFieldType.wdFieldNext).Single().Code.Text.Trim())
            Assert.False(host.Word.ActiveWindow.View.ShowFieldCodes)
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Frage_opens_the_ASK_dialog_which_inserts_its_field()
        Dim host = StartHost()
        Try
            ' The one dialog is answered with OK after Typing puts "Antwort" into its first box;
            ' mb.Texts records the text of each dialog shown.
            Using mb As New MessageBoxes(DialogResult.OK) With {.Typing = Typing("Antwort")}
                Click(host, "AskField")
                Assert.Equal({"Bedingungsfeld einfügen: FRAGE"}, mb.Texts)
            End Using
            ' StartsWith leaves anything after the typed prompt unchecked.
            Assert.StartsWith("ASK Antwort", Fields(host, Word.WdFieldType.wdFieldAsk).Single().Code.Text.Trim())
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub WennDannSonst_pane_lists_the_data_fields_and_inserts_the_nested_IF_field()
        Dim host = StartHost()
        Try
            Click(host, "IfField")
            Dim feld = Pane(Of ComboBox)(host, "cboFeldname1")
            ' The drop-down lists the data source's fields in this order: Name, Ort, PLZ.
            Assert.Equal({"Name", "Ort", "PLZ"}, feld.Items.Cast(Of String)())
            feld.SelectedItem = "Ort"
            Pane(Of ComboBox)(host, "cboVergleich").SelectedItem = "Gleich"
            Pane(Of TextBox)(host, "txtVergleichenMit").Text = "Berlin"
            Pane(Of TextBox)(host, "txtDann").Text = "ja"
            Pane(Of TextBox)(host, "txtSonst").Text = "nein"
            Pane(Of Button)(host, "btnOK").PerformClick()
            Dim f = Fields(host, Word.WdFieldType.wdFieldIf).Single()
            ' Shown turns the nested merge field into braces. Each part of the IF code is quoted,
            ' and "Gleich" becomes "=".
            Assert.Equal("If ""{ Mergefield Ort }"" = ""Berlin"" ""ja"" ""nein""", Shown(f.Code.Text))
            ' The merged first record has Ort Berlin, as the Mergefield result below shows, so the
            ' IF result is the Dann text "ja".
            Assert.Equal("ja", f.Result.Text)
            Assert.Equal("Berlin", Fields(host, Word.WdFieldType.wdFieldMergeField).Single().Result.Text)
            ' The third parent of the combo box is the pane itself, and OK hides it.
            Assert.False(feld.Parent.Parent.Parent.Visible)
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Ist_leer_compares_the_merge_field_with_an_empty_text()
        Dim host = StartHost()
        Try
            Click(host, "IfField")
            Pane(Of ComboBox)(host, "cboFeldname1").SelectedItem = "Ort"
            Pane(Of ComboBox)(host, "cboVergleich").SelectedItem = "Ist leer"
            Pane(Of TextBox)(host, "txtDann").Text = "ja"
            Pane(Of TextBox)(host, "txtSonst").Text = "nein"
            Pane(Of Button)(host, "btnOK").PerformClick()
            Dim f = Fields(host, Word.WdFieldType.wdFieldIf).Single()
            ' "Ist leer" compares with "" and ignores the comparison text box. Berlin is not
            ' empty, so the result is the Sonst text "nein".
            Assert.Equal("If ""{ Mergefield Ort }"" = """" ""ja"" ""nein""", Shown(f.Code.Text))
            Assert.Equal("nein", f.Result.Text)
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Key_binding_macro_opens_the_IF_pane()
        Dim host = StartHost()
        Try
            ' The host's button with this name runs the code bound to the key. That code reaches
            ' the IF pane through the ribbon held by ThisAddIn.
            host.Window.Controls.Find("WennDannSonstEinAusBlenden", True).Cast(Of Button)().Single().PerformClick()
            Assert.True(Pane(Of ComboBox)(host, "cboFeldname1").Parent.Parent.Parent.Visible)
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Datenbank_einfuegen_inserts_a_DATABASE_field_and_shows_the_query_group()
        Dim host = StartHost()
        Try
            Dim group = host.Window.Controls.Find("ShowDatabaseGroup", True).Single()
            ' The query group starts hidden and is shown only after a database has been inserted.
            Assert.False(group.Visible)
            Using mb As New MessageBoxes(DialogResult.OK) With {.Typing = Database}
                Click(host, "InsertDatabase")
                Assert.Equal({"Datenbank einfügen"}, mb.Texts)
            End Using
            Dim f = Fields(host, Word.WdFieldType.wdFieldDatabase).Single()
            ' "SELECT *" without a WHERE clause returns the header row and all four records of
            ' Kunden.txt.
            Assert.Equal({"Name|Ort|PLZ", "Anna Berger|Berlin|10115", "Max Huber|München|80331", "Eva Schulz|Hamburg|20095", "Paul Krüger|Berlin|10247"}, Rows(f))
            Assert.True(group.Visible)
            ' The InsertDatabase control is a check box, and inserting leaves it checked.
            Assert.True(CType(host.Ribbon.Controls("InsertDatabase"), CheckBox).Checked)
        Finally
            Quit(host)
        End Try
    End Sub

    ''' <summary>Briefe fills the merge-field list; the database field and the merge field chosen make the WHERE clause.</summary>
    Private Shared Function ChangeSelect(host As WordHost.Host, dbField As String, mergeField As String, numeric As Boolean) As Word.Field
        ' This flow shows two dialogs, and each is answered with OK. Typing fills the
        ' insert-database box with the data source and the query.
        Using mb As New MessageBoxes(DialogResult.OK, DialogResult.OK) With {.Typing = Database}
            ' StartBriefe first makes the document a form letter, which fills the merge-field
            ' drop-down that Rewrite picks from.
            Click(host, "StartBriefe")
            Click(host, "InsertDatabase")
            Rewrite(host, dbField, mergeField, numeric)
            Assert.Equal(2, mb.Texts.Count)
        End Using
        Return Fields(host, Word.WdFieldType.wdFieldDatabase).Single()
    End Function

    ''' <summary>A database field typed, a merge field picked, "SELECT ändern" clicked.</summary>
    Private Shared Sub Rewrite(host As WordHost.Host, dbField As String, mergeField As String, numeric As Boolean)
        Dim name = Box(Of TextBox)(host, "DatabaseFieldName")
        name.Text = dbField
        ' Setting Text alone does not raise Leave, so OnLeave is invoked to run what the box does
        ' when the focus moves away.
        GetType(Control).GetMethod("OnLeave", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(name, {EventArgs.Empty})
        Dim drop = Box(Of ComboBox)(host, "MergeFieldName")
        ' IndexOf returns -1 for a name not in the list, and that clears the selection.
        drop.SelectedIndex = drop.Items.Cast(Of Object)().Select(Function(x) x.ToString()).ToList().IndexOf(mergeField)
        ' SelectionChangeCommitted is raised only by a user's choice, not by setting SelectedIndex
        ' in code, so it is raised here by reflection.
        GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(drop, {EventArgs.Empty})
        If numeric Then Click(host, "checkNumerisch")
        Click(host, "ChangeSELECT")
    End Sub

    <Fact>
    Public Sub SELECT_aendern_filters_the_table_by_the_merge_field_of_the_record()
        Dim host = StartHost()
        Try
            Dim f = ChangeSelect(host, "Ort", "Ort", False)
            ' A text field is compared in quotes with the merged value of the current record. The
            ' first record's Ort is Berlin, so only the two Berlin rows remain.
            Assert.Contains("\s ""SELECT * FROM Kunden.txt WHERE [Ort]='{ Mergefield Ort }'"" \h", Shown(f.Code.Text))
            Assert.Equal({"Name|Ort|PLZ", "Anna Berger|Berlin|10115", "Paul Krüger|Berlin|10247"}, Rows(f))
            ' a second click rewrites the new query: its WHERE clause is replaced
            Using New MessageBoxes(DialogResult.OK)
                ' The second rewrite shows one dialog, answered with OK.
                Rewrite(host, "Name", "Name", False)
            End Using
            f = Fields(host, Word.WdFieldType.wdFieldDatabase).Single()
            Assert.Contains("\s ""SELECT * FROM Kunden.txt WHERE [Name]='{ Mergefield Name }'"" \h", Shown(f.Code.Text))
            ' The first record's Name is Anna Berger, so only her row matches the new WHERE
            ' clause.
            Assert.Equal({"Name|Ort|PLZ", "Anna Berger|Berlin|10115"}, Rows(f))
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Numeric_check_box_compares_without_quotes()
        Dim host = StartHost()
        Try
            Dim f = ChangeSelect(host, "PLZ", "PLZ", True)
            ' With the numeric box checked, the merge field is not quoted, and the closing quote
            ' of the \s query follows it directly.
            Assert.Contains("WHERE [PLZ]={ Mergefield PLZ }""", Shown(f.Code.Text))
            ' The first record's PLZ is 10115, which matches only Anna Berger.
            Assert.Equal({"Name|Ort|PLZ", "Anna Berger|Berlin|10115"}, Rows(f))
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub SELECT_aendern_without_database_field_and_merge_field_asks_for_both_and_keeps_the_query()
        Dim host = StartHost()
        Try
            ' Three dialogs are answered: the insert dialog and one warning for each empty input.
            Using mb As New MessageBoxes(DialogResult.OK, DialogResult.OK, DialogResult.OK) With {.Typing = Database}
                Click(host, "InsertDatabase")
                Dim code = Fields(host, Word.WdFieldType.wdFieldDatabase).Single().Code.Text
                Click(host, "ChangeSELECT")
                Assert.Equal({"Datenbank einfügen", "Geben Sie bitte einen Feldnamen ein.", "Wählen Sie bitte ein Seriendruckfeld aus."}, mb.Texts)
                ' The query is unchanged because both inputs were missing.
                Assert.Equal(code, Fields(host, Word.WdFieldType.wdFieldDatabase).Single().Code.Text)
            End Using
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Start_buttons_run_the_mail_merge_commands_and_the_rule_buttons_follow()
        Dim host = StartHost()
        Try
            Click(host, "StartNormal")
            ' StartNormal turns the mail merge off. That disables the rule buttons and empties the
            ' merge-field drop-down.
            Assert.Equal(Word.WdMailMergeMainDocType.wdNotAMergeDocument, host.Document.MailMerge.MainDocumentType)
            Assert.False(host.Ribbon.Controls("IfField").Enabled)
            Assert.Equal(0, Box(Of ComboBox)(host, "MergeFieldName").Items.Count)
            Click(host, "StartBriefe")
            Assert.Equal(Word.WdMailMergeMainDocType.wdFormLetters, host.Document.MailMerge.MainDocumentType)
            Assert.True(host.Ribbon.Controls("IfField").Enabled)
            ' StartBriefe makes the document a form letter and lists its data fields in the
            ' drop-down.
            Assert.Equal({"Name", "Ort", "PLZ"}, Box(Of ComboBox)(host, "MergeFieldName").Items.Cast(Of Object)().Select(Function(x) x.ToString()))
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub Merge_field_chosen_for_Dann_goes_in_at_the_caret_and_is_merged()
        Dim host = StartHost()
        Try
            Click(host, "IfField")
            Pane(Of ComboBox)(host, "cboFeldname1").SelectedItem = "Ort"
            Pane(Of ComboBox)(host, "cboVergleich").SelectedItem = "Ungleich"
            Pane(Of TextBox)(host, "txtVergleichenMit").Text = "Berlin"
            Dim dann = Pane(Of TextBox)(host, "txtDann")
            dann.Text = "Hallo !"
            ' With the caret after "Hallo ", choosing a merge field for Dann inserts its code
            ' there, between "Hallo " and "!".
            dann.SelectionStart = 6
            ' Sonst is chosen first, so the Dann choice must not disturb it.
            Pane(Of ComboBox)(host, "cboSonst").SelectedItem = "Name"
            Pane(Of ComboBox)(host, "cboDann").SelectedItem = "Name"
            Assert.Equal("Hallo { MergeField Name }!", dann.Text)
            Pane(Of Button)(host, "btnOK").PerformClick()
            Dim f = Fields(host, Word.WdFieldType.wdFieldIf).Single()
            ' "Ungleich" becomes "<>". The typed merge field codes become real nested fields
            ' inside both quoted branches.
            Assert.Equal("If ""{ Mergefield Ort }"" <> ""Berlin"" ""Hallo { MergeField Name }!"" ""{ MergeField Name }""", Shown(f.Code.Text))
            ' Berlin equals Berlin, so the Sonst branch gives the first record's name.
            Assert.Equal("Anna Berger", f.Result.Text)
        Finally
            Quit(host)
        End Try
    End Sub
End Class
