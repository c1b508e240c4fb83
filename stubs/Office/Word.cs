// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word): Word cannot be had here.
// Core: Application, Documents, Document, Window, the story text model, Range, Selection,
// Paragraphs, Characters, Font, ParagraphFormat, Tables/Rows/Columns/Cells, Bookmarks, the .docx
// reader/writer (Open XML SDK) and the plain Word window. After the core, each program's section adds the
// members that program calls (the classes are partial, so a section extends them).
//
// Model: each story (Document.Stories; main text first) is a text buffer as in Word: "\r" ends a
// paragraph, a table cell ends with "\r\a" and so does each row (end-of-row mark). Every character has a
// Fmt: C = character properties ("Bold", "Italic", "Size", "Name", "Subscript", ...), P = paragraph
// properties ("Style" = style name, "Alignment", "LeftIndent", ...) kept on the paragraph mark.
// A Range is (story, start, end) and is live: every insert/delete shifts all live ranges of the story, so
// anything that keeps a Range (bookmarks, tables, fields, content controls, smart tags) moves with the text.
//
// Extension point: derive a class from WordExtension anywhere in this assembly; the core creates one
// instance of each and asks it to read Open XML elements it knows (ReadElement), to finish after a
// document was opened (Opened), to write its parts when a document is saved (Saving), and to add lines
// to the Word window (Describe).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Reflection.Emit;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using Microsoft.Office.Core;
using CP = DocumentFormat.OpenXml.CustomProperties;
using VT = DocumentFormat.OpenXml.VariantTypes;
using W = DocumentFormat.OpenXml.Wordprocessing;
using WinForms = System.Windows.Forms;

namespace Microsoft.Office.Interop.Word
{
    public enum WdSaveOptions { wdDoNotSaveChanges = 0, wdSaveChanges = -1, wdPromptToSaveChanges = -2 }
    public enum WdWindowState { wdWindowStateNormal = 0, wdWindowStateMaximize = 1, wdWindowStateMinimize = 2 }
    public enum WdCollapseDirection { wdCollapseEnd = 0, wdCollapseStart = 1 }
    public enum WdUnits { wdCharacter = 1, wdParagraph = 4, wdRow = 10 }
    public enum WdInformation { wdWithInTable = 12 }
    public enum WdConstants { wdUndefined = 9999999, wdToggle = 9999998, wdForward = 1073741823, wdBackward = -1073741823 }
    public enum WdStoryType { wdMainTextStory = 1, wdTextFrameStory = 5, wdEvenPagesHeaderStory = 6, wdPrimaryHeaderStory = 7, wdEvenPagesFooterStory = 8, wdPrimaryFooterStory = 9, wdFirstPageHeaderStory = 10, wdFirstPageFooterStory = 11 }
    public enum WdParagraphAlignment { wdAlignParagraphLeft = 0, wdAlignParagraphCenter = 1, wdAlignParagraphRight = 2, wdAlignParagraphJustify = 3 }

    /// <summary>Other areas hook into reading, saving and the window here (see the top of this file).</summary>
    public abstract class WordExtension
    {
        /// <summary>An element of the body the core does not know; true when handled (then not read further).</summary>
        public virtual bool ReadElement(Document doc, Story story, OpenXmlElement e) { return false; }
        public virtual void Opened(Document doc, WordprocessingDocument package) { }
        public virtual void Saving(Document doc, WordprocessingDocument package) { }
        public virtual void Describe(Document doc, List<string> lines) { }

        static List<WordExtension> all;
        internal static List<WordExtension> All
        {
            get
            {
                if (all == null)
                {
                    Type[] types;
                    try { types = typeof(WordExtension).Assembly.GetTypes(); }
                    catch (ReflectionTypeLoadException e) { types = e.Types.Where(t => t != null).ToArray(); }
                    all = types
                        .Where(t => t.IsSubclassOf(typeof(WordExtension)) && !t.IsAbstract)
                        .Select(t => (WordExtension)Activator.CreateInstance(t, true)).ToList();
                }
                return all;
            }
        }
    }

    internal static class Wd
    {
        internal static bool Given(object o) { return o != null && !(o is Missing) && !(o is DBNull); }
        internal static T Arg<T>(object o, T fallback)
        {
            if (!Given(o)) return fallback;
            if (typeof(T).IsEnum) return (T)Enum.ToObject(typeof(T), Convert.ToInt32(o));
            return (T)Convert.ChangeType(o, typeof(T));
        }
        internal static COMException Error(string message, int hr = unchecked((int)0x800A16E6)) { return new COMException(message, hr); }
        /// <summary>Word's error for a collection member that does not exist.</summary>
        internal static COMException NoMember(int hr = unchecked((int)0x800A16E6)) { return Error("Der angeforderte Member der Auflistung existiert nicht.", hr); }
        /// <summary>The Index-th (from 1) item of a collection's list.</summary>
        internal static T Item<T>(IList<T> list, int index) { return index >= 1 && index <= list.Count ? list[index - 1] : throw NoMember(); }
        /// <summary>Word takes "\n" and "\r\n" as paragraph marks.</summary>
        internal static string Marks(string s) { return (s ?? "").Replace("\r\n", "\r").Replace('\n', '\r'); }
        internal static int Tri(bool b) { return b ? -1 : 0; }
        internal static bool True(object v) { return v != null && !(v is bool b && !b) && Convert.ToInt64(v) != 0; }
        static readonly Dictionary<string, string> german = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        { { "Normal", "Standard" }, { "Title", "Titel" }, { "Subtitle", "Untertitel" }, { "List Paragraph", "Listenabsatz" }, { "Table Grid", "Tabellenraster" } };
        /// <summary>Built-in style names as a German Word shows them (NameLocal).</summary>
        internal static string LocalName(string name)
        {
            if (name == null) return null;
            if (name.StartsWith("heading ", StringComparison.OrdinalIgnoreCase)) return "Überschrift " + name.Substring(8);
            return german.TryGetValue(name, out var g) ? g : name;
        }
        /// <summary>A Windows path as this machine finds it: "C:\\Test\\x.docx" is "C:/Test/x.docx" under the working folder, as
        /// MONO_IOMAP makes it (Mono's File.Exists does not follow MONO_IOMAP).</summary>
        internal static string Local(string path) { return path == null || System.IO.Path.DirectorySeparatorChar == '\\' ? path : path.Replace('\\', '/'); }
        internal static string FileName(string path) { int i = path.LastIndexOfAny(new[] { '\\', '/' }); return i < 0 ? path : path.Substring(i + 1); }
    }

    // ------------------------------------------------------------------ Application

    [ComVisible(true)]
    [ProgId("Word.Application")]
    public partial class Application
    {
        internal static int Changes;   // counts every change; the window refreshes when it moves
        internal readonly List<Document> docs = new List<Document>();
        internal Document active;
        internal WordWindow form;
        bool visible, quit;
        string caption = "Microsoft Word";
        WdWindowState state = WdWindowState.wdWindowStateNormal;
        int newCount;

        public Application() { Documents = new Documents(this); }

        internal void Alive() { if (quit) throw Wd.Error("Der RPC-Server ist nicht verfügbar.", unchecked((int)0x800706BA)); }

        /// <summary>
        /// Version is the fixed text "16.0" in this stub. Word reports the version of the program
        /// actually installed.
        /// </summary>
        public string Version => "16.0";
        public Documents Documents { get; }

        public Document ActiveDocument
        {
            get { Alive(); if (active == null) throw Wd.Error("Dieser Befehl ist nicht verfügbar, weil kein Dokument geöffnet ist.", unchecked((int)0x800A1098)); return active; }
        }
        public Window ActiveWindow => ActiveDocument.ActiveWindow;
        public Selection Selection => ActiveWindow.Selection;

        public string Caption
        {
            get { Alive(); return caption; }
            set { caption = value; Changes++; }
        }

        public bool Visible
        {
            get { Alive(); return visible; }
            set
            {
                Alive();
                visible = value;
                if (value)
                {
                    if (form == null || form.IsDisposed) form = new WordWindow(this);
                    form.Show();
                    form.Sync();
                }
                else if (form != null && !form.IsDisposed) form.Hide();
            }
        }

        public WdWindowState WindowState
        {
            get { return state; }
            set { state = value; if (form != null && !form.IsDisposed) form.Sync(); }
        }

        public void Activate() { Alive(); if (form != null && !form.IsDisposed && form.Visible) form.Activate(); }

        /// <summary>Closes every document (saving as SaveChanges says) and the Word window.</summary>
        public void Quit([Optional] ref object SaveChanges, [Optional] ref object OriginalFormat, [Optional] ref object RouteDocument)
        {
            Alive();
            foreach (var d in docs.ToList())
            {
                object save = SaveChanges, missing = Missing.Value;
                d.Close(ref save, ref missing, ref missing);
            }
            quit = true;
            visible = false;
            if (form != null && !form.IsDisposed) { form.quitting = true; form.Close(); form.Dispose(); }
            form = null;
        }

        internal string NextName() { return "Dokument" + (++newCount); }

        internal void Activate(Document d) { active = d; Changes++; }
        internal void Remove(Document d)
        {
            docs.Remove(d);
            if (active == d) active = docs.LastOrDefault();
            Changes++;
        }
    }

    public partial class ApplicationClass : Application { }

    // ------------------------------------------------------------------ Documents

    public partial class Documents : IEnumerable
    {
        readonly Application app;
        internal Documents(Application app) { this.app = app; }
        public int Count { get { app.Alive(); return app.docs.Count; } }

        /// <summary>1-based number or the document's name.</summary>
        public Document this[object Index]
        {
            get
            {
                app.Alive();
                if (Index is string s)
                    return app.docs.FirstOrDefault(d => string.Equals(d.Name, s, StringComparison.OrdinalIgnoreCase) || string.Equals(d.FullName, s, StringComparison.OrdinalIgnoreCase))
                        ?? throw Wd.NoMember();
                return Wd.Item(app.docs, Convert.ToInt32(Index));
            }
        }
        public IEnumerator GetEnumerator() { return app.docs.ToList().GetEnumerator(); }

        /// <summary>New document, from Template (a .dotx/.docx) when given.</summary>
        public Document Add([Optional] ref object Template, [Optional] ref object NewTemplate, [Optional] ref object DocumentType, [Optional] ref object Visible)
        {
            // NewTemplate, DocumentType and Visible are ignored in this stub, so the result is
            // always an ordinary, visible document. In Word, NewTemplate true creates a template
            // and Visible false opens the document in a hidden window.
            app.Alive();
            var d = new Document(app) { Name = app.NextName() };
            if (Wd.Given(Template))
            {
                string path = Wd.Local(Template.ToString());
                if (!File.Exists(path)) throw Wd.Error("Die Vorlage wurde nicht gefunden: " + path, unchecked((int)0x800A1436));
                DocxIO.Read(d, File.ReadAllBytes(path));
                d.TemplatePath = path;
            }
            else d.Main.Reset("\r");
            return Added(d);
        }

        /// <summary>The document made or read joins the open ones, unchanged and active.</summary>
        Document Added(Document d)
        {
            d.Saved = true;
            app.docs.Add(d);
            app.Activate(d);
            return d;
        }

        /// <summary>Opens a .docx/.docm/.dotx (or a .doc that is an Open XML package); an open one is returned again.</summary>
        public Document Open(ref object FileName, [Optional] ref object ConfirmConversions, [Optional] ref object ReadOnly,
            [Optional] ref object AddToRecentFiles, [Optional] ref object PasswordDocument, [Optional] ref object PasswordTemplate,
            [Optional] ref object Revert, [Optional] ref object WritePasswordDocument, [Optional] ref object WritePasswordTemplate,
            [Optional] ref object Format, [Optional] ref object Encoding, [Optional] ref object Visible,
            [Optional] ref object OpenAndRepair, [Optional] ref object DocumentDirection, [Optional] ref object NoEncodingDialog,
            [Optional] ref object XMLTransform)
        {
            // Of the optional arguments, only ReadOnly is used here. ConfirmConversions, the
            // passwords, Revert, Format, Encoding, Visible and the rest are ignored. DocxIO.Read
            // accepts Open XML packages only, so a binary .doc, an RTF or a plain text file fails
            // with the open error below. Word converts those formats when it opens them.
            app.Alive();
            string path = Wd.Local(FileName?.ToString());
            if (string.IsNullOrEmpty(path) || !File.Exists(path))
                throw Wd.Error("Die Datei wurde nicht gefunden. (" + path + ")", unchecked((int)0x800A1436));
            string full = Path.GetFullPath(path);
            var open = app.docs.FirstOrDefault(x => x.FullName == full);
            if (open != null) { app.Activate(open); return open; }
            var d = new Document(app) { FullName = full, Name = Wd.FileName(path) };
            try { DocxIO.Read(d, File.ReadAllBytes(path)); }
            catch (Exception ex) when (!(ex is COMException))
            {
                throw Wd.Error("Word hat beim Öffnen der Datei einen Fehler festgestellt. (" + path + ": " + ex.Message + ")", unchecked((int)0x800A175D));
            }
            d.ReadOnly = Wd.True(Wd.Given(ReadOnly) ? ReadOnly : false);
            return Added(d);
        }
    }

    // ------------------------------------------------------------------ Document

    public partial class Document
    {
        readonly Application app;
        internal readonly List<Story> Stories = new List<Story>();
        internal byte[] Source;            // the package read (kept parts are written back on save)
        internal string TemplatePath;
        internal OpenXmlElement SectPr;    // body section properties as read
        internal readonly Dictionary<string, string> StyleIds = new Dictionary<string, string>(); // style name -> id
        internal readonly List<Bookmark> BookmarkList = new List<Bookmark>();
        bool saved = true;

        internal Document(Application app)
        {
            this.app = app;
            Stories.Add(new Story(this, WdStoryType.wdMainTextStory));
            ActiveWindow = new Window(this);
        }

        internal Story Main => Stories[0];
        public Application Application => app;
        public string Name { get; internal set; }
        public string FullName { get; internal set; }
        public string Path => FullName == null ? "" : System.IO.Path.GetDirectoryName(FullName);
        public bool ReadOnly { get; internal set; }
        public bool Saved
        {
            get { return saved; }
            set { saved = value; Application.Changes++; }
        }
        public Window ActiveWindow { get; }

        public Range Content => new Range(Main, 0, Main.Length);
        public Paragraphs Paragraphs => Content.Paragraphs;
        public Tables Tables => Content.Tables;
        public Characters Characters => Content.Characters;
        public Bookmarks Bookmarks => new Bookmarks(this);

        /// <summary>A range of the main text; Start/End default to the whole text.</summary>
        public Range Range([Optional] ref object Start, [Optional] ref object End)
        {
            int s = Wd.Arg(Start, 0), e = Wd.Arg(End, Main.Length);
            return new Range(Main, s, e);
        }

        public void Activate() { app.Alive(); app.Activate(this); }

        public void Save()
        {
            if (FullName == null)
            {
                using (var dlg = new WinForms.SaveFileDialog { FileName = Name + ".docx", Filter = "Word-Dokument|*.docx" })
                {
                    if (dlg.ShowDialog() != WinForms.DialogResult.OK) throw Wd.Error("Befehl misslungen", unchecked((int)0x800A1066));
                    object f = dlg.FileName, m = Missing.Value;
                    SaveAs(ref f, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m);
                }
                return;
            }
            DocxIO.Write(this, FullName);
            Saved = true;
        }

        public void SaveAs([Optional] ref object FileName, [Optional] ref object FileFormat, [Optional] ref object LockComments,
            [Optional] ref object Password, [Optional] ref object AddToRecentFiles, [Optional] ref object WritePassword,
            [Optional] ref object ReadOnlyRecommended, [Optional] ref object EmbedTrueTypeFonts, [Optional] ref object SaveNativePictureFormat,
            [Optional] ref object SaveFormsData, [Optional] ref object SaveAsAOCELetter, [Optional] ref object Encoding,
            [Optional] ref object InsertLineBreaks, [Optional] ref object AllowSubstitutions, [Optional] ref object LineEnding,
            [Optional] ref object AddBiDiMarks)
        {
            // FileFormat and the password, encoding and line-ending arguments are ignored in this
            // stub. The package type follows only from the extension in DocxIO.Write, so "x.pdf"
            // or "x.rtf" still receives a WordprocessingML package. Word writes the format that
            // FileFormat names.
            string path = Wd.Local(Wd.Given(FileName) ? FileName.ToString() : (FullName ?? Name + ".docx"));
            if (!System.IO.Path.HasExtension(path)) path += ".docx";
            DocxIO.Write(this, path);
            FullName = System.IO.Path.GetFullPath(path);
            Name = Wd.FileName(path);
            Saved = true;
        }

        /// <summary>Closes the document; SaveChanges: wdSaveChanges, wdDoNotSaveChanges or wdPromptToSaveChanges (default).</summary>
        public void Close([Optional] ref object SaveChanges, [Optional] ref object OriginalFormat, [Optional] ref object RouteDocument)
        {
            var how = Wd.Arg(SaveChanges, WdSaveOptions.wdPromptToSaveChanges);
            if (!Saved && how == WdSaveOptions.wdPromptToSaveChanges)
            {
                var answer = WinForms.MessageBox.Show("Möchten Sie die Änderungen an \"" + Name + "\" speichern?", app.Caption, WinForms.MessageBoxButtons.YesNoCancel, WinForms.MessageBoxIcon.Warning);
                if (answer == WinForms.DialogResult.Cancel) throw Wd.Error("Befehl misslungen", unchecked((int)0x800A1066));
                how = answer == WinForms.DialogResult.Yes ? WdSaveOptions.wdSaveChanges : WdSaveOptions.wdDoNotSaveChanges;
            }
            if (how == WdSaveOptions.wdSaveChanges && !Saved) Save();
            Closing?.Invoke();
            app.Remove(this);
        }

        /// <summary>The document closes (after the save question): the host shuts the customization down.</summary>
        internal event System.Action Closing;
    }

    // ------------------------------------------------------------------ Window

    public partial class Window
    {
        readonly Document doc;
        internal Window(Document doc) { this.doc = doc; Selection = new Selection(doc.Main, 0, 0); }
        public Selection Selection { get; }
        /// <summary>The window of the stand-in shows the active document: its state is Word's window state.</summary>
        public WdWindowState WindowState
        {
            get { return doc.Application.WindowState; }
            set { doc.Application.WindowState = value; }
        }
        public void Activate() { doc.Activate(); doc.Application.Activate(); }
    }

    // ------------------------------------------------------------------ story model

    /// <summary>Character (C) and paragraph (P, on paragraph marks) properties of one character.</summary>
    public sealed class Fmt
    {
        public Dictionary<string, object> C = new Dictionary<string, object>();
        public Dictionary<string, object> P = new Dictionary<string, object>();
        public Fmt Clone() { return new Fmt { C = new Dictionary<string, object>(C), P = new Dictionary<string, object>(P) }; }
        internal static bool SameC(Fmt a, Fmt b) { return a.C.Count == b.C.Count && a.C.All(kv => b.C.TryGetValue(kv.Key, out var v) && Equals(v, kv.Value)); }
    }

    public partial class Story
    {
        public readonly Document Doc;
        public WdStoryType Type;
        internal readonly StringBuilder T = new StringBuilder();
        internal readonly List<Fmt> F = new List<Fmt>();
        readonly List<WeakReference> anchors = new List<WeakReference>();
        internal readonly List<Table> TableList = new List<Table>();

        public Story(Document doc, WdStoryType type) { Doc = doc; Type = type; }
        public int Length => T.Length;
        public string Text => T.ToString();

        internal void Reset(string text)
        {
            T.Clear(); F.Clear(); TableList.Clear();
            T.Append(text);
            for (int i = 0; i < text.Length; i++) F.Add(new Fmt());
        }

        /// <summary>Appends text as a file is read (no live range moves), each character formatted as f's are (default: plain).</summary>
        internal void Append(string text, Fmt f = null)
        {
            foreach (char ch in text) { T.Append(ch); F.Add(f == null ? new Fmt() : new Fmt { C = new Dictionary<string, object>(f.C) }); }
        }

        internal void Register(Range r) { anchors.Add(new WeakReference(r)); }
        IEnumerable<Range> Live()
        {
            anchors.RemoveAll(w => !w.IsAlive);
            return anchors.Select(w => w.Target as Range).Where(r => r != null).ToList();
        }

        void Changed() { if (Doc != null) Doc.Saved = false; else Application.Changes++; }

        /// <summary>Inserts text at pos (Word's "\n" becomes "\r"); live ranges behind pos move. Returns the position used.</summary>
        public int Insert(int pos, string text, Range self = null, Fmt fmt = null)
        {
            text = Wd.Marks(text);
            if (pos >= T.Length && T.Length > 0 && T[T.Length - 1] == '\r') pos = T.Length - 1;   // every story ends with its paragraph mark
            pos = Math.Max(0, Math.Min(pos, T.Length));
            if (text.Length == 0) return pos;
            var basis = fmt ?? (pos > 0 && T[pos - 1] != '\r' && T[pos - 1] != '\a' ? F[pos - 1] : pos < F.Count ? F[pos] : new Fmt());
            int mark = T.ToString().IndexOf('\r', pos);
            var para = mark >= 0 ? F[mark].P : basis.P;
            Doc?.Undoable(this);
            T.Insert(pos, text);
            var add = new List<Fmt>();
            foreach (char ch in text)
            {
                var f = new Fmt { C = new Dictionary<string, object>(basis.C) };
                if (ch == '\r') f.P = new Dictionary<string, object>(para);
                add.Add(f);
            }
            F.InsertRange(pos, add);
            int n = text.Length;
            foreach (var r in Live())
            {
                if (r == self) continue;
                if (r.start > pos || (r.start == pos && !r.Sticky)) r.start += n;
                if (r.end > pos) r.end += n;
                if (r.end < r.start) r.end = r.start;
            }
            Changed();
            return pos;
        }

