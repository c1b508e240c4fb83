// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), the members 015_Kap07CS calls:
// bookmarks (valid names, the predefined ones such as \Para and \EndOfDoc), tables (Tables.Add, rows added,
// rows of a range, borders, shading, row and cell text flow, ConvertToText, Range.ConvertToTable), the
// selection type, INDEX fields, legacy form fields and document protection read from a .docx/.docm, mail
// merge (main document type, the data source a main document names: a delimited text file, with its field
// names, RecordCount and ActiveRecord; merge fields show the active record), and Undo.
// Row and cell formatting is kept on the row's and cell's end marks ("\a"), so it moves with the text.
// Undo: before a story changes, the story (text, formatting, tables, live ranges, bookmarks, fields) is
// copied; the changes made from one place of the calling program form one step.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Microsoft.Office.Interop.Word
{
    public enum WdSelectionType { wdNoSelection = 0, wdSelectionIP = 1, wdSelectionNormal = 2, wdSelectionFrame = 3, wdSelectionColumn = 4, wdSelectionRow = 5, wdSelectionBlock = 6, wdSelectionInlineShape = 7, wdSelectionShape = 8 }
    public enum WdDefaultTableBehavior { wdWord8TableBehavior = 0, wdWord9TableBehavior = 1 }
    public enum WdAutoFitBehavior { wdAutoFitFixed = 0, wdAutoFitContent = 1, wdAutoFitWindow = 2 }
    public enum WdCellVerticalAlignment { wdCellAlignVerticalTop = 0, wdCellAlignVerticalCenter = 1, wdCellAlignVerticalBottom = 3 }
    public enum WdRowAlignment { wdAlignRowLeft = 0, wdAlignRowCenter = 1, wdAlignRowRight = 2 }
    public enum WdLineStyle { wdLineStyleNone = 0, wdLineStyleSingle = 1, wdLineStyleDot = 2, wdLineStyleDashSmallGap = 3, wdLineStyleDashLargeGap = 4, wdLineStyleDashDot = 5, wdLineStyleDouble = 7, wdLineStyleTriple = 8, wdLineStyleThickThinSmallGap = 10 }
    public enum WdColor { wdColorAutomatic = -16777216, wdColorBlack = 0, wdColorWhite = 16777215, wdColorRed = 255, wdColorYellow = 65535, wdColorBlue = 16711680, wdColorGray05 = 15987699, wdColorGray10 = 15132390, wdColorGray15 = 14277081, wdColorGray25 = 12632256, wdColorGray50 = 8421504 }
    public enum WdTableFieldSeparator { wdSeparateByParagraphs = 0, wdSeparateByTabs = 1, wdSeparateByCommas = 2, wdSeparateByDefaultListSeparator = 3 }
    public enum WdAlertLevel { wdAlertsNone = 0, wdAlertsMessageBox = -2, wdAlertsAll = -1 }
    public enum WdMailMergeMainDocType { wdNotAMergeDocument = -1, wdFormLetters = 0, wdMailingLabels = 1, wdEnvelopes = 2, wdCatalog = 3, wdEMail = 4, wdFax = 5, wdDirectory = 3 }
    public enum WdMailMergeActiveRecord { wdNoActiveRecord = -1, wdNextRecord = -2, wdPreviousRecord = -3, wdFirstRecord = -4, wdLastRecord = -5 }

    public partial class Application
    {
        public WdAlertLevel DisplayAlerts { get; set; } = WdAlertLevel.wdAlertsAll;
    }

    // ------------------------------------------------------------------ selection, range

    public partial class Selection
    {
        /// <summary>An insertion point, text, or (spanning cells) table rows.</summary>
        public WdSelectionType Type
        {
            get
            {
                if (start == end) return WdSelectionType.wdSelectionIP;
                var t = story.TableAt(start);
                if (t != null && t.CellAt(start)?.range.start != t.CellAt(end - 1)?.range.start) return WdSelectionType.wdSelectionRow;
                return WdSelectionType.wdSelectionNormal;
            }
        }
    }

    public partial class Range
    {
        /// <summary>The document (Word's Range.Parent).</summary>
        public object Parent => Document;

        /// <summary>The rows of the range's table that the range touches.</summary>
        public Rows Rows
        {
            get
            {
                var t = story.TableAt(start) ?? throw Wd.Error("Die Markierung befindet sich nicht in einer Tabelle.");
                var l = t.Layout();
                int a = l.FindIndex(r => r[r.Count - 1][1] > start), b = l.FindLastIndex(r => r[0][0] < Math.Max(end, start + 1));
                return new Rows(t) { first = a + 1, count = Math.Max(1, b - a + 1) };
            }
        }

        /// <summary>The paragraphs of the range become rows, their text split at Separator (default tab) the cells.</summary>
        public Table ConvertToTable([Optional] ref object Separator, [Optional] ref object NumRows, [Optional] ref object NumColumns,
            [Optional] ref object InitialColumnWidth, [Optional] ref object Format, [Optional] ref object ApplyBorders,
            [Optional] ref object ApplyShading, [Optional] ref object ApplyFont, [Optional] ref object ApplyColor,
            [Optional] ref object ApplyHeadingRows, [Optional] ref object ApplyLastRow, [Optional] ref object ApplyFirstColumn,
            [Optional] ref object ApplyLastColumn, [Optional] ref object AutoFit, [Optional] ref object AutoFitBehavior,
            [Optional] ref object DefaultTableBehavior)
        {
            string sep = Table.Sep(Separator);
            var paras = story.ParagraphSpans().Where(p => p[1] > start && p[0] < Math.Max(end, start + 1)).ToList();
            if (paras.Count == 0 || story.TableAt(start) != null) throw Wd.Error("Der Bereich kann nicht in eine Tabelle umgewandelt werden.");
            int a = paras[0][0], b = paras[paras.Count - 1][1];
            var rows = story.Text.Substring(a, b - a).TrimEnd('\r').Split('\r').Select(l => l.Split(new[] { sep }, StringSplitOptions.None)).ToList();
            int cols = Math.Max(Wd.Arg(NumColumns, 0), rows.Max(r => r.Length));
            story.RemoveContent(a, b);
            var t = story.InsertTable(a, rows.Count, cols);
            for (int r = 0; r < rows.Count; r++)
                for (int c = 0; c < rows[r].Length; c++) t.Cell(r + 1, c + 1).Range.Text = rows[r][c];
            t.Props["Borders"] = WdLineStyle.wdLineStyleSingle;
            return t;
        }

        /// <summary>The form fields the range touches.</summary>
        public FormFields FormFields => new FormFields(Document, this);
    }

    // ------------------------------------------------------------------ bookmarks

    public partial class Bookmarks
    {
        /// <summary>Word's rule: a letter first (an underscore for hidden ones), then letters, digits and underscores, at most 40.</summary>
        internal static bool ValidName(string name)
        {
            return !string.IsNullOrEmpty(name) && name.Length <= 40 && (char.IsLetter(name[0]) || name[0] == '_') && name.All(c => char.IsLetterOrDigit(c) || c == '_');
        }

        /// <summary>Word's predefined bookmarks, worked out from the selection of the document's window; null for other names.</summary>
        internal Bookmark Predefined(string name)
        {
            var sel = doc.ActiveWindow.Selection;
            var st = sel.story;
            int s = sel.start, e = sel.end;
            int[] span;
            switch (name.ToLowerInvariant())
            {
                case "\\sel": span = new[] { s, e }; break;
                case "\\startofsel": span = new[] { s, s }; break;
                case "\\endofsel": span = new[] { e, e }; break;
                case "\\char": span = sel.UnitSpan(WdUnits.wdCharacter, s); break;
                case "\\line": case "\\para": span = sel.UnitSpan(WdUnits.wdParagraph, s); break;
                case "\\doc": span = new[] { 0, st.Length }; break;
                case "\\startofdoc": span = new[] { 0, 0 }; break;
                case "\\endofdoc": span = new[] { st.Length, st.Length }; break;
                case "\\cell": case "\\table":
                    if (st.TableAt(s) == null) return null;
                    span = sel.UnitSpan(name.Length == 5 ? WdUnits.wdCell : WdUnits.wdTable, s); break;
                default: return null;
            }
            return new Bookmark(doc, name, new Range(st, span[0], span[1]));
        }
    }

    // ------------------------------------------------------------------ tables

    public partial class Tables
    {
        /// <summary>A table of NumRows x NumColumns in place of Range, starting a paragraph.</summary>
        public Table Add(Range Range, int NumRows, int NumColumns, [Optional] ref object DefaultTableBehavior, [Optional] ref object AutoFitBehavior)
        {
            var st = Range.story;
            int a = Range.start;
            if (Range.end > a) st.RemoveContent(a, Range.end);
            if (a > 0 && a < st.Length && st.T[a - 1] != '\r' && st.T[a - 1] != '\a') a = st.Insert(a, "\r") + 1;
            var t = st.InsertTable(a, NumRows, NumColumns);
            t.Props["Borders"] = WdLineStyle.wdLineStyleSingle;   // Word 8 and 9 tables have grid lines
            if (Wd.Given(AutoFitBehavior)) t.Props["AutoFit"] = Wd.Arg(AutoFitBehavior, WdAutoFitBehavior.wdAutoFitFixed);
            return t;
        }
    }

    public partial class Table
    {
        internal readonly Dictionary<string, object> Props = new Dictionary<string, object>();
        internal T Get<T>(string key, T fallback) { return Props.TryGetValue(key, out var v) ? (T)v : fallback; }

        public Borders Borders => new Borders(this);
        public float LeftPadding { get { return Get("LeftPadding", 5.4f); } set { Props["LeftPadding"] = value; range.story.Doc.Saved = false; } }
        public float RightPadding { get { return Get("RightPadding", 5.4f); } set { Props["RightPadding"] = value; range.story.Doc.Saved = false; } }

        internal static string Sep(object separator)
        {
            if (!Wd.Given(separator)) return "\t";
            if (separator is string s) return s == "" ? "\t" : s;
            if (separator is char c) return c.ToString();
            switch ((WdTableFieldSeparator)Convert.ToInt32(separator))
            {
                case WdTableFieldSeparator.wdSeparateByParagraphs: return "\r";
                case WdTableFieldSeparator.wdSeparateByCommas: return ",";
                case WdTableFieldSeparator.wdSeparateByDefaultListSeparator: return ";";
                default: return "\t";
            }
        }

        /// <summary>Replaces the table by its text: the cells of a row joined by Separator (default tab), each row a
        /// paragraph. Returns the range of that text.</summary>
        public Range ConvertToText([Optional] ref object Separator, [Optional] ref object NestedTables)
        {
            string sep = Sep(Separator);
            var st = range.story;
            var text = string.Concat(Layout().Select(row =>
                string.Join(sep, row.Take(row.Count - 1).Select(c => st.Text.Substring(c[0], c[1] - c[0] - 2))) + "\r"));
            int a = range.start;
            st.Remove(a, range.end);
            int p = st.Insert(a, text);
            return new Range(st, p, p + text.Length);
        }
    }

    /// <summary>Table borders: the outside and the inside lines.</summary>
    public partial class Borders
    {
        readonly Table t;
        internal Borders(Table t) { this.t = t; }
        public WdLineStyle OutsideLineStyle { get { return t.Get("Outside", t.Get("Borders", WdLineStyle.wdLineStyleNone)); } set { t.Props["Outside"] = value; Application.Changes++; } }
        public WdLineStyle InsideLineStyle { get { return t.Get("Inside", t.Get("Borders", WdLineStyle.wdLineStyleNone)); } set { t.Props["Inside"] = value; Application.Changes++; } }
    }

    /// <summary>Shading of a row's cells.</summary>
    public partial class Shading
    {
        readonly IEnumerable<Fmt> marks;
        internal Shading(IEnumerable<Fmt> marks) { this.marks = marks; }
        public WdColor BackgroundPatternColor
        {
            get { return (WdColor)Marks.Get(marks, "Shading", WdColor.wdColorAutomatic); }
            set { Marks.Set(marks, "Shading", value); }
        }
    }

    /// <summary>Row and cell properties on the end marks of rows and cells: one value, or wdUndefined when they differ.</summary>
    internal static class Marks
    {
        internal static object Get(IEnumerable<Fmt> marks, string key, object fallback)
        {
            var v = marks.Select(f => f.P.TryGetValue(key, out var x) ? x : fallback).Distinct().ToList();
            return v.Count == 1 ? v[0] : (object)(int)WdConstants.wdUndefined;
        }
        internal static void Set(IEnumerable<Fmt> marks, string key, object value)
        {
            foreach (var f in marks) f.P[key] = value;
            Application.Changes++;
        }
        internal static Fmt Of(Range r) { return r.story.F[r.end - 1]; }
    }

    public partial class Rows
    {
        internal int first = 1, count = -1;
        IEnumerable<Fmt> RowMarks => Enumerable.Range(first, Count).Select(i => Marks.Of(new Row(t, i).range)).ToList();

        public float LeftIndent { get { return Convert.ToSingle(Marks.Get(RowMarks, "LeftIndent", 0f)); } set { Marks.Set(RowMarks, "LeftIndent", value); } }
        /// <summary>-1 (true) when rows may break across pages.</summary>
        public int AllowBreakAcrossPages { get { return Convert.ToInt32(Marks.Get(RowMarks, "AllowBreak", -1)); } set { Marks.Set(RowMarks, "AllowBreak", value != 0 ? -1 : 0); } }
        /// <summary>-1 (true) for heading rows repeated on each page.</summary>
        public int HeadingFormat { get { return Convert.ToInt32(Marks.Get(RowMarks, "Heading", 0)); } set { Marks.Set(RowMarks, "Heading", value != 0 ? -1 : 0); } }
        public WdRowAlignment Alignment { get { return (WdRowAlignment)Convert.ToInt32(Marks.Get(RowMarks, "RowAlignment", WdRowAlignment.wdAlignRowLeft)); } set { Marks.Set(RowMarks, "RowAlignment", value); } }

        /// <summary>A new row before BeforeRow (default: after the last row), with as many cells as its neighbour.</summary>
        public Row Add([Optional] ref object BeforeRow)
        {
            var before = BeforeRow as Row;
            int index = before != null ? before.Index : t.RowCells.Count + 1;
            int cells = t.RowCells[Math.Max(0, Math.Min(index, t.RowCells.Count) - 1)];
            var st = t.range.story;
            int pos = before != null ? before.range.start : t.range.end;
            string text = string.Concat(Enumerable.Repeat("\r\a", cells + 1));
            var fmt = new Fmt { C = new Dictionary<string, object>(st.F[Math.Max(0, pos - 1)].C) };
            st.Insert(pos, text, null, fmt);
            if (before == null) t.range.end += text.Length;
            t.RowCells.Insert(index - 1, cells);
            return new Row(t, index);
        }
    }

    public partial class Row
    {
        public Shading Shading => new Shading(new[] { Marks.Of(range) });
    }

    public partial class Cells
    {
        public WdCellVerticalAlignment VerticalAlignment
        {
            get { return (WdCellVerticalAlignment)Convert.ToInt32(Marks.Get(list.Select(c => Marks.Of(c.range)), "VAlign", WdCellVerticalAlignment.wdCellAlignVerticalTop)); }
            set { Marks.Set(list.Select(c => Marks.Of(c.range)), "VAlign", value); }
        }
    }

    public partial class Cell
    {
        Fmt Mark => Marks.Of(range);
        public float LeftPadding { get { return Mark.P.TryGetValue("LeftPadding", out var v) ? (float)v : table.LeftPadding; } set { Marks.Set(new[] { Mark }, "LeftPadding", value); } }
        public float RightPadding { get { return Mark.P.TryGetValue("RightPadding", out var v) ? (float)v : table.RightPadding; } set { Marks.Set(new[] { Mark }, "RightPadding", value); } }
        /// <summary>Text shrunk to the cell's width.</summary>
        public bool FitText { get { return Mark.P.TryGetValue("FitText", out var v) && (bool)v; } set { Marks.Set(new[] { Mark }, "FitText", value); } }
        public bool WordWrap { get { return !Mark.P.TryGetValue("WordWrap", out var v) || (bool)v; } set { Marks.Set(new[] { Mark }, "WordWrap", value); } }
    }

    // ------------------------------------------------------------------ fields: INDEX, view

    public partial class Field
    {
        static readonly Dictionary<string, WdFieldType> names = new Dictionary<string, WdFieldType>(StringComparer.OrdinalIgnoreCase)
        {
            { "PAGE", WdFieldType.wdFieldPage }, { "NUMPAGES", WdFieldType.wdFieldNumPages }, { "INDEX", WdFieldType.wdFieldIndex },
            { "MERGEFIELD", WdFieldType.wdFieldMergeField }, { "FORMTEXT", WdFieldType.wdFieldFormTextInput },
            { "FORMCHECKBOX", WdFieldType.wdFieldFormCheckBox }, { "FORMDROPDOWN", WdFieldType.wdFieldFormDropDown }
        };
        /// <summary>The field name a field type puts before the code's switches ("" when unknown).</summary>
        internal static string CodeName(WdFieldType type) { return names.FirstOrDefault(kv => kv.Value == type).Key ?? ""; }
        /// <summary>The type the code's first word names (Word reads it so for Fields.Add without a type).</summary>
        internal static WdFieldType TypeOf(string code)
        {
            string word = (code ?? "").Trim().Split(' ')[0];
            return names.TryGetValue(word, out var t) ? t : WdFieldType.wdFieldEmpty;
        }
        /// <summary>Results of the field types this part adds; INDEX lists the document's XE entries, which the stand-in never holds.</summary>
        internal string OtherResult()
        {
            if (Type == WdFieldType.wdFieldIndex) return "Keine Indexeinträge gefunden.";
            return "";
        }
    }

    public partial class View
    {
        bool codes;
        public bool ShowFieldCodes { get { return codes; } set { codes = value; Application.Changes++; } }
    }

    // ------------------------------------------------------------------ form fields, protection

    public partial class Document
    {
        internal readonly List<FormField> FormFieldList = new List<FormField>();
        public FormFields FormFields => new FormFields(this, null);

        /// <summary>Lifts the protection; a password set with Protect must be given again.</summary>
        public void Unprotect([Optional] ref object Password)
        {
            if (ProtectionType == WdProtectionType.wdNoProtection) return;
            string given = Wd.Given(Password) ? Password.ToString() : "";
            if (!string.IsNullOrEmpty(ProtectionPassword) && given != ProtectionPassword)
                throw Wd.Error("Das Kennwort ist falsch.", unchecked((int)0x800A1520));
            ProtectionType = WdProtectionType.wdNoProtection;
            ProtectionPassword = null;
            StyleLock = false;
            Saved = false;
        }
    }

    public partial class FormFields : IEnumerable
    {
        readonly List<FormField> list;
        internal FormFields(Document doc, Range r)
        {
            doc.FormFieldList.RemoveAll(f => f.range.end <= f.range.start);
            list = doc.FormFieldList.Where(f => r == null || (f.range.story == r.story && f.range.start < Math.Max(r.end, r.start + 1) && f.range.end > r.start))
                                    .OrderBy(f => f.range.start).ToList();
        }
        public int Count => list.Count;
        /// <summary>1-based number or the field's name.</summary>
        public FormField this[object Index]
        {
            get
            {
                var f = Index is string s ? list.FirstOrDefault(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase))
                                          : list.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
                return f ?? throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
            }
        }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    /// <summary>A legacy form field (text, check box, drop-down): its result is the live range.</summary>
    public partial class FormField
    {
        internal Range range;
        internal bool check;
        internal FormField(string name, WdFieldType type, Range r) { Name = name; Type = type; range = r; }
        public string Name { get; }
        public WdFieldType Type { get; }
        public Range Range => new Range(range.story, range.start, range.end);
        public string Result => Type == WdFieldType.wdFieldFormCheckBox ? (check ? "1" : "0") : range.Text;
    }

    // ------------------------------------------------------------------ mail merge

    public partial class Document
    {
        MailMerge mailMerge;
        public MailMerge MailMerge => mailMerge ?? (mailMerge = new MailMerge(this));
    }

    public partial class MailMerge
    {
        readonly Document doc;
        internal MailMerge(Document doc) { this.doc = doc; DataSource = new MailMergeDataSource(doc); }
        public WdMailMergeMainDocType MainDocumentType { get; set; } = WdMailMergeMainDocType.wdNotAMergeDocument;
        public MailMergeDataSource DataSource { get; }
        /// <summary>true: merge fields show the active record's data; false: their names.</summary>
        public bool ViewMailMergeFieldCodes { get; set; }
        internal readonly List<Tuple<string, Range>> Fields = new List<Tuple<string, Range>>();

        /// <summary>Puts the active record's values (or «name») into the merge fields.</summary>
        internal void Show()
        {
            var rec = DataSource.Record();
            foreach (var f in Fields)
            {
                int i = DataSource.names.FindIndex(n => string.Equals(n, f.Item1, StringComparison.OrdinalIgnoreCase));
                string v = rec != null && i >= 0 && i < rec.Length && !ViewMailMergeFieldCodes ? rec[i] : "«" + f.Item1 + "»";
                var r = f.Item2;
                if (r.Text == v) continue;
                int a = r.start;
                r.story.Remove(a, r.end);
                r.story.Insert(a, v, r);
                r.start = a; r.end = a + v.Length;
            }
            Application.Changes++;
        }
    }

    /// <summary>The data source of a main document: a delimited text file, first line the field names.</summary>
    public partial class MailMergeDataSource
    {
        readonly Document doc;
        internal readonly List<string> names = new List<string>();
        internal readonly List<string[]> records = new List<string[]>();
        int active;
        internal MailMergeDataSource(Document doc) { this.doc = doc; }

        public string Name { get; internal set; } = "";
        public int RecordCount => Name == "" ? -1 : records.Count;

        /// <summary>A record number (1-based) or a WdMailMergeActiveRecord move.</summary>
        public WdMailMergeActiveRecord ActiveRecord
        {
            get { return Name == "" ? WdMailMergeActiveRecord.wdNoActiveRecord : (WdMailMergeActiveRecord)active; }
            set
            {
                if (Name == "") throw Wd.Error("Diese Methode oder Eigenschaft ist nicht verfügbar, weil das Dokument kein Seriendruck-Hauptdokument mit Datenquelle ist.", unchecked((int)0x800A1775));
                int n = (int)value;
                switch (value)
                {
                    case WdMailMergeActiveRecord.wdFirstRecord: n = 1; break;
                    case WdMailMergeActiveRecord.wdLastRecord: n = records.Count; break;
                    case WdMailMergeActiveRecord.wdNextRecord: n = Math.Min(active + 1, records.Count); break;
                    case WdMailMergeActiveRecord.wdPreviousRecord: n = Math.Max(active - 1, 1); break;
                }
                if (n < 1 || n > records.Count) throw Wd.Error("Der angeforderte Datensatz ist nicht vorhanden.", unchecked((int)0x800A1776));
                active = n;
                doc.MailMerge.Show();
            }
        }
        internal string[] Record() { return active >= 1 && active <= records.Count ? records[active - 1] : null; }

        internal void Load(string path, int activeRecord)
        {
            var lines = File.ReadAllLines(path).Where(l => l.Trim() != "").ToList();
            if (lines.Count == 0) return;
            char sep = new[] { '\t', ';', ',' }.OrderByDescending(c => lines[0].Count(x => x == c)).First();
            names.AddRange(lines[0].Split(sep).Select(s => s.Trim().Trim('"')));
            records.AddRange(lines.Skip(1).Select(l => l.Split(sep).Select(s => s.Trim().Trim('"')).ToArray()));
            Name = Path.GetFullPath(path);
            active = Math.Max(1, Math.Min(activeRecord, records.Count));
        }
    }

    // ------------------------------------------------------------------ undo

    public partial class Story
    {
        internal List<Range> LiveRanges() { return Live().ToList(); }
    }

    public partial class Document
    {
        sealed class Snapshot
        {
            internal Story story; internal string text; internal List<Fmt> fmt; internal List<Tuple<Range, int, int>> ranges;
            internal List<Tuple<Table, List<int>>> tables; internal List<Bookmark> bookmarks; internal List<Field> fields; internal List<FormField> formFields;
        }
        readonly List<List<Snapshot>> undo = new List<List<Snapshot>>();
        string undoKey;
        DateTime undoTime;

        /// <summary>Called before a story of this document changes: the first change from a new place of the calling program
        /// starts an undo step, which keeps the story as it was.</summary>
        internal void Undoable(Story st)
        {
            if (!Stories.Contains(st) || !Application.docs.Contains(this)) return;   // not while a file is read
            var own = typeof(Document).Assembly;
            string key = null;
            for (int i = 2; i < 200; i++)
            {
                var f = new StackFrame(i, false);
                var m = f.GetMethod();
                if (m == null) break;
                if (m.DeclaringType?.Assembly != own) { key = m.MetadataToken + "/" + f.GetILOffset() + "/" + i; break; }
            }
            if (key == null) return;
            var now = DateTime.UtcNow;
            if (key != undoKey || undo.Count == 0 || (now - undoTime).TotalSeconds > 1) { undo.Add(new List<Snapshot>()); if (undo.Count > 30) undo.RemoveAt(0); }
            undoKey = key; undoTime = now;
            var step = undo[undo.Count - 1];
            if (step.Any(s => s.story == st)) return;
            step.Add(new Snapshot
            {
                story = st, text = st.Text, fmt = st.F.Select(f => f.Clone()).ToList(),
                ranges = st.LiveRanges().Select(r => Tuple.Create(r, r.start, r.end)).ToList(),
                tables = st.TableList.Select(t => Tuple.Create(t, t.RowCells.ToList())).ToList(),
                bookmarks = BookmarkList.ToList(), fields = FieldList.ToList(), formFields = FormFieldList.ToList()
            });
        }

        /// <summary>Takes back the last Times steps (default 1); false when there was nothing to take back.</summary>
        public bool Undo([Optional] ref object Times)
        {
            int n = Math.Max(1, Wd.Arg(Times, 1)), done = 0;
            for (; done < n && undo.Count > 0; done++)
            {
                var step = undo[undo.Count - 1];
                undo.RemoveAt(undo.Count - 1);
                foreach (var s in step)
                {
                    var st = s.story;
                    st.T.Clear(); st.T.Append(s.text);
                    st.F.Clear(); st.F.AddRange(s.fmt);
                    foreach (var r in s.ranges) { r.Item1.start = r.Item2; r.Item1.end = r.Item3; }
                    st.TableList.Clear();
                    foreach (var t in s.tables) { t.Item1.RowCells.Clear(); t.Item1.RowCells.AddRange(t.Item2); st.TableList.Add(t.Item1); }
                    BookmarkList.Clear(); BookmarkList.AddRange(s.bookmarks);
                    FieldList.Clear(); FieldList.AddRange(s.fields);
                    FormFieldList.Clear(); FormFieldList.AddRange(s.formFields);
                    foreach (var r in st.LiveRanges()) { r.start = Math.Min(r.start, st.Length); r.end = Math.Min(r.end, st.Length); }
                }
            }
            undoKey = null;
            if (done > 0) Saved = false;
            return done > 0;
        }
    }

    // ------------------------------------------------------------------ reading and the window

    /// <summary>Reads legacy form fields, merge fields, protection and the mail-merge settings of an opened document, and
    /// lists them, the tables' formatting and the bookmarks in the Word window.</summary>
    sealed class FormsMergeReader : WordExtension
    {
        sealed class Open { internal int start, sep = -1; internal W.FormFieldData ff; internal string code = ""; }
        readonly Dictionary<Story, Stack<Open>> open = new Dictionary<Story, Stack<Open>>();

        public override bool ReadElement(Document doc, Story story, OpenXmlElement e)
        {
            if (!open.TryGetValue(story, out var stack)) open[story] = stack = new Stack<Open>();
            if (e is W.FieldCode fc && stack.Count > 0) stack.Peek().code += fc.Text;
            if (!(e is W.FieldChar ch) || ch.FieldCharType == null) return false;
            var kind = ch.FieldCharType.Value;
            if (kind == W.FieldCharValues.Begin) stack.Push(new Open { start = story.Length, ff = ch.FormFieldData });
            else if (kind == W.FieldCharValues.Separate && stack.Count > 0) stack.Peek().sep = story.Length;
            else if (kind == W.FieldCharValues.End && stack.Count > 0) Close(doc, story, stack.Pop());
            return false;
        }

        static void Close(Document doc, Story st, Open f)
        {
            var type = Field.TypeOf(f.code);
            int a = f.sep >= 0 ? f.sep : st.Length;
            if (type == WdFieldType.wdFieldMergeField)
            {
                string name = f.code.Trim().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).ElementAtOrDefault(1)?.Trim('"') ?? "";
                doc.MailMerge.Fields.Add(Tuple.Create(name, new Range(st, a, st.Length)));
                return;
            }
            if (f.ff == null || type == WdFieldType.wdFieldEmpty) return;
            string ffName = f.ff.GetFirstChild<W.FormFieldName>()?.Val?.Value ?? "";
            bool check = false;
            if (type == WdFieldType.wdFieldFormCheckBox)
            {
                var cb = f.ff.GetFirstChild<W.CheckBox>();
                var on = (OpenXmlElement)cb?.GetFirstChild<W.Checked>() ?? cb?.GetFirstChild<W.DefaultCheckBoxFormFieldState>();
                check = on != null && (on.GetAttributes().FirstOrDefault(x => x.LocalName == "val").Value ?? "1") is string v && (v == "1" || v == "true" || v == "on");
                a = st.Length;
                var fmt = new Fmt { C = st.F.Count > 0 ? new Dictionary<string, object>(st.F[st.F.Count - 1].C) : new Dictionary<string, object>() };
                st.T.Append(check ? '☒' : '☐'); st.F.Add(fmt);
            }
            else if (type == WdFieldType.wdFieldFormDropDown && a == st.Length)
            {
                string first = f.ff.Descendants<W.ListEntryFormField>().FirstOrDefault()?.Val?.Value ?? "";
                foreach (char c in first) { st.T.Append(c); st.F.Add(new Fmt()); }
            }
            doc.FormFieldList.Add(new FormField(ffName, type, new Range(st, a, st.Length)) { check = check });
        }

        public override void Opened(Document doc, WordprocessingDocument package)
        {
            open.Clear();
            var tables = doc.Main.TableList.OrderBy(t => t.range.start).ToList();
            var read = package.MainDocumentPart.Document.Body.Elements<W.Table>().ToList();
            for (int i = 0; i < Math.Min(tables.Count, read.Count); i++)
            {
                var b = read[i].GetFirstChild<W.TableProperties>()?.TableBorders;
                if (b?.TopBorder != null) tables[i].Props["Outside"] = Line(b.TopBorder.Val?.Value);
                if (b?.InsideHorizontalBorder != null) tables[i].Props["Inside"] = Line(b.InsideHorizontalBorder.Val?.Value);
            }
            var settingsPart = package.MainDocumentPart.DocumentSettingsPart;
            var settings = settingsPart?.Settings;
            var prot = settings?.GetFirstChild<W.DocumentProtection>();
            if (prot?.Enforcement != null && prot.Enforcement.Value && prot.Edit != null)
            {
                var edit = prot.Edit.Value;
                object none = System.Reflection.Missing.Value;
                doc.Protect(edit == W.DocumentProtectionValues.Forms ? WdProtectionType.wdAllowOnlyFormFields
                          : edit == W.DocumentProtectionValues.Comments ? WdProtectionType.wdAllowOnlyComments
                          : edit == W.DocumentProtectionValues.TrackedChanges ? WdProtectionType.wdAllowOnlyRevisions : WdProtectionType.wdAllowOnlyReading,
                          ref none, ref none, ref none, ref none);
                doc.Saved = true;
            }
            var mm = settings?.GetFirstChild<W.MailMerge>();
            if (mm == null) return;
            var type = mm.MainDocumentType?.Val?.Value;
            doc.MailMerge.MainDocumentType = type == W.MailMergeDocumentValues.MailingLabel ? WdMailMergeMainDocType.wdMailingLabels
                : type == W.MailMergeDocumentValues.Envelope ? WdMailMergeMainDocType.wdEnvelopes
                : type == W.MailMergeDocumentValues.Catalog ? WdMailMergeMainDocType.wdCatalog
                : type == W.MailMergeDocumentValues.Email ? WdMailMergeMainDocType.wdEMail
                : type == W.MailMergeDocumentValues.Fax ? WdMailMergeMainDocType.wdFax : WdMailMergeMainDocType.wdFormLetters;
            string id = mm.DataSourceReference?.Id?.Value;
            var rel = id == null ? null : settingsPart.ExternalRelationships.FirstOrDefault(r => r.Id == id);
            if (rel != null)
            {
                string target = Uri.UnescapeDataString(rel.Uri.IsAbsoluteUri ? rel.Uri.LocalPath : rel.Uri.OriginalString);
                string path = Wd.Local(target.StartsWith("file:///") ? target.Substring(8) : target);
                if (!Path.IsPathRooted(path) && doc.FullName != null) path = Path.Combine(doc.Path, path);
                if (!File.Exists(path) && doc.FullName != null) path = Path.Combine(doc.Path, Wd.FileName(target));   // Word looks beside the document too
                if (File.Exists(path)) doc.MailMerge.DataSource.Load(path, mm.ActiveRecord?.Val?.Value ?? 1);
            }
            doc.MailMerge.ViewMailMergeFieldCodes = mm.ViewMergedData == null;
            doc.MailMerge.Show();
            doc.Saved = true;
        }

        static WdLineStyle Line(W.BorderValues? v)
        {
            return v == null || v == W.BorderValues.None || v == W.BorderValues.Nil ? WdLineStyle.wdLineStyleNone
                 : v == W.BorderValues.Double ? WdLineStyle.wdLineStyleDouble : v == W.BorderValues.Dotted ? WdLineStyle.wdLineStyleDot : WdLineStyle.wdLineStyleSingle;
        }

        static readonly Dictionary<string, string> german = new Dictionary<string, string>
        {
            { "LeftIndent", "Einzug" }, { "AllowBreak", "Seitenwechsel in der Zeile" }, { "Heading", "Überschrift" }, { "RowAlignment", "Ausrichtung" },
            { "Shading", "Schattierung" }, { "VAlign", "vertikal" }, { "LeftPadding", "Abstand links" }, { "RightPadding", "Abstand rechts" },
            { "FitText", "Text einpassen" }, { "WordWrap", "Zeilenumbruch" }
        };
        static string V(object v)
        {
            if (v is Enum) return System.Text.RegularExpressions.Regex.Replace(v.ToString(), "^wd(LineStyle|Color|CellAlignVertical|AlignRow|FieldForm)?", "");
            if (v is bool b) return b ? "ja" : "nein";
            if (v is int i && (i == -1 || i == 0)) return i == -1 ? "ja" : "nein";
            return v is float f ? Math.Round(f, 2) + " pt" : v?.ToString();
        }
        static string Props(Dictionary<string, object> p) { return string.Join(", ", p.Select(kv => (german.TryGetValue(kv.Key, out var g) ? g : kv.Key) + " " + V(kv.Value))); }

        public override void Describe(Document doc, List<string> lines)
        {
            int n = 0;
            foreach (var t in doc.Main.TableList.OrderBy(x => x.range.start).ToList())
            {
                var b = t.Borders;
                lines.Add($"[Tabelle {++n}: Rahmen außen {V(b.OutsideLineStyle)}, innen {V(b.InsideLineStyle)}" +
                          (t.Props.ContainsKey("LeftPadding") || t.Props.ContainsKey("RightPadding") ? $", Zellenabstand links {V(t.LeftPadding)}, rechts {V(t.RightPadding)}" : "") + "]");
                int r = 0;
                foreach (Row row in t.Rows)
                {
                    var p = Marks.Of(row.range).P;
                    if (p.Count > 0) lines.Add($"    Zeile {++r}: " + Props(p)); else r++;
                }
                foreach (var c in t.AllCells())
                {
                    var p = Marks.Of(c.range).P;
                    if (p.Count > 0) lines.Add($"    Zelle ({c.RowIndex},{c.ColumnIndex}): " + Props(p));
                }
            }
            foreach (Bookmark m in doc.Bookmarks)
                if (!doc.FormFieldList.Any(f => f.Name == m.Name)) lines.Add($"[Textmarke \"{m.Name}\": {m.Range.Text.Replace("\r", " / ")}]");
            foreach (var f in doc.FormFieldList.Where(x => x.range.end > x.range.start))
                lines.Add($"[Formularfeld \"{f.Name}\" ({V(f.Type)}): {f.Result}]");
            var mm = doc.MailMerge;
            if (mm.MainDocumentType != WdMailMergeMainDocType.wdNotAMergeDocument)
                lines.Add($"[Seriendruck: {V(mm.MainDocumentType)}, Datenquelle {Wd.FileName(mm.DataSource.Name)}, Felder {string.Join(", ", mm.DataSource.names)},\r\n" +
                          $"    Datensatz {(int)mm.DataSource.ActiveRecord} von {mm.DataSource.RecordCount}]");
        }
    }
}
