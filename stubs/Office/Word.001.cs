// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), the members 001_Kap12 calls:
// inline OLE objects (InlineShapes.AddOLEObject, OLEFormat), WordArt shapes (Shapes.AddTextEffect,
// TextEffectFormat) and line spacing. An inline shape takes one character ("\u0001") of its story; a
// floating shape keeps an anchor in the paragraph it was added to. The Word window lists both.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Word
{
    public enum WdOLEVerb { wdOLEVerbPrimary = 0, wdOLEVerbShow = -1, wdOLEVerbOpen = -2, wdOLEVerbHide = -3 }

    public enum WdLineSpacing
    {
        wdLineSpaceSingle = 0, wdLineSpace1pt5 = 1, wdLineSpaceDouble = 2,
        wdLineSpaceAtLeast = 3, wdLineSpaceExactly = 4, wdLineSpaceMultiple = 5
    }

    public partial class ParagraphFormat
    {
        public WdLineSpacing LineSpacingRule
        {
            get { var v = r.GetPara("LineSpacingRule", WdLineSpacing.wdLineSpaceSingle); return v == null ? (WdLineSpacing)WdConstants.wdUndefined : (WdLineSpacing)v; }
            set { r.SetPara("LineSpacingRule", value); }
        }
        public float LineSpacing
        {
            get { var v = r.GetPara("LineSpacing", 12f); return v == null ? (float)WdConstants.wdUndefined : Convert.ToSingle(v); }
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
        List<InlineShape> List
        {
            get
            {
                var all = owner.Document.InlineShapeList;
                all.RemoveAll(s => s.range.end <= s.range.start);
                return all.Where(s => s.range.story == owner.story && s.range.start >= owner.start && s.range.end <= Math.Max(owner.end, owner.start + 1))
                          .OrderBy(s => s.range.start).ToList();
            }
        }
        public int Count => List.Count;
        public InlineShape this[int Index] => Index >= 1 && Index <= Count ? List[Index - 1] : throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
        public IEnumerator GetEnumerator() { return List.GetEnumerator(); }

        /// <summary>An OLE object of ClassType, or made from FileName (embedded, or linked when LinkToFile),
        /// in place of Range (default: the start of this collection's range).</summary>
        public InlineShape AddOLEObject([Optional] ref object ClassType, [Optional] ref object FileName, [Optional] ref object LinkToFile,
            [Optional] ref object DisplayAsIcon, [Optional] ref object IconFileName, [Optional] ref object IconIndex,
            [Optional] ref object IconLabel, [Optional] ref object Range)
        {
            var ole = new OLEFormat { Linked = Wd.Given(LinkToFile) && Wd.True(LinkToFile) };
            if (Wd.Given(FileName))
            {
                ole.SourceFullName = FileName.ToString();
                if (!File.Exists(ole.LocalPath)) throw Wd.Error("Die Datei wurde nicht gefunden. (" + ole.SourceFullName + ")", unchecked((int)0x800A1436));
                if (!ole.Linked) ole.Data = File.ReadAllBytes(ole.LocalPath);
                string ext = Path.GetExtension(ole.SourceFullName).ToLowerInvariant();
                ole.ClassType = ext == ".xlsx" ? "Excel.Sheet.12" : ext == ".docx" ? "Word.Document.12" : "Package";
            }
            if (Wd.Given(ClassType)) ole.ClassType = ClassType.ToString();
            else if (ole.ClassType == null) throw Wd.Error("Der Klassentyp oder der Dateiname muss angegeben werden.");
            if (ole.ClassType.StartsWith("MSGraph.Chart", StringComparison.OrdinalIgnoreCase)) ole.Object = new Graph.Chart();

            var at = Range as Range ?? new Range(owner.story, owner.start, owner.start);
            at.story.RemoveContent(at.start, at.end);
            int p = at.story.Insert(at.start, "\u0001", at);
            var shape = new InlineShape(new Range(at.story, p, p + 1), ole);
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
                if (ole == null) continue;
                if (ole == null) continue;   // a picture
                lines.Add($"[Objekt {++n} in Absatz {Para(s.range)}: {ole.ClassType}" +
                    (ole.SourceFullName == null ? "" : (ole.Linked ? ", verknüpft mit " : ", aus ") + ole.SourceFullName) + "]");
                string data = ole.server is Graph.Chart chart ? chart.Listing() : ole.server is Excel.Workbook book ? book.Listing() : "";
                lines.AddRange(data.Split(new[] { '\r' }, StringSplitOptions.RemoveEmptyEntries).Select(l => "    " + l));
            }
            n = 0;
            foreach (var s in doc.ShapeList.Where(x => x.TextEffect != null))
            {
                var t = s.TextEffect;
                if (t == null) continue;   // a picture
                lines.Add($"[WordArt {++n} in Absatz {Para(s.Anchor)}: \"{t.Text}\" {t.PresetTextEffect}, {t.PresetShape}, " +
                    $"{t.FontName} {t.FontSize}{(t.FontBold != MsoTriState.msoFalse ? " fett" : "")}{(t.FontItalic != MsoTriState.msoFalse ? " kursiv" : "")}, " +
                    $"links {s.Left}, oben {s.Top}]");
            }
        }
    }
}
