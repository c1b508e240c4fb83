// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), added for 006: smart tags
// (Word.SmartTag with Name, Range and Delete, kept on live ranges) and the templates a document is based on.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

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
        public SmartTag this[object Index]
        {
            get
            {
                var list = Items;
                int i = Convert.ToInt32(Index);
                return i >= 1 && i <= list.Count ? list[i - 1] : throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
            }
        }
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
