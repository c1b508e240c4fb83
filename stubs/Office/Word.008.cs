// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), the members 008_BspAddinVB calls:
// fields kept in the text as Word keeps them (field begin "\u0013", code, separator "\u0014", result, end "\u0015"),
// so code typed into a field's code makes nested fields; their Code, Type (from the code), Delete and Update
// (MERGEFIELD, MERGEREC, MERGESEQ, NEXT, ASK, FILLIN, SET, IF and DATABASE: a query on a text data source with
// SELECT ... FROM ... WHERE ... ORDER BY, the result a table); the data source's field names; the mail-merge
// insert dialogs (a plain box asking what the real one asks, then inserting the field); the mail-merge commands
// run with ExecuteMso. The Word window shows field results; the fields' codes are listed below the text.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;
using WinForms = System.Windows.Forms;

namespace Microsoft.Office.Interop.Word
{
    public enum WdWordDialog
    {
        wdDialogMailMergeInsertAsk = 4047, wdDialogMailMergeInsertFillIn = 4048, wdDialogMailMergeInsertSet = 4054,
        wdDialogMailMergeInsertDatabase = 341
    }

    public partial class Application
    {
        public Dialogs Dialogs => new Dialogs(this);
    }

    public partial class Document
    {
        public Fields Fields => Content.Fields;
    }

    // ------------------------------------------------------------------ fields in the text

    public partial class Fields
    {
        static readonly WdFieldType[] inText =
        {
            WdFieldType.wdFieldMergeRec, WdFieldType.wdFieldMergeSeq, WdFieldType.wdFieldNext, WdFieldType.wdFieldAsk,
            WdFieldType.wdFieldFillIn, WdFieldType.wdFieldSet, WdFieldType.wdFieldIf, WdFieldType.wdFieldDatabase
        };

        /// <summary>An empty field (no text) or one of the types above: begin mark, code " NAME text ", end mark in
        /// place of Range, which stays at the begin mark; the result is worked out at once. Null for other fields.</summary>
        internal Field AddInText(Range Range, object Type, object Text)
        {
            var type = Wd.Arg(Type, WdFieldType.wdFieldEmpty);
            string text = Wd.Given(Text) ? Text.ToString() : "";
            if (!inText.Contains(type) && !(type == WdFieldType.wdFieldEmpty && text == "")) return null;
            string code = " " + (Field.TextName(type) + " " + text).Trim() + " ";
            if (code.Trim() == "") code = "  ";
            var st = Range.story;
            st.RemoveContent(Range.start, Range.end);
            int p = st.Insert(Range.start, Field.Begin + code + Field.End, Range);
            var f = new Field(Range.Document, type, null) { InText = true, range = new Range(st, p, p + code.Length + 2) };
            Range.Document.FieldList.Add(f);
            f.UpdateInText();
            return f;
        }
    }

    public partial class Field
    {
        internal const char Begin = '\u0013', Separator = '\u0014', End = '\u0015';
        static readonly Dictionary<string, WdFieldType> textNames = new Dictionary<string, WdFieldType>(StringComparer.OrdinalIgnoreCase)
        {
            { "MERGEREC", WdFieldType.wdFieldMergeRec }, { "MERGESEQ", WdFieldType.wdFieldMergeSeq }, { "NEXT", WdFieldType.wdFieldNext },
            { "ASK", WdFieldType.wdFieldAsk }, { "FILLIN", WdFieldType.wdFieldFillIn }, { "SET", WdFieldType.wdFieldSet },
            { "IF", WdFieldType.wdFieldIf }, { "DATABASE", WdFieldType.wdFieldDatabase }
        };
        internal static string TextName(WdFieldType type) => textNames.FirstOrDefault(kv => kv.Value == type).Key ?? CodeName(type);

        /// <summary>The field keeps its code in the text: range spans it from begin to end mark.</summary>
        internal bool InText;
        /// <summary>The type the code's first word names, as Word reads it again whenever the code changed.</summary>
        WdFieldType TextType()
        {
            string word = CodeText().Trim().Split(' ', Begin)[0];
            return textNames.TryGetValue(word, out var t) ? t : TypeOf(word);
        }

        /// <summary>Begin, separator (-1 when none) and end mark of the field in its story.</summary>
        int[] Marks()
        {
            var T = range.story.T;
            int a = range.start, sep = -1, depth = 0;
            for (int i = a; i < T.Length; i++)
            {
                if (T[i] == Begin) depth++;
                else if (T[i] == Separator && depth == 1) sep = i;
                else if (T[i] == End && --depth == 0) return new[] { a, sep, i };
            }
            return new[] { a, sep, Math.Max(a, range.end - 1) };
        }