        /// <summary>Removes [a, b); live ranges shrink or move.</summary>
        public void Remove(int a, int b)
        {
            a = Math.Max(0, a); b = Math.Min(b, T.Length);
            if (b <= a) return;
            Doc?.Undoable(this);
            T.Remove(a, b - a); F.RemoveRange(a, b - a);
            int n = b - a;
            foreach (var r in Live())
            {
                r.start = r.start <= a ? r.start : r.start < b ? a : r.start - n;
                r.end = r.end <= a ? r.end : r.end < b ? a : r.end - n;
            }
            TableList.RemoveAll(t => t.range.end <= t.range.start);
            Changed();
        }

        /// <summary>Deletes the text of [a, b) as Word does: cell and row marks of tables only partly covered and the
        /// story's last paragraph mark stay.</summary>
        public void RemoveContent(int a, int b)
        {
            a = Math.Max(0, a); b = Math.Min(b, T.Length);
            var keep = new bool[T.Length];
            if (T.Length > 0 && b == T.Length && T[T.Length - 1] == '\r') keep[T.Length - 1] = true;
            foreach (var t in TableList)
            {
                if (a <= t.range.start && b >= t.range.end) continue;   // the whole table goes
                if (t.range.end <= a || t.range.start >= b) continue;
                for (int i = t.range.start; i < t.range.end - 1; i++)
                    if (T[i] == '\r' && T[i + 1] == '\a') { keep[i] = keep[i + 1] = true; }
            }
            for (int i = b - 1; i >= a;)
            {
                if (keep[i]) { i--; continue; }
                int j = i;
                while (j - 1 >= a && !keep[j - 1]) j--;
                Remove(j, i + 1);
                i = j - 1;
            }
        }

        /// <summary>Paragraph boundaries [start, end) of the story: a paragraph ends with "\r" (and a following "\a").</summary>
        internal List<int[]> ParagraphSpans()
        {
            var list = new List<int[]>();
            int s = 0;
            for (int i = 0; i < T.Length; i++)
            {
                if (T[i] != '\r') continue;
                int e = i + 1;
                if (e < T.Length && T[e] == '\a') e++;
                list.Add(new[] { s, e });
                s = e; i = e - 1;
            }
            if (s < T.Length) list.Add(new[] { s, T.Length });
            return list;
        }

        /// <summary>The paragraph mark's formatting of the paragraph holding pos.</summary>
        internal Fmt ParaMark(int pos)
        {
            int m = T.ToString().IndexOf('\r', Math.Min(pos, Math.Max(0, T.Length - 1)));
            if (m < 0) m = T.Length - 1;
            return m >= 0 ? F[m] : new Fmt();
        }

        /// <summary>Inserts an empty table (rows x cols) at pos, which must be the start of a paragraph.</summary>
        public Table InsertTable(int pos, int rows, int cols)
        {
            var sb = new StringBuilder();
            for (int r = 0; r < rows; r++) { for (int c = 0; c <= cols; c++) sb.Append("\r\a"); }
            var fmt = new Fmt();
            if (pos < F.Count) fmt.C = new Dictionary<string, object>(F[pos].C);
            int p = Insert(pos, sb.ToString(), null, fmt);
            for (int i = p; i < p + sb.Length; i++) F[i].P = new Dictionary<string, object>(ParaMark(p + sb.Length).P);
            var t = new Table(new Range(this, p, p + sb.Length) { Sticky = true });
            for (int r = 0; r < rows; r++) t.RowCells.Add(cols);
            TableList.Add(t);
            TableList.Sort((x, y) => x.range.start.CompareTo(y.range.start));
            return t;
        }

        public Table TableAt(int pos) { return TableList.LastOrDefault(t => t.range.start <= pos && pos < t.range.end); }
    }

    // ------------------------------------------------------------------ Range

    public partial class Range : IEnumerable
    {
        internal Story story;
        internal int start, end;
        /// <summary>Text inserted right at Start goes inside (tables, cells).</summary>
        internal bool Sticky;

        public Range(Story story, int start, int end)
        {
            this.story = story;
            this.start = Math.Max(0, Math.Min(start, story.Length));
            this.end = Math.Max(this.start, Math.Min(end, story.Length));
            story.Register(this);
        }

        public Story Story => story;
        public Document Document => story.Doc;
        public Application Application => story.Doc.Application;
        public WdStoryType StoryType => story.Type;

        public int Start
        {
            get { return start; }
            set { start = Math.Max(0, Math.Min(value, story.Length)); if (end < start) end = start; }
        }
        public int End
        {
            get { return end; }
            set { end = Math.Max(0, Math.Min(value, story.Length)); if (start > end) start = end; }
        }

        public string Text
        {
            get { return story.T.ToString(start, end - start); }
            set
            {
                story.RemoveContent(start, end);
                int p = story.Insert(start, value ?? "", this);
                start = p; end = p + Wd.Marks(value).Length;
            }
        }

        /// <summary>As in Word, text inserted right at its start goes inside: the duplicate keeps its start.</summary>
        public Range Duplicate => new Range(story, start, end) { Sticky = true };
        public void SetRange(int Start, int End) { this.Start = Start; this.End = End; if (start > end) end = start; }

        public void InsertAfter(string Text)
        {
            int p = story.Insert(end, Text, this);
            end = p + Wd.Marks(Text).Length;
            if (start > p) start = p;
        }
        public void InsertParagraphAfter() { InsertAfter("\r"); }

        public void Collapse([Optional] ref object Direction)
        {
            if (Wd.Arg(Direction, WdCollapseDirection.wdCollapseStart) == WdCollapseDirection.wdCollapseEnd) start = end;
            else end = start;
        }

        /// <summary>Deletes the text (Word keeps cell marks); a collapsed range deletes Count characters behind it.</summary>
        public int Delete([Optional] ref object Unit, [Optional] ref object Count)
        {
            if (start == end)
            {
                // Unit is never read here, so a collapsed range always deletes Count characters.
                // Word deletes Count units of the given kind, for example Count words with wdWord.
                int n = Wd.Arg(Count, 1);
                if (n > 0) { int b = Math.Min(story.Length, end + n); int len = story.Length; story.RemoveContent(start, b); return len - story.Length; }
                return 0;
            }
            int before = story.Length;
            story.RemoveContent(start, end);
            end = start;
            return before - story.Length > 0 ? 1 : 0;
        }

        public void Select()
        {
            var sel = Document.ActiveWindow.Selection;
            if (sel.story != story) { sel.story = story; story.Register(sel); }
            sel.start = start; sel.end = end;
            Application.Changes++;
        }

        // --- units

        internal int[] UnitSpan(WdUnits unit, int pos)
        {
            pos = Math.Max(0, Math.Min(pos, story.Length));
            var T = story.T;
            switch (unit)
            {
                case WdUnits.wdCharacter: return new[] { pos, Math.Min(pos + 1, story.Length) };
                case WdUnits.wdRow:
                    {
                        var t = story.TableAt(pos);
                        if (t == null) return UnitSpan(WdUnits.wdParagraph, pos);
                        var row = t.Rows.Cast<Row>().First(r => r.range.start <= pos && pos < r.range.end);
                        return new[] { row.range.start, row.range.end };
                    }
                default: // the paragraph
                    foreach (var p in story.ParagraphSpans()) if (pos < p[1]) return p;
                    return new[] { story.Length, story.Length };
            }
        }

        /// <summary>Moves End by Count units (positive forward); returns the units moved.</summary>
        public int MoveEnd([Optional] ref object Unit, [Optional] ref object Count)
        {
            // Any unit other than wdCharacter or wdRow falls to the paragraph case of UnitSpan, so
            // wdWord or wdSentence moves End by whole paragraphs in this stub. Word moves by the
            // unit given.
            var u = Wd.Arg(Unit, WdUnits.wdCharacter); int n = Wd.Arg(Count, 1), moved = 0;
            for (; n > 0 && end < story.Length; n--, moved++) end = UnitSpan(u, end)[1];
            for (; n < 0 && end > start; n++, moved--) { var sp = UnitSpan(u, end - 1); end = Math.Max(start, sp[0]); }
            return moved;
        }

        /// <summary>Whether the range starts in a table (wdWithInTable, what the programs ask).</summary>
        public object get_Information(WdInformation Type)
        {
            // Only wdWithInTable is answered, and every other value cast to WdInformation throws
            // in this stub. Word answers the whole set, such as page and line numbers and
            // positions.
            if (Type == WdInformation.wdWithInTable) return story.TableAt(start) != null;
            throw Wd.Error("Information " + Type + " is not kept by this stand-in.");
        }

        // --- formatting

        /// <summary>The character property over the range: one value, or null when it differs.</summary>
        public object GetChar(string key, object fallback)
        {
            int s = start, e = end == start ? Math.Min(start + 1, story.Length) : end;
            if (end == start && start > 0 && (start == story.Length || story.T[start - 1] != '\r')) { s = start - 1; e = start; }
            object v = null; bool first = true;
            for (int i = s; i < e; i++)
            {
                if (story.T[i] == '\a' || (story.T[i] == '\r' && e - s > 1)) continue;   // marks count only alone
                var x = story.F[i].C.TryGetValue(key, out var y) ? y : fallback;
                if (first) { v = x; first = false; }
                else if (!Equals(v, x)) return null;
            }
            return first ? (s < story.F.Count && story.F[s].C.TryGetValue(key, out var z) ? z : fallback) : v;
        }
        public void SetChar(string key, object value)
        {
            for (int i = start; i < end; i++) story.F[i].C[key] = value;
            story.Doc.Saved = false;
        }
        /// <summary>The paragraph property over the paragraphs of the range: one value, or null when it differs.</summary>
        public object GetPara(string key, object fallback)
        {
            var vals = ParaMarks().Select(f => f.P.TryGetValue(key, out var v) ? v : fallback).Distinct().ToList();
            return vals.Count == 1 ? vals[0] : null;
        }
        public void SetPara(string key, object value)
        {
            foreach (var f in ParaMarks()) f.P[key] = value;
            story.Doc.Saved = false;
        }
        internal IEnumerable<Fmt> ParaMarks()
        {
            foreach (var p in story.ParagraphSpans())
                if (p[1] > start && (p[0] < end || p[0] == start) || (start == end && p[0] <= start && start < p[1]))
                {
                    int m = story.T.ToString().LastIndexOf('\r', Math.Max(p[0], p[1] - 1));
                    if (m >= p[0]) yield return story.F[m];
                }
        }

        public Font Font => new Font(this);
        public ParagraphFormat ParagraphFormat => new ParagraphFormat(this);
        public int Bold { get { return Font.Bold; } set { Font.Bold = value; } }
        public int Italic { get { return Font.Italic; } set { Font.Italic = value; } }

        // --- parts

        public Paragraphs Paragraphs => new Paragraphs(this);
        public Characters Characters => new Characters(this);
        public Tables Tables => new Tables(story.TableList.Where(t => Touches(t.range.start, t.range.end)).ToList());

        /// <summary>Whether [a, b) of the range's story overlaps the range (a collapsed range counts as the character after it).</summary>
        internal bool Touches(int a, int b) { return b > start && a < Math.Max(end, start + 1); }

        /// <summary>The items of a document's list whose range lies inside this range, in text order; deleted ones
        /// (their range empty) leave the list.</summary>
        internal List<T> Inside<T>(List<T> all, Func<T, Range> of)
        {
            all.RemoveAll(x => of(x).end <= of(x).start);
            return all.Where(x => of(x).story == story && of(x).start >= start && of(x).end <= Math.Max(end, start + 1))
                      .OrderBy(x => of(x).start).ToList();
        }

        public IEnumerator GetEnumerator() { return Characters.GetEnumerator(); }
        public override string ToString() { return Text; }
    }

    /// <summary>The selection of a document's window: a live range that Range.Select moves.</summary>
    public partial class Selection : Range
    {
        internal Selection(Story story, int start, int end) : base(story, start, end) { }
        public Range Range => new Range(story, start, end);
        public void TypeText(string Text)
        {
            // typed into a form field: the text becomes (part of) its result
            var into = Document.FormFieldList.Where(f => f.range.story == story && f.range.start <= start && end <= f.range.end)
                               .Select(f => new { f.range, s = f.range.start, tail = f.range.end - end }).ToList();
            story.RemoveContent(start, end);
            int p = story.Insert(start, Text, this);
            start = end = p + Wd.Marks(Text).Length;
            foreach (var x in into) { x.range.start = x.s; x.range.end = end + x.tail; }
        }
        public void TypeParagraph() { TypeText("\r"); }
    }

    // ------------------------------------------------------------------ Font, ParagraphFormat

    public partial class Font
    {
        readonly Range r;
        internal Font(Range r) { this.r = r; }
        const int Undef = (int)WdConstants.wdUndefined;
        int Tri(string key) { var v = r.GetChar(key, false); return v == null ? Undef : Wd.Tri((bool)v); }
        void Tri(string key, int value)
        {
            bool b = value == (int)WdConstants.wdToggle ? Tri(key) != -1 : value != 0;
            r.SetChar(key, b);
        }
        public int Bold { get { return Tri("Bold"); } set { Tri("Bold", value); } }
        public int Italic { get { return Tri("Italic"); } set { Tri("Italic", value); } }
        public int Subscript { get { return Tri("Subscript"); } set { Tri("Subscript", value); if (value != 0) r.SetChar("Superscript", false); } }
        public int Hidden { get { return Tri("Hidden"); } set { Tri("Hidden", value); } }
        /// <summary>
        /// An unset size reads 11 and an unset name reads "Calibri", whatever the paragraph or
        /// character style says, because text formatting here never consults a style's own Font.
        /// Word reports the size and font that the applied styles give.
        /// </summary>
        public float Size { get { var v = r.GetChar("Size", 11f); return v == null ? Undef : Convert.ToSingle(v); } set { r.SetChar("Size", value); } }
        public string Name { get { return (string)r.GetChar("Name", "Calibri") ?? ""; } set { r.SetChar("Name", value); } }
    }

    public partial class ParagraphFormat
    {
        readonly Range r;
        internal ParagraphFormat(Range r) { this.r = r; }
        /// <summary>A measure in points over the paragraphs: one value, or wdUndefined when they differ.</summary>
        float Points(string key, float fallback) { var v = r.GetPara(key, fallback); return v == null ? (float)WdConstants.wdUndefined : Convert.ToSingle(v); }
        public WdParagraphAlignment Alignment
        {
            get { var v = r.GetPara("Alignment", WdParagraphAlignment.wdAlignParagraphLeft); return v == null ? (WdParagraphAlignment)WdConstants.wdUndefined : (WdParagraphAlignment)v; }
            set { r.SetPara("Alignment", value); }
        }
    }

    // ------------------------------------------------------------------ Paragraphs, Characters

    public partial class Paragraphs : IEnumerable
    {
        internal readonly List<Paragraph> list;
        internal readonly Range owner;
        internal Paragraphs(Range r)
        {
            owner = r;
            list = r.story.ParagraphSpans()
                .Where(p => (p[1] > r.start && p[0] < r.end) || (r.start == r.end && p[0] <= r.start && r.start < p[1]))
                .Select(p => new Paragraph(new Range(r.story, p[0], p[1]))).ToList();
        }
        public int Count => list.Count;
        public Paragraph this[int Index] => Wd.Item(list, Index);
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public partial class Paragraph
    {
        internal Paragraph(Range r) { Range = r; }
        public Range Range { get; }
        public ParagraphFormat Format => Range.ParagraphFormat;
    }

    /// <summary>Single characters of a range, each a Range.</summary>
    public partial class Characters : IEnumerable
    {
        readonly Range r;
        internal Characters(Range r) { this.r = r; }
        public int Count => r.end - r.start;
        public Range this[int Index] => Index >= 1 && Index <= Count ? new Range(r.story, r.start + Index - 1, r.start + Index) : throw Wd.NoMember();
        public IEnumerator GetEnumerator() { for (int i = 1; i <= Count; i++) yield return this[i]; }
    }

    // ------------------------------------------------------------------ Tables

    public partial class Tables : IEnumerable
    {
        internal readonly List<Table> list;
        internal Tables(List<Table> list) { this.list = list; }
        public int Count => list.Count;
        public Table this[int Index] => Wd.Item(list, Index);
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    /// <summary>A table: a sticky range of its story and the number of cells of each row; cells are found by
    /// their "\r\a" marks.</summary>
    public partial class Table
    {
        internal readonly Range range;
        internal readonly List<int> RowCells = new List<int>();
        internal Table(Range r) { range = r; }

        public Range Range => new Range(range.story, range.start, range.end);
        public Rows Rows => new Rows(this);
        public Columns Columns => new Columns(this);

        /// <summary>Cells by row: [start, end) including the "\r\a" mark; row end marks left out.</summary>
        internal List<List<int[]>> Layout()
        {
            var T = range.story.T; var rows = new List<List<int[]>>(); int p = range.start;
            foreach (int n in RowCells)
            {
                var row = new List<int[]>();
                for (int c = 0; c <= n; c++)
                {
                    int m = p;
                    while (m < range.end - 1 && !(T[m] == '\r' && T[m + 1] == '\a')) m++;
                    if (c < n) row.Add(new[] { p, m + 2 }); else row.Add(new[] { p, m + 2, 1 });
                    p = m + 2;
                }
                rows.Add(row);
            }
            return rows;
        }
        internal IEnumerable<Cell> AllCells()
        {
            var l = Layout();
            for (int r = 0; r < l.Count; r++)
                for (int c = 0; c < l[r].Count - 1; c++) yield return new Cell(this, r + 1, c + 1, l[r][c]);
        }
        internal Cell CellAt(int pos) { return AllCells().FirstOrDefault(c => c.range.start <= pos && pos < c.range.end); }

        public Cell Cell(int Row, int Column)
        {
            var l = Layout();
            if (Row < 1 || Row > l.Count || Column < 1 || Column > l[Row - 1].Count - 1)
                throw Wd.NoMember(unchecked((int)0x800A1735));
            return new Cell(this, Row, Column, l[Row - 1][Column - 1]);
        }
    }

    public partial class Rows : IEnumerable
    {
        readonly Table t;
        internal Rows(Table t) { this.t = t; }
        public int Count => count >= 0 ? count : t.RowCells.Count;   // a range's rows: count from first
        public Row this[int Index] => Index >= 1 && Index <= Count ? new Row(t, first + Index - 1) : throw Wd.NoMember();
        public IEnumerator GetEnumerator() { for (int i = 1; i <= Count; i++) yield return this[i]; }
    }

    public partial class Row
    {
        readonly Table t;
        internal readonly Range range;
        internal Row(Table t, int index)
        {
            this.t = t; Index = index;
            var row = t.Layout()[index - 1];
            range = new Range(t.range.story, row[0][0], row[row.Count - 1][1]);
        }
        public int Index { get; }
        public Range Range => range;
        public Cells Cells => new Cells(t.AllCells().Where(c => c.RowIndex == Index).ToList());
    }

    public partial class Columns : IEnumerable
    {
        readonly Table t;
        internal Columns(Table t) { this.t = t; }
        public int Count => t.RowCells.Count == 0 ? 0 : t.RowCells.Max();
        public Column this[int Index] => Index >= 1 && Index <= Count ? new Column(t, Index) : throw Wd.NoMember();
        public IEnumerator GetEnumerator() { for (int i = 1; i <= Count; i++) yield return this[i]; }
    }

    public partial class Column
    {
        readonly Table t;
        internal Column(Table t, int index) { this.t = t; Index = index; }
        public int Index { get; }
        public Cells Cells => new Cells(t.AllCells().Where(c => c.ColumnIndex == Index).ToList());
    }

    public partial class Cells : IEnumerable
    {
        readonly List<Cell> list;
        internal Cells(List<Cell> list) { this.list = list; }
        public int Count => list.Count;
        public Cell this[int Index] => Wd.Item(list, Index);
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public partial class Cell
    {
        internal readonly Table table;
        internal readonly Range range;
        internal Cell(Table t, int row, int col, int[] span) { table = t; RowIndex = row; ColumnIndex = col; range = new Range(t.range.story, span[0], span[1]); }
        public int RowIndex { get; }
        public int ColumnIndex { get; }
        /// <summary>The cell's text with its end-of-cell mark "\r\a".</summary>
        public Range Range => range;
        public void Select() { range.Select(); }
    }

    // ------------------------------------------------------------------ Bookmarks

    public partial class Bookmarks : IEnumerable
    {
        readonly Document doc;
        internal Bookmarks(Document doc) { this.doc = doc; }
        IEnumerable<Bookmark> Visible => doc.BookmarkList.Where(b => !b.Name.StartsWith("_")).OrderBy(b => b.Range.Start);
        public int Count => Visible.Count();
        public Bookmark this[object Index]
        {
            get
            {
                var b = Index is string s ? doc.BookmarkList.FirstOrDefault(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase))
                                          : Visible.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
                return b ?? (Index is string p ? Predefined(p) : null) ?? throw Wd.NoMember();
            }
        }
        public bool Exists(string Name) { return doc.BookmarkList.Any(x => string.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)); }
        public Bookmark Add(string Name, [Optional] ref object Range)
        {
            var r = Range as Range ?? doc.ActiveWindow.Selection.Range;
            if (!ValidName(Name)) throw Wd.Error("Der Textmarkenname ist ungültig.", unchecked((int)0x800A16C4));
            doc.BookmarkList.RemoveAll(x => string.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase));
            var b = new Bookmark(Name, new Range(r.story, r.start, r.end));
            doc.BookmarkList.Add(b);
            doc.Saved = false;
            return b;
        }
        public IEnumerator GetEnumerator() { return Visible.ToList().GetEnumerator(); }
    }

    public partial class Bookmark
    {
        internal Bookmark(string name, Range r) { Name = name; Range = r; }
        public string Name { get; }
        /// <summary>The live range the bookmark marks (moves with the text).</summary>
        public Range Range { get; }
        public int Start => Range.Start;
        public int End { get { return Range.End; } set { Range.End = value; } }
    }

    // ------------------------------------------------------------------ reading and writing .docx

