/*
 * Drives the private click handlers of frmKap13 by reflection while MessageBoxes answers each
 * dialog and records its text. The tests then check those texts and what was left in Word's active
 * document. Each test shows the form, reaches Word through the form's private wdApp field and
 * quits Word without saving at the end. The last test instead runs the form in its own message
 * loop.
 */
using System;
using System.Reflection;
using Kap13;
using Xunit;
using Word = Microsoft.Office.Interop.Word;

namespace Enterprise.Tests
{
  /// <summary>017_Kap13: document properties and document variables from frmKap13, against the Word stand-in.</summary>
  public class Kap13Tests
  {
    private static object Call(frmKap13 form, string method, params object[] args)
    {
      // Only non-public instance methods are searched, so a public handler would not be found.
      return typeof(frmKap13).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, args);
    }

    /// <summary>
    /// The handlers take a sender and EventArgs, so the form itself is passed as sender.
    /// </summary>
    private static void Click(frmKap13 form, string handler) { Call(form, handler, form, EventArgs.Empty); }

    private static Word.Application WordOf(frmKap13 form)
    {
      return (Word.Application)typeof(frmKap13).GetField("wdApp", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
    }

    private static void Quit(Word.Application word)
    {
      // Quit takes its arguments by ref as objects, and Type.Missing leaves the last two at Word's
      // defaults.
      object save = Word.WdSaveOptions.wdDoNotSaveChanges, missing = Type.Missing;
      word.Quit(ref save, ref missing, ref missing);
    }

    [Fact]
    public void Listing13_9AddsBothPropertiesShowsThemAndKeepsOnlyTheLogoName()
    {
      using (var mb = new MessageBoxes())
      using (var form = new frmKap13())
      {
        form.Show();
        Word.Application word = WordOf(form);
        Click(form, "Listing13_9_Click");
        Assert.Equal(new[] { "Name\tDateinameLogoSW\nWert\tLogo_SW.wmf", "Name\tAnzahlKopien\nWert\t1", "Fertig!" }, mb.Texts);
        Word.Document doc = word.ActiveDocument;
        object props = doc.CustomDocumentProperties;
        // The property collection is typed only as object, so Count is read late-bound; after both
        // properties are added, one remains.
        Assert.Equal(1, props.GetType().InvokeMember("Count", BindingFlags.GetProperty, null, props, null));
        Assert.False(doc.Saved);
        Quit(word);
      }
    }

    [Fact]
    public void Listing13_11ShowsNothingWithoutADocumentAndAfterListing13_9FindsTheLogoNameButNotTheDeletedCount()
    {
      using (var mb = new MessageBoxes())
      using (var form = new frmKap13())
      {
        form.Show();
        Click(form, "Listing13_11_Click");
        // Before any document exists, the handler shows no message box at all.
        Assert.Empty(mb.Texts);
        Click(form, "Listing13_9_Click");
        // Drops the three texts from Listing13_9 so that only the two from Listing13_11 are
        // compared.
        mb.Texts.Clear();
        Click(form, "Listing13_11_Click");
        Assert.Equal(new[] {
          "Die Dokumenteigenschaft AnzahlKopien ist im Dokument vorhanden: False",
          "Die Dokumenteigenschaft DateinameLogoSW ist im Dokument vorhanden: True" }, mb.Texts);
        Quit(WordOf(form));
      }
    }

    [Fact]
    public void Listing13_13ShowsBothVariablesAndKeepsTheLogoName()
    {
      using (var mb = new MessageBoxes())
      using (var form = new frmKap13())
      {
        form.Show();
        Word.Application word = WordOf(form);
        Click(form, "Listing13_13_Click");
        Assert.Equal(new[] { "Name\tDateinameLogoSW\nWert\tLogo_SW.wmf", "Name\tAnzahlKopien\nWert\t1", "Fertig!" }, mb.Texts);
        Word.Document doc = word.ActiveDocument;
        Assert.Equal(1, doc.Variables.Count);

        Assert.Equal("Logo_SW.wmf", doc.Variables["DateinameLogoSW"].Value);
        Quit(word);
      }
    }

    [Fact]
    public void SchliessenEndsTheProgramsMessageLoop()
    {
      var thread = new System.Threading.Thread(() =>
      {
        var form = new frmKap13();
        // Clicking in Shown runs the handler inside the loop that Application.Run started.
        form.Shown += (s, e) => Click(form, "Schliessen_Click");
        System.Windows.Forms.Application.Run(form);
      });
      // WinForms needs a single-threaded apartment for its message loop.
      thread.SetApartmentState(System.Threading.ApartmentState.STA);
      thread.Start();
      // Join returns false if the loop has not ended within 20 seconds.
      Assert.True(thread.Join(20000));
    }
  }
}
