Imports System.Reflection
Imports System.Windows.Forms
Imports Word = Microsoft.Office.Interop.Word

''' <summary>006_VSTOSTVB: the smart-tag customization, loaded by the Word host on ChemCodes.docx as ./run does.</summary>
Public Class VSTOSTVBTests

    Private Shared Function StartHost() As WordHost.Host
        ' The host is started from the test output folder, where it finds the customization dll.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim host As New WordHost.Host("VSTOSTVB.dll", "C:/Beispiele/ChemCodes.docx")
        host.Start()
        Return host
    End Function

    ''' <summary>Closes Word. Word loads the customization anew for each document; here one load serves every
    ''' test, so the write-once Globals.ThisDocument is emptied.</summary>
    Private Shared Sub Quit(host As WordHost.Host)
        ' Quitting without saving leaves ChemCodes.docx unchanged for the next test, which starts
        ' its own host.
        host.Word.Quit(Word.WdSaveOptions.wdDoNotSaveChanges)
        ' Clears the static _ThisDocument field by reflection. Without this, the next test's load
        ' would find it already set.
        host.Customization.GetType().Assembly.GetType("VSTO_ST_VB.Globals").GetField("_ThisDocument", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    ''' <summary>Picks the smart tag on the code in the host's list and clicks the action's button.</summary>
    Private Shared Sub ChooseAction(host As WordHost.Host, code As String, caption As String)
        ' Find searches all nested controls, and Single requires exactly one list.
        Dim tags = CType(host.Window.Controls.Find("smartTags", True).Single(), ListBox)
        ' Selects the first item whose text starts with the code plus a space. The space keeps
        ' "CO" from matching "CO2".
        tags.SelectedIndex = Enumerable.Range(0, tags.Items.Count).First(Function(i) tags.Items(i).ToString().StartsWith(code & " "))
        Dim buttons = host.Window.Controls.Find("actions", True).Single().Controls.Cast(Of Control)()
        ' Picks the action button by its caption inside the actions container.
        CType(buttons.First(Function(b) b.Text = caption), Button).PerformClick()
    End Sub

    Private Shared Function Tagged(doc As Word.Document) As String()
        Return doc.SmartTags.Cast(Of Word.SmartTag)().Select(Function(t) t.Range.Text).ToArray()
    End Function

    Private Shared Function Lowered(doc As Word.Document) As String
        ' Word reports True as -1. The text is the subscript characters concatenated in document
        ' order.
        Return String.Concat(doc.Characters.Cast(Of Word.Range)().Where(Function(c) c.Font.Subscript = -1).Select(Function(c) c.Text))
    End Function

    <Fact>
    Public Sub Opening_registers_the_smart_tag_on_each_code_of_capitals_and_digits()
        Dim host = StartHost()
        Try
            ' Four codes are tagged, and no character is subscript before any action runs.
            Assert.Equal({"H2O", "CO2", "C12H22O11", "CO"}, Tagged(host.Document))
            Assert.Equal("www.Kap22.com/Beispiele#ChemCode", host.Document.SmartTags(1).Name)
            Assert.Equal("", Lowered(host.Document))
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub CodeFormatieren_lowers_the_digits_of_the_chosen_code_and_removes_its_tag()
        Dim host = StartHost()
        Try
            ChooseAction(host, "H2O", "Code formatieren")
            ' Only the 2 of H2O is lowered, and H2O loses its tag.
            Assert.Equal("2", Lowered(host.Document))
            Assert.Equal({"CO2", "C12H22O11", "CO"}, Tagged(host.Document))
            ChooseAction(host, "CO", "Code formatieren")
            ' CO has no digits, so formatting it changes nothing, and it keeps its tag.
            Assert.Equal({"CO2", "C12H22O11", "CO"}, Tagged(host.Document))
        Finally
            Quit(host)
        End Try
    End Sub

    <Fact>
    Public Sub AlleCodesFormatieren_lowers_every_code_with_digits_and_CO_keeps_its_tag()
        Dim host = StartHost()
        Try
            ChooseAction(host, "CO", "Alle Codes formatieren")
            ' The digits of H2O, CO2 and C12H22O11 in document order: "2" + "2" + "12" + "22" +
            ' "11" gives "22122211".
            Assert.Equal("22122211", Lowered(host.Document))
            ' Every code with digits loses its tag. Only CO, having none, keeps its tag.
            Assert.Equal({"CO"}, Tagged(host.Document))
        Finally
            Quit(host)
        End Try
    End Sub
End Class
