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
using System.Text.RegularExpressions;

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
            if (!r.TextRetrievalMode.IncludeFieldCodes || FieldCodes == null) return 0;
            return FieldCodes(r, s => rx.Replace(s, m => Expand(Replacement.Text, m)));
        }
        /// <summary>Set by the fields' part: applies a rewrite to each field code of a range, returns how many changed.</summary>
        internal static Func<Range, Func<string, string>, int> FieldCodes;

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
}
