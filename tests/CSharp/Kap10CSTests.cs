/*
 * Tests the start, release, quit and close buttons of Kap10_Formular by calling its private
 * handlers through reflection and reading its private wdApp field. WordWindows counts the visible
 * forms whose type is named WordWindow, which is how a visible Word application shows up here.
 * Tests end with the quit handler, or quit Word themselves, after checking windows and document
 * counts.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Kap10_CS;
using Xunit;
using Word = Microsoft.Office.Interop.Word;

namespace Enterprise.Tests
{
  /// <summary>016_Kap10CS: start, release and quit Word from Kap10_Formular, against the Word stand-in.</summary>
  public class Kap10CSTests
  {
    private static void Click(Kap10_Formular form, string handler)
    {
      typeof(Kap10_Formular).GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic)
        .Invoke(form, new object[] { form, EventArgs.Empty });
    }

    private static Word.Application WordOf(Kap10_Formular form)
    {
      return (Word.Application)typeof(Kap10_Formular).GetField("wdApp", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
    }

    private static Form[] WordWindows()
    {
      // Hidden windows are left out, so once Word has been quit the array is empty.
      return Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "WordWindow" && f.Visible).ToArray();
    }

    [Fact]
    public void WordStarten2ShowsWordWithANewDocumentAndReusesItOnTheSecondClick()
    {
      using (var form = new Kap10_Formular())
      {
        Click(form, "btnWordStart_2_Click");
        Word.Application word = WordOf(form);
        Assert.True(word.Visible);
        Assert.Equal(1, word.Documents.Count);
        Assert.Equal("Microsoft Word", Assert.Single(WordWindows()).Text);

        // The second click keeps the same application and adds a document, so Dokument2 becomes
        // active.
        Click(form, "btnWordStart_2_Click");
        Assert.Same(word, WordOf(form));
        Assert.Equal(2, word.Documents.Count);
        Assert.Equal("Dokument2", word.ActiveDocument.Name);
        Click(form, "btnWordBeenden_Click");
      }
    }

    [Fact]
    public void WordClosedByTheUserIsStartedAnew()
    {
      using (var mb = new MessageBoxes())
      using (var form = new Kap10_Formular())
      {
        Click(form, "btnWordStart_2_Click");
        Word.Application closed = WordOf(form);
        // Closing the window stands for the user closing Word, which leaves wdApp pointing to an
        // application that is gone.
        WordWindows().Single().Close();
        Click(form, "btnWordStart_1_Click");
        // Clicking Start 1 on the dead reference clears wdApp instead of reusing it.
        Assert.Null(WordOf(form));
        Click(form, "btnWordStart_2_Click");
        Assert.NotSame(closed, WordOf(form));
        Assert.Equal(1, WordOf(form).Documents.Count);
        // None of the shown messages mentions an RPC error from the dead reference.
        Assert.DoesNotContain(mb.Texts, t => t.Contains("RPC"));
        Click(form, "btnWordBeenden_Click");
      }
    }

    [Fact]
    public void WordFreigebenDropsTheReferenceAndWordStaysOpen()
    {
      using (var form = new Kap10_Formular())
      {
        Click(form, "btnWordStart_2_Click");
        Word.Application word = WordOf(form);
        Click(form, "btnWordFreigeben_Click");
        // Releasing clears the field but leaves the Word window open, so the test quits the held
        // reference itself.
        Assert.Null(WordOf(form));
        Assert.Single(WordWindows());
        object save = Word.WdSaveOptions.wdDoNotSaveChanges, missing = Type.Missing;
        word.Quit(ref save, ref missing, ref missing);
      }
    }

    [Fact]
    public void WordBeendenAsksForAChangedDocumentAndNoKeepsTheFileUnwritten()
    {
      // No answers the save prompt that the changed document raises.
      using (var mb = new MessageBoxes(DialogResult.No))
      using (var form = new Kap10_Formular())
      {
        Click(form, "btnWordStart_2_Click");
        WordOf(form).ActiveDocument.Content.InsertAfter("Text");
        Click(form, "btnWordBeenden_Click");
        // Exactly one prompt appears, and it names the changed document.
        Assert.Contains("Dokument1", Assert.Single(mb.Texts));
        Assert.Null(WordOf(form));
        Assert.Empty(WordWindows());
      }
    }

    [Fact]
    public void WordStarten1WithAWordHeldAddsADocument()
    {
      using (var mb = new MessageBoxes())
      using (var form = new Kap10_Formular())
      {
        Click(form, "btnWordStart_2_Click");
        Click(form, "btnWordStart_1_Click");
        Assert.Empty(mb.Texts);
        Assert.Equal(2, WordOf(form).Documents.Count);
        Click(form, "btnWordBeenden_Click");
      }
    }

    [Fact]
    public void SchliessenClosesTheForm()
    {
      var form = new Kap10_Formular();
      // The form is shown, so the close handler ends in disposal, which IsDisposed confirms.
      form.Show();
      Click(form, "btnSchließen_Click");
      Assert.True(form.IsDisposed);
    }
  }
}
