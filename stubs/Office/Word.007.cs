// Stand-in for Microsoft Word's interop types (Microsoft.Office.Interop.Word), the members 007_BspVSTOVB2008
// calls: content controls (read from w:sdt and written back, each on a live range), the XML schemas attached
// to a document (settings w:attachedSchema), the template a document is based on (w:attachedTemplate), the document's VSTO data cache (a custom XML part), Word's
// command bars with ExecuteMso "ViewDocumentActionsPane", the Document Actions task pane holding a
// customization's actions pane, the window's view type and the WindowSelectionChange event.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using Microsoft.Office.Core;
using W = DocumentFormat.OpenXml.Wordprocessing;
using WinForms = System.Windows.Forms;

namespace Microsoft.Office.Interop.Word
{
    public enum WdViewType { wdNormalView = 1, wdOutlineView = 2, wdPrintView = 3, wdPrintPreview = 4, wdMasterView = 5, wdWebView = 6, wdReadingView = 7 }
    public enum WdContentControlType { wdContentControlRichText = 0, wdContentControlText = 1 }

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

        /// <summary>Raised when the selection of the active window moved (the Word host moves it where a person clicks).</summary>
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
        public WdContentControlType Type => Props.GetFirstChild<W.SdtContentText>() != null ? WdContentControlType.wdContentControlText : WdContentControlType.wdContentControlRichText;
        public Range Range { get; internal set; }
    }

    public partial class XMLSchemaReferences : IEnumerable
    {
        readonly Document doc;
        internal XMLSchemaReferences(Document doc) { this.doc = doc; }
        public int Count => doc.SchemaList.Count;
        public XMLSchemaReference this[object Index] => doc.SchemaList.ElementAtOrDefault(Convert.ToInt32(Index) - 1)
            ?? throw Wd.Error("Der angeforderte Member der Auflistung existiert nicht.");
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
                XElement root;
                using (var s = part.GetStream()) root = XDocument.Load(s).Root;
                if (root?.Name != XName.Get("cachedData", CacheNs)) continue;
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
            {
                XElement root;
                using (var s = part.GetStream()) root = XDocument.Load(s).Root;
                if (root?.Name == XName.Get("cachedData", CacheNs)) main.DeletePart(part);
            }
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
