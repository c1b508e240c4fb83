/*
 * Tests Form12's three Word jobs by calling its private handlers and then examining the results.
 * Each call to Click creates its own Form12 inside a MessageBoxes scope, invokes the handler, and
 * disposes both. It finds the Word that the job showed by comparing WordWindow forms before and
 * after the call, then reads that window's private app field. Results are checked through
 * ClosedXML on the written workbook, the Word and Graph object models, and an Open XML edit of a
 * sample copy. Each test quits its Word without saving.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using ClosedXML.Excel;
using Kap12;
using Xunit;
using Office = Microsoft.Office.Core;
using Word = Microsoft.Office.Interop.Word;
using Graph = Microsoft.Office.Interop.Graph;

namespace Enterprise.Tests
{
  /// <summary>001_Kap12: an Excel table, an MS Graph chart and WordArt in Word, against the stand-ins.</summary>
  public class Kap12Tests
  {
    /// <summary>
    /// xUnit creates a new instance for every test, so this resets the working directory before
    /// each one, even after a test has changed it.
    /// </summary>
    public Kap12Tests()
    {
      // The test output folder, where the program and its data/ files are copied (not the shadow copy).
      Environment.CurrentDirectory = Path.GetDirectoryName(new Uri(typeof(Form12).Assembly.CodeBase).LocalPath);
    }

    private static Form[] WordWindows()
    {
      return Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "WordWindow").ToArray();
    }

    // Clicks a button of the form; returns the Word the job showed (its window is new) and the dialogs' texts.
    private static Word.Application Click(string handler, out MessageBoxes shown)
    {
      // Windows that were already open are recorded first, so Word windows from earlier tests are
      // not picked up; SingleOrDefault throws if the job opened more than one.
      var before = WordWindows();
      using (var mb = new MessageBoxes())
      using (var form = new Form12())
      {
        typeof(Form12).GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { form, EventArgs.Empty });
        // The scope is handed out after it ends; tests only read its recorded Texts.
        shown = mb;
      }
      var window = WordWindows().Except(before).SingleOrDefault();
      return (Word.Application)window?.GetType().GetField("app", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(window);
    }

    private static void Quit(Word.Application word)
    {
      object save = Word.WdSaveOptions.wdDoNotSaveChanges, missing = Type.Missing;
      word.Quit(ref save, ref missing, ref missing);
    }

    [Fact]
    public void Listing12_4WritesTheSheetAndEmbedsItAfterTheWordText()
    {
      Word.Application word = Click("Listing12_4_Click", out var mb);
      Assert.Empty(mb.Texts);
      using (var book = new XLWorkbook("C:/Test/Kap12/Bsp12_01_Test.xlsx"))
      {
        var sheet = book.Worksheets.Single();
        Assert.Equal("Testdaten", sheet.Name);
        Assert.Equal("Artikel-Nr|Beschreibung|Anz|Preis|Total", string.Join("|", sheet.Row(1).Cells(1, 5).Select(c => c.GetString())));
        Assert.True(sheet.Cell("E1").Style.Font.Bold);
        Assert.Equal("Start", sheet.Cell("A2").GetString());
        Assert.False(sheet.Cell("A2").Style.Font.Bold);
        Assert.Equal(XLAlignmentHorizontalValues.Center, sheet.Column(3).Style.Alignment.Horizontal);
        Assert.Equal("#,##0.00 €", sheet.Column(5).Style.NumberFormat.Format);
        Assert.Equal("A2", sheet.ActiveCell.Address.ToString());
      }
      Word.Document doc = word.ActiveDocument;
      Assert.Equal("\r\u0001\r", doc.Content.Text);
      Word.OLEFormat ole = doc.InlineShapes[1].OLEFormat;
      Assert.Equal("Excel.Sheet.12", ole.ClassType);
      // The embedded workbook's A2 holds the same "Start" as the file on disk.
      Assert.Equal("Start", ((Microsoft.Office.Interop.Excel.Worksheet)((Microsoft.Office.Interop.Excel.Workbook)ole.Object).Sheets[1]).get_Range("A2").Value2);
      Quit(word);
    }

    [Fact]
    public void Listing12_9ChartsTheTableRowsAsThreeColouredLineSeries()
    {
      Word.Application word = Click("Listing12_9_Click", out var mb);
      Assert.Empty(mb.Texts);
      Word.Document doc = word.ActiveDocument;
      Assert.Equal("Bsp12_03.docm", doc.Name);
      Word.InlineShape shape = doc.InlineShapes[1];
      // The chart sits one position after the end of the table's range.
      Assert.Equal(doc.Tables[1].Range.End + 1, shape.Range.Start);
      var chart = (Graph.Chart)shape.OLEFormat.Object;
      Assert.Equal(Graph.XlChartType.xlLine, chart.ChartType);
      Assert.Equal(450, chart.Width);
      var datasheet = chart.Application.DataSheet;
      // Row 1 of the datasheet holds the month labels and row 2 the first region's values.
      Assert.Equal("Apr", ((Graph.Range)datasheet.Cells[1, 5]).get_Value());
      Assert.Equal(12.0, ((Graph.Range)datasheet.Cells[2, 2]).get_Value());
      var west = (Graph.Series)chart.SeriesCollection(3);
      Assert.Equal("West", west.Name);
      Assert.Equal(Graph.XlMarkerStyle.xlMarkerStyleSquare, west.MarkerStyle);
      var sued = (Graph.Series)chart.SeriesCollection(2);
      Assert.Equal(0xFFFF00, sued.Border.Color);   // aqua: blue and green, no red
      Assert.Equal(0xFFFF00, sued.MarkerBackgroundColor);
      // Asking for a fourth series throws, so the chart has exactly three.
      Assert.Throws<System.Runtime.InteropServices.COMException>(() => chart.SeriesCollection(4));
      Quit(word);
    }

    [Fact]
    public void Listing12_9WithTwoDataRowsReportsTheMissingThirdSeries()
    {
      // The chart's sample data is cleared, so a table of two regions gives two series only.
      string dir = Path.Combine(Path.GetTempPath(), "Kap12Tests");
      Directory.CreateDirectory(Path.Combine(dir, "C:/Test/Kap12"));
      string copy = Path.Combine(dir, "C:/Test/Kap12/Bsp12_03.docm");
      File.Copy("C:/Test/Kap12/Bsp12_03.docm", copy, true);
      // The Open XML SDK removes the table's last row, leaving the chart job two regions.
      using (var package = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(copy, true))
        package.MainDocumentPart.Document.Body.Descendants<DocumentFormat.OpenXml.Wordprocessing.TableRow>().Last().Remove();
      Environment.CurrentDirectory = dir;
      Word.Application word = Click("Listing12_9_Click", out var mb);
      // The missing third series is reported as one message starting "Fehlermeldung: ".
      Assert.StartsWith("Fehlermeldung: ", Assert.Single(mb.Texts));
      var chart = (Graph.Chart)word.ActiveDocument.InlineShapes[1].OLEFormat.Object;
      Assert.Equal("Süd", ((Graph.Series)chart.SeriesCollection(2)).Name);
      Quit(word);
    }

    [Fact]
    public void Listing12_11AnchorsThirtyEffectsAndFortyPresetShapesInTheirParagraphs()
    {
      Word.Application word = Click("Listing12_11_Click", out var mb);
      Assert.Empty(mb.Texts);
      Word.Document doc = word.ActiveDocument;
      Assert.Equal(40, doc.Paragraphs.Count);
      Assert.Equal(Word.WdLineSpacing.wdLineSpaceAtLeast, doc.Paragraphs[40].Format.LineSpacingRule);
      var shapes = doc.Shapes.Cast<Word.Shape>().ToList();
      Assert.Equal(70, shapes.Count);
      for (int i = 0; i < 30; i++)
      {
        // Shapes 0 to 29 carry the text effects 0 to 29, each anchored at the start of paragraph i
        // + 1.
        Assert.Equal((Office.MsoPresetTextEffect)i, shapes[i].TextEffect.PresetTextEffect);
        Assert.Equal(doc.Paragraphs[i + 1].Range.Start, shapes[i].Anchor.Start);
      }
      for (int i = 1; i <= 40; i++)
      {
        // For i = 1 the shape is shapes[30], with preset shape 1, anchored in paragraph 1 at Left
        // 200; i = 40 gives shapes[69].
        Word.Shape shape = shapes[29 + i];
        Assert.Equal("Shape Effect" + i, shape.TextEffect.Text);
        Assert.Equal((Office.MsoPresetTextEffectShape)i, shape.TextEffect.PresetShape);
        Assert.Equal(doc.Paragraphs[i].Range.Start, shape.Anchor.Start);
        Assert.Equal(200, shape.Left);
      }
      Quit(word);
    }

    [Fact]
    public void SchliessenEndsTheProgramsMessageLoop()
    {
      // The form runs its own message loop with Application.Run on a separate thread, so the test
      // can check that the close handler ends that loop.
      var thread = new Thread(() =>
      {
        var form = new Form12();
        form.Shown += (s, e) => typeof(Form12).GetMethod("Schliessen_Click", BindingFlags.Instance | BindingFlags.NonPublic)
          .Invoke(form, new object[] { form, EventArgs.Empty });
        Application.Run(form);
      });
      // WinForms needs a single-threaded apartment for its UI thread.
      thread.SetApartmentState(ApartmentState.STA);
      thread.Start();
      // Join returns false after 20 seconds if the loop never ends, so the test fails instead of
      // hanging.
      Assert.True(thread.Join(20000));
    }
  }
}
