/*
 * Drives the Kap07_CS forms by reflection, calling private click handlers and reading the private
 * wdApp field for Word. Open walks up from the test assembly's folder to the first ancestor that
 * contains 015_Kap07CS, then sets the working directory to that project's src/bin/Debug/net48
 * output folder. From there, OpenSample's "../../../.." path reaches the project folder where the
 * sample documents lie. NewDocument and OpenSample set up a document before a handler runs.
 * AddBookmark uses a timer to fill in the program's own modal name dialog. Quit closes Word
 * without saving and disposes the program's forms.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Kap07_CS;
using Xunit;
using Word = Microsoft.Office.Interop.Word;

namespace Enterprise.Tests
{
  /// <summary>015_Kap07CS: the main form starts Word and opens the five sample forms, whose jobs run against the Word
  /// stand-in; the sample documents lie four folders above the program's output folder.</summary>
  public class Kap07Tests
  {
    private const BindingFlags Own = BindingFlags.Instance | BindingFlags.NonPublic;
    /// <summary>
    /// One boxed Type.Missing shared by every omitted COM parameter that has to be passed by ref.
    /// </summary>
    private static object missing = Type.Missing;

    private static void Click(Form form, string handler)
    {
      form.GetType().GetMethod(handler, Own).Invoke(form, new object[] { form, EventArgs.Empty });
    }

    private static Word.Application WordOf(Form form)
    {
      return (Word.Application)form.GetType().GetField("wdApp", Own).GetValue(form);
    }

    /// <summary>Starts the main form in the program's own output folder (Load starts Word) and opens a sample form.</summary>
    private static T Open<T>(out Kap07Main main, string button) where T : Form
    {
      string dir = Path.GetDirectoryName(new Uri(typeof(Kap07Main).Assembly.CodeBase).LocalPath);
      while (!Directory.Exists(Path.Combine(dir, "015_Kap07CS"))) dir = Path.GetDirectoryName(dir);
      // Four levels up from net48 are Debug, bin, src and then 015_Kap07CS, so
      // OpenSample("Bsp07_04_Table.docm") opens 015_Kap07CS/Bsp07_04_Table.docm.
      Environment.CurrentDirectory = Path.Combine(dir, "015_Kap07CS", "src", "bin", "Debug", "net48");
      main = new Kap07Main();
      // The program's Load handler is named Kap6Main_Load; the string must match it exactly or
      // GetMethod returns null.
      using (new MessageBoxes()) Click(main, "Kap6Main_Load");
      Click(main, button);
      return Application.OpenForms.OfType<T>().Last();
    }

    private static void Quit(Form main)
    {
      object save = Word.WdSaveOptions.wdDoNotSaveChanges;
      WordOf(main).Quit(ref save, ref missing, ref missing);
      foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Namespace == "Kap07_CS").ToList()) f.Dispose();
      main.Dispose();
    }

    private static Word.Document NewDocument(Word.Application word, string text)
    {
      Word.Document doc = word.Documents.Add(ref missing, ref missing, ref missing, ref missing);
      // Setting Content.Text replaces the whole body; Word keeps a final paragraph mark after it,
      // as the "\r" in later expected texts shows.
      doc.Content.Text = text;
      return doc;
    }

    private static Word.Document OpenSample(Word.Application word, string name)
    {
      // GetFullPath resolves the relative path against the working directory that Open set.
      object file = Path.GetFullPath(Path.Combine("../../../..", name));
      return word.Documents.Open(ref file, ref missing, ref missing, ref missing, ref missing, ref missing, ref missing, ref missing,
        ref missing, ref missing, ref missing, ref missing, ref missing, ref missing, ref missing, ref missing);
    }

    /// <summary>Listing 7.2 asks the bookmark's name in its own dialog: the answer is typed into it; message boxes are closed.</summary>
    private static List<string> AddBookmark(Form form, string name)
    {
      var texts = new List<string>();
      // A WinForms Timer ticks on the UI thread through the message loop that the handler's modal
      // dialog runs, so each tick can reach that dialog while Click is still blocked.
      using (var timer = new Timer { Interval = 50 })
      {
        timer.Tick += (s, e) =>
        {
          // ToList takes a snapshot, because closing a dialog changes Application.OpenForms.
          foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
          {
            TextBox box = f.Controls.OfType<TextBox>().FirstOrDefault();
            // A modal form with a text box is taken as the name prompt: the name goes in and its
            // first button is clicked.
            if (box != null) { box.Text = name; f.Controls.OfType<Button>().First().PerformClick(); }
            else { texts.Add((string)f.GetType().GetField("msgbox_text", Own)?.GetValue(f)); f.DialogResult = DialogResult.OK; }
          }
        };
        timer.Start();
        // Click returns only once the handler ends, after every dialog it opened has been closed;
        // the using then disposes the timer.
        Click(form, "Listing7_2_Click");
      }
      return texts;
    }

    [Fact]
    public void Listing7_2AddsTheNamedBookmarkAtTheSelectionAndReportsANameWordRejects()
    {
      var form = Open<Kap07Bookmark>(out var main, "btnMainBookmark_Click");
      Word.Document doc = NewDocument(WordOf(main), "Hallo Welt");
      // In "Hallo Welt", characters 6 up to 10 are "Welt".
      object s = 6, e = 10;
      doc.Range(ref s, ref e).Select();
      AddBookmark(form, "Gruss");
      Assert.Equal("Welt", doc.Bookmarks["Gruss"].Range.Text);
      // Word rejects a name that starts with a digit and contains a space, and the program's
      // single message reports this.
      Assert.StartsWith("Der Textmarkenname ist ungültig.", AddBookmark(form, "2 Gruss").Single());
      Assert.False(doc.Bookmarks.Exists("2 Gruss"));
      Assert.Equal(1, doc.Bookmarks.Count);
      Click(form, "Schliessen_Click");
      Assert.False(form.Visible);
      Quit(main);
    }

    [Fact]
    public void Listing7_4WritesIntoEveryBookmarkAndKeepsItAroundTheNewText()
    {
      var form = Open<Kap07Bookmark>(out var main, "btnMainBookmark_Click");
      Word.Document doc = NewDocument(WordOf(main), "Kunde: X, Ort: Y");
      // In "Kunde: X, Ort: Y", position 7 is X and 15 is Y, so each bookmark covers one
      // placeholder letter.
      object a = 7, b = 8, c = 15, d = 16;
      object r1 = doc.Range(ref a, ref b), r2 = doc.Range(ref c, ref d);
      doc.Bookmarks.Add("Kunde", ref r1);
      doc.Bookmarks.Add("Ort", ref r2);
      Click(form, "Listing7_4_Click");
      Assert.Equal("Kunde: Daten für Kunde, Ort: Daten für Ort\r", doc.Content.Text);
      // The bookmark now spans the new text rather than collapsing beside it.
      Assert.Equal("Daten für Ort", doc.Bookmarks["Ort"].Range.Text);
      Quit(main);
    }

    [Fact]
    public void PredefinedBookmarksSelectTheParagraphOfTheSelectionAndFindTheEndOfTheDocument()
    {
      var form = Open<Kap07Bookmark>(out var main, "btnMainBookmark_Click");
      Word.Application word = WordOf(main);
      Word.Document doc = NewDocument(word, "Erster\rZweiter");
      // Position 9 of "Erster\rZweiter" falls inside "Zweiter" (Z is at 7), giving a collapsed
      // selection there.
      object s = 9;
      doc.Range(ref s, ref s).Select();
      using (var mb = new MessageBoxes())
      {
        Click(form, "Listing_VordefinierteTextmarken_Click");
        Assert.Equal("Absatz der Markierung (\\Para): Zweiter\r\nEnde des Dokuments (\\EndOfDoc) bei Zeichen 15", mb.Texts.Single());
      }
      // The job leaves the selection on the whole paragraph, including its mark.
      Assert.Equal("Zweiter\r", word.Selection.Text);
      Quit(main);
    }

    [Fact]
    public void Listing7_7BuildsThreeTablesOfThreeRowsInThreeWays()
    {
      var form = Open<Kap07Table>(out var main, "btnMainTable_Click");
      Click(form, "Listing7_7_Click");
      Word.Document doc = WordOf(main).ActiveDocument;
      Assert.Equal(3, doc.Tables.Count);
      foreach (Word.Table t in doc.Tables)
      {
        Assert.Equal(3, t.Rows.Count);
        // Cell text ends with "\r\a", Word's end-of-cell marker.
        Assert.Equal("Zeile 3, Spalte 2\r\a", t.Cell(3, 2).Range.Text);
      }
      Assert.Equal(Word.WdLineStyle.wdLineStyleSingle, doc.Tables[3].Borders.InsideLineStyle);
      Quit(main);
    }

    [Fact]
    public void DirectFormattingGivesTheSelectedTableBordersAndABoldShadedHeadingRow()
    {
      var form = Open<Kap07Table>(out var main, "btnMainTable_Click");
      Word.Document doc = OpenSample(WordOf(main), "Bsp07_04_Table.docm");
      // The selection has to lie inside a table for the job to find one.
      doc.Tables[1].Cell(3, 2).Select();
      Click(form, "ListingTabelleFormatieren_Click");
      Word.Table t = doc.Tables[1];
      Assert.Equal(Word.WdLineStyle.wdLineStyleDouble, t.Borders.OutsideLineStyle);
      Assert.Equal(Word.WdLineStyle.wdLineStyleSingle, t.Borders.InsideLineStyle);
      // Only the heading row is shaded; the second row keeps automatic shading.
      Assert.Equal(Word.WdColor.wdColorGray25, t.Rows[1].Shading.BackgroundPatternColor);
      Assert.Equal(Word.WdColor.wdColorAutomatic, t.Rows[2].Shading.BackgroundPatternColor);
      Assert.Equal(-1, t.Rows[1].Range.Font.Bold);
      Assert.Equal(Word.WdRowAlignment.wdAlignRowCenter, t.Rows.Alignment);
      Quit(main);
    }

    [Fact]
    public void TextFlowMakesTheFirstTwoRowsHeadingsAndFitsTheFourthRowsFirstCell()
    {
      var form = Open<Kap07Table>(out var main, "btnMainTable_Click");
      Word.Document doc = OpenSample(WordOf(main), "Bsp07_04_Table.docm");
      doc.Tables[1].Cell(1, 1).Select();
      Click(form, "TabellenTextfluss_Click");
      Word.Table t = doc.Tables[1];
      // HeadingFormat for each of the five rows: the first two are headings (-1) and the rest are
      // not (0).
      Assert.Equal(new[] { -1, -1, 0, 0, 0 }, t.Rows.Cast<Word.Row>().Select(r => r.Range.Rows.HeadingFormat));
      Assert.Equal(0, t.Rows.AllowBreakAcrossPages);
      Assert.Equal(Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter, t.Rows[2].Cells.VerticalAlignment);
      Assert.Equal(Word.WdCellVerticalAlignment.wdCellAlignVerticalTop, t.Rows[3].Cells.VerticalAlignment);
      // 28.35 points is 1 cm of left padding, set on column 2's second cell, while cell (3,2)
      // stays at 0.
      Assert.Equal(28.35f, t.Columns[2].Cells[2].LeftPadding, 2);
      Assert.Equal(0f, t.Cell(3, 2).LeftPadding);
      Assert.True(t.Cell(4, 1).FitText);
      Assert.False(t.Cell(4, 1).WordWrap);
      Quit(main);
    }

    [Fact]
    public void TableFormattingOutsideATableOnlyTellsSo()
    {
      var form = Open<Kap07Table>(out var main, "btnMainTable_Click");
      Word.Document doc = OpenSample(WordOf(main), "Bsp07_04_Table.docm");
      // The first paragraph lies outside the table, so both jobs only report that.
      doc.Paragraphs[1].Range.Select();
      using (var mb = new MessageBoxes())
      {
        Click(form, "ListingTabelleFormatieren_Click");
        Click(form, "TabellenTextfluss_Click");
        Assert.Equal(2, mb.Texts.Count(x => x == "Die Markierung liegt ausserhalb einer Tabelle."));
      }
      // The sample's single outside border is unchanged, so the job did not format the table.
      Assert.Equal(Word.WdLineStyle.wdLineStyleSingle, doc.Tables[1].Borders.OutsideLineStyle);
      Quit(main);
    }

    [Fact]
    public void TableToTextReadsTheLastCellWithItsParagraphMarkAndUndoRestoresTheTable()
    {
      var form = Open<Kap07Table>(out var main, "btnMainTable_Click");
      Word.Document doc;
      using (var mb = new MessageBoxes())
      {
        Click(form, "TabelleInText_Click");
        // The message shows the last cell's text, including the paragraph mark inside the cell.
        Assert.Equal("10,60\rinkl. MwSt.", mb.Texts.Single());
      }
      doc = WordOf(main).ActiveDocument;
      // The job opened the sample itself; after its undo the table is back with its tabs and inner
      // marks intact.
      Assert.Equal("Bsp07_04_Table.docm", doc.Name);
      Assert.Equal(1, doc.Tables.Count);
      Assert.Equal("Schrauben\tM4\r\a", doc.Tables[1].Cell(2, 1).Range.Text);
      Assert.Equal("10,60\rinkl. MwSt.\r\a", doc.Tables[1].Cell(5, 3).Range.Text);
      Assert.StartsWith("Bestellung\r", doc.Content.Text);
      Quit(main);
    }

    [Fact]
    public void FieldJobInsertsTwoIndexFieldsOneByTypeOneByCode()
    {
      var form = Open<Kap07Field>(out var main, "btnFieldMain_Click");
      Click(form, "btnField_Click");
      Word.Document doc = WordOf(main).ActiveDocument;
      Word.Fields fields = doc.Content.Fields;
      Assert.Equal(2, fields.Count);
      Assert.All(fields.Cast<Word.Field>(), f => Assert.Equal(Word.WdFieldType.wdFieldIndex, f.Type));
      // Both fields must carry the same switches; Trim and ignoreCase make the check blind to
      // spaces around the code and to letter case.
      Assert.All(fields.Cast<Word.Field>(), f => Assert.Equal("INDEX \\e \"\t\" \\c \"2\" \\z \"1031\"", f.Code.Text.Trim(), ignoreCase: true));
      Assert.True(fields[2].Code.Start > fields[1].Result.End);  // after the first field, not in its result
      Assert.False(doc.ActiveWindow.View.ShowFieldCodes);
      Quit(main);
    }

    [Fact]
    public void MailMergeMakesTheThirdOfFiveRecordsActiveAndTheFieldsShowIt()
    {
      var form = Open<Kap07Merge>(out var main, "btnMainMailMerge_Click");
      using (var mb = new MessageBoxes())
      {
        Click(form, "btnMerge_Click");
        Assert.Empty(mb.Texts);
      }
      Word.Document doc = WordOf(main).ActiveDocument;
      Assert.Equal(Word.WdMailMergeMainDocType.wdFormLetters, doc.MailMerge.MainDocumentType);
      Assert.Equal(5, doc.MailMerge.DataSource.RecordCount);
      // ActiveRecord is an enum, so it is cast to int to compare with record 3 of 5.
      Assert.Equal(3, (int)doc.MailMerge.DataSource.ActiveRecord);
      // The merge fields at the top of the letter show the data of that third record.
      Assert.StartsWith("Clara Meier\rZürich\r\rGuten Tag Clara,", doc.Content.Text);
      Quit(main);
    }

    [Fact]
    public void Listing7_19TellsACheckBoxFromATextField()
    {
      var form = Open<Kap07Forms>(out var main, "btnFormsMain_Click");
      Word.Application word = WordOf(main);
      // This handler protects the form so that only form fields can be filled in; its messages are
      // not checked.
      using (new MessageBoxes()) Click(form, "Listing7_19_1_Click");
      Word.Document doc = word.ActiveDocument;
      Assert.Equal(Word.WdProtectionType.wdAllowOnlyFormFields, doc.ProtectionType);
      var answers = new List<string>();
      foreach (string field in new[] { "Newsletter", "Name" })
      {
        // Selecting the field's bookmark range tells the next handler which form field to examine.
        doc.Bookmarks[field].Range.Select();
        using (var mb = new MessageBoxes()) { Click(form, "Listing7_19_2_Click"); answers.Add(mb.Texts.Single()); }
      }
      // The answers are the handler's message texts: "True" for the check box and "False" for the
      // text field.
      Assert.Equal(new[] { "True", "False" }, answers);
      Quit(main);
    }

    [Fact]
    public void Listing7_21BoldsTheSelectionInTheFormAndProtectsItAgain()
    {
      var form = Open<Kap07Forms>(out var main, "btnFormsMain_Click");
      Word.Application word = WordOf(main);
      using (new MessageBoxes()) Click(form, "Listing7_21_1_Click");
      Word.Document doc = word.ActiveDocument;
      Word.Range name = doc.FormFields["Name"].Range;
      // The first three characters of the Name field, which the next asserts read as "Max".
      object s = name.Start, e = name.Start + 3;
      doc.Range(ref s, ref e).Select();
      Click(form, "Listing7_21_2_Click");
      Assert.Equal("Max", word.Selection.Text);
      Assert.Equal(-1, word.Selection.Font.Bold);
      // The first character of the second paragraph lies outside the selection and stays unbolded.
      Assert.Equal(0, doc.Paragraphs[2].Range.Characters[1].Font.Bold);
      Assert.Equal(Word.WdProtectionType.wdAllowOnlyFormFields, doc.ProtectionType);
      Quit(main);
    }
  }
}
