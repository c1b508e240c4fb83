// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word): Word cannot be had here.
// Core: Application, Documents, Document, Windows/Window, the story text model, Range, Selection,
// Paragraphs, Characters, Font, ParagraphFormat, Tables/Rows/Columns/Cells, Bookmarks, the .docx
// reader/writer (Open XML SDK) and the plain Word window. Other areas add members in Word.NNN.cs files
// (every class here is partial).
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
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;
using WinForms = System.Windows.Forms;

namespace Microsoft.Office.Interop.Word
{
    public enum WdSaveOptions { wdDoNotSaveChanges = 0, wdSaveChanges = -1, wdPromptToSaveChanges = -2 }
    public enum WdOriginalFormat { wdWordDocument = 0, wdOriginalDocumentFormat = 1, wdPromptUser = 2 }
    public enum WdWindowState { wdWindowStateNormal = 0, wdWindowStateMaximize = 1, wdWindowStateMinimize = 2 }
    public enum WdCollapseDirection { wdCollapseEnd = 0, wdCollapseStart = 1 }
    public enum WdUnits { wdCharacter = 1, wdWord = 2, wdSentence = 3, wdParagraph = 4, wdLine = 5, wdStory = 6, wdCell = 12, wdColumn = 9, wdRow = 10, wdTable = 15 }
    public enum WdInformation { wdWithInTable = 12, wdStartOfRangeRowNumber = 13, wdEndOfRangeRowNumber = 14, wdStartOfRangeColumnNumber = 16, wdEndOfRangeColumnNumber = 17 }
    public enum WdConstants { wdUndefined = 9999999, wdToggle = 9999998, wdForward = 1073741823, wdBackward = -1073741823 }
    public enum WdStoryType { wdMainTextStory = 1, wdFootnotesStory = 2, wdEndnotesStory = 3, wdCommentsStory = 4, wdTextFrameStory = 5, wdEvenPagesHeaderStory = 6, wdPrimaryHeaderStory = 7, wdEvenPagesFooterStory = 8, wdPrimaryFooterStory = 9, wdFirstPageHeaderStory = 10, wdFirstPageFooterStory = 11 }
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

        public Application() { Documents = new Documents(this); Windows = new Windows(this); }

        internal void Alive() { if (quit) throw Wd.Error("Der RPC-Server ist nicht verfügbar.", unchecked((int)0x800706BA)); }

        public string Name => "Microsoft Word";
        public string Version => "16.0";
        public string Build => "16.0.4266";
        public Documents Documents { get; }
        public Windows Windows { get; }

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
        public Application Application => app;
        public Application Parent => app;
        public int Count { get { app.Alive(); return app.docs.Count; } }

        /// <summary>1-based number or the document's name.</summary>
        public Document this[object Index]
        {
            get
            {
                app.Alive();
                if (Index is string s)
                    return app.docs.FirstOrDefault(d => string.Equals(d.Name, s, StringComparison.OrdinalIgnoreCase) || string.Equals(d.FullName, s, StringComparison.OrdinalIgnoreCase))
                        ?? throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
                int i = Convert.ToInt32(Index);
                if (i < 1 || i > app.docs.Count) throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
                return app.docs[i - 1];
            }
        }
        public IEnumerator GetEnumerator() { return app.docs.ToList().GetEnumerator(); }

