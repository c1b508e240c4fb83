// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), the members 013_Kap05CS calls:
// Find and Replace (plain text with Word's ^ codes, and Word's wildcard patterns), the text retrieval mode,
// story ranges, header/footer shapes with text frames, headers, footers and fields read from a .docx,
// field codes and their update (INCLUDETEXT), Range.Calculate and MoveStartWhile, ScreenUpdating,
// Options, AutomationSecurity and the WordBasic object with FileNameInfo$ (reached by reflection).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Reflection;
using System.Reflection.Emit;
using System.Text.RegularExpressions;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using Microsoft.Office.Core;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Microsoft.Office.Interop.Word
{
    public enum WdFindWrap { wdFindStop = 0, wdFindContinue = 1, wdFindAsk = 2 }
    public enum WdReplace { wdReplaceNone = 0, wdReplaceOne = 1, wdReplaceAll = 2 }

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
        public bool IncludeFieldCodes { get; set; }
        public bool IncludeHiddenText { get; set; }
    }

    public partial class Replacement
    {
        public string Text { get; set; } = "";
        public void ClearFormatting() { }
    }

    /// <summary>Find and replace over the text of the range's story, as Word does it: plain text (case-insensitive
    /// unless MatchCase; ^p ^t ^# ^$ ^? ^^) or Word wildcards (? * @ [] [!] {n,m} {n;m} &lt; &gt; () \).</summary>
    public partial class Find
    {
        readonly Range r;
        bool afterHit;
        internal Find(Range r) { this.r = r; }

        public string Text { get; set; } = "";
        public Replacement Replacement { get; } = new Replacement();
        public bool Found { get; private set; }
        public bool MatchCase { get; set; }
        public bool MatchWholeWord { get; set; }
        public bool MatchWildcards { get; set; }
        public bool Forward { get; set; } = true;
        public WdFindWrap Wrap { get; set; } = WdFindWrap.wdFindStop;
        public void ClearFormatting() { }

        public bool Execute([Optional] ref object FindText, [Optional] ref object MatchCase, [Optional] ref object MatchWholeWord,
            [Optional] ref object MatchWildcards, [Optional] ref object MatchSoundsLike, [Optional] ref object MatchAllWordForms,
            [Optional] ref object Forward, [Optional] ref object Wrap, [Optional] ref object Format, [Optional] ref object ReplaceWith,
            [Optional] ref object Replace, [Optional] ref object MatchKashida, [Optional] ref object MatchDiacritics,
            [Optional] ref object MatchAlefHamza, [Optional] ref object MatchControl)
        {
            if (Wd.Given(FindText)) Text = FindText.ToString();
            if (Wd.Given(MatchCase)) this.MatchCase = Wd.True(MatchCase);
            if (Wd.Given(MatchWholeWord)) this.MatchWholeWord = Wd.True(MatchWholeWord);
            if (Wd.Given(MatchWildcards)) this.MatchWildcards = Wd.True(MatchWildcards);
            if (Wd.Given(Forward)) this.Forward = Wd.True(Forward);
            if (Wd.Given(Wrap)) this.Wrap = Wd.Arg(Wrap, WdFindWrap.wdFindStop);
            if (Wd.Given(ReplaceWith)) Replacement.Text = ReplaceWith.ToString();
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

            Match hit = null;
            int from = afterHit ? (this.Forward ? r.end : 0) : r.start;
            int to = afterHit ? (this.Forward ? story.Length : r.start) : (r.start == r.end ? story.Length : r.end);
            hit = Search(rx, text, from, to);
            if (hit == null && this.Wrap == WdFindWrap.wdFindContinue && (afterHit || r.start == r.end))
                hit = this.Forward ? Search(rx, text, 0, from) : Search(rx, text, to, story.Length);
            Found = hit != null;
            afterHit = Found;
            if (!Found) return false;
            r.start = hit.Index; r.end = hit.Index + hit.Length;
            if (how == WdReplace.wdReplaceOne)
            {
                int n = Put(hit, hit.Index);
                r.start = hit.Index; r.end = hit.Index + n;
            }
            return true;
        }

        Match Search(Regex rx, string text, int from, int to)
        {
            var all = rx.Matches(text.Substring(0, Math.Max(0, to))).Cast<Match>().Where(m => m.Index >= from && m.Length > 0);
            return this.Forward ? all.FirstOrDefault() : all.LastOrDefault();
        }

        /// <summary>Replaces the hit at pos with the replacement (formatted as the hit's first character); returns its length.</summary>
        int Put(Match m, int pos)
        {
            string with = Expand(Replacement.Text, m);
            var story = r.story;
            var fmt = story.F[pos].Clone();
            story.Remove(pos, pos + m.Length);
            story.Insert(pos, with, null, fmt);
            return Wd.Marks(with).Length;
        }

        /// <summary>With IncludeFieldCodes set, the codes of the fields of the range are searched and replaced too.</summary>
        int ReplaceInFieldCodes(Regex rx)
        {
            if (!r.TextRetrievalMode.IncludeFieldCodes) return 0;
            int n = 0;
            foreach (Field f in r.Fields)
            {
                string code = rx.Replace(f.code, m => Expand(Replacement.Text, m));
                if (code != f.code) { f.code = code; n++; r.Document.Saved = false; }
            }
            return n;
        }

        string Expand(string with, Match m)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < with.Length; i++)
            {
                char c = with[i];
                char n = i + 1 < with.Length ? with[i + 1] : '\0';
                if (c == '^' && n != '\0')
                {
                    i++;
                    sb.Append(n == 'p' ? "\r" : n == 't' ? "\t" : n == '&' ? m.Value : n == '^' ? "^" : "^" + n);
                }
                else if (c == '\\' && MatchWildcards && char.IsDigit(n)) { sb.Append(m.Groups[n - '0'].Value); i++; }
                else if (c == '\\' && MatchWildcards && n != '\0') { sb.Append(n); i++; }
                else sb.Append(c);
            }
            return sb.ToString();
        }

        internal Regex Pattern()
        {
            string p = MatchWildcards ? Wildcards(Text) : Plain(Text);
            if (MatchWholeWord && !MatchWildcards) p = @"(?<!\w)" + p + @"(?!\w)";
            var opt = RegexOptions.CultureInvariant | RegexOptions.Singleline;
            if (!MatchCase && !MatchWildcards) opt |= RegexOptions.IgnoreCase;
            return new Regex(p, opt);
        }

        static string Caret(char n)
        {
            switch (n)
            {
                case 'p': return "\r(?!\a)";   // not the end-of-cell marks
                case 't': return "\t";
                case '#': return "[0-9]";
                case '$': return @"\p{L}";
                case '?': return ".";
                case 'l': return "\v";
                case 'm': return "\f";
                default: return Regex.Escape(n.ToString());
            }
        }

        static string Plain(string s)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < s.Length; i++)
            {
                if (s[i] == '^' && i + 1 < s.Length) sb.Append(Caret(s[++i]));
                else sb.Append(s[i] == '\r' ? "\r(?!\a)" : Regex.Escape(s[i].ToString()));
            }
            return sb.ToString();
        }

        static string Wildcards(string s)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < s.Length; i++)
            {
                char c = s[i];
                switch (c)
                {
                    case '\\': if (i + 1 < s.Length) sb.Append(Regex.Escape(s[++i].ToString())); break;
                    case '^': if (i + 1 < s.Length) sb.Append(Caret(s[++i])); break;
                    case '?': sb.Append('.'); break;
                    case '*': sb.Append(".*?"); break;
                    case '@': sb.Append('+'); break;
                    case '<': sb.Append(@"\b(?=\w)"); break;
                    case '>': sb.Append(@"\b(?<=\w)"); break;
                    case '(': case ')': sb.Append(c); break;
                    case '[':
                        {
                            int e = s.IndexOf(']', i + 1);
                            if (e < 0) { sb.Append(@"\["); break; }
                            string set = s.Substring(i + 1, e - i - 1);
                            bool not = set.StartsWith("!");
                            if (not) set = set.Substring(1);
                            sb.Append('[').Append(not ? "^" : "").Append(set.Replace(@"\", @"\\").Replace("[", @"\[").Replace("^", @"\^")).Append(']');
                            i = e;
                            break;
                        }
                    case '{':
                        {
                            int e = s.IndexOf('}', i + 1);
                            if (e < 0) { sb.Append(@"\{"); break; }
                            sb.Append('{').Append(s.Substring(i + 1, e - i - 1).Replace(';', ',')).Append('}');
                            i = e;
                            break;
                        }
                    default: sb.Append(Regex.Escape(c.ToString())); break;
                }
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
        public int Count => list.Count;
        public Range this[WdStoryType Index]
        {
            get
            {
                var st = list.FirstOrDefault(x => x.Type == Index) ?? throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
                return new Range(st, 0, st.Length);
            }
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
                case W.Text t: Add(st, t.Text); return;
                case W.TabChar _: Add(st, "\t"); return;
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

        static void Add(Story st, string text) { foreach (char ch in text) { st.T.Append(ch); st.F.Add(new Fmt()); } }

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