        string CodeText() { var m = Marks(); return range.story.T.ToString(m[0] + 1, (m[1] >= 0 ? m[1] : m[2]) - m[0] - 1); }

        /// <summary>The field code: in the text for a field kept there, else the code as read.</summary>
        public Range Code
        {
            get
            {
                if (InText) { var m = Marks(); return new Range(range.story, m[0] + 1, m[1] >= 0 ? m[1] : m[2]); }
                var st = new Story(doc, WdStoryType.wdMainTextStory);
                st.Reset(" " + code + " ");
                return new Range(st, 0, st.Length);
            }
        }

        /// <summary>The result of a field kept in the text: between separator and end mark.</summary>
        Range TextResult() { var m = Marks(); return new Range(range.story, m[1] >= 0 ? m[1] + 1 : m[2], m[2]); }

        /// <summary>Removes the field with its code and result.</summary>
        public void Delete()
        {
            if (InText) range.story.Remove(range.start, range.end);
            else range.story.RemoveContent(range.start, range.end);
            doc.FieldList.Remove(this);
        }

        /// <summary>Works out the result again; false when it failed.</summary>
        public bool Update() => InText ? UpdateInText() : UpdateResult();

        /// <summary>The nested fields of the code first, then the result from the code as they make it.</summary>
        internal bool UpdateInText()
        {
            var m = Marks();
            int codeEnd = m[1] >= 0 ? m[1] : m[2];
            foreach (var inner in doc.FieldList.Where(f => f.InText && f != this && f.range.story == range.story && f.range.start > m[0] && f.range.end <= codeEnd).ToList())
                inner.UpdateInText();
            m = Marks();
            codeEnd = m[1] >= 0 ? m[1] : m[2];
            string code = Shown(range.story, m[0] + 1, codeEnd).Trim();
            bool ok = true;
            string result;
            string[][] table = null;
            try { result = Evaluate(code, out table); }
            catch (Exception e) { result = "Fehler! " + e.Message; ok = false; }
            var st = range.story;
            int at;
            if (m[1] >= 0) { st.Remove(m[1] + 1, m[2]); at = m[1] + 1; }
            else if (result == "" && table == null) return ok;   // no result: no separator either
            else { st.Insert(m[2], Separator.ToString()); at = m[2] + 1; }
            if (table == null) st.Insert(at, result);
            else
            {
                st.Insert(at, "\r");
                var t = st.InsertTable(at + 1, table.Length, table[0].Length);
                for (int r = 0; r < table.Length; r++)
                    for (int c = 0; c < table[r].Length; c++) t.Cell(r + 1, c + 1).Range.Text = table[r][c];
            }
            return ok;
        }

        /// <summary>Text of [a, b) as shown: a nested field by its result.</summary>
        static string Shown(Story st, int a, int b)
        {
            var sb = new StringBuilder();
            int depth = 0; var inCode = new Stack<bool>();
            for (int i = a; i < b; i++)
            {
                char ch = st.T[i];
                if (ch == Begin) { inCode.Push(true); continue; }
                if (ch == Separator && inCode.Count > 0) { inCode.Pop(); inCode.Push(false); continue; }
                if (ch == End && inCode.Count > 0) { inCode.Pop(); continue; }
                if (!inCode.Contains(true) && ch != '\a') sb.Append(ch);
            }
            return sb.ToString();
        }

        /// <summary>The code with nested fields written as { code }.</summary>
        internal static string Readable(Story st, int a, int b)
        {
            var sb = new StringBuilder();
            int depth = 0;
            for (int i = a; i < b; i++)
            {
                char ch = st.T[i];
                if (ch == Begin) { depth++; sb.Append('{'); }
                else if (ch == End) { depth--; sb.Append('}'); }
                else if (ch == Separator)
                {
                    int j = i + 1, d = 0;   // the result is left out: on to the field's end mark
                    for (; j < b; j++) { if (st.T[j] == Begin) d++; else if (st.T[j] == End && d-- == 0) break; }
                    i = j - 1;
                }
                else sb.Append(ch);
            }
            return sb.ToString();
        }