    /// <summary>Reads a WordprocessingML package into the story model and writes the model back.</summary>
    internal static class DocxIO
    {
        internal static void Read(Document d, byte[] bytes)
        {
            d.Source = bytes;
            var st = d.Main;
            st.Reset("");
            using (var ms = new MemoryStream(bytes, false))
            using (var pkg = WordprocessingDocument.Open(ms, false))
            {
                var main = pkg.MainDocumentPart;
                var names = new Dictionary<string, string>();
                foreach (var s in main.StyleDefinitionsPart?.Styles?.Elements<W.Style>() ?? Enumerable.Empty<W.Style>())
                {
                    string id = s.StyleId?.Value, name = Wd.LocalName(s.StyleName?.Val?.Value ?? id);
                    if (id == null) continue;
                    names[id] = name;
                    if (s.Type?.Value == W.StyleValues.Paragraph && !d.StyleIds.ContainsKey(name)) d.StyleIds[name] = id;
                    if (s.Default?.Value == true && s.Type?.Value == W.StyleValues.Paragraph) names[""] = name;
                }
                var body = main.Document.Body;
                var marks = new Dictionary<string, Tuple<string, int>>();
                var ctx = new Reader { d = d, st = st, names = names, marks = marks };
                foreach (var e in body.ChildElements) ctx.Block(e);
                if (st.Length == 0 || st.T[st.Length - 1] != '\r') ctx.Mark(null);
                d.SectPr = body.GetFirstChild<W.SectionProperties>()?.CloneNode(true);
                foreach (var x in WordExtension.All) x.Opened(d, pkg);
            }
        }

        class Reader
        {
            internal Document d; internal Story st; internal Dictionary<string, string> names;
            internal Dictionary<string, Tuple<string, int>> marks;

            bool Ext(OpenXmlElement e) { foreach (var x in WordExtension.All) if (x.ReadElement(d, st, e)) return true; return false; }

            internal void Block(OpenXmlElement e)
            {
                if (e is W.SectionProperties || Ext(e)) return;
                if (e is W.Paragraph p) Para(p);
                else if (e is W.Table t) Tab(t);
                else Inline(e, null);
            }

            internal void Mark(W.Paragraph p)
            {
                var f = new Fmt();
                var pp = p?.ParagraphProperties;
                string sid = pp?.ParagraphStyleId?.Val?.Value ?? "";
                f.P["Style"] = names.TryGetValue(sid, out var n) ? n : (sid == "" ? "Standard" : sid);
                var jc = pp?.Justification?.Val?.Value;
                if (jc == W.JustificationValues.Center) f.P["Alignment"] = WdParagraphAlignment.wdAlignParagraphCenter;
                else if (jc == W.JustificationValues.Right) f.P["Alignment"] = WdParagraphAlignment.wdAlignParagraphRight;
                else if (jc == W.JustificationValues.Both) f.P["Alignment"] = WdParagraphAlignment.wdAlignParagraphJustify;
                if (int.TryParse(pp?.Indentation?.Left?.Value, out int left)) f.P["LeftIndent"] = left / 20f;
                st.T.Append('\r'); st.F.Add(f);
            }

            void Para(W.Paragraph p)
            {
                foreach (var e in p.ChildElements) if (!(e is W.ParagraphProperties)) Inline(e, null);
                Mark(p);
            }

            void Tab(W.Table t)
            {
                int start = st.Length; var cells = new List<int>();
                foreach (var tr in t.Elements<W.TableRow>())
                {
                    int n = 0;
                    foreach (var tc in tr.Elements<W.TableCell>())
                    {
                        n++;
                        foreach (var e in tc.ChildElements) if (!(e is W.TableCellProperties)) Block(e);
                        if (st.Length == 0 || st.T[st.Length - 1] != '\r') Mark(null);
                        st.T.Append('\a'); st.F.Add(new Fmt());
                    }
                    var rowMark = new Fmt(); rowMark.P["Style"] = st.F[st.Length - 2].P.TryGetValue("Style", out var s) ? s : "Standard";
                    st.T.Append("\r\a"); st.F.Add(rowMark); st.F.Add(new Fmt());
                    cells.Add(n);
                }
                var table = new Table(new Range(st, start, st.Length) { Sticky = true });
                table.RowCells.AddRange(cells);
                st.TableList.Add(table);
            }

            internal void Inline(OpenXmlElement e, Fmt f)
            {
                if (Ext(e)) return;
                switch (e)
                {
                    case W.Run r:
                        var rf = RunFmt(r.RunProperties);
                        foreach (var c in r.ChildElements)
                        {
                            if (c is W.Text t) st.Append(t.Text, rf);
                            else if (c is W.TabChar) st.Append("\t", rf);
                            else if (c is W.Break || c is W.CarriageReturn) st.Append("\v", rf);
                            else if (!(c is W.RunProperties)) Inline(c, rf);
                        }
                        break;
                    case W.BookmarkStart bs:
                        marks[bs.Id?.Value ?? ""] = Tuple.Create(bs.Name?.Value, st.Length);
                        break;
                    case W.BookmarkEnd be:
                        if (marks.TryGetValue(be.Id?.Value ?? "", out var m) && m.Item1 != null && m.Item1 != "_GoBack")
                            d.BookmarkList.Add(new Bookmark(m.Item1, new Range(st, m.Item2, st.Length)));
                        break;
                    case W.DeletedRun _: case W.FieldCode _: case W.ProofError _: break;
                    case W.Paragraph p: Para(p); break;
                    case W.Table tb: Tab(tb); break;
                    default:
                        foreach (var c in e.ChildElements) if (!(c is W.SdtProperties) && !(c is W.SdtEndCharProperties)) Inline(c, f);
                        break;
                }
            }

            static bool On(W.OnOffType o) { return o != null && (o.Val == null || o.Val.Value); }

            Fmt RunFmt(W.RunProperties rp)
            {
                // Only bold, italic, hidden, sub- and superscript, size, the ASCII font name and
                // the character style are read from a run. Colour, underline, highlighting and
                // every other run property are dropped. Because Write rebuilds the body from the
                // story, they are also missing after a save, whereas Word keeps them all.
                var f = new Fmt();
                if (rp == null) return f;
                if (rp.Bold != null) f.C["Bold"] = On(rp.Bold);
                if (rp.Italic != null) f.C["Italic"] = On(rp.Italic);
                if (rp.Vanish != null) f.C["Hidden"] = On(rp.Vanish);
                if (rp.VerticalTextAlignment?.Val?.Value == W.VerticalPositionValues.Subscript) f.C["Subscript"] = true;
                if (rp.VerticalTextAlignment?.Val?.Value == W.VerticalPositionValues.Superscript) f.C["Superscript"] = true;
                if (float.TryParse(rp.FontSize?.Val?.Value, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out float hp)) f.C["Size"] = hp / 2f;
                if (rp.RunFonts?.Ascii?.Value != null) f.C["Name"] = rp.RunFonts.Ascii.Value;
                if (rp.RunStyle?.Val?.Value != null) f.C["Style"] = names.TryGetValue(rp.RunStyle.Val.Value, out var n) ? n : rp.RunStyle.Val.Value;
                return f;
            }
        }

        /// <summary>Writes the document to path: the package read (or a new one), with its body made from the main story.</summary>
        internal static void Write(Document d, string path)
        {
            string ext = Path.GetExtension(path).ToLowerInvariant();
            var type = ext == ".docm" ? WordprocessingDocumentType.MacroEnabledDocument
                     : ext == ".dotx" ? WordprocessingDocumentType.Template
                     : ext == ".dotm" ? WordprocessingDocumentType.MacroEnabledTemplate : WordprocessingDocumentType.Document;
            var ms = new MemoryStream();
            if (d.Source != null) ms.Write(d.Source, 0, d.Source.Length);
            using (var pkg = d.Source != null ? WordprocessingDocument.Open(ms, true) : WordprocessingDocument.Create(ms, type))
            {
                if (d.Source != null && pkg.DocumentType != type && !(ext == ".doc" || ext == "")) pkg.ChangeDocumentType(type);
                var main = pkg.MainDocumentPart ?? pkg.AddMainDocumentPart();
                if (main.Document == null) main.Document = new W.Document();
                var stylesPart = main.StyleDefinitionsPart ?? main.AddNewPart<StyleDefinitionsPart>();
                if (stylesPart.Styles == null) stylesPart.Styles = new W.Styles();
                // The body is built anew from the main story alone. Elements the model does not
                // hold are not in the saved file: pictures, hyperlinks, comments, deleted
                // revisions, and the codes of fields read from the file. Edits to header and
                // footer stories are not written either, since their parts stay as read. Word
                // saves the whole document.
                var body = new W.Body();
                new Writer { d = d, st = d.Main, styles = stylesPart.Styles }.Story(body);
                if (d.SectPr != null) body.Append(d.SectPr.CloneNode(true));
                main.Document.Body = body;
                foreach (var x in WordExtension.All) x.Saving(d, pkg);
                main.Document.Save();
                stylesPart.Styles.Save();
            }
            File.WriteAllBytes(path, ms.ToArray());
            d.Source = ms.ToArray();
        }

        class Writer
        {
            internal Document d; internal Story st; internal W.Styles styles;
            Dictionary<int, List<OpenXmlElement>> at;

            string StyleId(string name, bool para = true)
            {
                if (name == null) return null;
                if (d.StyleIds.TryGetValue(name, out var id)) return id;
                id = new string(name.Where(char.IsLetterOrDigit).ToArray());
                if (id == "") id = "S" + d.StyleIds.Count;
                if (!styles.Elements<W.Style>().Any(s => s.StyleId == id))
                    styles.Append(new W.Style(new W.StyleName { Val = name }) { StyleId = id, Type = para ? W.StyleValues.Paragraph : W.StyleValues.Character, CustomStyle = true });
                d.StyleIds[name] = id;
                return id;
            }

            internal void Story(W.Body body)
            {
                at = new Dictionary<int, List<OpenXmlElement>>();
                int id = 0;
                foreach (var b in d.BookmarkList.Where(x => x.Range.story == st))
                {
                    string n = (id++).ToString();
                    Put(b.Range.Start, new W.BookmarkStart { Id = n, Name = b.Name });
                    Put(b.Range.End, new W.BookmarkEnd { Id = n });
                }
                int p = 0;
                foreach (var t in st.TableList.OrderBy(x => x.range.start))
                {
                    Paragraphs(body, p, t.range.start);
                    // Every table is written with the TableGrid style, automatic width and single
                    // borders on all sides. This ignores the Borders, padding, row and cell
                    // properties that were set, whereas Word stores each table's own formatting.
                    var tbl = new W.Table(new W.TableProperties(new W.TableStyle { Val = "TableGrid" }, new W.TableWidth { Type = W.TableWidthUnitValues.Auto, Width = "0" },
                        new W.TableBorders(new W.TopBorder { Val = W.BorderValues.Single, Size = 4 }, new W.LeftBorder { Val = W.BorderValues.Single, Size = 4 },
                            new W.BottomBorder { Val = W.BorderValues.Single, Size = 4 }, new W.RightBorder { Val = W.BorderValues.Single, Size = 4 },
                            new W.InsideHorizontalBorder { Val = W.BorderValues.Single, Size = 4 }, new W.InsideVerticalBorder { Val = W.BorderValues.Single, Size = 4 })));
                    foreach (var row in t.Layout())
                    {
                        var tr = new W.TableRow();
                        for (int c = 0; c < row.Count - 1; c++)
                        {
                            var tc = new W.TableCell();
                            Paragraphs(tc, row[c][0], row[c][1] - 1);
                            tr.Append(tc);
                        }
                        tbl.Append(tr);
                    }
                    body.Append(tbl);
                    p = t.range.end;
                }
                Paragraphs(body, p, st.Length);
            }

            void Put(int pos, OpenXmlElement e) { if (!at.TryGetValue(pos, out var l)) at[pos] = l = new List<OpenXmlElement>(); l.Add(e); }

            /// <summary>Paragraphs of [a, b): each ends with "\r" (a cell's "\a" is left out by the caller).</summary>
            void Paragraphs(OpenXmlElement parent, int a, int b)
            {
                int s = a;
                for (int i = a; i < b; i++)
                {
                    if (st.T[i] != '\r') continue;
                    parent.Append(Para(s, i));
                    s = i + 1;
                }
                if (s < b) parent.Append(Para(s, b));
            }

            W.Paragraph Para(int a, int mark)
            {
                var p = new W.Paragraph();
                var pf = mark < st.Length ? st.F[mark].P : new Dictionary<string, object>();
                var pp = new W.ParagraphProperties();
                if (pf.TryGetValue("Style", out var sty) && sty is string sn && sn != "Standard") pp.ParagraphStyleId = new W.ParagraphStyleId { Val = StyleId(sn) };
                if (pf.TryGetValue("Alignment", out var al) && al is WdParagraphAlignment a2 && a2 != WdParagraphAlignment.wdAlignParagraphLeft)
                    pp.Justification = new W.Justification { Val = a2 == WdParagraphAlignment.wdAlignParagraphCenter ? W.JustificationValues.Center : a2 == WdParagraphAlignment.wdAlignParagraphRight ? W.JustificationValues.Right : W.JustificationValues.Both };
                if (pf.TryGetValue("LeftIndent", out var li)) pp.Indentation = new W.Indentation { Left = ((int)(Convert.ToSingle(li) * 20)).ToString() };
                if (pp.HasChildren) p.Append(pp);
                W.Run run = null; Fmt runFmt = null;
                for (int i = a; i < mark; i++)
                {
                    if (at.TryGetValue(i, out var l)) { p.Append(l.Select(x => x.CloneNode(true))); run = null; }
                    char ch = st.T[i];
                    if (ch == '\a') continue;
                    if (run == null || !Fmt.SameC(runFmt, st.F[i])) { runFmt = st.F[i]; run = new W.Run(); var rp = RunProps(runFmt); if (rp != null) run.Append(rp); p.Append(run); }
                    if (ch == '\t') run.Append(new W.TabChar());
                    else if (ch == '\v' || ch == '\n') run.Append(new W.Break());
                    else if (run.LastChild is W.Text t) t.Text += ch;
                    else run.Append(new W.Text(ch.ToString()) { Space = SpaceProcessingModeValues.Preserve });
                }
                if (at.TryGetValue(mark, out var end) && mark < st.Length) p.Append(end.Select(x => x.CloneNode(true)));
                return p;
            }

            W.RunProperties RunProps(Fmt f)
            {
                var rp = new W.RunProperties();
                if (f.C.TryGetValue("Style", out var cs) && cs is string csn) rp.RunStyle = new W.RunStyle { Val = StyleId(csn, false) };
                if (f.C.TryGetValue("Name", out var n)) rp.RunFonts = new W.RunFonts { Ascii = n.ToString(), HighAnsi = n.ToString() };
                if (Wd.True(f.C.TryGetValue("Bold", out var b) ? b : false)) rp.Bold = new W.Bold();
                if (Wd.True(f.C.TryGetValue("Italic", out var i) ? i : false)) rp.Italic = new W.Italic();
                if (Wd.True(f.C.TryGetValue("Hidden", out var h) ? h : false)) rp.Vanish = new W.Vanish();
                if (f.C.TryGetValue("Size", out var sz)) rp.FontSize = new W.FontSize { Val = ((int)Math.Round(Convert.ToSingle(sz) * 2)).ToString() };
                if (Wd.True(f.C.TryGetValue("Subscript", out var sub) ? sub : false)) rp.VerticalTextAlignment = new W.VerticalTextAlignment { Val = W.VerticalPositionValues.Subscript };
                else if (Wd.True(f.C.TryGetValue("Superscript", out var sup) ? sup : false)) rp.VerticalTextAlignment = new W.VerticalTextAlignment { Val = W.VerticalPositionValues.Superscript };
                return rp.HasChildren ? rp : null;
            }
        }
    }

    // ------------------------------------------------------------------ the Word window

    /// <summary>The plain Word window: shown while Application.Visible is true, titled by Caption, it lists the
    /// active document's text and keeps it current (a timer watches the change counter).</summary>
    internal partial class WordWindow : WinForms.Form
    {
        readonly Application app;
        readonly WinForms.TextBox box = new WinForms.TextBox { Multiline = true, ReadOnly = true, Dock = WinForms.DockStyle.Fill, ScrollBars = WinForms.ScrollBars.Both, WordWrap = false, BackColor = System.Drawing.Color.White };
        readonly WinForms.Timer timer = new WinForms.Timer { Interval = 300 };
        int shown = -1;
        internal bool quitting;

        internal WordWindow(Application app)
        {
            this.app = app;
            Size = new System.Drawing.Size(640, 480);
            StartPosition = WinForms.FormStartPosition.Manual;
            Location = new System.Drawing.Point(420, 40);
            box.Font = new System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 10f);
            Controls.Add(box);
            Controls.Add(SelectionBar());
            timer.Tick += (s, e) => { if (shown != Application.Changes) Sync(); };
            timer.Start();
            FormClosing += (s, e) =>
            {
                if (quitting || e.CloseReason != WinForms.CloseReason.UserClosing) return;
                e.Cancel = true;
                try { object save = WdSaveOptions.wdPromptToSaveChanges, m = Missing.Value; app.Quit(ref save, ref m, ref m); }
                catch (COMException) { }
            };
        }

        protected override void Dispose(bool disposing) { if (disposing) timer.Dispose(); base.Dispose(disposing); }

        internal void Sync()
        {
            shown = Application.Changes;
            Text = app.Caption;
            WindowState = app.WindowState == WdWindowState.wdWindowStateMaximize ? WinForms.FormWindowState.Maximized
                        : app.WindowState == WdWindowState.wdWindowStateMinimize ? WinForms.FormWindowState.Minimized : WinForms.FormWindowState.Normal;
            var lines = new List<string>();
            var d = app.active;
            if (d != null) Describe(d, lines);
            string text = string.Join("\r\n", lines);
            if (box.Text != text) box.Text = text;
            ShowSelection();
        }

        /// <summary>The document as lines: name, then each paragraph ([style] unless Standard, *bold*, /italic/, _{sub}, ^{super}),
        /// table rows with cells tab-separated; then what the extensions add.</summary>
        internal static void Describe(Document d, List<string> lines)
        {
            lines.Add("== " + d.Name + (d.Saved ? "" : " *") + " ==");
            var st = d.Main;
            int p = 0;
            foreach (var t in st.TableList.OrderBy(x => x.range.start))
            {
                Paras(st, p, t.range.start, lines);
                foreach (var row in t.Layout())
                    lines.Add(string.Join("\t", row.Take(row.Count - 1).Select(c => Marked(st, c[0], c[1] - 2).Replace("\r", " / "))));
                p = t.range.end;
            }
            Paras(st, p, st.Length, lines);
            foreach (var x in WordExtension.All) x.Describe(d, lines);
        }

        static void Paras(Story st, int a, int b, List<string> lines)
        {
            int s = a;
            for (int i = a; i < b; i++)
            {
                if (st.T[i] != '\r') continue;
                string style = st.F[i].P.TryGetValue("Style", out var v) ? v as string : null;
                lines.Add((style != null && style != "Standard" ? "[" + style + "] " : "") + Marked(st, s, i));
                s = i + 1;
            }
            if (s < b) lines.Add(Marked(st, s, b));
        }

