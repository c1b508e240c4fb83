/*
 * Runs the chapter 5 sample forms against a Word.Application by calling their private click
 * handlers through reflection. It then checks the open document, Word's settings or the texts
 * collected by MessageBoxes. The constructor moves the working directory so that the forms'
 * relative sample paths resolve, and Dispose quits Word and restores that directory.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Kap05_CS;
using Xunit;
using Word = Microsoft.Office.Interop.Word;

namespace Enterprise.Tests
{
  /// <summary>013_Kap05CS: application, find and range samples, each form with the Word stand-in as Kap05Main hands it on.
  /// The working folder is the program's output folder: the samples lie four folders above it.</summary>
  public class Kap05Tests : IDisposable
  {
    /// <summary>
    /// Kept so that Dispose can undo the directory change made by the constructor.
    /// </summary>
    private readonly string cwd = Environment.CurrentDirectory;
    /// <summary>
    /// xUnit creates a new instance for each test, so each test gets its own Word.Application, and
    /// Dispose quits it.
    /// </summary>
    private readonly Word.Application word = new Word.ApplicationClass();

    /// <summary>
    /// Example: for a code base in repo/tests/CSharp/bin/Debug/net48, the five ".." steps climb to
    /// repo, and the rest of the path lands in repo/013_Kap05CS/src/bin/Debug/net48.
    /// </summary>
    public Kap05Tests()
    {
      // the test's output folder (tests/CSharp/bin/Debug/net48) lies as deep as the program's
      Environment.CurrentDirectory = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(
        new Uri(typeof(Kap05Main).Assembly.CodeBase).LocalPath), "../../../../../013_Kap05CS/src/bin/Debug/net48"));
    }

    public void Dispose()
    {
      // Quit with wdDoNotSaveChanges closes the documents the test changed without writing them
      // back.
      object save = Word.WdSaveOptions.wdDoNotSaveChanges, missing = Type.Missing;
      word.Quit(ref save, ref missing, ref missing);
      Environment.CurrentDirectory = cwd;
    }

    private static void Click(Form form, string handler)
    {
      // Handlers are private instance methods taking (sender, EventArgs), and the form itself is
      // passed as sender. An exception in a handler reaches the caller wrapped in
      // TargetInvocationException.
      form.GetType().GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { form, EventArgs.Empty });
    }

    private static T Field<T>(Form form, string name)
    {
      // Reads a private field of the form, such as a designer control or the form's Word
      // reference.
      return (T)form.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
    }

    private Word.Document OpenSample()
    {
      // Resolved against the working directory set in the constructor: four steps up from
      // 013_Kap05CS/src/bin/Debug/net48 is the 013_Kap05CS folder.
      return Kap05Document.WordDokumentOeffnen_CS(word, Path.GetFullPath("../../../../Bsp05_01Range_Test.doc"));
    }

    private static Word.Range Rng(Word.Document doc, int a, int b)
    {
      // Document.Range takes its bounds as ref object, so the ints are boxed into locals first.
      object s = a, e = b;
      return doc.Range(ref s, ref e);
    }

    /// <summary>
    /// Word's Paragraphs collection is 1-based, and each paragraph's text ends in its \r mark,
    /// which is trimmed here.
    /// </summary>
    private static string Para(Word.Document doc, int i) { return doc.Paragraphs[i].Range.Text.TrimEnd('\r'); }

    [Fact]
    public void MainFormStartsWordAndShowsASubForm()
    {
      using (var form = new Kap05Main())
      {
        form.Show();
        // The main form starts its own Word, separate from the test's, so this test quits it
        // itself.
        Word.Application app = Field<Word.Application>(form, "wdApp");
        Assert.NotNull(app);
        Click(form, "btnFindMain_Click");
        // Single fails the test if no visible Kap05Find, or more than one, has been opened.
        Kap05Find find = Application.OpenForms.OfType<Kap05Find>().Single(f => f.Visible);
        Click(find, "btnFindSchliessen_Click");
        // The close handler only hides the form, so Close is called afterwards to dispose of it.
        Assert.False(find.Visible);
        find.Close();
        object save = Word.WdSaveOptions.wdDoNotSaveChanges, missing = Type.Missing;
        app.Quit(ref save, ref missing, ref missing);
      }
    }

    [Fact]
    public void MainFormSchliessenEndsTheProgramsMessageLoop()
    {
      // WinForms needs an STA thread for Application.Run. Join returns false if the button has not
      // ended the message loop within 20 seconds.
      var thread = new System.Threading.Thread(() =>
      {
        var form = new Kap05Main();
        form.Shown += (s, e) => Click(form, "btnMainSchliessen_Click");
        Application.Run(form);
      });
      thread.SetApartmentState(System.Threading.ApartmentState.STA);
      thread.Start();
      Assert.True(thread.Join(20000));
    }

    [Fact]
    public void Listing5_3ForbidsMacrosAndTurnsTheWordPerfectKeysOff()
    {
      // Both options are set first, so the asserts can only pass if the listing switched them off.
      word.Options.WPDocNavKeys = true;
      word.Options.WPHelp = true;
      using (var form = new Kap05Application(word)) Click(form, "Listing5_3_Click");
      Assert.Equal(Microsoft.Office.Core.MsoAutomationSecurity.msoAutomationSecurityForceDisable, word.AutomationSecurity);
      Assert.False(word.Options.WPDocNavKeys);
      Assert.False(word.Options.WPHelp);
    }

    [Fact]
    public void Listing5_5ShowsThePartsOfThePathAndNoUncPath()
    {
      using (var mb = new MessageBoxes())
      using (var form = new Kap05Application(word))
      {
        Click(form, "Listing5_5_Click");
        // The five lines arrive in a single message joined by \n, and the UNC part is empty for a
        // path on drive C:.
        Assert.Equal("Die volle Pfadangabe: C:\\test\\test.ini\nDer Dateiname mit Endung: test.ini\nNur der Dateiname: test\n" +
          "Nur der Pfadname: C:\\test\\\nDer UNC Pfadangabe: ", Assert.Single(mb.Texts));
      }
    }

    [Fact]
    public void Listing5_36EntersTheSumOfTheAmountsAboveTheSumLineOnly()
    {
      var doc = OpenSample();
      using (var form = new Kap05Find(word)) Click(form, "btnListing5_36_Click");
      // Paragraph 8 is the sum line. Paragraph 9, the Minibar line after it, keeps its text, so
      // its amount is not part of the sum.
      Assert.Equal("Summe\t158,50 EUR", Para(doc, 8));
      Assert.Equal("Nicht abrechenbar: Minibar 7,50 EUR", Para(doc, 9));
    }

    [Fact]
    public void Listing5_38RewritesTheFieldPathAndUpdatesTheIncludedText()
    {
      var doc = OpenSample();
      using (var mb = new MessageBoxes())
      using (var form = new Kap05Find(word)) Click(form, "btnListing5_38_Click");
      string folder = Path.GetFullPath("../../../..");
      Assert.Equal("Eingebunden: Berechnung im Bereich", Para(doc, 3));
      Assert.Equal("3*4+5", Para(doc, 4));
      Word.Field field = doc.Content.Fields[1];
      // Backslashes appear doubled in the field code: a folder C:\a\b is expected as
      // C:\\a\\b\\Bsp05_04Range_Test.doc inside the quotes.
      Assert.Equal("INCLUDETEXT \"" + folder.Replace("\\", "\\\\") + "\\\\Bsp05_04Range_Test.doc\"", field.Code.Text.Trim());
    }

    [Fact]
    public void Listing5_40PutsASpaceIntoEachEmptyHeaderAndFooterOnly()
    {
      var doc = OpenSample();
      using (var form = new Kap05Find(word)) Click(form, "btnListing5_40_Click");
      Word.Section sec = doc.Sections[1];
      Assert.StartsWith("Musterfirma GmbH", sec.Headers[Word.WdHeaderFooterIndex.wdHeaderFooterPrimary].Range.Text);
      // Empty header and footer ranges get a single space, while the primary header that already
      // has text keeps it.
      Assert.Equal(" ", sec.Footers[Word.WdHeaderFooterIndex.wdHeaderFooterPrimary].Range.Text.TrimEnd('\r'));
      Assert.Equal(" ", sec.Headers[Word.WdHeaderFooterIndex.wdHeaderFooterFirstPage].Range.Text.TrimEnd('\r'));
    }

    [Fact]
    public void Listing5_42ReplacesTheDraftDateInTextHeaderAndHeaderShapeAndCountsThree()
    {
      var doc = OpenSample();
      using (var mb = new MessageBoxes())
      {
        using (var form = new Kap05Find(word)) Click(form, "btnListing5_42_Click");
        Assert.Equal("Der Suchbegriff wurde 3 Male ersetzt.", Assert.Single(mb.Texts));
      }
      // The expected text is built from today's long date string in the current culture.
      string final = "Finalversion vom " + DateTime.Now.ToLongDateString();
      Word.HeaderFooter header = doc.Sections[1].Headers[Word.WdHeaderFooterIndex.wdHeaderFooterPrimary];
      Assert.Equal(final, Para(doc, 2));
      Assert.Equal("Musterfirma GmbH, " + final, header.Range.Text.TrimEnd('\r'));
      // The three replacements counted are paragraph 2, the primary header's text and the text of
      // the header's first shape.
      Assert.Equal(final, header.Shapes[1].TextFrame.TextRange.Text);
    }

    [Fact]
    public void Listing5_25OpensTheSampleAndAddsItalicTextAtTheStartAndBoldTextAtTheEnd()
    {
      using (var form = new Kap05Range(word)) Click(form, "Listing5_25_Click");
      Word.Document doc = word.ActiveDocument;
      Assert.Equal("Bsp05_01Range_Test.doc", doc.Name);
      Word.Range first = doc.Paragraphs[1].Range, last = doc.Paragraphs[doc.Paragraphs.Count].Range;
      Assert.StartsWith("Kursiver Text am AnfangBeispieldokument", first.Text);
      // Word reports -1 (true) for a range that is italic throughout. 23 is the length of
      // "Kursiver Text am Anfang".
      Assert.Equal(-1, Rng(doc, 0, 23).Italic);
      Assert.EndsWith("EURFetter Text am Ende\r", last.Text);
      // From End-20 to End-1 gives the 19 characters of "Fetter Text am Ende" without the
      // paragraph mark, which must all be bold.
      Assert.Equal(-1, Rng(doc, last.End - 20, last.End - 1).Bold);
      // 0 means no bold: the original start of the last paragraph stays plain.
      Assert.Equal(0, Rng(doc, last.Start, last.Start + 5).Bold);
    }

    [Fact]
    public void Listing5_27TakesTheNumberAndAllSpacesBeforeTheInsertionPoint()
    {
      var doc = OpenSample();
      // Adding 6 steps over "45,00 ", so the extra space makes two spaces, and the caret goes
      // after the second one. The expected text is the number with both spaces.
      int at = doc.Content.Text.IndexOf("45,00 EUR") + 6;
      Rng(doc, at, at).Text = " ";
      Rng(doc, at + 1, at + 1).Select();
      using (var mb = new MessageBoxes())
      {
        using (var form = new Kap05Range(word)) Click(form, "Listing5_27_Click");
        Assert.Equal("45,00  ", Assert.Single(mb.Texts));
      }
    }

    [Fact]
    public void Listing5_31CalculatesTheSecondParagraphThenTheOwnFormulaLeavesTheDocumentAsItWas()
    {
      using (var mb = new MessageBoxes())
      using (var form = new Kap05Range(word))
      {
        form.Show();
        Click(form, "Listing5_31_Click");
        // The second paragraph's text, including its \r mark, is followed by the calculated
        // result.
        Assert.Equal("3*4+5\r = 17", Assert.Single(mb.Texts));
        Assert.True(Field<Button>(form, "btnFormel").Visible);
        string before = word.ActiveDocument.Content.Text;
        Field<TextBox>(form, "txtFormel").Text = "(2+3)*4";
        Click(form, "btnFormel_Click");
        Assert.Equal("Das Ergebnis ist: 20", mb.Texts[1]);
        // The user's own formula is calculated without leaving any text in the document.
        Assert.Equal(before, word.ActiveDocument.Content.Text);
        Assert.False(Field<Button>(form, "btnFormel").Visible);
        Assert.True(word.ScreenUpdating);
      }
    }

    [Fact]
    public void AFormulaThatIsNoExpressionFailsAndStillHidesTheInputAndTurnsScreenUpdatingOn()
    {
      using (var mb = new MessageBoxes())
      using (var form = new Kap05Range(word))
      {
        form.Show();
        Click(form, "Listing5_31_Click");
        Field<TextBox>(form, "txtFormel").Text = "drei mal vier";
        // The parse error comes out wrapped by reflection, and the asserts that follow show the
        // handler's cleanup still ran.
        Assert.Throws<TargetInvocationException>(() => Click(form, "btnFormel_Click"));
        Assert.False(Field<TextBox>(form, "txtFormel").Visible);
        Assert.True(word.ScreenUpdating);
      }
    }
  }
}