        /// <summary>New document, from Template (a .dotx/.docx) when given.</summary>
        public Document Add([Optional] ref object Template, [Optional] ref object NewTemplate, [Optional] ref object DocumentType, [Optional] ref object Visible)
        {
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
            d.Saved = true;
            app.docs.Add(d);
            app.Activate(d);
            return d;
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
        public Application Parent => app;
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
        public void Select() { Content.Select(); }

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
            app.Remove(this);
        }
    }

    // ------------------------------------------------------------------ Windows

    public partial class Windows : IEnumerable
    {
        readonly Application app;
        internal Windows(Application app) { this.app = app; }
        public int Count => app.docs.Count;
        public Window this[object Index]
        {
            get
            {
                if (Index is string s) return app.docs.First(d => d.ActiveWindow.Caption == s || d.Name == s).ActiveWindow;
                return app.Documents[Index].ActiveWindow;
            }
        }
        public IEnumerator GetEnumerator() { return app.docs.Select(d => d.ActiveWindow).ToList().GetEnumerator(); }
    }

    public partial class Window
    {
        readonly Document doc;
        internal Window(Document doc) { this.doc = doc; Selection = new Selection(doc.Main, 0, 0); }
        public Application Application => doc.Application;
        public Document Document => doc;
        public Selection Selection { get; }
        public string Caption => doc.Name;
        public bool Visible { get; set; } = true;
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
        public int StoryLength => story.Length;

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

        public Range Duplicate => new Range(story, start, end);
        public void SetRange(int Start, int End) { this.Start = Start; this.End = End; if (start > end) end = start; }

        public void InsertAfter(string Text)
        {
            int p = story.Insert(end, Text, this);
            end = p + Wd.Marks(Text).Length;
            if (start > p) start = p;
        }
        public void InsertBefore(string Text)
        {
            int n = Wd.Marks(Text).Length;
            int p = story.Insert(start, Text, this);
            start = p; end += n;
        }
        public void InsertParagraphAfter() { InsertAfter("\r"); }
        public void InsertParagraphBefore() { InsertBefore("\r"); }
        public void InsertParagraph() { Text = "\r"; }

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
            sel.story = story; story.Register(sel);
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
                case WdUnits.wdStory: return new[] { 0, story.Length };
                case WdUnits.wdWord:
                    {
                        int s = pos, e = pos;
                        if (pos < T.Length && (char.IsLetterOrDigit(T[pos]) || T[pos] == '_'))
                        {
                            while (s > 0 && (char.IsLetterOrDigit(T[s - 1]) || T[s - 1] == '_')) s--;
                            while (e < T.Length && (char.IsLetterOrDigit(T[e]) || T[e] == '_')) e++;
                        }
                        else e = Math.Min(pos + 1, T.Length);
                        while (e < T.Length && T[e] == ' ') e++;
                        return new[] { s, e };
                    }
                case WdUnits.wdCell:
                    {
                        var t = story.TableAt(pos);
                        var c = t?.CellAt(pos);
                        return c != null ? new[] { c.range.start, c.range.end } : UnitSpan(WdUnits.wdParagraph, pos);
                    }
                case WdUnits.wdRow:
                    {
                        var t = story.TableAt(pos);
                        if (t == null) return UnitSpan(WdUnits.wdParagraph, pos);
                        var row = t.Rows.Cast<Row>().First(r => r.range.start <= pos && pos < r.range.end);
                        return new[] { row.range.start, row.range.end };
                    }
                case WdUnits.wdTable:
                    {
                        var t = story.TableAt(pos);
                        return t != null ? new[] { t.range.start, t.range.end } : UnitSpan(WdUnits.wdParagraph, pos);
                    }
                default: // paragraph, line and sentence: the paragraph
                    foreach (var p in story.ParagraphSpans()) if (pos < p[1]) return p;
                    return new[] { story.Length, story.Length };
            }
        }

        /// <summary>Moves End by Count units (positive forward); returns the units moved.</summary>
        public int MoveEnd([Optional] ref object Unit, [Optional] ref object Count)
        {
            var u = Wd.Arg(Unit, WdUnits.wdCharacter); int n = Wd.Arg(Count, 1), moved = 0;
            for (; n > 0 && end < story.Length; n--, moved++) end = UnitSpan(u, end)[1];
            for (; n < 0 && end > start; n++, moved--) { var sp = UnitSpan(u, end - 1); end = Math.Max(start, sp[0]); }
            return moved;
        }
        public int MoveStart([Optional] ref object Unit, [Optional] ref object Count)
        {
            var u = Wd.Arg(Unit, WdUnits.wdCharacter); int n = Wd.Arg(Count, 1), moved = 0;
            for (; n < 0 && start > 0; n++, moved--) start = UnitSpan(u, start - 1)[0];
            for (; n > 0 && start < story.Length; n--, moved++) start = UnitSpan(u, start)[1];
            if (end < start) end = start;
            return moved;
        }
        /// <summary>Collapses and moves the range Count units; returns the units moved.</summary>
        public int Move([Optional] ref object Unit, [Optional] ref object Count)
        {
            int n = Wd.Arg(Count, 1);
            object dir = n > 0 ? WdCollapseDirection.wdCollapseEnd : WdCollapseDirection.wdCollapseStart;
            if (start != end) { Collapse(ref dir); n -= Math.Sign(n); }
            object c = n;
            int moved = n >= 0 ? MoveEnd(ref Unit, ref c) : MoveStart(ref Unit, ref c);
            if (n >= 0) start = end; else end = start;
            return moved;
        }
        /// <summary>Widens the range to whole units; returns the characters added.</summary>
        public int Expand([Optional] ref object Unit)
        {
            var u = Wd.Arg(Unit, WdUnits.wdWord);
            int len = end - start;
            int s = UnitSpan(u, start)[0];
            int e = end > start ? UnitSpan(u, end - 1)[1] : UnitSpan(u, start)[1];
            start = s; end = Math.Max(e, s);
            return end - start - len;
        }

        public object get_Information(WdInformation Type)
        {
            var t = story.TableAt(start);
            switch (Type)
            {
                case WdInformation.wdWithInTable: return t != null;
                case WdInformation.wdStartOfRangeRowNumber: case WdInformation.wdEndOfRangeRowNumber:
                    {
                        int pos = Type == WdInformation.wdStartOfRangeRowNumber ? start : Math.Max(start, end - 1);
                        var c = story.TableAt(pos)?.CellAt(pos); return c != null ? c.RowIndex : -1;
                    }
                case WdInformation.wdStartOfRangeColumnNumber: case WdInformation.wdEndOfRangeColumnNumber:
                    {
                        int pos = Type == WdInformation.wdStartOfRangeColumnNumber ? start : Math.Max(start, end - 1);
                        var c = story.TableAt(pos)?.CellAt(pos); return c != null ? c.ColumnIndex : -1;
                    }
            }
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

        public Font Font
        {
            get { return new Font(this); }
            set { var f = Font; f.Bold = value.Bold; f.Italic = value.Italic; f.Size = value.Size; f.Name = value.Name; f.Subscript = value.Subscript; f.Superscript = value.Superscript; }
        }
        public ParagraphFormat ParagraphFormat => new ParagraphFormat(this);
        public int Bold { get { return Font.Bold; } set { Font.Bold = value; } }
        public int Italic { get { return Font.Italic; } set { Font.Italic = value; } }

        // --- parts

        public Paragraphs Paragraphs => new Paragraphs(this);
        public Characters Characters => new Characters(this);
        public Words Words => new Words(this);
        public Tables Tables => new Tables(story.TableList.Where(t => t.range.start < Math.Max(end, start + 1) && t.range.end > start).ToList());
        public Cells Cells
        {
            get
            {
                var t = story.TableAt(start) ?? throw Wd.Error("Die Markierung befindet sich nicht in einer Tabelle.");
                return new Cells(t.AllCells().Where(c => c.range.end > start && c.range.start < Math.Max(end, start + 1)).ToList());
            }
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
            story.RemoveContent(start, end);
            int p = story.Insert(start, Text, this);
            start = end = p + Wd.Marks(Text).Length;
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
        public int Superscript { get { return Tri("Superscript"); } set { Tri("Superscript", value); if (value != 0) r.SetChar("Subscript", false); } }
        public int Hidden { get { return Tri("Hidden"); } set { Tri("Hidden", value); } }
        public float Size { get { var v = r.GetChar("Size", 11f); return v == null ? Undef : Convert.ToSingle(v); } set { r.SetChar("Size", value); } }
        public string Name { get { return (string)r.GetChar("Name", "Calibri") ?? ""; } set { r.SetChar("Name", value); } }
    }

    public partial class ParagraphFormat
    {
        readonly Range r;
        internal ParagraphFormat(Range r) { this.r = r; }
        public WdParagraphAlignment Alignment
        {
            get { var v = r.GetPara("Alignment", WdParagraphAlignment.wdAlignParagraphLeft); return v == null ? (WdParagraphAlignment)WdConstants.wdUndefined : (WdParagraphAlignment)v; }
            set { r.SetPara("Alignment", value); }
        }
        public float LeftIndent
        {
            get { var v = r.GetPara("LeftIndent", 0f); return v == null ? (float)WdConstants.wdUndefined : Convert.ToSingle(v); }
            set { r.SetPara("LeftIndent", value); }
        }
    }

    // ------------------------------------------------------------------ Paragraphs, Characters, Words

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
        public Paragraph this[int Index] => Index >= 1 && Index <= list.Count ? list[Index - 1] : throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
        public Paragraph First => this[1];
        public Paragraph Last => this[list.Count];
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public partial class Paragraph
    {
        internal Paragraph(Range r) { Range = r; }
        public Range Range { get; }
        public Font Font => Range.Font;
        public ParagraphFormat Format => Range.ParagraphFormat;
        public WdParagraphAlignment Alignment { get { return Format.Alignment; } set { Format.Alignment = value; } }
        public float LeftIndent { get { return Format.LeftIndent; } set { Format.LeftIndent = value; } }
    }

    /// <summary>Single characters of a range, each a Range.</summary>
    public partial class Characters : IEnumerable
    {
        readonly Range r;
        internal Characters(Range r) { this.r = r; }
        public int Count => r.end - r.start;
        public Range this[int Index] => Index >= 1 && Index <= Count ? new Range(r.story, r.start + Index - 1, r.start + Index) : throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
        public Range First => this[1];
        public Range Last => this[Count];
        public IEnumerator GetEnumerator() { for (int i = 1; i <= Count; i++) yield return this[i]; }
    }

    /// <summary>Words of a range (a word takes its trailing spaces, as in Word), each a Range.</summary>
    public partial class Words : IEnumerable
    {
        readonly List<Range> list = new List<Range>();
        internal Words(Range r)
        {
            for (int p = r.start; p < r.end;)
            {
                var sp = r.UnitSpan(WdUnits.wdWord, p);
                list.Add(new Range(r.story, Math.Max(sp[0], r.start), sp[1]));
                p = Math.Max(sp[1], p + 1);
            }
        }
        public int Count => list.Count;
        public Range this[int Index] => list[Index - 1];
        public Range First => list[0];
        public Range Last => list[list.Count - 1];
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    // ------------------------------------------------------------------ Tables

    public partial class Tables : IEnumerable
    {
        internal readonly List<Table> list;
        internal Tables(List<Table> list) { this.list = list; }
        public int Count => list.Count;
        public Table this[int Index] => Index >= 1 && Index <= list.Count ? list[Index - 1] : throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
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
                throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.", unchecked((int)0x800A1735));
            return new Cell(this, Row, Column, l[Row - 1][Column - 1]);
        }
    }

    public partial class Rows : IEnumerable
    {
        readonly Table t;
        internal Rows(Table t) { this.t = t; }
        public int Count => count >= 0 ? count : t.RowCells.Count;   // a range's rows: count from first
        public Row this[int Index] => Index >= 1 && Index <= Count ? new Row(t, first + Index - 1) : throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
        public Row First => this[1];
        public Row Last => this[Count];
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
        public Column this[int Index] => Index >= 1 && Index <= Count ? new Column(t, Index) : throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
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
        public Cell this[int Index] => Index >= 1 && Index <= list.Count ? list[Index - 1] : throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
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
                return b ?? (Index is string p ? Predefined(p) : null) ?? throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
            }
        }
        public bool Exists(string Name) { return doc.BookmarkList.Any(x => string.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)); }
        public Bookmark Add(string Name, [Optional] ref object Range)
        {
            var r = Range as Range ?? doc.ActiveWindow.Selection.Range;
            if (!ValidName(Name)) throw Wd.Error("Der Textmarkenname ist ungültig.", unchecked((int)0x800A16C4));
            doc.BookmarkList.RemoveAll(x => string.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase));
            var b = new Bookmark(doc, Name, new Range(r.story, r.start, r.end));
            doc.BookmarkList.Add(b);
            doc.Saved = false;
            return b;
        }
        public IEnumerator GetEnumerator() { return Visible.ToList().GetEnumerator(); }
    }

    public partial class Bookmark
    {
        readonly Document doc;
        internal Bookmark(Document doc, string name, Range r) { this.doc = doc; Name = name; Range = r; }
        public string Name { get; }
        /// <summary>The live range the bookmark marks (moves with the text).</summary>
        public Range Range { get; }
        public int Start { get { return Range.Start; } set { Range.Start = value; } }
        public int End { get { return Range.End; } set { Range.End = value; } }
        public void Delete() { doc.BookmarkList.Remove(this); doc.Saved = false; }
        public void Select() { Range.Select(); }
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

            void Add(string text, Fmt f)
            {
                foreach (char ch in text) { st.T.Append(ch); st.F.Add(new Fmt { C = new Dictionary<string, object>(f.C) }); }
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
                            if (c is W.Text t) Add(t.Text, rf);
                            else if (c is W.TabChar) Add("\t", rf);
                            else if (c is W.Break || c is W.CarriageReturn) Add("\v", rf);
                            else if (!(c is W.RunProperties)) Inline(c, rf);
                        }
                        break;
                    case W.BookmarkStart bs:
                        marks[bs.Id?.Value ?? ""] = Tuple.Create(bs.Name?.Value, st.Length);
                        break;
                    case W.BookmarkEnd be:
                        if (marks.TryGetValue(be.Id?.Value ?? "", out var m) && m.Item1 != null && m.Item1 != "_GoBack")
                            d.BookmarkList.Add(new Bookmark(d, m.Item1, new Range(st, m.Item2, st.Length)));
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
}