        static string Marked(Story st, int a, int b)
        {
            var sb = new StringBuilder();
            string open = "";
            for (int i = a; i <= b; i++)
            {
                string now = "";
                if (i < b)
                {
                    var c = st.F[i].C;
                    if (Wd.True(c.TryGetValue("Bold", out var x) ? x : false)) now += "*";
                    if (Wd.True(c.TryGetValue("Italic", out x) ? x : false)) now += "/";
                    if (Wd.True(c.TryGetValue("Subscript", out x) ? x : false)) now += "_";
                    else if (Wd.True(c.TryGetValue("Superscript", out x) ? x : false)) now += "^";
                }
                if (now != open)
                {
                    for (int k = open.Length - 1; k >= 0; k--) sb.Append(open[k] == '_' || open[k] == '^' ? "}" : open[k].ToString());
                    foreach (char k in now) sb.Append(k == '_' ? "_{" : k == '^' ? "^{" : k.ToString());
                    open = now;
                }
                if (i < b && !FieldCodeAt(st, i)) { char ch = st.T[i]; sb.Append(ch == '\a' ? "" : ch == '\v' ? " | " : ch.ToString()); }
            }
            return sb.ToString();
        }
    }

    /// <summary>What a click and keys do in Word: the user puts the selection (a paragraph of the active document,
    /// table cells and form fields included, and a span of its shown characters; length 0 is the cursor) and types
    /// at it. The window shows where the selection is.</summary>
    internal partial class WordWindow
    {
        readonly WinForms.ComboBox paragraphs = new WinForms.ComboBox { Name = "paragraphs", DropDownStyle = WinForms.ComboBoxStyle.DropDownList, Width = 200 };
        readonly WinForms.TextBox from = new WinForms.TextBox { Name = "from", Width = 50, Text = "0" };
        readonly WinForms.TextBox length = new WinForms.TextBox { Name = "length", Width = 50, Text = "0" };
        readonly WinForms.TextBox typing = new WinForms.TextBox { Name = "typing", Width = 160 };
        readonly WinForms.Label selection = new WinForms.Label { Name = "selection", AutoSize = true };

        WinForms.Control SelectionBar()
        {
            var bar = new WinForms.FlowLayoutPanel { Name = "selectionBar", Dock = WinForms.DockStyle.Bottom, AutoSize = true };
            var select = new WinForms.Button { Name = "select", Text = "Markieren", AutoSize = true };
            var type = new WinForms.Button { Name = "type", Text = "Tippen", AutoSize = true };
            paragraphs.SelectionChangeCommitted += (s, e) => { from.Text = Shown(ParagraphSpan()).Count.ToString(); length.Text = "0"; };
            select.Click += (s, e) =>
            {
                if (paragraphs.SelectedIndex < 0 || app.active == null) return;
                var span = ParagraphSpan();
                int k = Number(from), n = Number(length), a = At(span, k);
                Choose(a, n == 0 ? a : At(span, k + n));
            };
            type.Click += (s, e) => { if (app.active == null) return; app.Selection.TypeText(typing.Text); app.OnSelectionChange(); };
            foreach (var c in new WinForms.Control[] { Caption("Absatz"), paragraphs, Caption("ab Zeichen"), from, Caption("Länge"), length, select, typing, type, selection })
                bar.Controls.Add(c);
            bar.SetFlowBreak(type, true);
            return bar;
        }

        static int Number(WinForms.TextBox t) => int.TryParse(t.Text, out int n) ? Math.Max(0, n) : 0;

        static WinForms.Label Caption(string text) => new WinForms.Label { Text = text + ":", AutoSize = true, Margin = new WinForms.Padding(3, 6, 0, 0) };

        /// <summary>Puts the selection of the active document on [start, end) of its main text, as a click there does.</summary>
        internal void Choose(int start, int end)
        {
            new Range(app.active.Main, start, end).Select();
            app.OnSelectionChange();
        }

        void ListParagraphs()
        {
            int keep = paragraphs.SelectedIndex;
            paragraphs.Items.Clear();
            if (app.active == null) return;
            var st = app.active.Main;
            int n = 0;
            foreach (var p in st.ParagraphSpans())
                paragraphs.Items.Add(++n + ": " + new string(Shown(p).Take(40).Select(i => st.T[i]).ToArray()));
            if (keep < paragraphs.Items.Count) paragraphs.SelectedIndex = keep;
        }

        int[] ParagraphSpan() { var spans = app.active.Main.ParagraphSpans(); return spans[Math.Min(paragraphs.SelectedIndex, spans.Count - 1)]; }

        /// <summary>The positions of the characters the window shows in [span[0], span[1]): no marks, no field codes.</summary>
        List<int> Shown(int[] span)
        {
            var st = app.active.Main;
            var list = new List<int>();
            for (int i = span[0]; i < span[1]; i++)
                if (st.T[i] != '\r' && st.T[i] != '\a' && !FieldCodeAt(st, i)) list.Add(i);
            return list;
        }

        /// <summary>The position after k shown characters of the paragraph (past the ends of fields closing there).</summary>
        int At(int[] span, int k)
        {
            var shown = Shown(span);
            if (k <= 0 || shown.Count == 0) return span[0];
            int pos = shown[Math.Min(k, shown.Count) - 1] + 1;
            while (pos < span[1] && app.active.Main.T[pos] == Field.End) pos++;
            return pos;
        }

        void ShowSelection()
        {
            if (!paragraphs.DroppedDown) ListParagraphs();
            var sel = app.active?.ActiveWindow.Selection;
            if (sel == null || sel.story != app.active.Main) { selection.Text = ""; return; }
            var spans = sel.story.ParagraphSpans();
            int n = spans.FindIndex(p => p[1] > sel.start);
            if (n < 0) n = spans.Count - 1;
            int k = Shown(new[] { spans[n][0], sel.start }).Count;
            var marked = Shown(new[] { sel.start, sel.end });
            selection.Text = sel.start == sel.end ? $"Cursor: Absatz {n + 1}, nach Zeichen {k}"
                : $"Markierung: Absatz {n + 1}, Zeichen {k} bis {k + marked.Count}: »{new string(marked.Select(i => sel.story.T[i]).ToArray())}«";
        }
    }
}

// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), the members 001_Kap12 calls:
// inline OLE objects (InlineShapes.AddOLEObject, OLEFormat), WordArt shapes (Shapes.AddTextEffect,
// TextEffectFormat) and line spacing. An inline shape takes one character ("\u0001") of its story; a
// floating shape keeps an anchor in the paragraph it was added to. The Word window lists both.
namespace Microsoft.Office.Interop.Word
{
    public enum WdOLEVerb { wdOLEVerbPrimary = 0 }

    public enum WdLineSpacing { wdLineSpaceSingle = 0, wdLineSpaceAtLeast = 3 }

    public partial class ParagraphFormat
    {
        public WdLineSpacing LineSpacingRule
        {
            get { var v = r.GetPara("LineSpacingRule", WdLineSpacing.wdLineSpaceSingle); return v == null ? (WdLineSpacing)WdConstants.wdUndefined : (WdLineSpacing)v; }
            set { r.SetPara("LineSpacingRule", value); }
        }
        public float LineSpacing
        {
            get { return Points("LineSpacing", 12f); }
            set { r.SetPara("LineSpacing", value); }
        }
    }

    public partial class Document
    {
        internal readonly List<InlineShape> InlineShapeList = new List<InlineShape>();
        internal readonly List<Shape> ShapeList = new List<Shape>();
        public InlineShapes InlineShapes => Content.InlineShapes;
        public Shapes Shapes => new Shapes(this, ShapeList);
    }

    public partial class Range
    {
        public InlineShapes InlineShapes => new InlineShapes(this);
    }

    // ------------------------------------------------------------------ inline shapes, OLE objects

    public partial class InlineShapes : IEnumerable
    {
        readonly Range owner;
        internal InlineShapes(Range owner) { this.owner = owner; }

        // The inline shapes whose character lies in the range, in text order (deleted ones drop out).
        List<InlineShape> List => owner.Inside(owner.Document.InlineShapeList, s => s.range);
        public int Count => List.Count;
        public InlineShape this[int Index] => Wd.Item(List, Index);
        public IEnumerator GetEnumerator() { return List.GetEnumerator(); }

        /// <summary>An OLE object of ClassType, or made from FileName (embedded, or linked when LinkToFile),
        /// in place of Range (default: the start of this collection's range).</summary>
        public InlineShape AddOLEObject([Optional] ref object ClassType, [Optional] ref object FileName, [Optional] ref object LinkToFile,
            [Optional] ref object DisplayAsIcon, [Optional] ref object IconFileName, [Optional] ref object IconIndex,
            [Optional] ref object IconLabel, [Optional] ref object Range)
        {
            // DisplayAsIcon, IconFileName, IconIndex and IconLabel are ignored in this stub. Word
            // shows the object as an icon when DisplayAsIcon is true.
            var ole = new OLEFormat { Linked = Wd.Given(LinkToFile) && Wd.True(LinkToFile) };
            if (Wd.Given(FileName))
            {
                ole.SourceFullName = FileName.ToString();
                if (!File.Exists(ole.LocalPath)) throw Wd.Error("Die Datei wurde nicht gefunden. (" + ole.SourceFullName + ")", unchecked((int)0x800A1436));
                if (!ole.Linked) ole.Data = File.ReadAllBytes(ole.LocalPath);
                // The class type here comes from the file extension alone: .xlsx and .docx get
                // fixed class names and any other file gets "Package". Word takes the class from
                // the program registered for the file.
                string ext = Path.GetExtension(ole.SourceFullName).ToLowerInvariant();
                ole.ClassType = ext == ".xlsx" ? "Excel.Sheet.12" : ext == ".docx" ? "Word.Document.12" : "Package";
            }
            if (Wd.Given(ClassType)) ole.ClassType = ClassType.ToString();
            else if (ole.ClassType == null) throw Wd.Error("Der Klassentyp oder der Dateiname muss angegeben werden.");
            if (ole.ClassType.StartsWith("MSGraph.Chart", StringComparison.OrdinalIgnoreCase)) ole.Object = new Graph.Chart();
            return Insert(Range, ole, null);
        }

        /// <summary>A new inline shape: its character in place of Range (default: the start of this collection's range).</summary>
        InlineShape Insert(object Range, OLEFormat ole, Picture picture)
        {
            var at = Range as Range ?? new Range(owner.story, owner.start, owner.start);
            at.story.RemoveContent(at.start, at.end);
            int p = at.story.Insert(at.start, "\u0001", at);
            var shape = new InlineShape(new Range(at.story, p, p + 1), ole) { picture = picture };
            owner.Document.InlineShapeList.Add(shape);
            return shape;
        }
    }

    public partial class InlineShape
    {
        internal readonly Range range;
        internal InlineShape(Range range, OLEFormat ole) { this.range = range; OLEFormat = ole; }
        public Range Range => new Range(range.story, range.start, range.end);
        public OLEFormat OLEFormat { get; }
    }

    public partial class OLEFormat
    {
        internal string SourceFullName;
        internal bool Linked;
        internal byte[] Data;       // the embedded file's content
        internal string LocalPath => Wd.Local(SourceFullName);
        internal object server;
        public string ClassType { get; internal set; }

        /// <summary>The object of the server: a Graph chart, or the Excel workbook once the object is opened.</summary>
        public object Object
        {
            get { return server ?? throw Wd.Error("Das Objekt ist nicht aktiviert.", unchecked((int)0x800A1776)); }
            internal set { server = value; }
        }

        /// <summary>Any verb opens the object in its server: an Excel sheet is read from its data (or linked file).</summary>
        public void DoVerb([Optional] ref object VerbIndex)
        {
            // VerbIndex is ignored and no server program starts. Only an Excel sheet gets an
            // object, loaded from the embedded bytes or the linked file. An MSGraph chart already
            // has its object from AddOLEObject, and any other class keeps none, so Object still
            // throws afterwards. In Word the verb runs in the object's server application.
            if (server == null && ClassType.StartsWith("Excel.Sheet", StringComparison.OrdinalIgnoreCase))
                server = Excel.Workbooks.Load(Linked ? File.ReadAllBytes(LocalPath) : Data);
            Application.Changes++;
        }
    }

    // ------------------------------------------------------------------ floating shapes, WordArt

    public partial class Shapes : IEnumerable
    {
        readonly Document doc;
        readonly List<Shape> list;
        internal Shapes(Document doc, List<Shape> list) { this.doc = doc; this.list = list; }
        public int Count => list.Count;
        /// <summary>
        /// An index outside 1..Count throws ArgumentOutOfRangeException here, and a shape's name
        /// throws FormatException, instead of a COMException. Word also accepts a shape's name and
        /// reports a missing member as a COM error.
        /// </summary>
        public Shape this[object Index] => list[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() { return list.ToList().GetEnumerator(); }

        /// <summary>A WordArt shape anchored in the paragraph of Anchor (default: the first paragraph).</summary>
        public Shape AddTextEffect(MsoPresetTextEffect PresetTextEffect, string Text, string FontName, float FontSize,
            MsoTriState FontBold, MsoTriState FontItalic, float Left, float Top, [Optional] ref object Anchor)
        {
            var a = Anchor as Range ?? doc.Content;
            var shape = new Shape(doc, new Range(a.story, a.start, a.start) { Sticky = true })
            {
                Left = Left, Top = Top,
                TextEffect = new TextEffectFormat
                {
                    PresetTextEffect = PresetTextEffect, Text = Text, FontName = FontName, FontSize = FontSize,
                    FontBold = FontBold, FontItalic = FontItalic
                }
            };
            shape.TextEffect.doc = doc;
            list.Add(shape);
            doc.Saved = false;
            return shape;
        }
    }

    public partial class Shape
    {
        readonly Document doc;
        internal Shape(Document doc, Range anchor) { this.doc = doc; Anchor = anchor; }
        public Range Anchor { get; }
        public float Left { get; set; }
        public float Top { get; set; }
        public TextEffectFormat TextEffect { get; internal set; }
    }

    public partial class TextEffectFormat
    {
        internal Document doc;
        MsoPresetTextEffectShape shape = MsoPresetTextEffectShape.msoTextEffectShapePlainText;
        public MsoPresetTextEffect PresetTextEffect { get; set; }
        public MsoPresetTextEffectShape PresetShape
        {
            get { return shape; }
            set { shape = value; doc.Saved = false; }
        }
        public string Text { get; set; }
        public string FontName { get; set; }
        public float FontSize { get; set; }
        public MsoTriState FontBold { get; set; }
        public MsoTriState FontItalic { get; set; }
    }

    /// <summary>The Word window lists the OLE objects (with a chart's or sheet's data) and the WordArt shapes.</summary>
    sealed class ObjectLister : WordExtension
    {
        public override void Describe(Document doc, List<string> lines)
        {
            var paras = doc.Main.ParagraphSpans();
            int Para(Range r) => paras.FindIndex(p => r.start < p[1]) + 1;
            int n = 0;
            foreach (InlineShape s in doc.InlineShapes)
            {
                var ole = s.OLEFormat;
                if (ole == null) continue;   // a picture
                lines.Add($"[Objekt {++n} in Absatz {Para(s.range)}: {ole.ClassType}" +
                    (ole.SourceFullName == null ? "" : (ole.Linked ? ", verknüpft mit " : ", aus ") + ole.SourceFullName) + "]");
                string data = ole.server is Graph.Chart chart ? chart.Listing() : ole.server is Excel.Workbook book ? book.Listing() : "";
                lines.AddRange(data.Split(new[] { '\r' }, StringSplitOptions.RemoveEmptyEntries).Select(l => "    " + l));
            }
            n = 0;
            foreach (var s in doc.ShapeList.Where(x => x.TextEffect != null))   // not the pictures
            {
                var t = s.TextEffect;
                lines.Add($"[WordArt {++n} in Absatz {Para(s.Anchor)}: \"{t.Text}\" {t.PresetTextEffect}, {t.PresetShape}, " +
                    $"{t.FontName} {t.FontSize}{(t.FontBold != MsoTriState.msoFalse ? " fett" : "")}{(t.FontItalic != MsoTriState.msoFalse ? " kursiv" : "")}, " +
                    $"links {s.Left}, oben {s.Top}]");
            }
        }
    }
}

// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), added for 006: smart tags
// (Word.SmartTag with Name, Range and Delete, kept on live ranges) and the templates a document is based on.
namespace Microsoft.Office.Interop.Word
{
    public partial class Application
    {
        Template normal;
        /// <summary>Normal.dotm, the template of every document not made from another one.</summary>
        public Template NormalTemplate => normal ?? (normal = new Template(System.IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates", "Normal.dotm")));
    }

    public partial class Document
    {
        internal readonly List<SmartTag> SmartTagList = new List<SmartTag>();
        Template attached;

        public SmartTags SmartTags => new SmartTags(this, null);

        /// <summary>The template the document is based on (Normal.dotm unless made from another).</summary>
        public object AttachedTemplate =>
            attached ?? (TemplatePath != null ? attached = new Template(System.IO.Path.GetFullPath(TemplatePath)) : Application.NormalTemplate);
    }

    public partial class Template
    {
        internal Template(string fullName) { FullName = fullName; }
        public string FullName { get; }
        public string Path => System.IO.Path.GetDirectoryName(FullName);
        public bool Saved { get; set; } = true;
    }

    public partial class Range
    {
        /// <summary>The smart tags over the range.</summary>
        public SmartTags SmartTags => new SmartTags(Document, this);
    }

    /// <summary>Smart tags of a document or of a range, in text order.</summary>
    public partial class SmartTags : IEnumerable
    {
        readonly Document doc;
        readonly Range within;
        internal SmartTags(Document doc, Range within) { this.doc = doc; this.within = within; }

        List<SmartTag> Items => doc.SmartTagList
            .Where(t => within == null || (t.Range.story == within.story && (within.start == within.end
                ? t.Range.start <= within.start && within.start < t.Range.end
                : t.Range.start < within.end && within.start < t.Range.end)))
            .OrderBy(t => t.Range.start).ToList();

        public int Count => Items.Count;
        public SmartTag this[object Index] => Wd.Item(Items, Convert.ToInt32(Index));
        public IEnumerator GetEnumerator() { return Items.GetEnumerator(); }

        /// <summary>Marks Range (default: the selection) with the smart tag type Name ("namespace#tag").</summary>
        public SmartTag Add(string Name, [Optional] ref object Range, [Optional] ref object Properties)
        {
            var r = Range as Range ?? doc.ActiveWindow.Selection.Range;
            var t = new SmartTag(doc, Name, new Range(r.story, r.start, r.end));
            doc.SmartTagList.Add(t);
            Application.Changes++;
            return t;
        }
    }

    public partial class SmartTag
    {
        readonly Document doc;
        internal SmartTag(Document doc, string name, Range r) { this.doc = doc; Name = name; Range = r; }
        /// <summary>The smart tag type: namespace URI and tag name, "uri#name".</summary>
        public string Name { get; }
        /// <summary>The live range of the recognized text.</summary>
        public Range Range { get; }
        /// <summary>Removes the mark; the text stays.</summary>
        public void Delete() { doc.SmartTagList.Remove(this); Application.Changes++; }
    }
}

// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), the members 007_BspVSTOVB2008
// calls: content controls (read from w:sdt and written back, each on a live range), the XML schemas attached
// to a document (settings w:attachedSchema), the template a document is based on (w:attachedTemplate), the document's VSTO data cache (a custom XML part), Word's
// command bars with ExecuteMso "ViewDocumentActionsPane", the Document Actions task pane holding a
// customization's actions pane, the window's view type and the WindowSelectionChange event.
namespace Microsoft.Office.Interop.Word
{
    public enum WdViewType { wdPrintView = 3 }

    public delegate void ApplicationEvents4_WindowSelectionChangeEventHandler(Selection Sel);

    public partial class Application
    {
        CommandBars commandBars;

        /// <summary>Word's command bars: the built-in "Task Pane" bar (its first control focuses the task pane shown)
        /// and the toolbars customizations add; ExecuteMso runs "ViewDocumentActionsPane".</summary>
        public CommandBars CommandBars
        {
            get
            {
                if (commandBars != null) return commandBars;
                commandBars = new CommandBars();
                commandBars.Execute = id =>
                {
                    // Only this command id is known to the core. MailMergeCommands wraps Execute
                    // to add its mail-merge ids, and anything else throws. Word runs any built-in
                    // control id it has.
                    if (id != "ViewDocumentActionsPane") throw new System.Runtime.InteropServices.COMException("Der Befehl " + id + " ist nicht verfügbar.");
                    var pane = TaskPanes[WdTaskPanes.wdTaskPaneDocumentActions];
                    pane.Visible = !pane.Visible;
                };
                var taskPane = new CommandBar(commandBars, "Task Pane", true);
                taskPane.Controls.Add();
                taskPane.Controls[1].Focus = () =>
                {
                    var shown = PanesShown.FirstOrDefault(p => p.Content != null)?.Content;
                    var first = shown == null ? null : Selectable(shown).FirstOrDefault();
                    first?.Focus();
                };
                commandBars.List.Add(taskPane);
                return commandBars;
            }
        }

        static IEnumerable<WinForms.Control> Selectable(WinForms.Control c)
        {
            foreach (var child in c.Controls.Cast<WinForms.Control>().OrderBy(x => x.TabIndex))
            {
                if (child.CanSelect) yield return child;
                foreach (var x in Selectable(child)) yield return x;
            }
        }

        /// <summary>Raised when the selection of the active window moved (the Word window moves it where the user puts it).</summary>
        public event ApplicationEvents4_WindowSelectionChangeEventHandler WindowSelectionChange;
        internal void OnSelectionChange() { WindowSelectionChange?.Invoke(ActiveWindow.Selection); }
    }

    public partial class TaskPane
    {
        /// <summary>What the pane shows: for the Document Actions pane, a customization's actions pane.</summary>
        internal WinForms.Control Content;
    }

    public partial class View
    {
        WdViewType type = WdViewType.wdPrintView;
        public WdViewType Type { get { return type; } set { type = value; Application.Changes++; } }
    }

    public partial class Document
    {
        internal readonly List<ContentControl> ContentControlList = new List<ContentControl>();
        internal readonly List<XMLSchemaReference> SchemaList = new List<XMLSchemaReference>();
        /// <summary>The VSTO data cache kept in the document (member name -> value), null when it holds none.</summary>
        internal Dictionary<string, string> CachedData;
        /// <summary>Set once RemoveCustomization ran: the document keeps no cache any more.</summary>
        internal bool CustomizationRemoved;
        /// <summary>Runs just before the document is written (the data cache collects its members).</summary>
        internal event System.Action Writing;
        internal void OnWriting() { Writing?.Invoke(); }

        public XMLSchemaReferences XMLSchemaReferences => new XMLSchemaReferences(this);
    }

    /// <summary>A content control: its content is a live range (text typed at its start goes inside).</summary>
    public partial class ContentControl
    {
        internal ContentControl(string id, W.SdtProperties props) { ID = id; Props = props; }
        internal readonly W.SdtProperties Props;
        public string ID { get; }
        public string Tag => Props.GetFirstChild<W.Tag>()?.Val?.Value ?? "";
        public string Title => Props.GetFirstChild<W.SdtAlias>()?.Val?.Value ?? "";
        public Range Range { get; internal set; }
    }

    public partial class XMLSchemaReferences : IEnumerable
    {
        readonly Document doc;
        internal XMLSchemaReferences(Document doc) { this.doc = doc; }
        public int Count => doc.SchemaList.Count;
        public XMLSchemaReference this[object Index] => Wd.Item(doc.SchemaList, Convert.ToInt32(Index));
        public IEnumerator GetEnumerator() { return doc.SchemaList.ToList().GetEnumerator(); }
    }

    public partial class XMLSchemaReference
    {
        readonly Document doc;
        internal XMLSchemaReference(Document doc, string uri) { this.doc = doc; NamespaceURI = uri; }
        public string NamespaceURI { get; }
        public void Delete() { doc.SchemaList.Remove(this); doc.Saved = false; }
    }

    /// <summary>Reads and writes content controls, attached schemas and the data cache; lists them in the Word window.</summary>
    sealed class CustomizationPartsIO : WordExtension
    {
        const string Marker = "_CC";
        internal const string CacheNs = "urn:schemas-microsoft-com:vsto:cachedata";

