// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), the members 014_Kap06CS calls:
// styles (the built-in ones a new document has, new ones, locking), document protection, the task panes,
// list templates, sections with page setup, headers/footers and page numbering, section breaks, PAGE
// fields, pictures (inline and floating) and the window's view options.
// A style's and a list level's formatting is kept like text formatting: on the one paragraph mark of a
// small story of its own, so Font and ParagraphFormat work on it as on text. A section break is the
// character "\f" of the main story carrying its Section (as in Word, the break holds the properties of
// the section before it); the last section's belong to the document. The Word window lists all of it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Microsoft.Office.Interop.Word
{
    public enum WdStyleType { wdStyleTypeParagraph = 1, wdStyleTypeCharacter = 2, wdStyleTypeTable = 3, wdStyleTypeList = 4 }
    public enum WdProtectionType { wdNoProtection = -1, wdAllowOnlyRevisions = 0, wdAllowOnlyComments = 1, wdAllowOnlyFormFields = 2, wdAllowOnlyReading = 3 }
    public enum WdTaskPanes { wdTaskPaneFormatting = 0, wdTaskPaneRevealFormatting = 1, wdTaskPaneMailMerge = 2, wdTaskPaneDocumentProtection = 6, wdTaskPaneDocumentActions = 7, wdTaskPaneApplyStyles = 17 }
    public enum WdListLevelAlignment { wdListLevelAlignLeft = 0, wdListLevelAlignCenter = 1, wdListLevelAlignRight = 2 }
    public enum WdListNumberStyle
    {
        wdListNumberStyleArabic = 0, wdListNumberStyleUppercaseRoman = 1, wdListNumberStyleLowercaseRoman = 2,
        wdListNumberStyleUppercaseLetter = 3, wdListNumberStyleLowercaseLetter = 4, wdListNumberStyleBullet = 23, wdListNumberStyleNone = 255
    }
    public enum WdTrailingCharacter { wdTrailingTab = 0, wdTrailingSpace = 1, wdTrailingNone = 2 }
    public enum WdBreakType
    {
        wdSectionBreakNextPage = 2, wdSectionBreakContinuous = 3, wdSectionBreakEvenPage = 4, wdSectionBreakOddPage = 5,
        wdLineBreak = 6, wdPageBreak = 7, wdColumnBreak = 8
    }
    public enum WdHeaderFooterIndex { wdHeaderFooterPrimary = 1, wdHeaderFooterFirstPage = 2, wdHeaderFooterEvenPages = 3 }
    public enum WdPaperSize { wdPaperLetter = 2, wdPaperLegal = 4, wdPaperA3 = 6, wdPaperA4 = 7, wdPaperA5 = 9, wdPaperCustom = 41 }
    public enum WdOrientation { wdOrientPortrait = 0, wdOrientLandscape = 1 }
    public enum WdFieldType
    {
        wdFieldEmpty = -1, wdFieldSet = 6, wdFieldIf = 7, wdFieldAsk = 38, wdFieldFillIn = 39, wdFieldNext = 41, wdFieldMergeRec = 44,
        wdFieldMergeSeq = 75, wdFieldDatabase = 78, wdFieldIndex = 8, wdFieldNumPages = 26, wdFieldPage = 33, wdFieldMergeField = 59,
        wdFieldFormTextInput = 70, wdFieldFormCheckBox = 71, wdFieldFormDropDown = 83
    }
    public enum WdWrapType { wdWrapSquare = 0, wdWrapTight = 1, wdWrapThrough = 2, wdWrapNone = 3, wdWrapFront = 3, wdWrapTopBottom = 4, wdWrapBehind = 5, wdWrapInline = 7 }
    public enum WdRelativeHorizontalPosition { wdRelativeHorizontalPositionMargin = 0, wdRelativeHorizontalPositionPage = 1, wdRelativeHorizontalPositionColumn = 2, wdRelativeHorizontalPositionCharacter = 3 }
    public enum WdRelativeVerticalPosition { wdRelativeVerticalPositionMargin = 0, wdRelativeVerticalPositionPage = 1, wdRelativeVerticalPositionParagraph = 2, wdRelativeVerticalPositionLine = 3 }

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
                return s ?? throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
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
        public void set_BaseStyle(ref object prop) { baseStyle = Find(prop, true); doc.Saved = false; }
        public object get_NextParagraphStyle() { return next; }
        public void set_NextParagraphStyle(ref object prop) { next = Find(prop, false); doc.Saved = false; }

        Style Find(object prop, bool empty)
        {
            if (empty && "".Equals(prop)) return null;   // "" = based on no style
            return doc.FindStyle(prop) ?? throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
        }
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
            var s = Document.FindStyle(prop) ?? throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
            if (Document.StyleLock && s.Locked)
                throw Wd.Error("Diese Formatvorlage ist gesperrt: das Dokument lässt nur die nicht gesperrten Formatvorlagen zu.", unchecked((int)0x800A17EC));
            if (s.Type == WdStyleType.wdStyleTypeCharacter) SetChar("Style", s.NameLocal);
            else SetPara("Style", s.NameLocal);
            Application.Changes++;
        }
    }

    public partial class ParagraphFormat
    {
        public float SpaceBefore { get { var v = r.GetPara("SpaceBefore", 0f); return v == null ? (float)WdConstants.wdUndefined : Convert.ToSingle(v); } set { r.SetPara("SpaceBefore", value); } }
        public float SpaceAfter { get { var v = r.GetPara("SpaceAfter", 0f); return v == null ? (float)WdConstants.wdUndefined : Convert.ToSingle(v); } set { r.SetPara("SpaceAfter", value); } }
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
                doc.StyleList.Add(new Style(doc, Wd.LocalName(name), name, type, s.CustomStyle?.Value != true));
            }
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
        public int Count => doc.ListTemplateList.Count;
        public ListTemplate this[object Index] => doc.ListTemplateList.ElementAtOrDefault(Convert.ToInt32(Index) - 1) ?? throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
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
        public int Count => list.Count;
        public ListLevel this[int Index] => Index >= 1 && Index <= list.Count ? list[Index - 1] : throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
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
            this.doc = doc; Index = index; def = WdLayout.FormatHolder(doc);
            NumberFormat = "%" + index + "."; StartAt = 1; ResetOnHigher = index - 1;
            NumberPosition = (index - 1) * 18f; TextPosition = TabPosition = index * 18f;
        }
        public int Index { get; }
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
                    throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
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
        public Section this[int Index] => doc.SectionList().ElementAtOrDefault(Index - 1) ?? throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
        public Section First => this[1];
        public Section Last => this[Count];
        public IEnumerator GetEnumerator() { return doc.SectionList().GetEnumerator(); }
    }

    public partial class Section
    {
        internal readonly Document doc;
        internal readonly Dictionary<int, HeaderFooter> parts = new Dictionary<int, HeaderFooter>();  // 1..3 headers, 11..13 footers
        internal WdBreakType Start = WdBreakType.wdSectionBreakNextPage;
        internal Section(Document doc) { this.doc = doc; PageSetup = new PageSetup(doc); PageNumbers = new PageNumbers(doc); }
        public Document Document => doc;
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
        internal Section Split(WdBreakType type)
        {
            var s = new Section(doc) { Start = Start, PageSetup = PageSetup.Copy(), PageNumbers = PageNumbers.Copy() };
            foreach (var kv in parts) { kv.Value.section = s; s.parts[kv.Key] = kv.Value; }
            parts.Clear();
            Start = type;
            return s;
        }

        /// <summary>The number of the section's first page (a next-page section starts a page).</summary>
        internal int FirstPage
        {
            get
            {
                int page = 0;
                var list = doc.SectionList();
                for (int k = 0; k < list.Count; k++)
                {
                    var s = list[k];
                    if (k == 0 || s.Start != WdBreakType.wdSectionBreakContinuous) page++;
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

    /// <summary>Page size and margins in points; a new document is A4 portrait with Word's German margins.</summary>
    public partial class PageSetup
    {
        readonly Document doc;
        float width = 595.3f, height = 841.9f;
        WdPaperSize paper = WdPaperSize.wdPaperA4;
        WdOrientation orient = WdOrientation.wdOrientPortrait;
        internal PageSetup(Document doc)
        {
            this.doc = doc;
            TopMargin = LeftMargin = RightMargin = doc.Application.CentimetersToPoints(2.5f);
            BottomMargin = doc.Application.CentimetersToPoints(2f);
        }
        internal PageSetup Copy() { return (PageSetup)MemberwiseClone(); }
        static readonly Dictionary<WdPaperSize, float[]> sizes = new Dictionary<WdPaperSize, float[]>
        {
            { WdPaperSize.wdPaperA4, new[] { 595.3f, 841.9f } }, { WdPaperSize.wdPaperA3, new[] { 841.9f, 1190.55f } },
            { WdPaperSize.wdPaperA5, new[] { 419.55f, 595.3f } }, { WdPaperSize.wdPaperLetter, new[] { 612f, 792f } },
            { WdPaperSize.wdPaperLegal, new[] { 612f, 1008f } }
        };
        public WdPaperSize PaperSize
        {
            get { return paper; }
            set
            {
                paper = value;
                if (sizes.TryGetValue(value, out var wh)) { width = wh[orient == WdOrientation.wdOrientPortrait ? 0 : 1]; height = wh[orient == WdOrientation.wdOrientPortrait ? 1 : 0]; }
                doc.Saved = false;
            }
        }
        public WdOrientation Orientation
        {
            get { return orient; }
            set { if (value != orient) { var w = width; width = height; height = w; orient = value; } doc.Saved = false; }
        }
        public float PageWidth { get { return width; } set { width = value; paper = WdPaperSize.wdPaperCustom; doc.Saved = false; } }
        public float PageHeight { get { return height; } set { height = value; paper = WdPaperSize.wdPaperCustom; doc.Saved = false; } }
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
        public int Count => 3;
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
        public bool IsHeader => !footer;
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
        /// <summary>Section breaks go in right before the range; a page, column or line break replaces it.</summary>
        public void InsertBreak([Optional] ref object Type)
        {
            var t = Wd.Arg(Type, WdBreakType.wdPageBreak);
            if (t >= WdBreakType.wdSectionBreakNextPage && t <= WdBreakType.wdSectionBreakOddPage)
            {
                if (story != Document.Main) throw Wd.Error("Ein Abschnittswechsel ist hier nicht möglich.");
                var doc = Document;
                var at = doc.SectionList().First(s => s == doc.LastSection || s.Range.End > start);
                int p = story.Insert(start, "\f");
                story.F[p].P["Section"] = at.Split(t);
            }
            else Text = t == WdBreakType.wdLineBreak ? "\v" : t == WdBreakType.wdColumnBreak ? "\u000e" : "\f";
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
        List<Field> List
        {
            get
            {
                var all = owner.Document.FieldList;
                all.RemoveAll(f => f.range.end <= f.range.start);
                return all.Where(f => f.range.story == owner.story && f.range.start >= owner.start && f.range.end <= Math.Max(owner.end, owner.start + 1))
                          .OrderBy(f => f.range.start).ToList();
            }
        }
        public int Count => List.Count;
        public Field this[int Index] => Index >= 1 && Index <= Count ? List[Index - 1] : throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
        public IEnumerator GetEnumerator() { return List.GetEnumerator(); }

        /// <summary>A field in place of Range; its result is worked out now (PAGE: the page number there).</summary>
        public Field Add(Range Range, [Optional] ref object Type, [Optional] ref object Text, [Optional] ref object PreserveFormatting)
        {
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
            var pic = Picture.Load(FileName, LinkToFile, SaveWithDocument);
            var at = Range as Range ?? new Range(owner.story, owner.start, owner.start);
            at.story.RemoveContent(at.start, at.end);
            int p = at.story.Insert(at.start, "\u0001", at);
            var shape = new InlineShape(new Range(at.story, p, p + 1), null) { picture = pic };
            owner.Document.InlineShapeList.Add(shape);
            return shape;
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