        static List<string> Words(string code)
        {
            var list = new List<string>();
            foreach (Match w in Regex.Matches(code, "\"(?<w>[^\"]*)\"|(?<w>[^\\s\"]+)")) list.Add(w.Groups["w"].Value);
            return list;
        }

        static string Switch(string code, char name)
        {
            var m = Regex.Match(code, "\\\\" + name + "\\s+(\"(?<v>[^\"]*)\"|(?<v>\\S+))", RegexOptions.IgnoreCase);
            return m.Success ? m.Groups["v"].Value.Replace("\\\\", "\\") : null;
        }

        string Evaluate(string code, out string[][] table)
        {
            table = null;
            var w = Words(code);
            var mm = doc.MailMerge;
            var ds = mm.DataSource;
            switch (TextType())
            {
                case WdFieldType.wdFieldMergeField:
                    {
                        string name = w.ElementAtOrDefault(1) ?? "";
                        int i = ds.names.FindIndex(n => string.Equals(n, name, StringComparison.OrdinalIgnoreCase));
                        var rec = ds.Record();
                        return rec != null && i >= 0 && i < rec.Length ? rec[i] : "«" + name + "»";
                    }
                case WdFieldType.wdFieldMergeRec:
                case WdFieldType.wdFieldMergeSeq:
                    return ds.Record() != null ? ((int)ds.ActiveRecord).ToString() : "";
                case WdFieldType.wdFieldFillIn: return Switch(code, 'd') ?? "";
                case WdFieldType.wdFieldIf: return If(w);
                case WdFieldType.wdFieldDatabase:
                    table = Query(Switch(code, 'd'), Switch(code, 's'), Regex.IsMatch(code, "\\\\h\\b", RegexOptions.IgnoreCase));
                    return "";
                default: return "";   // NEXT, ASK and SET show nothing; an empty field neither
            }
        }

        /// <summary>IF value1 operator value2 "then" "else": numbers compared as numbers, else the texts (= and &lt;&gt; with ? and *).</summary>
        static string If(List<string> w)
        {
            if (w.Count < 4) throw new FormatException("Unbekannter Vergleichsoperator.");
            string a = w[1], op = w[2], b = w[3];
            int then = 4;
            var glued = Regex.Match(op, "^(<>|<=|>=|=|<|>)(.+)$");
            if (glued.Success && !Regex.IsMatch(op, "^(<>|<=|>=)$")) { op = glued.Groups[1].Value; b = glued.Groups[2].Value.Trim('\''); then = 3; }
            int cmp;
            bool numbers = double.TryParse(a, NumberStyles.Float, CultureInfo.GetCultureInfo("de-DE"), out double x) & double.TryParse(b, NumberStyles.Float, CultureInfo.GetCultureInfo("de-DE"), out double y);
            if (numbers) cmp = x.CompareTo(y);
            else if ((op == "=" || op == "<>") && (b.Contains("*") || b.Contains("?")))
                cmp = Regex.IsMatch(a, "^" + Regex.Escape(b).Replace("\\*", ".*").Replace("\\?", ".") + "$") ? 0 : 1;
            else cmp = string.CompareOrdinal(a, b);
            bool yes;
            switch (op)
            {
                case "=": yes = cmp == 0; break;
                case "<>": yes = cmp != 0; break;
                case "<": yes = cmp < 0; break;
                case ">": yes = cmp > 0; break;
                case "<=": yes = cmp <= 0; break;
                case ">=": yes = cmp >= 0; break;
                default: throw new FormatException("Unbekannter Vergleichsoperator.");
            }
            return (yes ? w.ElementAtOrDefault(then) : w.ElementAtOrDefault(then + 1)) ?? "";
        }