        /// <summary>A run-level content control: the core reads its text; a hidden bookmark put around the content gives its range.</summary>
        public override bool ReadElement(Document doc, Story story, OpenXmlElement e)
        {
            // Only run-level content controls of the main text become ContentControl objects.
            // Block-level w:sdt elements around paragraphs or tables, and those in headers and
            // footers, are read as plain text. Word lists all of them in ContentControls.
            if (!(e is W.SdtRun sdt) || story != doc.Main) return false;
            string id = sdt.SdtProperties?.GetFirstChild<W.SdtId>()?.Val?.Value.ToString();
            var content = sdt.SdtContentRun;
            if (id == null || content == null) return false;
            content.PrependChild(new W.BookmarkStart { Id = Marker + id, Name = Marker + id });
            content.AppendChild(new W.BookmarkEnd { Id = Marker + id });
            doc.ContentControlList.Add(new ContentControl(id, (W.SdtProperties)sdt.SdtProperties.CloneNode(true)));
            return false;
        }

        public override void Opened(Document doc, WordprocessingDocument package)
        {
            foreach (var cc in doc.ContentControlList)
            {
                var mark = doc.BookmarkList.FirstOrDefault(b => b.Name == Marker + cc.ID);
                if (mark == null) continue;
                mark.Range.Sticky = true;
                cc.Range = mark.Range;
            }
            doc.ContentControlList.RemoveAll(cc => cc.Range == null);
            var settings = package.MainDocumentPart?.DocumentSettingsPart?.Settings;
            var template = settings?.GetFirstChild<W.AttachedTemplate>()?.Id?.Value;
            var link = template == null ? null : package.MainDocumentPart.DocumentSettingsPart.ExternalRelationships.FirstOrDefault(r => r.Id == template);
            if (link != null && link.Uri.IsAbsoluteUri && link.Uri.IsFile) doc.TemplatePath = link.Uri.LocalPath;
            foreach (var s in settings?.Elements<W.AttachedSchema>() ?? Enumerable.Empty<W.AttachedSchema>())
                doc.SchemaList.Add(new XMLSchemaReference(doc, s.Val?.Value ?? ""));
            foreach (var part in package.MainDocumentPart?.CustomXmlParts ?? Enumerable.Empty<CustomXmlPart>())
            {
                var root = Cache(part);
                if (root == null) continue;
                doc.CachedData = root.Elements(XName.Get("member", CacheNs)).ToDictionary(m => (string)m.Attribute("name"), m => m.Value);
            }
        }

        public override void Saving(Document doc, WordprocessingDocument package)
        {
            var main = package.MainDocumentPart;
            // content controls: the core wrote their hidden bookmarks; the runs between become the control again
            foreach (var start in main.Document.Body.Descendants<W.BookmarkStart>().Where(b => b.Name?.Value?.StartsWith(Marker) == true).ToList())
            {
                var cc = doc.ContentControlList.FirstOrDefault(c => Marker + c.ID == start.Name.Value);
                var end = start.ElementsAfter().OfType<W.BookmarkEnd>().FirstOrDefault(b => b.Id?.Value == start.Id?.Value);
                if (cc == null || end == null) continue;
                var inner = start.ElementsAfter().TakeWhile(x => x != end).ToList();
                var content = new W.SdtContentRun();
                foreach (var x in inner) { x.Remove(); content.Append(x); }
                if (!content.HasChildren) content.Append(new W.Run());
                start.InsertBeforeSelf(new W.SdtRun((W.SdtProperties)cc.Props.CloneNode(true), content));
                start.Remove();
                end.Remove();
            }
            // attached schemas: a deleted reference leaves the settings
            var settings = main.DocumentSettingsPart?.Settings;
            foreach (var s in settings?.Elements<W.AttachedSchema>().ToList() ?? new List<W.AttachedSchema>())
                if (!doc.SchemaList.Any(x => x.NamespaceURI == s.Val?.Value)) s.Remove();
            // the template the document is based on
            if (settings != null && doc.TemplatePath != null && settings.GetFirstChild<W.AttachedTemplate>() == null)
            {
                var rel = main.DocumentSettingsPart.AddExternalRelationship(
                    "http://schemas.openxmlformats.org/officeDocument/2006/relationships/attachedTemplate", new Uri(Path.GetFullPath(doc.TemplatePath)));
                settings.PrependChild(new W.AttachedTemplate { Id = rel.Id });
            }
            settings?.Save();
            // the data cache
            doc.OnWriting();
            foreach (var part in main.CustomXmlParts.ToList())
                if (Cache(part) != null) main.DeletePart(part);
            if (doc.CachedData == null) return;
            var xml = new XElement(XName.Get("cachedData", CacheNs),
                doc.CachedData.Select(kv => new XElement(XName.Get("member", CacheNs), new XAttribute("name", kv.Key), kv.Value)));
            var cache = main.AddCustomXmlPart(CustomXmlPartType.CustomXml);
            using (var ms = new MemoryStream())
            {
                new XDocument(xml).Save(ms);
                ms.Position = 0;
                cache.FeedData(ms);
            }
        }

        /// <summary>The part's root element when the part is the data cache, else null.</summary>
        static XElement Cache(CustomXmlPart part)
        {
            XElement root;
            using (var s = part.GetStream()) root = XDocument.Load(s).Root;
            return root?.Name == XName.Get("cachedData", CacheNs) ? root : null;
        }

        public override void Describe(Document doc, List<string> lines)
        {
            foreach (var cc in doc.ContentControlList)
                lines.Add("Inhaltssteuerelement " + (cc.Title != "" ? cc.Title : cc.Tag) + " (" + cc.ID + "): \"" + cc.Range.Text + "\""
                    + (cc.Range.Text.Length > 0 && cc.Range.Font.Hidden == -1 ? " (ausgeblendet)" : ""));
            foreach (var s in doc.SchemaList) lines.Add("XML-Schema: " + s.NamespaceURI);
            foreach (var kv in doc.CachedData ?? new Dictionary<string, string>()) lines.Add("Zwischenspeicher " + kv.Key + ": \"" + kv.Value + "\"");
        }
    }
}

// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), the members 008_BspAddinVB calls:
// fields kept in the text as Word keeps them (field begin "\u0013", code, separator "\u0014", result, end "\u0015"),
// so code typed into a field's code makes nested fields; their Code, Type (from the code), Delete and Update
// (MERGEFIELD, MERGEREC, MERGESEQ, NEXT, ASK, FILLIN, SET, IF and DATABASE: a query on a text data source with
// SELECT ... FROM ... WHERE ... ORDER BY, the result a table); the data source's field names; the mail-merge
// insert dialogs (a plain box asking what the real one asks, then inserting the field); the mail-merge commands
// run with ExecuteMso. The Word window shows field results; the fields' codes are listed below the text.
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
            WdFieldType.wdFieldFillIn, WdFieldType.wdFieldSet, WdFieldType.wdFieldIf, WdFieldType.wdFieldDatabase,
            WdFieldType.wdFieldIndex
        };

