Imports System.Reflection
Imports System.Windows.Forms
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports Form02 = OpenXMLSDK_02.OpenXMLSDK_02

''' <summary>005 copies ribbon and VBA parts from a .docm into a target, on copies of the shipped samples.</summary>
<Collection("Working folder")>
Public Class OpenXMLSDK02Tests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder, named with a fresh GUID under the temp path, so no
    ''' test sees another's copies; Dispose removes it with everything in it.
    ''' </summary>
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "OpenXMLSDK02-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The form is created with the test instance and shown in the constructor. Tests reach its
    ''' non-public controls through Ctl.
    ''' </summary>
    Private ReadOnly form As New Form02()

    Public Sub New()
        ' Starts at the test output folder and climbs one parent per pass until a folder holds
        ' 005_OpenXMLSDK02\data. If no ancestor has it, GetDirectoryName finally yields Nothing
        ' and the constructor ends in an exception.
        Dim data = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(data, "005_OpenXMLSDK02", "data"))
            ' TrimEnd drops a trailing separator first. Without it, GetDirectoryName of "...\bin\"
            ' returns "...\bin" itself and the loop never climbs.
            data = Path.GetDirectoryName(data.TrimEnd(Path.DirectorySeparatorChar))
        End While
        data = Path.Combine(data, "005_OpenXMLSDK02", "data")
        Directory.CreateDirectory(work)
        ' Only the top-level files are copied, not subfolders. The jobs then change these copies
        ' and never the shipped samples.
        For Each file In Directory.GetFiles(data)
            IO.File.Copy(file, Path.Combine(work, Path.GetFileName(file)))
        Next
        ' Button.PerformClick only raises Click when the button can be selected, which needs a
        ' visible form, so every click in these tests depends on this Show.
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is disposed before the folder is deleted with all its contents.
        form.Dispose()
        Directory.Delete(work, True)
    End Sub

    Private Function Ctl(Of T As Control)(name As String) As T
        ' Looks up a non-public instance property of Form02 by name. A wrong name leaves
        ' GetProperty returning Nothing, so GetValue throws. A control of another type fails the
        ' DirectCast.
        Return DirectCast(GetType(Form02).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), T)
    End Function

    ''' <summary>Sets both paths as the "Durchsuchen" buttons do, clicks "Teile kopieren", answers its questions.</summary>
    Private Function Copy(source As String, target As String, ParamArray answers As DialogResult()) As List(Of String)
        ' Writing the paths straight into the text boxes skips the file dialogs the browse buttons
        ' would open.
        Ctl(Of TextBox)("txtQuelle_Pfad").Text = Path.Combine(work, source)
        Ctl(Of TextBox)("txtZiel_Pfad").Text = Path.Combine(work, target)
        ' The MessageBoxes timer must be running before the click. PerformClick returns only when
        ' the handler ends, and each message box inside it blocks until a tick answers it. Answers
        ' are used in order, and OK is given once they run out.
        Using mb As New MessageBoxes(answers)
            Ctl(Of Button)("btnTeileKopieren").PerformClick()
            ' The list is returned from inside the Using. Dispose then stops only the timer, and
            ' the collected texts stay readable.
            Return mb.Texts
        End Using
    End Function

    Private ReadOnly Property Meldungen As String
        Get
            ' The message box of the form, where each job reports its outcome in one text.
            Return Ctl(Of TextBox)("txtMeldungen").Text
        End Get
    End Property

    ''' <summary>Document type, then the 2007 ribbon, 2010 ribbon, VBA project and VBA data parts (Nothing where missing).</summary>
    Private Function Parts(file As String) As Object()
        ' Opened read-only and closed before returning, so the file is free again for the next
        ' Copy or Open in the same test.
        Using doc = WordprocessingDocument.Open(Path.Combine(work, file), False)
            Dim vba = doc.MainDocumentPart.VbaProjectPart
            ' Index 0 is the document type, then the texts of the 2007 ribbon, 2010 ribbon, VBA
            ' project and VBA data parts. Comparing two such arrays compares the parts by content,
            ' with Nothing where a part is absent.
            Return {doc.DocumentType, Text(doc.RibbonExtensibilityPart), Text(doc.RibbonAndBackstageCustomizationsPart),
                    Text(vba), If(vba Is Nothing, Nothing, Text(vba.VbaDataPart))}
        End Using
    End Function

    Private Shared Function Text(part As OpenXmlPart) As String
        If part Is Nothing Then Return Nothing
        ' Every part, binary VBA parts included, is decoded the same way. Equal texts on both
        ' sides therefore mean equal part contents for these comparisons.
        Using reader As New StreamReader(part.GetStream())
            Return reader.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub Browse_buttons_take_the_chosen_file_and_say_when_none_was_chosen()
        ' A bare timer is used here instead of MessageBoxes, because the Open dialog must be
        ' filled in and not only closed. Each tick types the path into the editable combo box and
        ' clicks the button labelled Open, ignoring its mnemonic ampersand.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                ' ToList takes a snapshot, because clicking Open closes the dialog and changes
                ' OpenForms while the loop runs.
                For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                    Dim all = Descendants(dialog).ToList()
                    all.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = Path.Combine(work, "Quelle.docm")
                    all.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Open").PerformClick()
                Next
            End Sub
        timer.Start()
        ' This call blocks in the dialog's modal loop until a tick clicks Open.
        Ctl(Of Button)("btnDurchsuchenQuelle").PerformClick()
        ' Disposed once the click has returned, so this timer cannot touch the message box shown
        ' next.
        timer.Dispose()
        Assert.Equal(Path.Combine(work, "Quelle.docm"), Ctl(Of TextBox)("txtQuelle_Pfad").Text)

        ' Cancel answers the target's file dialog. With no file chosen, the target box stays empty
        ' and the form reports it.
        Using New MessageBoxes(DialogResult.Cancel)
            Ctl(Of Button)("btnDurchsuchenZiel").PerformClick()
        End Using
        Assert.Equal("", Ctl(Of TextBox)("txtZiel_Pfad").Text)
        Assert.Equal("Keine Zieldatei wurde ausgewählt!", Meldungen)
    End Sub

    ''' <summary>
    ''' Depth-first pre-order: each child, then its whole subtree, before the next sibling. The
    ''' dialog's file name box and buttons may sit inside nested containers, not only directly on
    ''' the form.
    ''' </summary>
    Private Shared Iterator Function Descendants(parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each grandChild In Descendants(child)
                Yield grandChild
            Next
        Next
    End Function

    <Theory>
    <InlineData("Ziel.docx", "Ziel.docm", WordprocessingDocumentType.MacroEnabledDocument)>
    <InlineData("Vorlage.dotx", "Vorlage.dotm", WordprocessingDocumentType.MacroEnabledTemplate)>
    Public Sub Copy_into_a_target_without_parts_adds_them_all_and_renames_it(target As String, renamed As String, type As WordprocessingDocumentType)
        ' A target without parts raises no question, so the collected texts are empty. The job
        ' renames the target, so the old name must be gone.
        Assert.Empty(Copy("Quelle.docm", target))
        Assert.False(IO.File.Exists(Path.Combine(work, target)))
        ' Copies the source's parts and swaps only the document type. For Ziel.docx the expected
        ' renamed Ziel.docm has the source's four parts and type MacroEnabledDocument.
        Dim expected = Parts("Quelle.docm")
        expected(0) = type
        Assert.Equal(expected, Parts(renamed))
        Assert.Equal("Die Bearbeitung des Dokuments wurde erfolgreich abgeschlossen! Die Ziel-Datei wurde in " &
                     Path.Combine(work, renamed) & " umbenannt. ", Meldungen)
    End Sub

    <Fact>
    Public Sub Target_with_parts_is_asked_for_each_part_Yes_replaces_No_keeps()
        ' Both part sets are read before the copy, since the copy overwrites the target.
        Dim source = Parts("Quelle.docm"), old = Parts("ZielMitTeilen.docm")
        ' The three answers go to the three questions in order: 2007 ribbon Yes, 2010 ribbon No,
        ' VBA project Yes.
        Dim asked = Copy("Quelle.docm", "ZielMitTeilen.docm", DialogResult.Yes, DialogResult.No, DialogResult.Yes)
        Assert.Equal(3, asked.Count)
        Assert.Contains("Ribbon für Version 2007", asked(0))
        Assert.Contains("Ribbon für Version 2010", asked(1))
        Assert.Contains("VBA-Projekt", asked(2))
        ' Index 2 comes from the old target because of the No. Every other entry comes from the
        ' source, the VBA data part included, which follows the VBA project.
        Assert.Equal({source(0), source(1), old(2), source(3), source(4)}, Parts("ZielMitTeilen.docm"))
        Assert.Equal("Die Bearbeitung des Dokuments wurde erfolgreich abgeschlossen! Das 2007 Menüband wurde ersetzt. " &
                     "Das 2010 Menüband wurde auf Wunsch des Benutzers nicht ersetzt. Das VBA Projekt wurde ersetzt. ", Meldungen)
    End Sub

    <Fact>
    Public Sub Cancel_stops_the_copy_and_leaves_the_target_as_it_was()
        ' Compared byte for byte: Cancel on the second question must leave the file unwritten, not
        ' only its parts equal.
        Dim before = IO.File.ReadAllBytes(Path.Combine(work, "ZielMitTeilen.docm"))
        ' Exactly two questions appear. The Cancel on the 2010 ribbon ends the job before the VBA
        ' question.
        Assert.Equal(2, Copy("Quelle.docm", "ZielMitTeilen.docm", DialogResult.Yes, DialogResult.Cancel).Count)
        Assert.Equal(before, IO.File.ReadAllBytes(Path.Combine(work, "ZielMitTeilen.docm")))
        Assert.Equal("Der Vorgang wurde abgebrochen, weil das 2010 Menüband nicht ersetzt werden sollte. ", Meldungen)
    End Sub

    <Fact>
    Public Sub No_on_a_plain_target_keeps_its_ribbon_and_still_makes_it_a_docm()
        ' Gives the plain target a 2007 ribbon taken from ZielMitTeilen.docm. The target is opened
        ' for editing, and closing it at End Using saves the part, so the job asks exactly one
        ' question.
        Using doc = WordprocessingDocument.Open(Path.Combine(work, "Ziel.docx"), True), other = WordprocessingDocument.Open(Path.Combine(work, "ZielMitTeilen.docm"), False)
            doc.AddRibbonExtensibilityPart().FeedData(other.RibbonExtensibilityPart.GetStream())
        End Using
        Dim source = Parts("Quelle.docm"), old = Parts("Ziel.docx")
        ' One question only; the No keeps that ribbon, yet the file is still renamed to .docm with
        ' the source's other parts.
        Assert.Single(Copy("Quelle.docm", "Ziel.docx", DialogResult.No))
        Assert.False(IO.File.Exists(Path.Combine(work, "Ziel.docx")))
        Assert.Equal({source(0), old(1), source(2), source(3), source(4)}, Parts("Ziel.docm"))
    End Sub

    <Fact>
    Public Sub Copy_with_empty_paths_reports_the_error()
        ' A fresh form has both path boxes empty. Only the prefix is checked, because the rest of
        ' the message is the error's own text.
        Ctl(Of Button)("btnTeileKopieren").PerformClick()
        Assert.StartsWith("Die Bearbeitung des Dokuments ist fehlgeschlagen: ", Meldungen)
    End Sub

    <Fact>
    Public Sub Source_without_macros_is_refused_and_the_target_left_alone()
        Dim before = IO.File.ReadAllBytes(Path.Combine(work, "Ziel.docx"))
        ' No question is shown. The target's bytes are compared afterwards, so nothing may be
        ' written to it.
        Assert.Empty(Copy("OhneMakros.docx", "Ziel.docx"))
        Assert.Equal("Das Quelle-Dokument enthält keine Makros. Es ist keine *.docm oder *.dotm Datei.", Meldungen)
        Assert.Equal(before, IO.File.ReadAllBytes(Path.Combine(work, "Ziel.docx")))
    End Sub

    <Fact>
    Public Sub Existing_docm_is_not_overwritten_the_target_keeps_its_name()
        ' An existing Ziel.docm blocks the rename. The only message box names that path, and the
        ' earlier Ziel.docm keeps the parts it was copied with.
        IO.File.Copy(Path.Combine(work, "ZielMitTeilen.docm"), Path.Combine(work, "Ziel.docm"))
        Dim asked = Copy("Quelle.docm", "Ziel.docx")
        Assert.Equal("Der Dateiname " & Path.Combine(work, "Ziel.docm") & " ist schon vorhanden. " &
                     "Sie müssen die Ziel-Datei manuell in *.docm bzw. *.dotm umbenennen.", asked.Single())
        Assert.Equal(Parts("ZielMitTeilen.docm"), Parts("Ziel.docm"))
        ' The parts still go into Ziel.docx, which keeps its name but now has the macro-enabled
        ' document type.
        Assert.Equal(WordprocessingDocumentType.MacroEnabledDocument, Parts("Ziel.docx")(0))
    End Sub

    <Fact>
    Public Sub OK_closes_the_form()
        ' Visible being False afterwards is what shows the click closed or hid the form.
        Ctl(Of Button)("btnOK").PerformClick()
        Assert.False(form.Visible)
    End Sub
End Class