        /// <summary>DATABASE: the query on the text data source (first line the field names), the rows as a table.</summary>
        string[][] Query(string file, string query, bool heading)
        {
            if (file == null) throw new FormatException("Keine Datenquelle angegeben.");
            string path = Wd.Local(file);
            if (!File.Exists(path)) throw new FileNotFoundException("Die Datenquelle " + file + " wurde nicht gefunden.");
            var src = new MailMergeDataSource(doc);
            src.Load(path, 1);
            var q = Regex.Match(query ?? "SELECT * FROM x", "^\\s*SELECT\\s+(?<cols>.+?)\\s+FROM\\s+(?<from>.+?)(\\s+WHERE\\s+(?<where>.+?))?(\\s+ORDER\\s+BY\\s+(?<order>.+?))?\\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (!q.Success) throw new FormatException("Die SQL-Anweisung ist ungültig.");
            Func<string, int> col = n =>
            {
                int i = src.names.FindIndex(x => string.Equals(x, n.Trim().Trim('[', ']', '`'), StringComparison.OrdinalIgnoreCase));
                if (i < 0) throw new FormatException("Das Feld " + n.Trim() + " ist in der Datenquelle nicht vorhanden.");
                return i;
            };
            IEnumerable<string[]> rows = src.records;
            if (q.Groups["where"].Success)
                foreach (string cond in Regex.Split(q.Groups["where"].Value, "\\s+AND\\s+", RegexOptions.IgnoreCase))
                {
                    var c = Regex.Match(cond.Trim(), "^(?<f>\\[[^\\]]+\\]|[^\\s=<>]+)\\s*(?<op><>|=)\\s*(?<v>'[^']*'|\\S+)$");
                    if (!c.Success) throw new FormatException("Die SQL-Anweisung ist ungültig.");
                    int i = col(c.Groups["f"].Value);
                    string v = c.Groups["v"].Value.Trim('\'');
                    bool eq = c.Groups["op"].Value == "=";
                    rows = rows.Where(r => string.Equals(r.ElementAtOrDefault(i) ?? "", v, StringComparison.OrdinalIgnoreCase) == eq).ToList();
                }
            if (q.Groups["order"].Success)
            {
                var o = Regex.Match(q.Groups["order"].Value.Trim(), "^(?<f>.+?)(\\s+(?<d>ASC|DESC))?$", RegexOptions.IgnoreCase);
                int i = col(o.Groups["f"].Value);
                rows = o.Groups["d"].Value.Equals("DESC", StringComparison.OrdinalIgnoreCase)
                    ? rows.OrderByDescending(r => r.ElementAtOrDefault(i)) : rows.OrderBy(r => r.ElementAtOrDefault(i));
            }
            string cols = q.Groups["cols"].Value.Trim();
            int[] take = cols == "*" ? Enumerable.Range(0, src.names.Count).ToArray() : cols.Split(',').Select(col).ToArray();
            var table = new List<string[]>();
            if (heading) table.Add(take.Select(i => src.names[i]).ToArray());
            table.AddRange(rows.Select(r => take.Select(i => r.ElementAtOrDefault(i) ?? "").ToArray()));
            if (table.Count == 0) table.Add(take.Select(i => "").ToArray());
            return table.ToArray();
        }
    }

    // ------------------------------------------------------------------ mail merge: field names, commands

    public partial class MailMergeDataSource
    {
        public MailMergeFieldNames FieldNames => new MailMergeFieldNames(names);
    }

    public class MailMergeFieldNames : IEnumerable
    {
        readonly List<MailMergeFieldName> list;
        internal MailMergeFieldNames(IEnumerable<string> names) { list = names.Select(n => new MailMergeFieldName(n)).ToList(); }
        public int Count => list.Count;
        public MailMergeFieldName this[int Index] => Index >= 1 && Index <= list.Count ? list[Index - 1] : throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class MailMergeFieldName
    {
        internal MailMergeFieldName(string name) { Name = name; }
        public string Name { get; }
    }

    /// <summary>The mail-merge commands of Word's ribbon that ExecuteMso runs; the dialogs among them only named.</summary>
    sealed class MailMergeCommands : WordExtension
    {
        static readonly Dictionary<string, WdMailMergeMainDocType> start = new Dictionary<string, WdMailMergeMainDocType>
        {
            { "MailMergeStartLetters", WdMailMergeMainDocType.wdFormLetters }, { "MailMergeStartEnvelopes", WdMailMergeMainDocType.wdEnvelopes },
            { "MailMergeStartLabels", WdMailMergeMainDocType.wdMailingLabels }, { "MailMergeStartDirectory", WdMailMergeMainDocType.wdCatalog },
            { "MailMergeResetDocument", WdMailMergeMainDocType.wdNotAMergeDocument }
        };
        static readonly Dictionary<string, string> dialogs = new Dictionary<string, string>
        {
            { "EnvelopesAndLabelsDialog", "Umschläge und Etiketten" }, { "LabelsDialog", "Etiketten" }
        };
        static readonly HashSet<Core.CommandBars> joined = new HashSet<Core.CommandBars>();

