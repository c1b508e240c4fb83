/*
 * Drives the Kap06_CS forms by reflection, calling their private click handlers directly, and then
 * checks the Word objects those handlers leave behind. Every test starts with Open, which sets the
 * working folder and runs the main form's Load handler so that its private wdApp field holds a
 * Word application. Open then clicks one main-form button and returns the newest open form of the
 * requested type. Assertions reach Word through WordOf, which reads that same field on each call.
 * Quit must come last: it closes Word without saving and disposes the program's open forms and
 * then the main form.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Kap06_CS;
using Xunit;
using Word = Microsoft.Office.Interop.Word;

namespace Enterprise.Tests
{
  /// <summary>014_Kap06CS: the main form starts Word and opens the four sample forms, whose jobs run against the Word stand-in.</summary>
  public class Kap06Tests
  {
    /// <summary>
    /// Handlers and wdApp are private instance members, so both flags are needed; without them
    /// GetMethod and GetField return null and the following call throws a NullReferenceException.
    /// </summary>
    private const BindingFlags Own = BindingFlags.Instance | BindingFlags.NonPublic;

    /// <summary>
    /// Passes the form as sender with EventArgs.Empty, the pair a button click hands to the
    /// handler; an exception inside the handler arrives wrapped in a TargetInvocationException.
    /// </summary>
    private static void Click(Form form, string handler)
    {
      form.GetType().GetMethod(handler, Own).Invoke(form, new object[] { form, EventArgs.Empty });
    }

    /// <summary>
    /// Reads wdApp at call time, so after a handler replaces the application the next call returns
    /// the new one, as the restart test relies on.
    /// </summary>
    private static Word.Application WordOf(Form form)
    {
      return (Word.Application)form.GetType().GetField("wdApp", Own).GetValue(form);
    }

    /// <summary>Starts the main form as the program does (Load starts Word) and opens a sample form with its button.</summary>
    private static T Open<T>(out Kap06Main main, string button) where T : Form
    {
      // CodeBase is a file URI of the program's assembly; its folder becomes the working directory
      // so the program's relative paths resolve against the output folder.
      Environment.CurrentDirectory = Path.GetDirectoryName(new Uri(typeof(Kap06Main).Assembly.CodeBase).LocalPath);
      main = new Kap06Main();
      // Load starts Word and may show message boxes, so it runs inside a MessageBoxes scope whose
      // recorded texts are not used here.
      using (new MessageBoxes()) Click(main, "Kap06Main_Load");
      Click(main, button);
      // Last picks the most recently opened form of type T, so an older form of the same type is
      // skipped; if none is open it throws InvalidOperationException.
      return Application.OpenForms.OfType<T>().Last();
    }

    private static void Quit(Form main)
    {
      // COM optional parameters are passed by ref as objects, and Type.Missing leaves the format
      // and routing arguments to Word's defaults.
      object save = Word.WdSaveOptions.wdDoNotSaveChanges, missing = Type.Missing;
      WordOf(main).Quit(ref save, ref missing, ref missing);
      // ToList takes a snapshot first, because disposing a form removes it from
      // Application.OpenForms while the loop would still be enumerating it.
      foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Namespace == "Kap06_CS").ToList()) f.Dispose();
      main.Dispose();
    }

    [Fact]
    public void Listing6_36InsertsAnInlinePictureOf4cmAndASquareWrappedPictureAtTheColumnAndParagraph()
    {
      var form = Open<Kap06Shapes>(out var main, "btnShapesMain_Click");
      Click(form, "Listing6_36_Click");
      Word.Document doc = WordOf(main).ActiveDocument;
      Word.InlineShape pic = doc.InlineShapes[1];
      // 113.4 points is 4 cm at 28.35 points per cm, and the third argument compares to two
      // decimal places.
      Assert.Equal(113.4f, pic.Width, 2);
      Assert.Equal(113.4f, pic.Height, 2);
      Word.Shape shape = doc.Shapes[1];
      Assert.Equal(113.4f, shape.Height, 2);
      Assert.Equal(170.1f, shape.Width, 2);   // 48 x 32 pixels, aspect ratio kept
      Assert.Equal(Word.WdWrapType.wdWrapSquare, shape.WrapFormat.Type);
      Assert.Equal(Word.WdRelativeVerticalPosition.wdRelativeVerticalPositionParagraph, shape.RelativeVerticalPosition);
      Assert.Equal(0f, shape.Left);
      Assert.Equal(1, shape.Anchor.Start);     // behind the inline picture, in the same paragraph
      Click(form, "btnSchliessen_Click");
      // The close handler only has to leave the form invisible; Quit still disposes it.
      Assert.False(form.Visible);
      Quit(main);
    }

    [Fact]
    public void Listing6_22LocksEveryStyleSoThatTheDocumentOnlyTakesText()
    {
      var form = Open<Kap06Style>(out var main, "btnMainStyle_Click");
      Word.Application word = WordOf(main);
      object missing = Type.Missing, standard = "Standard";
      // A fresh document is added before the click so that the listing has something to lock.
      Word.Document doc = word.Documents.Add(ref missing, ref missing, ref missing, ref missing);
      Click(form, "Listing6_22_Click");
      // Every style of the document is checked, built-in ones included.
      Assert.All(doc.Styles.Cast<Word.Style>(), s => Assert.True(s.Locked));
      word.Selection.TypeText("Text geht");
      // With all styles locked, typing still works but applying a style raises a COMException, so
      // the content is the typed text plus Word's final paragraph mark.
      Assert.Throws<System.Runtime.InteropServices.COMException>(() => word.Selection.set_Style(ref standard));
      Assert.Equal("Text geht\r", doc.Content.Text);
      Quit(main);
    }

    [Fact]
    public void Listing6_27CreatesTwoUnlockedStylesProtectsTheDocumentAndWritesTheReport()
    {
      var form = Open<Kap06Style>(out var main, "btnMainStyle_Click");
      Word.Application word = WordOf(main);
      Click(form, "Listing6_27_Click");
      Word.Document doc = word.ActiveDocument;
      Word.Style text = doc.Styles["Bericht FliessText"], head = doc.Styles["Bericht Überschrift 1"];
      // The sequence must match exactly: only the two new styles are unlocked, and they come in
      // this order in the Styles collection.
      Assert.Equal(new[] { text, head }, doc.Styles.Cast<Word.Style>().Where(s => !s.Locked));
      // Both styles name the body style as the next one, so the paragraph after a heading goes on
      // as body text.
      Assert.Same(text, text.get_NextParagraphStyle());
      Assert.Same(text, head.get_NextParagraphStyle());
      Assert.Equal("Verdana", head.Font.Name);
      // Word's object model gives booleans as ints here, with -1 for true and 0 for false.
      Assert.Equal(-1, head.Font.Bold);
      Assert.Equal(16f, head.ParagraphFormat.LineSpacing);
      Assert.Equal(Word.WdParagraphAlignment.wdAlignParagraphCenter, head.ParagraphFormat.Alignment);
      Assert.Equal(-1, head.ParagraphFormat.KeepWithNext);
      Assert.Equal(12f, text.Font.Size);
      Assert.Equal(0, text.ParagraphFormat.KeepWithNext);
      // The written report has three paragraphs: one heading followed by two body paragraphs.
      Assert.Equal(new[] { "Bericht Überschrift 1", "Bericht FliessText", "Bericht FliessText" },
        doc.Paragraphs.Cast<Word.Paragraph>().Select(p => ((Word.Style)p.Range.get_Style()).NameLocal));
      Assert.StartsWith("Bericht Kapitel 6\r", doc.Content.Text);
      Assert.True(word.TaskPanes[Word.WdTaskPanes.wdTaskPaneFormatting].Visible);
      Quit(main);
    }

    [Fact]
    public void Listing6_24ListsTheOwnStylesOfTheActiveDocumentInANewOne()
    {
      var form = Open<Kap06Style>(out var main, "btnMainStyle_Click");
      Word.Application word = WordOf(main);
      object missing = Type.Missing, paragraph = Word.WdStyleType.wdStyleTypeParagraph;
      // Gives the new, now active document one custom paragraph style.
      word.Documents.Add(ref missing, ref missing, ref missing, ref missing).Styles.Add("Eigene", ref paragraph);
      Click(form, "Listing6_24_Click");
      Assert.Equal(2, word.Documents.Count);
      // A second document receives one paragraph per own style; the text is the name paragraph
      // plus the final empty one, so no built-in style was listed.
      Assert.Equal("Eigene\r\r", word.ActiveDocument.Content.Text);
      Quit(main);
    }

    [Fact]
    public void Listing6_31DefinesTheArrowBulletLevelAndReportsTheMissingLinkedStyle()
    {
      var form = Open<Kap06List>(out var main, "btnListMain_Click");
      Word.Application word = WordOf(main);
      object missing = Type.Missing;
      Word.Document doc = word.Documents.Add(ref missing, ref missing, ref missing, ref missing);
      using (var mb = new MessageBoxes())
      {
        Click(form, "Listing6_31_Click");
        Click(form, "Listing6_31_Click");   // the second time the template is found by its name
        // Each run shows one message containing "existiert nicht" about the linked style, so two
        // runs give two such texts.
        Assert.Equal(2, mb.Texts.Count(t => t.Contains("existiert nicht")));
      }
      // Single shows that the second run reused the named template instead of adding another one.
      Word.ListTemplate lt = doc.ListTemplates.Cast<Word.ListTemplate>().Single();
      Word.ListLevel level = lt.ListLevels[1];
      Assert.Equal("Pfeil-Aufzählung", lt.Name);
      Assert.False(lt.OutlineNumbered);
      Assert.Equal("Ü", level.NumberFormat);
      Assert.Equal("Wingdings", level.Font.Name);
      // 19.84 points is 0.7 cm at 28.35 points per cm.
      Assert.Equal(19.84f, level.TextPosition, 2);
      Assert.Equal(Word.WdListNumberStyle.wdListNumberStyleNone, level.NumberStyle);
      Quit(main);
    }

    [Fact]
    public void Listing6_3ShowsEachHeaderOnceFollowingNextStoryRange()
    {
      var form = Open<Kap06Section>(out var main, "btnSectionMain_Click");
      using (var mb = new MessageBoxes())
      {
        Click(form, "Listing6_3_Click");
        // Three sections give only two header texts, because the second section's header is linked
        // to the first; TrimEnd removes each header's paragraph mark.
        Assert.Equal(new[] { "Kopfzeile A", "Kopfzeile B" }, mb.Texts.Select(t => t.TrimEnd('\r')));
      }
      Word.Document doc = WordOf(main).ActiveDocument;
      Assert.Equal(3, doc.Sections.Count);
      Assert.True(doc.Sections[2].Headers[Word.WdHeaderFooterIndex.wdHeaderFooterPrimary].LinkToPrevious);
      Quit(main);
    }

    [Fact]
    public void Listing6_5CentresA15cmTextAreaOnA4()
    {
      var form = Open<Kap06Section>(out var main, "btnSectionMain_Click");
      Word.Application word = WordOf(main);
      Click(form, "Listing6_5_Click");
      Word.PageSetup ps = word.ActiveDocument.Sections[1].PageSetup;
      // On A4, which is 21 by 29.7 cm, a 15 cm text width leaves (21 - 15) / 2 = 3 cm on each
      // side, which the next asserts check.
      Assert.Equal(15f, word.PointsToCentimeters(ps.PageHeight - ps.TopMargin - ps.BottomMargin), 2);
      Assert.Equal(15f, word.PointsToCentimeters(ps.PageWidth - ps.LeftMargin - ps.RightMargin), 2);
      Assert.Equal(3f, word.PointsToCentimeters(ps.LeftMargin), 2);
      Assert.True(word.ActiveDocument.ActiveWindow.View.ShowTextBoundaries);
      Quit(main);
    }

    [Fact]
    public void Listing6_12RestartsThePageNumbersOfTheSecondSectionAt100()
    {
      var form = Open<Kap06Section>(out var main, "btnSectionMain_Click");
      Click(form, "Listing6_12_Click");
      Word.Document doc = WordOf(main).ActiveDocument;
      Word.HeaderFooter second = doc.Sections[2].Headers[Word.WdHeaderFooterIndex.wdHeaderFooterPrimary];
      // Only the second section restarts its numbering, at 100.
      Assert.True(second.PageNumbers.RestartNumberingAtSection);
      Assert.Equal(100, second.PageNumbers.StartingNumber);
      Assert.Equal(Word.WdFieldType.wdFieldPage, second.Range.Fields[1].Type);   // the first section's header, linked
      Quit(main);
    }

    [Fact]
    public void JobsOnTheActiveDocumentDoNothingWithoutOneAndTheCardTakesItOnlyBesideAnother()
    {
      var style = Open<Kap06Style>(out var main, "btnMainStyle_Click");
      Word.Application word = WordOf(main);
      Click(style, "Listing6_22_Click");
      Click(style, "Listing6_24_Click");
      Click(main, "btnListMain_Click");
      Click(Application.OpenForms.OfType<Kap06List>().Last(), "Listing6_31_Click");
      // With no document open, neither the style jobs nor the list job creates one, so Word still
      // has zero documents.
      Assert.Equal(0, word.Documents.Count);

      Click(main, "btnSectionMain_Click");
      var section = Application.OpenForms.OfType<Kap06Section>().Last();
      Click(section, "Listing6_5_Click");
      // The first click opens a document; this second click with one document open adds another,
      // giving two.
      Click(section, "Listing6_5_Click");   // one document open: still a new one
      Assert.Equal(2, word.Documents.Count);
      // The Documents indexer takes its index by ref as an object, hence the boxed 1.
      object first = 1;
      word.Documents[first].Activate();
      Click(section, "Listing6_5_Click");
      // With two documents open and the first one activated, the click adds none and works on
      // Dokument1, which stays active.
      Assert.Equal(2, word.Documents.Count);
      Assert.Equal("Dokument1", word.ActiveDocument.Name);
      Quit(main);
    }

    [Fact]
    public void AClosedWordIsStartedAgainWhenTheUserSaysYes()
    {
      var form = Open<Kap06Style>(out var main, "btnMainStyle_Click");
      Word.Application old = WordOf(main);
      object save = Word.WdSaveOptions.wdDoNotSaveChanges, missing = Type.Missing;
      // Word is quit without the program knowing, so wdApp now refers to an application that is no
      // longer running.
      old.Quit(ref save, ref missing, ref missing);
      // Yes answers the program's restart question.
      using (var mb = new MessageBoxes(DialogResult.Yes))
      {
        Click(main, "btnShapesMain_Click");
        Assert.Equal("Word läuft nicht mehr. Möchten Sie es erneut starten?", mb.Texts[0]);
      }
      // The program has put a new application into wdApp.
      Assert.NotSame(old, WordOf(main));
      Assert.Equal("Microsoft Word - Dev Handbuch", WordOf(main).Caption);
      Quit(main);
    }
  }
}
