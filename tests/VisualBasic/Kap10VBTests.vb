Imports System.Reflection
Imports System.Windows.Forms
Imports Kap10_VB
Imports Word = Microsoft.Office.Interop.Word

''' <summary>002_Kap10VB: start, release and quit Word from Kap10_Formular, against the Word stand-in.</summary>
Public Class Kap10VBTests

    Private Shared Sub Click(form As Kap10_Formular, handler As String)
        ' The handler is called by name with the form as sender. A misspelled name makes GetMethod
        ' return Nothing, and Invoke then throws.
        GetType(Kap10_Formular).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {form, EventArgs.Empty})
    End Sub

    Private Shared Function WordOf(form As Kap10_Formular) As Word.Application
        ' Reads the form's private wdApp field, which is Nothing once the form has let go of Word.
        Return CType(GetType(Kap10_Formular).GetField("wdApp", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), Word.Application)
    End Function

    Private Shared Function WordWindows() As Form()
        ' Visible open forms of the type named WordWindow count as Word windows on screen.
        Return Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "WordWindow" AndAlso f.Visible).ToArray()
    End Function

    <Fact>
    Public Sub WordStarten2_shows_Word_with_a_new_document_and_reuses_it()
        Using form As New Kap10_Formular
            Click(form, "btnWordStart_2_Click")
            Dim wd = WordOf(form)
            Assert.True(wd.Visible)
            Assert.Equal(1, wd.Documents.Count)
            Assert.Single(WordWindows())
            Click(form, "btnWordStart_2_Click")
            ' A second start keeps the same Word instance and adds a second document.
            Assert.Same(wd, WordOf(form))
            Assert.Equal(2, wd.Documents.Count)
            Click(form, "btnWordBeenden_Click")
        End Using
    End Sub

    <Fact>
    Public Sub Word_closed_by_the_user_is_started_anew()
        Using mb As New MessageBoxes(), form As New Kap10_Formular
            Click(form, "btnWordStart_2_Click")
            Dim closed = WordOf(form)
            WordWindows().Single().Close()
            Click(form, "btnWordStart_1_Click")
            ' After the user has closed Word, btnWordStart_1 clears the reference it held.
            Assert.Null(WordOf(form))
            Click(form, "btnWordStart_2_Click")
            ' The next start creates a new Word with one document, and no message about an RPC
            ' failure is shown.
            Assert.NotSame(closed, WordOf(form))
            Assert.Equal(1, WordOf(form).Documents.Count)
            Assert.DoesNotContain(mb.Texts, Function(t) t.Contains("RPC"))
            Click(form, "btnWordBeenden_Click")
        End Using
    End Sub

    <Fact>
    Public Sub WordFreigeben_drops_the_reference_and_Word_stays_open()
        Using form As New Kap10_Formular
            Click(form, "btnWordStart_2_Click")
            Dim wd = WordOf(form)
            Click(form, "btnWordFreigeben_Click")
            ' Releasing only clears the reference: Word's window stays open, so the test quits
            ' Word itself.
            Assert.Null(WordOf(form))
            Assert.Single(WordWindows())
            wd.Quit(Word.WdSaveOptions.wdDoNotSaveChanges)
        End Using
    End Sub

    <Fact>
    Public Sub WordBeenden_asks_for_a_changed_document_and_closes_the_Word_window()
        ' No declines saving in the single prompt, which names the changed document Dokument1.
        Using mb As New MessageBoxes(DialogResult.No), form As New Kap10_Formular
            Click(form, "btnWordStart_2_Click")
            WordOf(form).ActiveDocument.Content.InsertAfter("Text")
            Click(form, "btnWordBeenden_Click")
            Assert.Contains("Dokument1", Assert.Single(mb.Texts))
            Assert.Null(WordOf(form))
            Assert.Empty(WordWindows())
        End Using
    End Sub

    <Fact>
    Public Sub WordStarten1_with_a_Word_held_adds_a_document()
        Using mb As New MessageBoxes(), form As New Kap10_Formular
            Click(form, "btnWordStart_2_Click")
            ' Starting with a Word already held adds a document without any message.
            Click(form, "btnWordStart_1_Click")
            Assert.Empty(mb.Texts)
            Assert.Equal(2, WordOf(form).Documents.Count)
            Click(form, "btnWordBeenden_Click")
        End Using
    End Sub

    <Fact>
    Public Sub Schliessen_closes_the_form()
        Dim form As New Kap10_Formular
        ' The form is shown first, and the handler's Close then leaves it disposed.
        form.Show()
        Click(form, "btnSchließen_Click")
        Assert.True(form.IsDisposed)
    End Sub

End Class