        public override void Opened(Document doc, WordprocessingDocument package)
        {
            var app = doc.Application;
            var bars = app.CommandBars;
            if (!joined.Add(bars)) return;
            var other = bars.Execute;
            bars.Execute = id =>
            {
                if (start.TryGetValue(id, out var type)) { app.ActiveDocument.MailMerge.MainDocumentType = type; Application.Changes++; }
                else if (dialogs.TryGetValue(id, out var title)) WinForms.MessageBox.Show("Dialogfeld \"" + title + "\" (" + id + ")", "Microsoft Word");
                else other(id);
            };
        }

        /// <summary>The field marks written as Word writes them: w:fldChar begin, separate, end; the code as w:instrText.</summary>
        public override void Saving(Document doc, WordprocessingDocument package)
        {
            var body = package.MainDocumentPart?.Document?.Body;
            if (body == null) return;
            var open = new Stack<bool>();   // per open field: still in its code
            foreach (var run in body.Descendants<W.Run>().ToList())
            {
                var text = run.GetFirstChild<W.Text>();
                if (text == null || (text.Text.IndexOfAny(new[] { Field.Begin, Field.Separator, Field.End }) < 0 && !(open.Count > 0 && open.Peek()))) continue;
                var parts = new List<W.Run>();
                var sb = new StringBuilder();
                Action flush = () =>
                {
                    if (sb.Length == 0) return;
                    var r = new W.Run();
                    if (run.RunProperties != null) r.Append(run.RunProperties.CloneNode(true));
                    r.Append(open.Count > 0 && open.Peek() ? (OpenXmlElement)new W.FieldCode(sb.ToString()) { Space = SpaceProcessingModeValues.Preserve }
                                                 : new W.Text(sb.ToString()) { Space = SpaceProcessingModeValues.Preserve });
                    parts.Add(r); sb.Clear();
                };
                foreach (char ch in text.Text)
                {
                    var kind = ch == Field.Begin ? W.FieldCharValues.Begin : ch == Field.Separator ? W.FieldCharValues.Separate : ch == Field.End ? W.FieldCharValues.End : (W.FieldCharValues?)null;
                    if (kind == null) { sb.Append(ch); continue; }
                    flush();
                    parts.Add(new W.Run(new W.FieldChar { FieldCharType = kind.Value }));
                    if (ch == Field.Begin) open.Push(true);
                    else if (ch == Field.Separator && open.Count > 0) { open.Pop(); open.Push(false); }
                    else if (open.Count > 0) open.Pop();
                }
                flush();
                foreach (var r in parts) run.InsertBeforeSelf(r);
                run.Remove();
            }
        }

        /// <summary>The fields kept in the main text, with their codes (nested ones as { }).</summary>
        public override void Describe(Document doc, List<string> lines)
        {
            WordWindow.Forget();
            foreach (var f in doc.FieldList.Where(x => x.InText && x.range.story == doc.Main).OrderBy(x => x.range.start).ToList())
            {
                if (doc.FieldList.Any(o => o != f && o.InText && o.range.story == f.range.story && o.range.start < f.range.start && o.range.end >= f.range.end)) continue;
                string all = Field.Readable(f.range.story, f.range.start, f.range.end);
                lines.Add("[Feld " + all + ": " + f.Result.Text.Replace("\r\a", " ").Replace("\r", " / ").Trim() + "]");
            }
        }
    }

    internal partial class WordWindow
    {
        /// <summary>Field marks and codes are not shown (Word shows the results). The window asks for the characters in
        /// order: the state of the open fields is carried on from the last call (reset after each listing).</summary>
        internal static bool FieldCodeAt(Story st, int i)
        {
            if (st != seen || i < seenAt || st.Length != seenLength) { seen = st; seenAt = 0; seenLength = st.Length; open.Clear(); }
            for (; seenAt < i; seenAt++)
            {
                char c = st.T[seenAt];
                if (c == Field.Begin) open.Push(true);
                else if (c == Field.Separator && open.Count > 0) { open.Pop(); open.Push(false); }
                else if (c == Field.End && open.Count > 0) open.Pop();
            }
            char ch = st.T[i];
            return ch == Field.Begin || ch == Field.Separator || ch == Field.End || open.Contains(true);
        }

        static Story seen;
        static int seenAt, seenLength;
        static readonly Stack<bool> open = new Stack<bool>();   // per open field: still in its code
        internal static void Forget() { seen = null; }
    }

    // ------------------------------------------------------------------ the mail-merge insert dialogs