        /// <summary>An empty field (no text) or one of the types above (given, or without a type named by the text's first
        /// word): begin mark, code " NAME text ", end mark in place of Range, which stays at the begin mark; the result is
        /// worked out at once. Null for other fields.</summary>
        internal Field AddInText(Range Range, object Type, object Text)
        {
            var type = Wd.Arg(Type, WdFieldType.wdFieldEmpty);
            string text = Wd.Given(Text) ? Text.ToString() : "";
            var named = type == WdFieldType.wdFieldEmpty ? Field.TypeOf(text) : type;
            if (!inText.Contains(named) && !(type == WdFieldType.wdFieldEmpty && text == "")) return null;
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

        /// <summary>Follows the field marks in order: per open field, whether still in its code. True when ch was a mark taken.</summary>
        internal static bool Track(Stack<bool> open, char ch)
        {
            if (ch == Begin) open.Push(true);
            else if ((ch == Separator || ch == End) && open.Count > 0) { open.Pop(); if (ch == Separator) open.Push(false); }
            else return false;
            return true;
        }

        string CodeText() { var m = Marks(); return range.story.T.ToString(m[0] + 1, (m[1] >= 0 ? m[1] : m[2]) - m[0] - 1); }

        /// <summary>The field code: in the text for a field kept there, else the code as read.</summary>
        public Range Code
        {
            get
            {
                if (InText) { var m = Marks(); return new Range(range.story, m[0] + 1, m[1] >= 0 ? m[1] : m[2]); }
                // For a field that is not kept in the text, the code is copied into a separate
                // story, so the returned range is detached. Changing its text does not change the
                // field; only Find with IncludeFieldCodes rewrites such a code. In Word, Code is a
                // range of the document, and editing it edits the field.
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
                if (Track(inCode, ch)) continue;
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
                case WdFieldType.wdFieldIndex: return OtherResult();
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
                    Field.Track(open, ch);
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
            for (; seenAt < i; seenAt++) Field.Track(open, st.T[seenAt]);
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
            // TimeOut is ignored, so the box stays open until OK or Cancel is pressed. Word closes
            // a built-in dialog by itself after the given time.
            string title; string[] asks;
            var doc = app.ActiveDocument;
            switch (kind)
            {
                case WdWordDialog.wdDialogMailMergeInsertAsk: title = "Bedingungsfeld einfügen: FRAGE"; asks = new[] { "Textmarke", "Eingabeaufforderung", "Standardtext für Textmarke" }; break;
                case WdWordDialog.wdDialogMailMergeInsertFillIn: title = "Bedingungsfeld einfügen: EINGEBEN"; asks = new[] { "Eingabeaufforderung", "Standardtext" }; break;
                case WdWordDialog.wdDialogMailMergeInsertSet: title = "Bedingungsfeld einfügen: TEXTMARKE BESTIMMEN"; asks = new[] { "Textmarke", "Wert" }; break;
                default: title = "Datenbank einfügen"; asks = new[] { "Datenquelle", "Abfrage" }; break;
            }
            // the boxes start empty, as Word's do: the user types
            var boxes = asks.Select((a, i) => new WinForms.TextBox { Name = "ask" + i, Width = 320 }).ToArray();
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

// Stand-in for Microsoft Word (Microsoft.Office.Interop.Word), part for 009_OpenXMLSDK04: Word merges a document
// embedded as w:altChunk (its WordprocessingML import part) into the text when it opens the file; here the chunk's
// paragraphs are read into the main text in its place, so the Word window shows them.
namespace Microsoft.Office.Interop.Word
{
    sealed class AltChunkReader : WordExtension
    {
        public override bool ReadElement(Document doc, Story story, OpenXmlElement e)
        {
            if (!(e is W.AltChunk chunk)) return false;
            var main = e.Ancestors<W.Document>().FirstOrDefault()?.MainDocumentPart;
            if (main == null || chunk.Id?.Value == null || !main.TryGetPartById(chunk.Id.Value, out var part)
                || !part.ContentType.Contains("wordprocessingml")) return false;
            using (var s = part.GetStream())
            using (var ms = new MemoryStream())
            {
                s.CopyTo(ms);
                ms.Position = 0;
                using (var pkg = WordprocessingDocument.Open(ms, false))
                    foreach (var p in pkg.MainDocumentPart.Document.Body.Descendants<W.Paragraph>())
                    {
                        story.Append(string.Concat(p.Descendants<W.Text>().Select(t => t.Text)));
                        var mark = new Fmt();
                        mark.P["Style"] = "Standard";
                        story.T.Append('\r'); story.F.Add(mark);
                    }
            }
            return true;
        }
    }
}

// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), the members 013_Kap05CS calls:
// Find and Replace (plain text and the Word wildcard patterns the programs use), the text retrieval mode,
// story ranges, header/footer shapes with text frames, headers, footers and fields read from a .docx,
// field codes and their update (INCLUDETEXT), Range.Calculate and MoveStartWhile, ScreenUpdating,
// Options, AutomationSecurity and the WordBasic object with FileNameInfo$ (reached by reflection).
namespace Microsoft.Office.Interop.Word
{
    public enum WdFindWrap { wdFindStop = 0, wdFindContinue = 1 }
    public enum WdReplace { wdReplaceNone = 0, wdReplaceAll = 2 }

    public partial class Range
    {
        Find find;
        TextRetrievalMode retrieval;
        /// <summary>The range's Find: a hit redefines the range to the found text.</summary>
        public Find Find => find ?? (find = new Find(this));
        public TextRetrievalMode TextRetrievalMode => retrieval ?? (retrieval = new TextRetrievalMode());
    }

    public partial class TextRetrievalMode
    {
        /// <summary>
        /// Range.Text does not consult these two flags in this stub. Only replace-all in Find reads
        /// IncludeFieldCodes, and IncludeHiddenText is never read. In Word they decide whether a
        /// range's text includes field codes and hidden text.
        /// </summary>
        public bool IncludeFieldCodes { get; set; }
        public bool IncludeHiddenText { get; set; }
    }

    public partial class Replacement
    {
        public string Text { get; set; } = "";
        public void ClearFormatting() { }
    }

    /// <summary>Find and replace over the text of the range's story as far as the programs use it: plain text
    /// (case-insensitive unless MatchCase) or Word wildcards with character sets [0-9] and counts {n;m}; forward;
    /// replace all (the replacement taken as it is) or find only.</summary>
    public partial class Find
    {
        readonly Range r;
        bool afterHit;
        internal Find(Range r) { this.r = r; }

        public string Text { get; set; } = "";
        public Replacement Replacement { get; } = new Replacement();
        public bool Found { get; private set; }
        public bool MatchCase { get; set; }
        public bool MatchWildcards { get; set; }
        public WdFindWrap Wrap { get; set; } = WdFindWrap.wdFindStop;
        /// <summary>
        /// Both ClearFormatting methods have empty bodies, because this stub's Find never matches
        /// or applies formatting. In Word they clear the formatting a search looks for, or that the
        /// replacement applies.
        /// </summary>
        public void ClearFormatting() { }

        public bool Execute([Optional] ref object FindText, [Optional] ref object MatchCase, [Optional] ref object MatchWholeWord,
            [Optional] ref object MatchWildcards, [Optional] ref object MatchSoundsLike, [Optional] ref object MatchAllWordForms,
            [Optional] ref object Forward, [Optional] ref object Wrap, [Optional] ref object Format, [Optional] ref object ReplaceWith,
            [Optional] ref object Replace, [Optional] ref object MatchKashida, [Optional] ref object MatchDiacritics,
            [Optional] ref object MatchAlefHamza, [Optional] ref object MatchControl)
        {
            // Forward, MatchWholeWord, MatchSoundsLike, MatchAllWordForms, Format and the
            // diacritic, kashida and control flags are ignored. The search always runs forward
            // over plain text or the few wildcards below, whereas Word honours each of these
            // arguments.
            if (Wd.Given(FindText)) Text = FindText.ToString();
            if (Wd.Given(MatchCase)) this.MatchCase = Wd.True(MatchCase);
            if (Wd.Given(MatchWildcards)) this.MatchWildcards = Wd.True(MatchWildcards);
            if (Wd.Given(Wrap)) this.Wrap = Wd.Arg(Wrap, WdFindWrap.wdFindStop);
            if (Wd.Given(ReplaceWith)) Replacement.Text = ReplaceWith.ToString();
            // Only the value 2 (wdReplaceAll) replaces here. Word's wdReplaceOne (1), which
            // replaces just the first hit, becomes an undefined enum value and runs as find only.
            var how = Wd.Arg(Replace, WdReplace.wdReplaceNone);

            var rx = Pattern();
            var story = r.story;
            string text = story.Text;
            if (how == WdReplace.wdReplaceAll)
            {
                int a = r.start, b = r.end;
                if (a == b) { b = story.Length; if (this.Wrap == WdFindWrap.wdFindContinue) a = 0; }
                var hits = rx.Matches(text.Substring(0, b)).Cast<Match>().Where(m => m.Index >= a && m.Length > 0).ToList();
                for (int i = hits.Count - 1; i >= 0; i--) Put(hits[i], hits[i].Index);
                int codes = ReplaceInFieldCodes(rx);
                Found = hits.Count > 0 || codes > 0;
                afterHit = false;
                return Found;
            }

            // find only: in the range, or after the last hit to the end of the story
            int from = afterHit ? r.end : r.start;
            int to = afterHit || r.start == r.end ? story.Length : r.end;
            var hit = rx.Matches(text.Substring(0, to)).Cast<Match>().FirstOrDefault(m => m.Index >= from && m.Length > 0);
            Found = hit != null;
            afterHit = Found;
            if (!Found) return false;
            r.start = hit.Index; r.end = hit.Index + hit.Length;
            return true;
        }

        /// <summary>Replaces the hit at pos with the replacement (formatted as the hit's first character).</summary>
        void Put(Match m, int pos)
        {
            var story = r.story;
            var fmt = story.F[pos].Clone();
            story.Remove(pos, pos + m.Length);
            story.Insert(pos, Replacement.Text, null, fmt);
        }

        /// <summary>With IncludeFieldCodes set, the codes of the fields of the range are searched and replaced too.</summary>
        int ReplaceInFieldCodes(Regex rx)
        {
            if (!r.TextRetrievalMode.IncludeFieldCodes) return 0;
            int n = 0;
            foreach (Field f in r.Fields)
            {
                string code = rx.Replace(f.code, m => Replacement.Text);
                if (code != f.code) { f.code = code; n++; r.Document.Saved = false; }
            }
            return n;
        }

        Regex Pattern()
        {
            string p = MatchWildcards ? Wildcards(Text) : Plain(Text);
            var opt = RegexOptions.CultureInvariant | RegexOptions.Singleline;
            if (!MatchCase && !MatchWildcards) opt |= RegexOptions.IgnoreCase;
            return new Regex(p, opt);
        }

        /// <summary>Plain text; a paragraph mark is not an end-of-cell mark.</summary>
        static string Plain(string s)
        {
            var sb = new StringBuilder();
            foreach (char c in s) sb.Append(c == '\r' ? "\r(?!\a)" : Regex.Escape(c.ToString()));
            return sb.ToString();
        }

        /// <summary>Wildcards: a set [..] and a count {n;m} (Word's list separator, or a comma); any other character stands for itself.</summary>
        static string Wildcards(string s)
        {
            // Only sets [...] and counts {n;m} have meaning here, and ?, *, @, <, > and
            // parentheses are taken literally. Word treats them as any character, any run of
            // characters, repetition, word start, word end and groups.
            var sb = new StringBuilder();
            for (int i = 0; i < s.Length; i++)
            {
                char c = s[i];
                int e = c == '[' ? s.IndexOf(']', i + 1) : c == '{' ? s.IndexOf('}', i + 1) : -1;
                if (e < 0) { sb.Append(Regex.Escape(c.ToString())); continue; }
                string part = s.Substring(i, e - i + 1);
                sb.Append(c == '{' ? part.Replace(';', ',') : part);
                i = e;
            }
            return sb.ToString();
        }
    }

    // ------------------------------------------------------------------ application: options, security, WordBasic

    public partial class Application
    {
        Options options;
        object basic;
        bool screenUpdating = true;
        public Options Options => options ?? (options = new Options());
        /// <summary>Whether macros of files opened from code may run (this stand-in runs none).</summary>
        public MsoAutomationSecurity AutomationSecurity { get; set; } = MsoAutomationSecurity.msoAutomationSecurityLow;
        /// <summary>While false, the Word window is not redrawn.</summary>
        public bool ScreenUpdating
        {
            get { return screenUpdating; }
            set { screenUpdating = value; if (form != null && !form.IsDisposed) form.Updating(value); }
        }
        /// <summary>The WordBasic object: late bound, its commands have names such as "FileNameInfo$".</summary>
        public object WordBasic => basic ?? (basic = Activator.CreateInstance(WordBasicCommands.Type));
    }

    internal partial class WordWindow
    {
        internal void Updating(bool on) { if (on) { timer.Start(); Sync(); } else timer.Stop(); }
    }

    public partial class Options
    {
        /// <summary>WordPerfect navigation keys (PgUp, PgDn, Home, End, Esc as in WordPerfect).</summary>
        public bool WPDocNavKeys { get; set; }
        /// <summary>WordPerfect help: WordPerfect keys show help instead of acting.</summary>
        public bool WPHelp { get; set; }
    }

    /// <summary>The WordBasic commands; the type callers see is made at run time, because "FileNameInfo$" is no C# name.</summary>
    public class WordBasicCommands
    {
        static Type type;
        internal static Type Type
        {
            get
            {
                if (type != null) return type;
                var asm = AppDomain.CurrentDomain.DefineDynamicAssembly(new AssemblyName("WordBasic"), AssemblyBuilderAccess.Run);
                var tb = asm.DefineDynamicModule("WordBasic").DefineType("WordBasic", TypeAttributes.Public | TypeAttributes.Class, typeof(WordBasicCommands));
                tb.DefineDefaultConstructor(MethodAttributes.Public);
                var m = tb.DefineMethod("FileNameInfo$", MethodAttributes.Public, typeof(string), new[] { typeof(object), typeof(int) });
                var il = m.GetILGenerator();
                il.Emit(OpCodes.Ldarg_0); il.Emit(OpCodes.Ldarg_1); il.Emit(OpCodes.Ldarg_2);
                il.Emit(OpCodes.Call, typeof(WordBasicCommands).GetMethod(nameof(FileNameInfo), BindingFlags.Instance | BindingFlags.NonPublic));
                il.Emit(OpCodes.Ret);
                return type = tb.CreateType();
            }
        }

        /// <summary>FileNameInfo$(name, type): 1 full path, 2 the name alone when in the current folder (else the full
        /// path), 3 name with extension, 4 name without extension, 5 the folder with its closing backslash, 6 the UNC
        /// path (empty for a local drive).</summary>
        protected string FileNameInfo(object FileName, int InfoType)
        {
            string name = Convert.ToString(FileName);
            bool rooted = name.StartsWith(@"\") || name.StartsWith("/") || (name.Length > 1 && name[1] == ':');
            string cur = Environment.CurrentDirectory;
            string full = rooted ? name : cur.TrimEnd('\\', '/') + System.IO.Path.DirectorySeparatorChar + name;
            int cut = full.LastIndexOfAny(new[] { '\\', '/' }) + 1;
            string folder = full.Substring(0, cut), file = full.Substring(cut);
            int dot = file.LastIndexOf('.');
            switch (InfoType)
            {
                case 1: return full;
                case 2: return string.Equals(folder.TrimEnd('\\', '/'), cur.TrimEnd('\\', '/'), StringComparison.OrdinalIgnoreCase) ? file : full;
                case 3: return file;
                case 4: return dot < 0 ? file : file.Substring(0, dot);
                case 5: return folder;
                case 6: return full.StartsWith(@"\\") ? full : "";
                default: throw Wd.Error("Ungültiger Parameter", unchecked((int)0x800A1066));
            }
        }
    }

    // ------------------------------------------------------------------ ranges: MoveStartWhile, Calculate, story ranges

    public partial class Range
    {
        /// <summary>Moves Start while the characters are in Cset, at most Count of them (negative or wdBackward:
        /// backward); returns the characters moved (negative backward).</summary>
        public int MoveStartWhile(ref object Cset, [Optional] ref object Count)
        {
            string set = Convert.ToString(Cset);
            int n = Wd.Arg(Count, (int)WdConstants.wdForward), moved = 0;
            if (n < 0) while (moved > n && start > 0 && set.IndexOf(story.T[start - 1]) >= 0) { start--; moved--; }
            else
            {
                while (moved < n && start < story.Length && set.IndexOf(story.T[start]) >= 0) { start++; moved++; }
                if (end < start) end = start;
            }
            return moved;
        }

        /// <summary>Works out the arithmetic expression the range holds (+ - * / % ^, parentheses, decimal comma or point).</summary>
        public float Calculate()
        {
            string x = Text.Replace("\r", "").Replace("\a", "").Trim();
            int i = 0;
            double v = Calc.Sum(x, ref i);
            Calc.Skip(x, ref i);
            if (i < x.Length || x.Length == 0) throw Wd.Error("Syntaxfehler", unchecked((int)0x800A13E9));
            return (float)v;
        }

        static class Calc
        {
            internal static void Skip(string x, ref int i) { while (i < x.Length && char.IsWhiteSpace(x[i])) i++; }
            static bool Next(string x, ref int i, char c) { Skip(x, ref i); if (i < x.Length && x[i] == c) { i++; return true; } return false; }
            internal static double Sum(string x, ref int i)
            {
                double v = Product(x, ref i);
                while (true)
                {
                    if (Next(x, ref i, '+')) v += Product(x, ref i);
                    else if (Next(x, ref i, '-')) v -= Product(x, ref i);
                    else return v;
                }
            }
            static double Product(string x, ref int i)
            {
                double v = Power(x, ref i);
                while (true)
                {
                    if (Next(x, ref i, '*')) v *= Power(x, ref i);
                    else if (Next(x, ref i, '/')) v /= Power(x, ref i);
                    else return v;
                }
            }
            static double Power(string x, ref int i)
            {
                double v = Unit(x, ref i);
                if (Next(x, ref i, '%')) v /= 100;
                return Next(x, ref i, '^') ? Math.Pow(v, Power(x, ref i)) : v;
            }
            static double Unit(string x, ref int i)
            {
                if (Next(x, ref i, '-')) return -Unit(x, ref i);
                if (Next(x, ref i, '('))
                {
                    double v = Sum(x, ref i);
                    if (!Next(x, ref i, ')')) throw Wd.Error("Syntaxfehler", unchecked((int)0x800A13E9));
                    return v;
                }
                Skip(x, ref i);
                int a = i;
                while (i < x.Length && (char.IsDigit(x[i]) || x[i] == ',' || x[i] == '.')) i++;
                if (!double.TryParse(x.Substring(a, i - a).Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out double d))
                    throw Wd.Error("Syntaxfehler", unchecked((int)0x800A13E9));
                return d;
            }
        }
    }

    public partial class Document
    {
        internal readonly List<Shape> HeaderShapeList = new List<Shape>();
        /// <summary>The first story of each kind the document has, the main text first.</summary>
        public StoryRanges StoryRanges => new StoryRanges(this);
    }

    public partial class StoryRanges : IEnumerable
    {
        readonly List<Story> list;
        internal StoryRanges(Document doc)
        {
            list = doc.Stories.GroupBy(st => st.Type).OrderBy(g => g.Key).Select(g => g.First()).ToList();
        }
        public IEnumerator GetEnumerator() { return list.Select(st => new Range(st, 0, st.Length)).ToList().GetEnumerator(); }
    }

    // ------------------------------------------------------------------ header shapes with text frames

    public partial class HeaderFooter
    {
        /// <summary>As in Word: the shapes of all headers and footers of the document.</summary>
        public Shapes Shapes => new Shapes(section.doc, section.doc.HeaderShapeList);
    }

    public partial class Shape
    {
        internal TextFrame frame;
        public TextFrame TextFrame => frame ?? throw Wd.Error("Diese Form hat keinen Textrahmen.");
    }

    public partial class TextFrame
    {
        internal readonly Story story;
        internal TextFrame(Story story) { this.story = story; }
        /// <summary>-1 when the frame holds text, else 0.</summary>
        public int HasText => story.Text.Trim('\r', '\a', ' ').Length > 0 ? -1 : 0;
        public Range TextRange => new Range(story, 0, Math.Max(0, story.Length - 1));
    }

    // ------------------------------------------------------------------ fields: update

    public partial class Fields
    {
        /// <summary>Works out each field's result again; returns 0, or the number of the first field that failed.</summary>
        public int Update()
        {
            int i = 0, failed = 0;
            foreach (Field f in this.Cast<Field>().ToList())
            {
                i++;
                if (!f.UpdateResult() && failed == 0) failed = i;
            }
            return failed;
        }
    }

    public partial class Field
    {
        /// <summary>PAGE and NUMPAGES as the document shows them, INCLUDETEXT the text of its file; others stay.</summary>
        internal bool UpdateResult()
        {
            if (InText) return UpdateInText();
            string result;
            bool ok = true;
            var words = Regex.Match(code ?? "", "^\\s*(\\S+)\\s*(\"(?<q>[^\"]*)\"|(?<q>\\S+))?");
            string kind = words.Groups[1].Value.ToUpperInvariant();
            if (Type == WdFieldType.wdFieldPage || Type == WdFieldType.wdFieldNumPages) result = Evaluate(range.story, range.start);
            else if (kind == "INCLUDETEXT")
            {
                string path = Wd.Local(words.Groups["q"].Value.Replace(@"\\", @"\"));
                if (!System.IO.File.Exists(path)) { result = "Fehler! Datei nicht gefunden."; ok = false; }
                else
                {
                    var bytes = System.IO.File.ReadAllBytes(path);
                    if (bytes.Length > 1 && bytes[0] == 'P' && bytes[1] == 'K')
                    {
                        var d = new Document(doc.Application);
                        DocxIO.Read(d, bytes);
                        result = d.Main.Text.TrimEnd('\r');
                    }
                    else result = System.IO.File.ReadAllText(path).TrimEnd('\r', '\n');
                }
            }
            else return true;
            var st = range.story;
            int a = range.start;
            st.RemoveContent(a, range.end);
            int p = st.Insert(a, result);
            range.start = p; range.end = p + Wd.Marks(result).Length;
            return ok;
        }
    }

    // ------------------------------------------------------------------ reading fields, headers, footers, text boxes

    /// <summary>Reads field codes (w:fldChar/w:instrText) of the main text, the headers and footers of the document's
    /// section with their text boxes; lists the fields and the text boxes in the Word window.</summary>
    sealed class StoryReader : WordExtension
    {
        sealed class Open { internal StringBuilder Code = new StringBuilder(); internal int Result = -1; }
        readonly Dictionary<Story, Stack<Open>> open = new Dictionary<Story, Stack<Open>>();

        static WdFieldType TypeOf(string code)
        {
            switch (code.Trim().Split(' ')[0].ToUpperInvariant())
            {
                case "PAGE": return WdFieldType.wdFieldPage;
                case "NUMPAGES": return WdFieldType.wdFieldNumPages;
                case "INCLUDETEXT": return (WdFieldType)68;
                case "INCLUDEPICTURE": return (WdFieldType)67;
                case "HYPERLINK": return (WdFieldType)88;
                default: return WdFieldType.wdFieldEmpty;
            }
        }

        /// <summary>Only watches (returns false): other parts read form and merge fields from the same elements.</summary>
        public override bool ReadElement(Document doc, Story story, OpenXmlElement e)
        {
            if (!open.TryGetValue(story, out var stack)) open[story] = stack = new Stack<Open>();
            if (e is W.FieldChar fc)
            {
                var t = fc.FieldCharType?.Value;
                if (t == W.FieldCharValues.Begin) stack.Push(new Open());
                else if (t == W.FieldCharValues.Separate && stack.Count > 0) stack.Peek().Result = story.Length;
                else if (t == W.FieldCharValues.End && stack.Count > 0)
                {
                    var f = stack.Pop();
                    string code = f.Code.ToString().Trim();
                    string kind = code.Split(' ')[0].ToUpperInvariant();
                    if (!kind.StartsWith("FORM") && kind != "MERGEFIELD")
                        doc.FieldList.Add(new Field(doc, TypeOf(code), code) { range = new Range(story, f.Result < 0 ? story.Length : f.Result, story.Length) });
                }
            }
            else if (e is W.FieldCode ic && stack.Count > 0) stack.Peek().Code.Append(ic.Text);
            return false;
        }

        public override void Opened(Document doc, WordprocessingDocument package)
        {
            open.Clear();
            var main = package.MainDocumentPart;
            if (!(doc.SectPr is W.SectionProperties sp)) return;
            foreach (var hr in sp.Elements<W.HeaderReference>())
                Fill(doc, Part(doc, hr.Type?.Value, false), (main.GetPartById(hr.Id) as HeaderPart)?.Header);
            foreach (var fr in sp.Elements<W.FooterReference>())
                Fill(doc, Part(doc, fr.Type?.Value, true), (main.GetPartById(fr.Id) as FooterPart)?.Footer);
            open.Clear();
        }

        static HeaderFooter Part(Document doc, W.HeaderFooterValues? type, bool footer)
        {
            var i = type == W.HeaderFooterValues.First ? WdHeaderFooterIndex.wdHeaderFooterFirstPage
                  : type == W.HeaderFooterValues.Even ? WdHeaderFooterIndex.wdHeaderFooterEvenPages : WdHeaderFooterIndex.wdHeaderFooterPrimary;
            return doc.LastSection.Part(i, footer);
        }

        void Fill(Document doc, HeaderFooter hf, OpenXmlElement root)
        {
            if (root == null) return;
            var st = hf.Story;
            st.Reset("");
            Blocks(doc, st, root);
            if (st.Length == 0) st.Reset("\r");
        }

        void Blocks(Document doc, Story st, OpenXmlElement root)
        {
            foreach (var p in root.Elements<W.Paragraph>())
            {
                Walk(doc, st, p);
                var f = new Fmt();
                f.P["Style"] = p.ParagraphProperties?.ParagraphStyleId?.Val?.Value ?? "Standard";
                st.T.Append('\r'); st.F.Add(f);
            }
        }

        void Walk(Document doc, Story st, OpenXmlElement e)
        {
            ReadElement(doc, st, e);
            switch (e)
            {
                case W.ParagraphProperties _: case W.RunProperties _: return;
                case W.Text t: st.Append(t.Text); return;
                case W.TabChar _: st.Append("\t"); return;
                case AlternateContent ac: if (ac.FirstChild != null) Walk(doc, st, ac.FirstChild); return;
                case W.TextBoxContent box:
                    {
                        var frame = new Story(doc, WdStoryType.wdTextFrameStory);
                        Blocks(doc, frame, box);
                        doc.HeaderShapeList.Add(new Shape(doc, new Range(st, st.Length, st.Length) { Sticky = true }) { frame = new TextFrame(frame) });
                        return;
                    }
            }
            foreach (var c in e.ChildElements) Walk(doc, st, c);
        }

        public override void Describe(Document doc, List<string> lines)
        {
            foreach (var f in doc.FieldList.Where(x => x.range.story == doc.Main && !x.InText && x.Type != WdFieldType.wdFieldPage && x.Type != WdFieldType.wdFieldNumPages))
                lines.Add("[Feld { " + f.code + " }: " + f.range.Text.Replace("\r", " / ") + "]");
            foreach (var s in doc.HeaderShapeList.Where(x => x.frame != null))
                lines.Add("[Textfeld in " + (s.Anchor.story.Type == WdStoryType.wdPrimaryFooterStory || s.Anchor.story.Type == WdStoryType.wdEvenPagesFooterStory
                    || s.Anchor.story.Type == WdStoryType.wdFirstPageFooterStory ? "Fußzeile" : "Kopfzeile") + ": " + s.frame.story.Text.TrimEnd('\r').Replace("\r", " / ") + "]");
        }
    }
}

// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), the members 014_Kap06CS calls:
// styles (the built-in ones a new document has, new ones, locking), document protection, the task panes,
// list templates, sections with page setup, headers/footers and page numbering, section breaks, PAGE
// fields, pictures (inline and floating) and the window's view options.
// A style's and a list level's formatting is kept like text formatting: on the one paragraph mark of a
// small story of its own, so Font and ParagraphFormat work on it as on text. A section break is the
// character "\f" of the main story carrying its Section (as in Word, the break holds the properties of
// the section before it); the last section's belong to the document. The Word window lists all of it.
namespace Microsoft.Office.Interop.Word
{
    public enum WdStyleType { wdStyleTypeParagraph = 1, wdStyleTypeCharacter = 2, wdStyleTypeTable = 3, wdStyleTypeList = 4 }
    public enum WdProtectionType { wdNoProtection = -1, wdAllowOnlyRevisions = 0, wdAllowOnlyComments = 1, wdAllowOnlyFormFields = 2, wdAllowOnlyReading = 3 }
    public enum WdTaskPanes { wdTaskPaneFormatting = 0, wdTaskPaneDocumentActions = 7 }
    public enum WdListLevelAlignment { wdListLevelAlignLeft = 0 }
    public enum WdListNumberStyle { wdListNumberStyleArabic = 0, wdListNumberStyleNone = 255 }
    public enum WdTrailingCharacter { wdTrailingTab = 0 }
    public enum WdBreakType { wdSectionBreakNextPage = 2, wdPageBreak = 7 }
    public enum WdHeaderFooterIndex { wdHeaderFooterPrimary = 1, wdHeaderFooterFirstPage = 2, wdHeaderFooterEvenPages = 3 }
    public enum WdPaperSize { wdPaperA4 = 7 }
    public enum WdOrientation { wdOrientPortrait = 0 }
    public enum WdFieldType
    {
        wdFieldEmpty = -1, wdFieldSet = 6, wdFieldIf = 7, wdFieldAsk = 38, wdFieldFillIn = 39, wdFieldNext = 41, wdFieldMergeRec = 44,
        wdFieldMergeSeq = 75, wdFieldDatabase = 78, wdFieldIndex = 8, wdFieldNumPages = 26, wdFieldPage = 33, wdFieldMergeField = 59,
        wdFieldFormTextInput = 70, wdFieldFormCheckBox = 71, wdFieldFormDropDown = 83
    }
    public enum WdWrapType { wdWrapSquare = 0, wdWrapFront = 3 }
    public enum WdRelativeHorizontalPosition { wdRelativeHorizontalPositionColumn = 2 }
    public enum WdRelativeVerticalPosition { wdRelativeVerticalPositionParagraph = 2 }

    public partial class Application
    {
        readonly Dictionary<WdTaskPanes, TaskPane> panes = new Dictionary<WdTaskPanes, TaskPane>();
        public float CentimetersToPoints(float Centimeters) { return Centimeters * 72f / 2.54f; }
        public float PointsToCentimeters(float Points) { return Points * 2.54f / 72f; }
        public TaskPanes TaskPanes => new TaskPanes(this);
        internal TaskPane Pane(WdTaskPanes p) { if (!panes.TryGetValue(p, out var t)) panes[p] = t = new TaskPane(p); return t; }
        internal IEnumerable<TaskPane> PanesShown => panes.Values.Where(p => p.Visible);
    }

    public partial class TaskPanes
    {
        readonly Application app;
        internal TaskPanes(Application app) { this.app = app; }
        public TaskPane this[WdTaskPanes Index] => app.Pane(Index);
    }

    public partial class TaskPane
    {
        bool visible;
        internal TaskPane(WdTaskPanes kind) { Kind = kind; }
        internal WdTaskPanes Kind;
        public bool Visible { get { return visible; } set { visible = value; Application.Changes++; } }
    }

    public partial class Window
    {
        View view;
        public View View => view ?? (view = new View());
    }

    public partial class View
    {
        bool bounds, pages;
        public bool ShowTextBoundaries { get { return bounds; } set { bounds = value; Application.Changes++; } }
        public bool DisplayPageBoundaries { get { return pages; } set { pages = value; Application.Changes++; } }
    }

    // ------------------------------------------------------------------ styles

    public partial class Document
    {
        List<Style> styleList;
        internal List<Style> StyleList
        {
            get
            {
                if (styleList == null)
                {
                    // A document here starts with only the 25 built-in styles of Style.BuiltIns
                    // (17 paragraph, 5 character, 2 table and 1 list style), plus those a file
                    // read adds. Looking up another built-in name throws NoMember, while Word's
                    // Styles collection holds many more built-in styles.
                    styleList = new List<Style>();
                    foreach (var b in Style.BuiltIns)
                        styleList.Add(new Style(this, b.Item1, b.Item2, b.Item3, true));
                    foreach (var s in styleList.Where(s => s.Type == WdStyleType.wdStyleTypeParagraph))
                    {
                        if (s.NameLocal != "Standard") s.baseStyle = styleList[0];
                        s.next = s.NameLocal.StartsWith("Überschrift") ? styleList[0] : s;
                    }
                }
                return styleList;
            }
        }
        public Styles Styles => new Styles(this);

        /// <summary>The style named (local or English name), a Style, or null.</summary>
        internal Style FindStyle(object name)
        {
            if (name is Style st) return st;
            string n = name?.ToString() ?? "";
            return StyleList.FirstOrDefault(s => string.Equals(s.NameLocal, n, StringComparison.OrdinalIgnoreCase) || string.Equals(s.name, n, StringComparison.OrdinalIgnoreCase));
        }

        // protection
        public WdProtectionType ProtectionType { get; private set; } = WdProtectionType.wdNoProtection;
        internal bool StyleLock;
        internal string ProtectionPassword;

        /// <summary>Protects the document; wdNoProtection with EnforceStyleLock only restricts formatting to the unlocked styles.</summary>
        public void Protect(WdProtectionType Type, [Optional] ref object NoReset, [Optional] ref object Password,
            [Optional] ref object UseIRM, [Optional] ref object EnforceStyleLock)
        {
            if (ProtectionType != WdProtectionType.wdNoProtection)
                throw Wd.Error("Diese Methode oder Eigenschaft ist nicht verfügbar, weil das Dokument geschützt ist.", unchecked((int)0x800A11FD));
            ProtectionType = Type;
            ProtectionPassword = Wd.Given(Password) ? Password.ToString() : null;
            StyleLock = Wd.Given(EnforceStyleLock) && Wd.True(EnforceStyleLock);
            Saved = false;
        }
    }

    public partial class Styles : IEnumerable
    {
        readonly Document doc;
        internal Styles(Document doc) { this.doc = doc; }
        public int Count => doc.StyleList.Count;
        public Style this[object Index]
        {
            get
            {
                var s = Index is string || Index is Style ? doc.FindStyle(Index) : doc.StyleList.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
                return s ?? throw Wd.NoMember();
            }
        }
        public IEnumerator GetEnumerator() { return doc.StyleList.ToList().GetEnumerator(); }

        /// <summary>A new user style (based on Standard, followed by itself).</summary>
        public Style Add(string Name, [Optional] ref object Type)
        {
            if (string.IsNullOrEmpty(Name) || doc.FindStyle(Name) != null)
                throw Wd.Error("Dieser Formatvorlagenname ist bereits vorhanden oder für eine integrierte Formatvorlage reserviert.", unchecked((int)0x800A1435));
            var s = new Style(doc, Name, Name, Wd.Arg(Type, WdStyleType.wdStyleTypeParagraph), false);
            if (s.Type == WdStyleType.wdStyleTypeParagraph) { s.baseStyle = doc.FindStyle("Standard"); s.next = s; }
            doc.StyleList.Add(s);
            doc.Saved = false;
            return s;
        }
    }

    public partial class Style
    {
        /// <summary>Built-in styles a new (German) document has: local name, English name, type.</summary>
        internal static readonly Tuple<string, string, WdStyleType>[] BuiltIns =
            new[] { "Standard|Normal", "Überschrift 1|heading 1", "Überschrift 2|heading 2", "Überschrift 3|heading 3",
                    "Überschrift 4|heading 4", "Überschrift 5|heading 5", "Überschrift 6|heading 6", "Überschrift 7|heading 7",
                    "Überschrift 8|heading 8", "Überschrift 9|heading 9", "Titel|Title", "Untertitel|Subtitle",
                    "Kein Leerraum|No Spacing", "Zitat|Quote", "Listenabsatz|List Paragraph", "Kopfzeile|header", "Fußzeile|footer" }
            .Select(x => Tuple.Create(x.Split('|')[0], x.Split('|')[1], WdStyleType.wdStyleTypeParagraph))
            .Concat(new[] { "Absatz-Standardschriftart|Default Paragraph Font", "Seitenzahl|page number", "Hyperlink|Hyperlink",
                             "Fett|Strong", "Hervorhebung|Emphasis" }.Select(x => Tuple.Create(x.Split('|')[0], x.Split('|')[1], WdStyleType.wdStyleTypeCharacter)))
            .Concat(new[] { Tuple.Create("Normale Tabelle", "Normal Table", WdStyleType.wdStyleTypeTable),
                            Tuple.Create("Tabellenraster", "Table Grid", WdStyleType.wdStyleTypeTable),
                            Tuple.Create("Keine Liste", "No List", WdStyleType.wdStyleTypeList) }).ToArray();

        readonly Document doc;
        internal readonly string name;
        internal Style baseStyle, next;
        bool locked;
        internal readonly Range def;    // the style's formatting, on the paragraph mark of its own story

        internal Style(Document doc, string local, string name, WdStyleType type, bool builtIn)
        {
            this.doc = doc; NameLocal = local; this.name = name; Type = type; BuiltIn = builtIn;
            def = WdLayout.FormatHolder(doc);
        }
        public string NameLocal { get; }
        public WdStyleType Type { get; }
        public bool BuiltIn { get; }
        public bool Locked { get { return locked; } set { locked = value; doc.Saved = false; } }
        public bool AutomaticallyUpdate { get; set; }
        public Font Font => new Font(def);
        public ParagraphFormat ParagraphFormat => new ParagraphFormat(def);

        public object get_BaseStyle() { return baseStyle; }
        public void set_BaseStyle(ref object prop) { baseStyle = Find(prop); doc.Saved = false; }
        public object get_NextParagraphStyle() { return next; }
        public void set_NextParagraphStyle(ref object prop) { next = Find(prop); doc.Saved = false; }

        Style Find(object prop) { return doc.FindStyle(prop) ?? throw Wd.NoMember(); }
        public override string ToString() { return NameLocal; }
    }

    internal static class WdLayout
    {
        /// <summary>A one-paragraph story whose mark keeps the formatting of a style or list level.</summary>
        internal static Range FormatHolder(Document doc)
        {
            var s = new Story(doc, WdStoryType.wdTextFrameStory);
            s.Reset("\r");
            return new Range(s, 0, 1);
        }
        internal static string N(float f) { return Math.Round(f, 2).ToString(CultureInfo.GetCultureInfo("de-DE")); }
    }

    public partial class Range
    {
        /// <summary>The paragraph style (a Style) of the range's first paragraph.</summary>
        public object get_Style()
        {
            var f = ParaMarks().FirstOrDefault();
            return f != null && f.P.TryGetValue("Style", out var n) ? Document.FindStyle(n) : Document.FindStyle("Standard");
        }
        /// <summary>Applies a style (name or Style): a paragraph style to the paragraphs, a character style to the text.
        /// In a document whose formatting is restricted to unlocked styles, a locked one is refused.</summary>
        public void set_Style(ref object prop)
        {
            var s = Document.FindStyle(prop) ?? throw Wd.NoMember();
            if (Document.StyleLock && s.Locked)
                throw Wd.Error("Diese Formatvorlage ist gesperrt: das Dokument lässt nur die nicht gesperrten Formatvorlagen zu.", unchecked((int)0x800A17EC));
            if (s.Type == WdStyleType.wdStyleTypeCharacter) SetChar("Style", s.NameLocal);
            else SetPara("Style", s.NameLocal);
            Application.Changes++;
        }
    }

    public partial class ParagraphFormat
    {
        public float SpaceBefore { get { return Points("SpaceBefore", 0f); } set { r.SetPara("SpaceBefore", value); } }
        public float SpaceAfter { get { return Points("SpaceAfter", 0f); } set { r.SetPara("SpaceAfter", value); } }
        public int KeepWithNext { get { var v = r.GetPara("KeepWithNext", false); return v == null ? (int)WdConstants.wdUndefined : Wd.Tri((bool)v); } set { r.SetPara("KeepWithNext", value != 0); } }
    }

    /// <summary>Reads the styles of an opened document: those the file marks as custom are not built in.</summary>
    sealed class StyleReader : WordExtension
    {
        public override void Opened(Document doc, WordprocessingDocument package)
        {
            foreach (var s in package.MainDocumentPart.StyleDefinitionsPart?.Styles?.Elements<W.Style>() ?? Enumerable.Empty<W.Style>())
            {
                string name = s.StyleName?.Val?.Value ?? s.StyleId?.Value;
                if (name == null || doc.FindStyle(Wd.LocalName(name)) != null) continue;
                var type = s.Type?.Value == W.StyleValues.Character ? WdStyleType.wdStyleTypeCharacter : s.Type?.Value == W.StyleValues.Table ? WdStyleType.wdStyleTypeTable
                         : s.Type?.Value == W.StyleValues.Numbering ? WdStyleType.wdStyleTypeList : WdStyleType.wdStyleTypeParagraph;
                var st = new Style(doc, Wd.LocalName(name), name, type, s.CustomStyle?.Value != true);
                doc.StyleList.Add(st);
                Formatting(doc, st, s);
            }
        }

        /// <summary>The font, paragraph format and base style the file gives a style (the Word window lists them).</summary>
        static void Formatting(Document doc, Style st, W.Style s)
        {
            var r = s.StyleRunProperties; var p = s.StyleParagraphProperties; var inv = CultureInfo.InvariantCulture;
            if (r?.RunFonts?.Ascii != null) st.Font.Name = r.RunFonts.Ascii.Value;
            if (r?.FontSize?.Val != null) st.Font.Size = float.Parse(r.FontSize.Val.Value, inv) / 2;
            if (r?.Bold != null) st.Font.Bold = r.Bold.Val?.Value == false ? 0 : -1;
            if (p?.SpacingBetweenLines?.Before != null) st.ParagraphFormat.SpaceBefore = float.Parse(p.SpacingBetweenLines.Before.Value, inv) / 20;
            if (p?.SpacingBetweenLines?.After != null) st.ParagraphFormat.SpaceAfter = float.Parse(p.SpacingBetweenLines.After.Value, inv) / 20;
            var jc = p?.Justification?.Val?.Value;
            if (jc != null) st.ParagraphFormat.Alignment = jc == W.JustificationValues.Center ? WdParagraphAlignment.wdAlignParagraphCenter
                : jc == W.JustificationValues.Right || jc == W.JustificationValues.End ? WdParagraphAlignment.wdAlignParagraphRight
                : jc == W.JustificationValues.Both ? WdParagraphAlignment.wdAlignParagraphJustify : WdParagraphAlignment.wdAlignParagraphLeft;
            var b = s.Parent?.Elements<W.Style>().FirstOrDefault(x => s.BasedOn?.Val?.Value != null && x.StyleId?.Value == s.BasedOn.Val.Value);
            if (b != null) st.baseStyle = doc.FindStyle(Wd.LocalName(b.StyleName?.Val?.Value ?? b.StyleId.Value));
        }
    }

    // ------------------------------------------------------------------ list templates

    public partial class Document
    {
        internal readonly List<ListTemplate> ListTemplateList = new List<ListTemplate>();
        public ListTemplates ListTemplates => new ListTemplates(this);
    }

    public partial class ListTemplates : IEnumerable
    {
        readonly Document doc;
        internal ListTemplates(Document doc) { this.doc = doc; }
        public IEnumerator GetEnumerator() { return doc.ListTemplateList.ToList().GetEnumerator(); }
        public ListTemplate Add([Optional] ref object OutlineNumbered, [Optional] ref object Name)
        {
            var t = new ListTemplate(doc) { OutlineNumbered = Wd.Given(OutlineNumbered) && Wd.True(OutlineNumbered), Name = Wd.Given(Name) ? Name.ToString() : "" };
            doc.ListTemplateList.Add(t);
            doc.Saved = false;
            return t;
        }
    }

    public partial class ListTemplate
    {
        readonly List<ListLevel> levels = new List<ListLevel>();
        internal ListTemplate(Document doc) { for (int i = 1; i <= 9; i++) levels.Add(new ListLevel(doc, i)); }
        public string Name { get; set; }
        public bool OutlineNumbered { get; set; }
        public ListLevels ListLevels => new ListLevels(levels);
    }

    public partial class ListLevels : IEnumerable
    {
        readonly List<ListLevel> list;
        internal ListLevels(List<ListLevel> list) { this.list = list; }
        public ListLevel this[int Index] => Wd.Item(list, Index);
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    /// <summary>One level of a list template: a number "%n." at 18 pt steps unless set otherwise.</summary>
    public partial class ListLevel
    {
        readonly Document doc;
        readonly Range def;
        string linked = "";
        internal ListLevel(Document doc, int index)
        {
            this.doc = doc; def = WdLayout.FormatHolder(doc);
            NumberFormat = "%" + index + "."; StartAt = 1; ResetOnHigher = index - 1;
            NumberPosition = (index - 1) * 18f; TextPosition = TabPosition = index * 18f;
        }
        public WdListLevelAlignment Alignment { get; set; }
        public Font Font => new Font(def);
        public WdListNumberStyle NumberStyle { get; set; }
        public string NumberFormat { get; set; }
        public float NumberPosition { get; set; }
        public int ResetOnHigher { get; set; }
        public int StartAt { get; set; }
        public float TabPosition { get; set; }
        public float TextPosition { get; set; }
        public WdTrailingCharacter TrailingCharacter { get; set; }
        /// <summary>The style linked to the level; it must exist in the document.</summary>
        public string LinkedStyle
        {
            get { return linked; }
            set
            {
                if (!string.IsNullOrEmpty(value) && doc.FindStyle(value) == null)
                    throw Wd.NoMember();
                linked = value ?? "";
                doc.Saved = false;
            }
        }
    }

    // ------------------------------------------------------------------ sections, page setup, headers and footers

    public partial class Document
    {
        Section last;
        internal Section LastSection => last ?? (last = new Section(this));
        /// <summary>The sections in order: those closed by a section break character, then the last one.</summary>
        internal List<Section> SectionList()
        {
            var list = new List<Section>();
            for (int i = 0; i < Main.Length; i++)
                if (Main.T[i] == '\f' && Main.F[i].P.TryGetValue("Section", out var s) && s is Section sec) list.Add(sec);
            list.Add(LastSection);
            return list;
        }
        public Sections Sections => new Sections(this);
    }

    public partial class Sections : IEnumerable
    {
        readonly Document doc;
        internal Sections(Document doc) { this.doc = doc; }
        public int Count => doc.SectionList().Count;
        public Section this[int Index] => Wd.Item(doc.SectionList(), Index);
        public IEnumerator GetEnumerator() { return doc.SectionList().GetEnumerator(); }
    }

    public partial class Section
    {
        internal readonly Document doc;
        internal readonly Dictionary<int, HeaderFooter> parts = new Dictionary<int, HeaderFooter>();  // 1..3 headers, 11..13 footers
        internal Section(Document doc) { this.doc = doc; PageSetup = new PageSetup(doc); PageNumbers = new PageNumbers(doc); }
        public int Index => doc.SectionList().IndexOf(this) + 1;
        public PageSetup PageSetup { get; private set; }
        public HeadersFooters Headers => new HeadersFooters(this, false);
        public HeadersFooters Footers => new HeadersFooters(this, true);
        internal PageNumbers PageNumbers { get; private set; }
        /// <summary>The story a header (key 1..3) or footer (11..13) shows, without making one; null when none has text yet.</summary>
        internal Story Shows(int key)
        {
            var l = doc.SectionList(); int k = l.IndexOf(this);
            if (parts.TryGetValue(key, out var hf) && (!hf.link || k == 0)) return hf.own;
            return k > 0 ? l[k - 1].Shows(key) : null;
        }
        internal HeaderFooter Part(WdHeaderFooterIndex i, bool footer)
        {
            int key = (int)i + (footer ? 10 : 0);
            if (!parts.TryGetValue(key, out var hf)) parts[key] = hf = new HeaderFooter(this, i, footer);
            return hf;
        }
        public Range Range
        {
            get
            {
                var list = doc.SectionList(); int k = list.IndexOf(this), a = 0, n = 0;
                for (int i = 0; i < doc.Main.Length; i++)
                    if (doc.Main.T[i] == '\f' && doc.Main.F[i].P.ContainsKey("Section")) { if (n++ == k) return new Range(doc.Main, a, i + 1); a = i + 1; }
                return new Range(doc.Main, a, doc.Main.Length);
            }
        }

        /// <summary>The section break's copy: page setup and numbering as this one; this one's headers and footers go
        /// with it (it comes first), this one gets new ones that continue the previous.</summary>
        internal Section Split()
        {
            var s = new Section(doc) { PageSetup = PageSetup.Copy(), PageNumbers = PageNumbers.Copy() };
            foreach (var kv in parts) { kv.Value.section = s; s.parts[kv.Key] = kv.Value; }
            parts.Clear();
            return s;
        }

        /// <summary>The number of the section's first page (each section starts a page).</summary>
        internal int FirstPage
        {
            get
            {
                int page = 0;
                var list = doc.SectionList();
                for (int k = 0; k < list.Count; k++)
                {
                    var s = list[k];
                    page++;
                    if (s.PageNumbers.RestartNumberingAtSection) page = s.PageNumbers.StartingNumber;
                    if (s == this) return page;
                    page += s.Range.Text.Count(c => c == '\f') - 1;   // page breaks inside (the last "\f" is the section break)
                }
                return page;
            }
        }
    }

    public partial class PageNumbers
    {
        readonly Document doc;
        bool restart; int startAt = 1;
        internal PageNumbers(Document doc) { this.doc = doc; }
        public bool RestartNumberingAtSection { get { return restart; } set { restart = value; doc.Saved = false; } }
        public int StartingNumber { get { return startAt; } set { startAt = value; doc.Saved = false; } }
        internal PageNumbers Copy() { return new PageNumbers(doc) { restart = restart, startAt = startAt }; }
    }

    /// <summary>Page size and margins in points; a new document is A4 portrait with Word's German margins. A4 portrait is
    /// the only page the programs set, so its width and height are the page's.</summary>
    public partial class PageSetup
    {
        readonly Document doc;
        WdPaperSize paper = WdPaperSize.wdPaperA4;
        WdOrientation orient = WdOrientation.wdOrientPortrait;
        internal PageSetup(Document doc)
        {
            this.doc = doc;
            TopMargin = LeftMargin = RightMargin = doc.Application.CentimetersToPoints(2.5f);
            BottomMargin = doc.Application.CentimetersToPoints(2f);
        }
        internal PageSetup Copy() { return (PageSetup)MemberwiseClone(); }
        public WdPaperSize PaperSize { get { return paper; } set { paper = value; doc.Saved = false; } }
        public WdOrientation Orientation { get { return orient; } set { orient = value; doc.Saved = false; } }
        /// <summary>
        /// PageWidth and PageHeight are fixed at A4 portrait, so setting Orientation or PaperSize
        /// leaves them unchanged. Word swaps or resizes them.
        /// </summary>
        public float PageWidth => 595.3f;
        public float PageHeight => 841.9f;
        public float TopMargin { get; set; }
        public float BottomMargin { get; set; }
        public float LeftMargin { get; set; }
        public float RightMargin { get; set; }
        public float Gutter { get; set; }
    }

    public partial class HeadersFooters : IEnumerable
    {
        readonly Section s; readonly bool footers;
        internal HeadersFooters(Section s, bool footers) { this.s = s; this.footers = footers; }
        public HeaderFooter this[WdHeaderFooterIndex Index] => s.Part(Index, footers);
        public IEnumerator GetEnumerator() { for (int i = 1; i <= 3; i++) yield return s.Part((WdHeaderFooterIndex)i, footers); }
    }

    /// <summary>A header or footer: its own story, or (linked to the previous) the previous section's.</summary>
    public partial class HeaderFooter
    {
        internal Section section;
        internal readonly bool footer;
        internal Story own;
        internal bool link = true;
        static readonly WdStoryType[] types = { WdStoryType.wdPrimaryHeaderStory, WdStoryType.wdFirstPageHeaderStory, WdStoryType.wdEvenPagesHeaderStory,
                                                WdStoryType.wdPrimaryFooterStory, WdStoryType.wdFirstPageFooterStory, WdStoryType.wdEvenPagesFooterStory };
        internal HeaderFooter(Section s, WdHeaderFooterIndex index, bool footer) { section = s; Index = index; this.footer = footer; }
        public WdHeaderFooterIndex Index { get; }
        public PageNumbers PageNumbers => section.PageNumbers;

        HeaderFooter Previous
        {
            get { var l = section.doc.SectionList(); int k = l.IndexOf(section); return k > 0 ? l[k - 1].Part(Index, footer) : null; }
        }
        internal Story Story
        {
            get
            {
                var p = Previous;
                if (link && p != null) return p.Story;
                if (own == null)
                {
                    own = new Story(section.doc, types[(int)Index - 1 + (footer ? 3 : 0)]);
                    own.Reset("\r");
                    section.doc.Stories.Add(own);
                }
                return own;
            }
        }
        public Range Range => new Range(Story, 0, Story.Length);
        /// <summary>Unlinking gives the header a copy of what it showed.</summary>
        public bool LinkToPrevious
        {
            get { return link && Previous != null; }
            set
            {
                if (link && !value && Previous != null)
                {
                    var from = Previous.Story;
                    if (own == null) { own = new Story(section.doc, from.Type); section.doc.Stories.Add(own); }
                    own.Reset(from.Text);
                    for (int i = 0; i < from.Length; i++) own.F[i] = from.F[i].Clone();
                }
                link = value;
                section.doc.Saved = false;
            }
        }
    }

    public partial class Range
    {
        /// <summary>A section break that starts a new page (the break the programs insert) goes in right before the range.</summary>
        public void InsertBreak([Optional] ref object Type)
        {
            // The default type is wdPageBreak, which this stub refuses, so InsertBreak without
            // Type always throws. Word inserts a page break then, and also supports column, line
            // and other section breaks.
            var t = Wd.Arg(Type, WdBreakType.wdPageBreak);
            if (t != WdBreakType.wdSectionBreakNextPage) throw Wd.Error("Der Umbruch " + t + " ist in diesem Stand-in nicht nachgebildet.");
            if (story != Document.Main) throw Wd.Error("Ein Abschnittswechsel ist hier nicht möglich.");
            var doc = Document;
            var at = doc.SectionList().First(s => s == doc.LastSection || s.Range.End > start);
            int p = story.Insert(start, "\f");
            story.F[p].P["Section"] = at.Split();
            Application.Changes++;
        }

        /// <summary>For a header or footer: the next section's of the same kind that is not the same story; else null.</summary>
        public Range NextStoryRange
        {
            get
            {
                if (story.Doc == null || story.Type < WdStoryType.wdEvenPagesHeaderStory) return null;
                var secs = story.Doc.SectionList();
                int key = secs.SelectMany(s => s.parts).Where(kv => kv.Value.own == story).Select(kv => kv.Key).FirstOrDefault();
                bool seen = false;
                foreach (var s in secs)
                {
                    var st = key == 0 ? null : s.Shows(key);
                    if (st == story) seen = true;
                    else if (seen && st != null) return new Range(st, 0, st.Length);
                }
                return null;
            }
        }

        public Fields Fields => new Fields(this);
    }

    // ------------------------------------------------------------------ fields

    public partial class Document
    {
        internal readonly List<Field> FieldList = new List<Field>();
    }

    public partial class Fields : IEnumerable
    {
        readonly Range owner;
        internal Fields(Range owner) { this.owner = owner; }
        List<Field> List => owner.Inside(owner.Document.FieldList, f => f.range);
        public int Count => List.Count;
        public Field this[int Index] => Wd.Item(List, Index);
        public IEnumerator GetEnumerator() { return List.GetEnumerator(); }

        /// <summary>A field in place of Range; its result is worked out now (PAGE: the page number there).</summary>
        public Field Add(Range Range, [Optional] ref object Type, [Optional] ref object Text, [Optional] ref object PreserveFormatting)
        {
            // PreserveFormatting is ignored in this stub. When it is true, Word adds a \*
            // MERGEFORMAT switch to the field code.
            var inText = AddInText(Range, Type, Text);
            if (inText != null) return inText;
            var type = Wd.Arg(Type, WdFieldType.wdFieldEmpty);
            string code = (type == WdFieldType.wdFieldPage ? "PAGE" : type == WdFieldType.wdFieldNumPages ? "NUMPAGES" : Field.CodeName(type)) + (Wd.Given(Text) ? " " + Text : "");
            if (type == WdFieldType.wdFieldEmpty) type = Field.TypeOf(code);
            var f = new Field(Range.Document, type, code.Trim());
            string result = f.Evaluate(Range.story, Range.start);
            Range.story.RemoveContent(Range.start, Range.end);
            int p = Range.story.Insert(Range.start, result, Range);
            f.range = new Range(Range.story, p, p + result.Length);
            Range.Document.FieldList.Add(f);
            return f;
        }
    }

    public partial class Field
    {
        readonly Document doc;
        internal Range range;
        internal string code;
        internal Field(Document doc, WdFieldType type, string code) { this.doc = doc; this.type = type; this.code = code; }
        readonly WdFieldType type;
        public WdFieldType Type => InText ? TextType() : type;
        public Range Result => InText ? TextResult() : new Range(range.story, range.start, range.end);

        /// <summary>The field's result at pos of story (a header shows the page of the first section using it).</summary>
        internal string Evaluate(Story story, int pos, Section shownIn = null)
        {
            var sections = doc.SectionList();
            if (Type == WdFieldType.wdFieldNumPages) return (sections.Last().FirstPage + sections.Last().Range.Text.Count(c => c == '\f')).ToString();
            if (Type != WdFieldType.wdFieldPage) return OtherResult();
            var s = shownIn ?? (story == doc.Main ? sections.First(x => x == doc.LastSection || x.Range.End > pos)
                               : sections.FirstOrDefault(x => new[] { 1, 2, 3, 11, 12, 13 }.Any(k => x.Shows(k) == story)) ?? sections[0]);
            int page = s.FirstPage;
            if (story == doc.Main) page += doc.Main.Text.Substring(s.Range.Start, Math.Max(0, pos - s.Range.Start)).Count(c => c == '\f');
            return page.ToString();
        }
    }

    // ------------------------------------------------------------------ pictures

    public partial class InlineShapes
    {
        /// <summary>A picture from FileName in place of Range (default: the start of this collection's range),
        /// sized as the picture is (pixels at 96 dpi).</summary>
        public InlineShape AddPicture(string FileName, [Optional] ref object LinkToFile, [Optional] ref object SaveWithDocument, [Optional] ref object Range)
        {
            return Insert(Range, null, Picture.Load(FileName, LinkToFile, SaveWithDocument));
        }
    }

    /// <summary>A picture's file and size (points); with the aspect ratio locked, setting one side scales the other.</summary>
    internal sealed class Picture
    {
        internal string File; internal bool Linked; internal byte[] Data;
        internal float Width, Height; internal MsoTriState Lock = MsoTriState.msoFalse;
        internal static Picture Load(string file, object link, object save)
        {
            string local = Wd.Local(file);
            if (!System.IO.File.Exists(local)) throw Wd.Error("Die Datei wurde nicht gefunden. (" + file + ")", unchecked((int)0x800A1436));
            var p = new Picture { File = file, Linked = Wd.Given(link) && Wd.True(link) };
            if (!p.Linked || (Wd.Given(save) && Wd.True(save))) p.Data = System.IO.File.ReadAllBytes(local);
            // The size assumes 96 pixels per inch (0.75 pt per pixel), whatever resolution the
            // file stores. For example, a 600-pixel-wide scan at 300 dpi comes out 450 pt wide
            // here, where Word, which uses the image's stored resolution, makes it 144 pt.
            using (var img = System.Drawing.Image.FromFile(local)) { p.Width = img.Width * 0.75f; p.Height = img.Height * 0.75f; }
            return p;
        }
        internal void SetWidth(float w) { if (Lock != MsoTriState.msoFalse && Width > 0) Height = Height * w / Width; Width = w; Application.Changes++; }
        internal void SetHeight(float h) { if (Lock != MsoTriState.msoFalse && Height > 0) Width = Width * h / Height; Height = h; Application.Changes++; }
        internal string Describe() { return Wd.FileName(File) + (Linked ? ", verknüpft" : "") + (Data != null ? ", eingebettet" : "") + ", " + WdLayout.N(Width) + " x " + WdLayout.N(Height) + " pt" + (Lock != MsoTriState.msoFalse ? ", Seitenverhältnis gesperrt" : ""); }
    }

    public partial class InlineShape
    {
        internal Picture picture;
        /// <summary>
        /// Width, Height and LockAspectRatio throw for an inline OLE object in this stub, since
        /// only pictures carry a size. In Word every inline shape has them.
        /// </summary>
        Picture Pic => picture ?? throw Wd.Error("Diese Eigenschaft ist nur für Grafiken verfügbar.");
        public MsoTriState LockAspectRatio { get { return Pic.Lock; } set { Pic.Lock = value; } }
        public float Width { get { return Pic.Width; } set { Pic.SetWidth(value); } }
        public float Height { get { return Pic.Height; } set { Pic.SetHeight(value); } }
    }

    public partial class Shapes
    {
        /// <summary>A floating picture anchored in the paragraph of Anchor (default: the first paragraph); in front of the text.</summary>
        public Shape AddPicture(string FileName, [Optional] ref object LinkToFile, [Optional] ref object SaveWithDocument,
            [Optional] ref object Left, [Optional] ref object Top, [Optional] ref object Width, [Optional] ref object Height, [Optional] ref object Anchor)
        {
            var pic = Picture.Load(FileName, LinkToFile, SaveWithDocument);
            var a = Anchor as Range ?? doc.Content;
            var shape = new Shape(doc, new Range(a.story, a.start, a.start) { Sticky = true }) { picture = pic };
            shape.Left = Wd.Arg(Left, 0f); shape.Top = Wd.Arg(Top, 0f);
            if (Wd.Given(Width)) pic.Width = Wd.Arg(Width, 0f);
            if (Wd.Given(Height)) pic.Height = Wd.Arg(Height, 0f);
            list.Add(shape);
            doc.Saved = false;
            return shape;
        }
    }

    public partial class Shape
    {
        internal Picture picture;
        WrapFormat wrap;
        /// <summary>
        /// Likewise, a WordArt shape from AddTextEffect has no Width, Height or LockAspectRatio
        /// here and throws, while Word gives every shape a size.
        /// </summary>
        Picture Pic => picture ?? throw Wd.Error("Diese Eigenschaft ist nur für Grafiken verfügbar.");
        public MsoTriState LockAspectRatio { get { return Pic.Lock; } set { Pic.Lock = value; } }
        public float Width { get { return Pic.Width; } set { Pic.SetWidth(value); } }
        public float Height { get { return Pic.Height; } set { Pic.SetHeight(value); } }
        public WrapFormat WrapFormat => wrap ?? (wrap = new WrapFormat());
        public WdRelativeHorizontalPosition RelativeHorizontalPosition { get; set; } = WdRelativeHorizontalPosition.wdRelativeHorizontalPositionColumn;
        public WdRelativeVerticalPosition RelativeVerticalPosition { get; set; } = WdRelativeVerticalPosition.wdRelativeVerticalPositionParagraph;
    }

    public partial class WrapFormat
    {
        public WdWrapType Type { get; set; } = WdWrapType.wdWrapFront;
    }

    // ------------------------------------------------------------------ the Word window

    /// <summary>The Word window lists pictures, custom and locked styles, protection, task panes, list templates,
    /// sections with their page setup and headers/footers (PAGE fields as each section shows them) and view options.</summary>
    sealed class LayoutLister : WordExtension
    {
        static string Cm(float pt) { return WdLayout.N(pt * 2.54f / 72f); }
        static string E(Enum e) { return System.Text.RegularExpressions.Regex.Replace(e.ToString(), "^wd(WrapType|Wrap|RelativeHorizontalPosition|RelativeVerticalPosition|AlignParagraph|LineSpace|ListNumberStyle|ListLevelAlign|Trailing|Paper|Orient|TaskPane)", ""); }

        public override void Describe(Document doc, List<string> lines)
        {
            var paras = doc.Main.ParagraphSpans();
            int Para(Range r) => paras.FindIndex(p => r.start < p[1]) + 1;
            int n = 0;
            foreach (InlineShape s in doc.InlineShapes)
                if (s.picture != null) lines.Add($"[Bild {++n} in Absatz {Para(s.range)}: {s.picture.Describe()}]");
            n = 0;
            foreach (var s in doc.ShapeList.Where(x => x.picture != null))
                lines.Add($"[Grafik {++n} in Absatz {Para(s.Anchor)}: {s.picture.Describe()},\r\n    Umbruch {E(s.WrapFormat.Type)}, links {Cm(s.Left)} cm von {E(s.RelativeHorizontalPosition)}, oben {Cm(s.Top)} cm von {E(s.RelativeVerticalPosition)}]");

            var custom = doc.StyleList.Where(s => !s.BuiltIn).ToList();
            int locked = doc.StyleList.Count(s => s.Locked);
            if (locked > 0 || doc.StyleLock || doc.ProtectionType != WdProtectionType.wdNoProtection)
                lines.Add($"[Formatvorlagen gesperrt: {locked} von {doc.StyleList.Count}; Schutz: {doc.ProtectionType}{(doc.StyleLock ? ", nur nicht gesperrte Formatvorlagen" : "")}]");
            foreach (var s in custom)
            {
                var f = s.Font; var pf = s.ParagraphFormat;
                lines.Add($"[Formatvorlage \"{s.NameLocal}\" ({(s.Locked ? "gesperrt, " : "")}basiert auf {s.get_BaseStyle()?.ToString() ?? "-"}, nächste {s.get_NextParagraphStyle()}): " +
                    $"{f.Name} {WdLayout.N(f.Size)} pt{(f.Bold != 0 ? " fett" : "")}{(f.Italic != 0 ? " kursiv" : "")},\r\n    {E(pf.Alignment)}, vor {WdLayout.N(pf.SpaceBefore)} pt, nach {WdLayout.N(pf.SpaceAfter)} pt, " +
                    $"Zeilenabstand {E(pf.LineSpacingRule)} {WdLayout.N(pf.LineSpacing)} pt{(pf.KeepWithNext != 0 ? ", nicht vom nächsten trennen" : "")}]");
            }
            if (doc.Application.active == doc)
                foreach (var p in doc.Application.PanesShown) lines.Add($"[Aufgabenbereich: {E(p.Kind)}]");

            foreach (var t in doc.ListTemplateList)
            {
                var l = t.ListLevels[1];
                lines.Add($"[Listvorlage \"{t.Name}\"{(t.OutlineNumbered ? " (Gliederung)" : "")}, Ebene 1: \"{l.NumberFormat}\" {l.Font.Name}{(l.Font.Bold == -1 ? " fett" : "")}, {E(l.NumberStyle)}, {E(l.Alignment)},\r\n    " +
                    $"Nummer {Cm(l.NumberPosition)} cm, Tab {Cm(l.TabPosition)} cm, Text {Cm(l.TextPosition)} cm, {E(l.TrailingCharacter)}, Beginn {l.StartAt}, neu nach Ebene {l.ResetOnHigher}, Formatvorlage \"{l.LinkedStyle}\"]");
            }

            var secs = doc.SectionList();
            var view = doc.ActiveWindow.View;
            bool plain = secs.Count == 1 && secs[0].parts.Count == 0 && secs[0].PageSetup.TopMargin == doc.Application.CentimetersToPoints(2.5f)
                && secs[0].PageSetup.PaperSize == WdPaperSize.wdPaperA4 && secs[0].PageSetup.Orientation == WdOrientation.wdOrientPortrait
                && !view.ShowTextBoundaries && !view.DisplayPageBoundaries;
            if (plain) return;
            foreach (var s in secs)
            {
                var ps = s.PageSetup;
                lines.Add($"[Abschnitt {s.Index}, Seite {s.FirstPage}: {E(ps.PaperSize)} {E(ps.Orientation)} {Cm(ps.PageWidth)} x {Cm(ps.PageHeight)} cm,\r\n    Ränder oben {Cm(ps.TopMargin)}, unten {Cm(ps.BottomMargin)}, " +
                    $"links {Cm(ps.LeftMargin)}, rechts {Cm(ps.RightMargin)}, Bundsteg {Cm(ps.Gutter)} cm{(s.PageNumbers.RestartNumberingAtSection ? ", Seitenzahlen ab " + s.PageNumbers.StartingNumber : "")}]");
                foreach (int key in new[] { 1, 2, 3, 11, 12, 13 })
                {
                    var st = s.Shows(key);
                    if (st == null || st.Text.Trim('\r') == "") continue;
                    var hf = s.Part((WdHeaderFooterIndex)(key % 10), key > 10);
                    var text = st.Text;
                    foreach (var f in doc.FieldList.Where(x => x.range.story == st).OrderByDescending(x => x.range.start))
                        text = text.Substring(0, f.range.start) + f.Evaluate(st, f.range.start, s) + text.Substring(f.range.end);
                    string where = hf.Index == WdHeaderFooterIndex.wdHeaderFooterFirstPage ? " erste Seite" : hf.Index == WdHeaderFooterIndex.wdHeaderFooterEvenPages ? " gerade Seiten" : "";
                    lines.Add($"    {(hf.footer ? "Fußzeile" : "Kopfzeile")}{where}{(hf.LinkToPrevious ? " (wie vorher)" : "")}: {text.TrimEnd('\r').Replace("\r", " / ")}");
                }
            }
            if (view.ShowTextBoundaries || view.DisplayPageBoundaries)
                lines.Add($"[Ansicht:{(view.ShowTextBoundaries ? " Textbegrenzungen" : "")}{(view.DisplayPageBoundaries ? " Seitenränder" : "")}]");
        }
    }
}

// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), the members 015_Kap07CS calls:
// bookmarks (valid names, the predefined ones such as \Para and \EndOfDoc), tables (Tables.Add, rows added,
// rows of a range, borders, shading, row and cell text flow, ConvertToText, Range.ConvertToTable), the
// selection type, INDEX fields, legacy form fields and document protection read from a .docx/.docm, mail
// merge (main document type, the data source a main document names: a delimited text file, with its field
// names, RecordCount and ActiveRecord; merge fields show the active record), and Undo.
// Row and cell formatting is kept on the row's and cell's end marks ("\a"), so it moves with the text.
// Undo: before a story changes, the story (text, formatting, tables, live ranges, bookmarks, fields) is
// copied; the changes made from one place of the calling program form one step.
namespace Microsoft.Office.Interop.Word
{
    public enum WdSelectionType { wdSelectionIP = 1, wdSelectionNormal = 2, wdSelectionRow = 5 }
    public enum WdDefaultTableBehavior { wdWord8TableBehavior = 0 }
    public enum WdAutoFitBehavior { wdAutoFitFixed = 0, wdAutoFitWindow = 2 }
    public enum WdCellVerticalAlignment { wdCellAlignVerticalTop = 0, wdCellAlignVerticalCenter = 1 }
    public enum WdRowAlignment { wdAlignRowLeft = 0, wdAlignRowCenter = 1 }
    public enum WdLineStyle { wdLineStyleNone = 0, wdLineStyleSingle = 1, wdLineStyleDot = 2, wdLineStyleDouble = 7 }
    public enum WdColor { wdColorAutomatic = -16777216, wdColorGray25 = 12632256 }
    public enum WdAlertLevel { wdAlertsAll = -1 }
    public enum WdMailMergeMainDocType { wdNotAMergeDocument = -1, wdFormLetters = 0, wdMailingLabels = 1, wdEnvelopes = 2, wdCatalog = 3, wdEMail = 4, wdFax = 5 }
    public enum WdMailMergeActiveRecord { wdNoActiveRecord = -1 }

    public partial class Application
    {
        /// <summary>
        /// DisplayAlerts is stored and never read, so Close still asks with a message box whatever
        /// its value. Word suppresses alerts and takes the default answer when alerts are switched
        /// off.
        /// </summary>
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
            // NumRows, InitialColumnWidth, Format, the Apply arguments, AutoFit, AutoFitBehavior
            // and DefaultTableBehavior are ignored. The row count is the number of paragraphs, and
            // the table always gets single borders. In Word these arguments set the size and an
            // AutoFormat.
            string sep = Table.Sep(Separator);
            var paras = story.ParagraphSpans().Where(p => Touches(p[0], p[1])).ToList();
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

        /// <summary>The predefined bookmarks the programs read, \Para (the paragraph of the selection) and \EndOfDoc, worked
        /// out from the selection of the document's window; null for other names.</summary>
        internal Bookmark Predefined(string name)
        {
            var sel = doc.ActiveWindow.Selection;
            var st = sel.story;
            int[] span;
            // Only \Para and \EndOfDoc are known here. Word's other predefined bookmarks, such as
            // \Sel, \StartOfDoc, \Line, \Page, \Char and \Section, throw NoMember in this stub.
            switch (name.ToLowerInvariant())
            {
                case "\\para": span = sel.UnitSpan(WdUnits.wdParagraph, sel.start); break;
                case "\\endofdoc": span = new[] { st.Length, st.Length }; break;
                default: return null;
            }
            return new Bookmark(name, new Range(st, span[0], span[1]));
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

        /// <summary>The separator as the programs give it, a text (default: tab).</summary>
        internal static string Sep(object separator) { return separator as string ?? "\t"; }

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
        /// <summary>
        /// ShowFieldCodes is stored only, and the Word window of this stub always shows field
        /// results. In Word it switches the document view to field codes.
        /// </summary>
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
            list = doc.FormFieldList.Where(f => r == null || (f.range.story == r.story && r.Touches(f.range.start, f.range.end)))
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
                return f ?? throw Wd.NoMember();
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

        /// <summary>The number (1-based) of the record the merge fields show.</summary>
        public WdMailMergeActiveRecord ActiveRecord
        {
            get { return Name == "" ? WdMailMergeActiveRecord.wdNoActiveRecord : (WdMailMergeActiveRecord)active; }
            set
            {
                if (Name == "") throw Wd.Error("Diese Methode oder Eigenschaft ist nicht verfügbar, weil das Dokument kein Seriendruck-Hauptdokument mit Datenquelle ist.", unchecked((int)0x800A1775));
                // Only record numbers from 1 to RecordCount are accepted. Word's relative values
                // such as wdFirstRecord or wdNextRecord are negative, so they land in n < 1 here
                // and throw.
                int n = (int)value;
                if (n < 1 || n > records.Count) throw Wd.Error("Der angeforderte Datensatz ist nicht vorhanden.", unchecked((int)0x800A1776));
                active = n;
                doc.MailMerge.Show();
            }
        }
        internal string[] Record() { return active >= 1 && active <= records.Count ? records[active - 1] : null; }

        internal void Load(string path, int activeRecord)
        {
            // Only a delimited text file can be a data source in this stub. Word also reads Excel
            // workbooks, Access databases and other sources.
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
                st.Append(first);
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

// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), the members 017_Kap13 calls:
// document variables (Document.Variables) and the custom document properties (CustomDocumentProperties,
// the Office core's DocumentProperties). Both are read from a .docx (settings part w:docVars, custom
// properties part) and saved with it; the Word window lists them.
namespace Microsoft.Office.Interop.Word
{
    public partial class Document
    {
        internal readonly List<Variable> VariableList = new List<Variable>();
        DocumentProperties customProps;
        internal DocumentProperties CustomProps => customProps ?? (customProps = new DocumentProperties { Changed = () => Saved = false });
        /// <summary>Late bound in Word: callers reach Add, Count, Item, Name, Value and Delete by reflection.</summary>
        public object CustomDocumentProperties => CustomProps;
        public Variables Variables => new Variables(this);
    }

    public partial class Variables : IEnumerable
    {
        readonly Document doc;
        internal Variables(Document doc) { this.doc = doc; }
        public int Count => doc.VariableList.Count;
        /// <summary>1-based number or the variable's name (case-insensitive).</summary>
        public Variable this[object Index]
        {
            get
            {
                var v = Index is string s ? doc.VariableList.FirstOrDefault(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase))
                                          : doc.VariableList.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
                return v ?? throw Wd.Error("Das Objekt wurde gelöscht.", unchecked((int)0x800A1745));
            }
        }
        public Variable Add(string Name, [Optional] ref object Value)
        {
            if (doc.VariableList.Any(x => string.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)))
                throw Wd.Error("Dieser Variablenname ist bereits vorhanden.", unchecked((int)0x800A170F));
            var v = new Variable(doc, Name, Wd.Given(Value) ? Convert.ToString(Value) : "");
            doc.VariableList.Add(v);
            doc.Saved = false;
            return v;
        }
        public IEnumerator GetEnumerator() { return doc.VariableList.ToList().GetEnumerator(); }
    }

    public partial class Variable
    {
        readonly Document doc;
        internal Variable(Document doc, string name, string value) { this.doc = doc; Name = name; Value = value; }
        public string Name { get; }
        /// <summary>
        /// Value has no setter in this stub, so a variable's value can only be given in
        /// Variables.Add. In Word, Variable.Value can be both read and written.
        /// </summary>
        public string Value { get; }
        public void Delete() { doc.VariableList.Remove(this); doc.Saved = false; }
    }

    /// <summary>Reads and writes document variables and custom properties; lists them in the Word window.</summary>
    sealed class DocumentDataIO : WordExtension
    {
        const string FormatId = "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}";

        public override void Opened(Document doc, WordprocessingDocument package)
        {
            var vars = package.MainDocumentPart?.DocumentSettingsPart?.Settings?.GetFirstChild<W.DocumentVariables>();
            foreach (var v in vars?.Elements<W.DocumentVariable>() ?? Enumerable.Empty<W.DocumentVariable>())
                doc.VariableList.Add(new Variable(doc, v.Name?.Value, v.Val?.Value ?? ""));
            foreach (var p in package.CustomFilePropertiesPart?.Properties?.Elements<CP.CustomDocumentProperty>() ?? Enumerable.Empty<CP.CustomDocumentProperty>())
            {
                var x = p.FirstChild;   // the programs keep texts and whole numbers
                var type = x is VT.VTInt32 ? MsoDocProperties.msoPropertyTypeNumber : MsoDocProperties.msoPropertyTypeString;
                doc.CustomProps.Add(p.Name?.Value, false, type, x?.InnerText);
            }
        }

        public override void Saving(Document doc, WordprocessingDocument package)
        {
            var main = package.MainDocumentPart;
            var settingsPart = main.DocumentSettingsPart ?? main.AddNewPart<DocumentSettingsPart>();
            if (settingsPart.Settings == null) settingsPart.Settings = new W.Settings();
            var settings = settingsPart.Settings;
            settings.GetFirstChild<W.DocumentVariables>()?.Remove();
            if (doc.VariableList.Count > 0)
            {
                var vars = new W.DocumentVariables(doc.VariableList.Select(v => new W.DocumentVariable { Name = v.Name, Val = v.Value }));
                // schema order: docVars comes before these
                var after = new[] { "rsids", "mathPr", "attachedSchema", "themeFontLang", "clrSchemeMapping", "doNotIncludeSubdocsInStats",
                    "doNotAutoCompressPictures", "forceUpgrade", "captions", "readModeInkLockDown", "smartTagType", "schemaLibrary",
                    "shapeDefaults", "doNotEmbedSmartTags", "decimalSymbol", "listSeparator" };
                var next = settings.ChildElements.FirstOrDefault(e => after.Contains(e.LocalName));
                if (next != null) settings.InsertBefore(vars, next); else settings.Append(vars);
            }
            settings.Save();

            if (doc.CustomProps.Count == 0 && package.CustomFilePropertiesPart == null) return;
            var part = package.CustomFilePropertiesPart ?? package.AddCustomFilePropertiesPart();
            var props = new CP.Properties();
            int id = 2;
            foreach (DocumentProperty p in doc.CustomProps)
            {
                var e = new CP.CustomDocumentProperty { FormatId = FormatId, PropertyId = id++, Name = p.Name };
                if (p.Type == MsoDocProperties.msoPropertyTypeNumber) e.Append(new VT.VTInt32(p.Value.ToString()));
                else e.Append(new VT.VTLPWSTR(p.Value?.ToString() ?? ""));
                props.Append(e);
            }
            part.Properties = props;
            props.Save();
        }

        public override void Describe(Document doc, List<string> lines)
        {
            foreach (DocumentProperty p in doc.CustomProps) lines.Add($"[Dokumenteigenschaft {p.Name} = {p.Value}]");
            foreach (var v in doc.VariableList) lines.Add($"[Dokumentvariable {v.Name} = {v.Value}]");
        }
    }
}