    public partial class Dialogs
    {
        readonly Application app;
        internal Dialogs(Application app) { this.app = app; }
        public Dialog this[WdWordDialog Index] => new Dialog(app, Index);
    }

    /// <summary>A built-in dialog: a plain box asking what Word's asks; OK inserts the field at the selection.</summary>
    public partial class Dialog
    {
        readonly Application app;
        readonly WdWordDialog kind;
        internal Dialog(Application app, WdWordDialog kind) { this.app = app; this.kind = kind; }

        /// <summary>-1 for OK, 0 for Cancel.</summary>
        public int Show([Optional] ref object TimeOut)
        {
            string title; string[] asks; string[] given;
            var doc = app.ActiveDocument;
            switch (kind)
            {
                case WdWordDialog.wdDialogMailMergeInsertAsk: title = "Bedingungsfeld einfügen: FRAGE"; asks = new[] { "Textmarke", "Eingabeaufforderung", "Standardtext für Textmarke" }; given = new[] { "Antwort", "", "" }; break;
                case WdWordDialog.wdDialogMailMergeInsertFillIn: title = "Bedingungsfeld einfügen: EINGEBEN"; asks = new[] { "Eingabeaufforderung", "Standardtext" }; given = new[] { "", "" }; break;
                case WdWordDialog.wdDialogMailMergeInsertSet: title = "Bedingungsfeld einfügen: TEXTMARKE BESTIMMEN"; asks = new[] { "Textmarke", "Wert" }; given = new[] { "Textmarke1", "" }; break;
                default:
                    title = "Datenbank einfügen"; asks = new[] { "Datenquelle", "Abfrage" };
                    string src = doc.MailMerge.DataSource.Name;
                    given = new[] { src, "SELECT * FROM " + Path.GetFileName(src) };
                    break;
            }
            var boxes = asks.Select((a, i) => new WinForms.TextBox { Name = "ask" + i, Text = given[i], Width = 320 }).ToArray();
            using (var form = new WinForms.Form { Text = title, FormBorderStyle = WinForms.FormBorderStyle.FixedDialog, MinimizeBox = false, MaximizeBox = false, StartPosition = WinForms.FormStartPosition.CenterScreen, AutoSize = true, AutoSizeMode = WinForms.AutoSizeMode.GrowAndShrink })
            {
                var grid = new WinForms.FlowLayoutPanel { FlowDirection = WinForms.FlowDirection.TopDown, AutoSize = true, Dock = WinForms.DockStyle.Fill };
                for (int i = 0; i < asks.Length; i++) { grid.Controls.Add(new WinForms.Label { Text = asks[i], AutoSize = true }); grid.Controls.Add(boxes[i]); }
                var ok = new WinForms.Button { Text = "OK", DialogResult = WinForms.DialogResult.OK };
                var cancel = new WinForms.Button { Text = "Abbrechen", DialogResult = WinForms.DialogResult.Cancel };
                var buttons = new WinForms.FlowLayoutPanel { AutoSize = true };
                buttons.Controls.AddRange(new WinForms.Control[] { ok, cancel });
                grid.Controls.Add(buttons);
                form.Controls.Add(grid);
                form.AcceptButton = ok; form.CancelButton = cancel;
                if (form.ShowDialog() != WinForms.DialogResult.OK) return 0;
            }
            string[] v = boxes.Select(b => b.Text).ToArray();
            Func<string, string> q = s => "\"" + s + "\"";
            object type, text;
            switch (kind)
            {
                case WdWordDialog.wdDialogMailMergeInsertAsk: type = WdFieldType.wdFieldAsk; text = v[0] + " " + q(v[1]) + (v[2] != "" ? " \\d " + q(v[2]) : ""); break;
                case WdWordDialog.wdDialogMailMergeInsertFillIn: type = WdFieldType.wdFieldFillIn; text = q(v[0]) + (v[1] != "" ? " \\d " + q(v[1]) : ""); break;
                case WdWordDialog.wdDialogMailMergeInsertSet: type = WdFieldType.wdFieldSet; text = v[0] + " " + q(v[1]); break;
                default: type = WdFieldType.wdFieldDatabase; text = "\\d " + q(v[0].Replace("\\", "\\\\")) + " \\s " + q(v[1]) + " \\h"; break;
            }
            object keep = false;
            var at = app.Selection.Range;
            doc.Fields.Add(at, ref type, ref text, ref keep);
            return -1;
        }
    }
}
