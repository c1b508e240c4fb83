// Stand-in for the VSTO runtime's programming model (Microsoft.Office.Tools, .Word, .Ribbon): the host
// items, controls and smart tags customizations build on. A host item wraps the Word stand-in's object;
// the Word host (stubs/WordHost) creates the customization and drives these classes as the runtime does.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.Office.Core;
using Microsoft.Office.Tools.Ribbon;
using Microsoft.VisualStudio.Tools.Applications.Runtime;
using WordInterop = Microsoft.Office.Interop.Word;

[assembly: InternalsVisibleTo("WordHost")]

namespace Microsoft.Office.Tools
{
    /// <summary>The document actions pane: a panel the host docks beside the document.</summary>
    public partial class ActionsPane : UserControl, ISupportInitialize
    {
        public ActionsPane(IHostItemProvider hostItemProvider, IRuntimeServiceProvider runtimeCallback,
            string primaryCookie, object container, string identifier)
        {
            Name = identifier;
            Attach(hostItemProvider);
        }

        public void Clear() => Controls.Clear();
        public void BeginInit() { }
        public void EndInit() { }
    }

    internal static class HostItems
    {
        /// <summary>The host's object of type (default: T) that the cookie names.</summary>
        internal static T Get<T>(IHostItemProvider provider, string cookie, Type type = null)
        {
            provider.GetHostObject((type ?? typeof(T)).FullName, cookie, out object item);
            return (T)item;
        }
    }
}

namespace Microsoft.Office.Tools.Word
{
    /// <summary>The document host item (VSTO 2005): the customization's view of the Word document.</summary>
    public partial class Document : ISupportInitialize
    {
        public Document(IHostItemProvider hostItemProvider, IRuntimeServiceProvider runtimeCallback,
            string primaryCookie, object container, string identifier)
        {
            InnerObject = HostItems.Get<WordInterop.Document>(hostItemProvider, primaryCookie);
            VstoSmartTags = new SmartTagCollection(this);
        }

        public WordInterop.Document InnerObject { get; }

        public event EventHandler Startup;
        public event EventHandler Shutdown;
        public event SaveEventHandler BeforeSave;

        public virtual void OnStartup() => Startup?.Invoke(this, EventArgs.Empty);
        public virtual void OnShutdown() => Shutdown?.Invoke(this, EventArgs.Empty);
        public void BeginInit() { }
        public void EndInit() { }

        public object AttachedTemplate => InnerObject.AttachedTemplate;

        public WordInterop.SmartTags SmartTags => InnerObject.SmartTags;

        /// <summary>The smart tags the customization registers; each one added is recognized in the text at once.</summary>
        public SmartTagCollection VstoSmartTags { get; }

        /// <summary>Word saving the document: BeforeSave first, then the save unless a handler cancels it.</summary>
        internal bool RaiseBeforeSave(bool showSaveAsDialog) => SaveEventArgs.Raise(BeforeSave, this, showSaveAsDialog);
    }

    public delegate void SaveEventHandler(object sender, SaveEventArgs e);

    public class SaveEventArgs : CancelEventArgs
    {
        public SaveEventArgs(bool showSaveAsDialog, bool cancel) : base(cancel) { }

        /// <summary>Raises BeforeSave; false when a handler cancels the save.</summary>
        internal static bool Raise(SaveEventHandler handler, object sender, bool showSaveAsDialog)
        {
            var e = new SaveEventArgs(showSaveAsDialog, false);
            handler?.Invoke(sender, e);
            return !e.Cancel;
        }
    }

    /// <summary>A smart tag type: what it recognizes (Expressions, Terms) and the actions it offers.</summary>
    public class SmartTag
    {
        public SmartTag(string smartTagType, string caption)
        {
            SmartTagType = smartTagType;
            Caption = caption;
        }

        public string SmartTagType { get; }
        public string Caption { get; }
        public List<Regex> Expressions { get; } = new List<Regex>();
        public Action[] Actions { get; set; } = new Action[0];

        /// <summary>Marks every match of the expressions in the document's text as a Word smart tag.</summary>
        internal void Recognize(WordInterop.Document doc)
        {
            string text = doc.Content.Text;
            var found = new List<Match>();
            foreach (Regex expression in Expressions)
                foreach (Match m in expression.Matches(text))
                    if (m.Length > 0) found.Add(m);
            foreach (Match m in found)
            {
                object start = m.Index, end = m.Index + m.Length, properties = null;
                object range = doc.Range(ref start, ref end);
                doc.SmartTags.Add(SmartTagType, ref range, ref properties);
            }
        }
    }

    public class SmartTagCollection : IEnumerable
    {
        private readonly Document document;
        private readonly List<SmartTag> items = new List<SmartTag>();

        internal SmartTagCollection(Document document) { this.document = document; }

        public void Add(SmartTag smartTag)
        {
            items.Add(smartTag);
            smartTag.Recognize(document.InnerObject);
        }

        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    /// <summary>A smart-tag action: the host offers it on each recognized text and raises Click when chosen.</summary>
    public class Action
    {
        public Action(string caption) { Caption = caption; }

        public string Caption { get; set; }
        public event ActionClickEventHandler Click;

        internal void OnClick(WordInterop.Range range) => Click?.Invoke(this, new ActionEventArgs(range));
    }

    public delegate void ActionClickEventHandler(object sender, ActionEventArgs e);

    public class ActionEventArgs : EventArgs
    {
        internal ActionEventArgs(WordInterop.Range range) { Range = range; }

        /// <summary>The recognized text the action was chosen on.</summary>
        public WordInterop.Range Range { get; }
    }
}

// Stand-in for the VSTO runtime's programming model (Microsoft.Office.Tools, .Word, .Ribbon), the members
// 007_BspVSTOVB2008 calls: the VSTO 4 document host item (DocumentBase, made with a Factory and the host's
// services) and the VSTO 2005 one's Saved, XMLSchemaReferences and RemoveCustomization; content controls and
// bookmarks as host controls (a bookmark raises Selected/Deselected as the selection enters and leaves it);
// the actions pane living in Word's Document Actions task pane (shown once it holds a control); the ribbon
// designer's classes; and the data cache keeping the [Cached] members of a host item in the document.
namespace Microsoft.Office.Tools
{
    public partial class ActionsPane
    {
        WordInterop.TaskPane pane;

        /// <summary>The actions pane lives in Word's Document Actions task pane.</summary>
        void Attach(IHostItemProvider hostItemProvider)
        {
            pane = HostItems.Get<WordInterop.Application>(hostItemProvider, "Application").TaskPanes[WordInterop.WdTaskPanes.wdTaskPaneDocumentActions];
            pane.Content = this;
        }

        /// <summary>As in Word, adding a control shows the Document Actions task pane.</summary>
        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (pane != null) pane.Visible = true;
        }
    }
}

namespace Microsoft.Office.Tools.Word
{
    public partial class Document
    {
        public bool Saved { get => InnerObject.Saved; set => InnerObject.Saved = value; }
        public WordInterop.XMLSchemaReferences XMLSchemaReferences => InnerObject.XMLSchemaReferences;

        /// <summary>Detaches the customization from the document: the properties naming its assembly and the data
        /// cache leave the document (saved so); the code stays loaded until the document is closed.</summary>
        public void RemoveCustomization()
        {
            foreach (var p in InnerObject.CustomProps.List.Where(p => p.Name == "_AssemblyName" || p.Name == "_AssemblyLocation").ToList()) p.Delete();
            InnerObject.CachedData = null;
            InnerObject.CustomizationRemoved = true;
            InnerObject.Saved = false;
        }
    }

    /// <summary>The document host item of VSTO 4: made by the runtime with the Factory and the host's services.</summary>
    public class DocumentBase : ISupportInitialize
    {
        readonly string primaryCookie, identifier;
        Document baseItem;

        public DocumentBase(Factory factory, IServiceProvider serviceProvider, string primaryCookie, string identifier)
        {
            this.primaryCookie = primaryCookie;
            this.identifier = identifier;
            HostContext = serviceProvider;
            ItemProvider = (IHostItemProvider)serviceProvider.GetService(typeof(IHostItemProvider));
            InnerObject = HostItems.Get<WordInterop.Document>(ItemProvider, primaryCookie);
        }

        protected IHostItemProvider ItemProvider { get; }
        protected IServiceProvider HostContext { get; }
        protected ICachedDataProvider DataHost => (ICachedDataProvider)HostContext.GetService(typeof(ICachedDataProvider));

        public WordInterop.Document InnerObject { get; }
        /// <summary>The document as the host item interface (RemoveCustomization, XMLSchemaReferences, ...).</summary>
        public Document Base => baseItem ?? (baseItem = new Document(ItemProvider, HostContext as IRuntimeServiceProvider, primaryCookie, this, identifier));
        public WordInterop.Application Application => InnerObject.Application;
        public object AttachedTemplate => InnerObject.AttachedTemplate;
        public bool Saved { get => InnerObject.Saved; set => InnerObject.Saved = value; }
        public WordInterop.Window ActiveWindow => InnerObject.ActiveWindow;

        public event EventHandler Startup;
        public event EventHandler Shutdown;
        public event SaveEventHandler BeforeSave;

        protected virtual void Initialize() { }
        protected virtual void FinishInitialization() { }
        protected virtual void InitializeDataBindings() { }
        protected virtual void OnStartup() => Startup?.Invoke(this, EventArgs.Empty);
        protected virtual void OnShutdown() => Shutdown?.Invoke(this, EventArgs.Empty);
        public void BeginInit() { }
        public void EndInit() { }

        protected T GetHostItem<T>(Type primaryType, string primaryCookie) => HostItems.Get<T>(ItemProvider, primaryCookie, primaryType);

        /// <summary>The runtime's start sequence, then the ribbons of the customization's assembly.</summary>
        internal void Start(Factory factory)
        {
            Initialize();
            FinishInitialization();
            InitializeDataBindings();
            foreach (var t in GetType().Assembly.GetTypes().Where(t => t.IsSubclassOf(typeof(RibbonBase)) && !t.IsAbstract && t.GetConstructor(Type.EmptyTypes) != null))
                if (!factory.GetRibbonFactory().Ribbons.Any(r => r.GetType() == t)) Activator.CreateInstance(t);
            foreach (var r in factory.GetRibbonFactory().Ribbons) r.OnLoad();
        }

        internal bool RaiseBeforeSave(bool showSaveAsDialog) => SaveEventArgs.Raise(BeforeSave, this, showSaveAsDialog);

        internal void Stop() => OnShutdown();
    }

    /// <summary>Makes the host controls of a VSTO 4 customization; services left out come from the container.</summary>
    public class Factory
    {
        readonly RibbonFactory ribbonFactory = new RibbonFactory();
        internal Factory() { }

        public RibbonFactory GetRibbonFactory() => ribbonFactory;

        static IHostItemProvider Provider(IHostItemProvider given, object container)
        {
            if (given != null) return given;
            var p = container.GetType().GetProperty("ItemProvider", BindingFlags.Instance | BindingFlags.NonPublic);
            return (IHostItemProvider)p.GetValue(container);
        }

        public ActionsPane CreateActionsPane(IHostItemProvider hostItemProvider, IRuntimeServiceProvider runtimeProvider, string primaryCookie, string identifier, object container)
            => new ActionsPane(Provider(hostItemProvider, container), runtimeProvider, primaryCookie, container, identifier);

        public PlainTextContentControl CreatePlainTextContentControl(IHostItemProvider hostItemProvider, IRuntimeServiceProvider runtimeProvider, string primaryCookie, string identifier, object container)
            => new PlainTextContentControl(HostControl.DocumentOf(container), primaryCookie, identifier);

        public RichTextContentControl CreateRichTextContentControl(IHostItemProvider hostItemProvider, IRuntimeServiceProvider runtimeProvider, string primaryCookie, string identifier, object container)
            => new RichTextContentControl(HostControl.DocumentOf(container), primaryCookie, identifier);

        public Bookmark CreateBookmark(IHostItemProvider hostItemProvider, IRuntimeServiceProvider runtimeProvider, string primaryCookie, string identifier, object container)
            => new Bookmark(Provider(hostItemProvider, container), runtimeProvider, primaryCookie, container, identifier);
    }

    /// <summary>A host control: wraps one object of the Word document, found by its cookie.</summary>
    public abstract class HostControl : Component, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        internal static WordInterop.Document DocumentOf(object container) =>
            container is Document d ? d.InnerObject : ((DocumentBase)container).InnerObject;
    }

    public abstract class ContentControlBase : HostControl
    {
        internal ContentControlBase(WordInterop.Document doc, string id, string identifier)
        {
            InnerObject = doc.ContentControlList.FirstOrDefault(c => c.ID == id)
                ?? throw new System.Runtime.InteropServices.COMException("Das Inhaltssteuerelement " + identifier + " (" + id + ") ist im Dokument nicht vorhanden.");
        }
        public WordInterop.ContentControl InnerObject { get; }
        public WordInterop.Range Range => InnerObject.Range;
        public string Text { set => Range.Text = value; }
    }

    public class PlainTextContentControl : ContentControlBase
    {
        internal PlainTextContentControl(WordInterop.Document doc, string id, string identifier) : base(doc, id, identifier) { }
    }

    public class RichTextContentControl : ContentControlBase
    {
        internal RichTextContentControl(WordInterop.Document doc, string id, string identifier) : base(doc, id, identifier) { }
    }

    public delegate void SelectionEventHandler(object sender, SelectionEventArgs e);

    public class SelectionEventArgs : EventArgs
    {
        internal SelectionEventArgs() { }
    }

    /// <summary>A bookmark of the document as a host control; Selected and Deselected follow the window's selection.</summary>
    public class Bookmark : HostControl
    {
        readonly WordInterop.Application app;
        bool inside;

        public Bookmark(IHostItemProvider hostItemProvider, IRuntimeServiceProvider runtimeCallback, string primaryCookie, object container, string identifier)
        {
            InnerObject = DocumentOf(container).Bookmarks[primaryCookie];
            app = InnerObject.Range.Application;
            app.WindowSelectionChange += SelectionChanged;
        }

        public WordInterop.Bookmark InnerObject { get; }
        public WordInterop.Range Range => InnerObject.Range;
        public string Text => Range.Text;

        public event SelectionEventHandler Selected;
        public event SelectionEventHandler Deselected;

        void SelectionChanged(WordInterop.Selection sel)
        {
            bool now = sel.Story == Range.Story && sel.Start >= Range.Start && sel.End <= Range.End;
            if (now == inside) return;
            inside = now;
            (now ? Selected : Deselected)?.Invoke(this, new SelectionEventArgs());
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) app.WindowSelectionChange -= SelectionChanged;
            base.Dispose(disposing);
        }
    }
}

namespace Microsoft.Office.Tools.Ribbon
{
    public enum RibbonControlIdType { Office = 1 }

    public class RibbonControlId
    {
        public RibbonControlIdType ControlIdType { get; set; }
        public string OfficeId { get; set; }
    }

    public class RibbonUIEventArgs : EventArgs { }
    public delegate void RibbonUIEventHandler(object sender, RibbonUIEventArgs e);

    public class RibbonControlEventArgs : EventArgs
    {
        internal RibbonControlEventArgs() { }
    }
    public delegate void RibbonControlEventHandler(object sender, RibbonControlEventArgs e);

    /// <summary>A ribbon element as the designer sets it up; the Word host shows it while Visible.</summary>
    public class RibbonControl : Component
    {
        internal RibbonControl() { }
        public string Name { get; set; }
        public string Label { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public bool ShowImage { get; set; }
        public string OfficeImageId { get; set; }
        public RibbonControlId ControlId { get; } = new RibbonControlId();
        public void SuspendLayout() { }
        public void ResumeLayout(bool performLayout) { }
        public void PerformLayout() { }
    }

    public class RibbonTab : RibbonControl
    {
        public List<RibbonGroup> Groups { get; } = new List<RibbonGroup>();
    }

    public class RibbonGroup : RibbonControl
    {
        public List<RibbonControl> Items { get; } = new List<RibbonControl>();
    }

    public class RibbonButton : RibbonControl
    {
        public event RibbonControlEventHandler Click;
        /// <summary>A person clicking the control.</summary>
        internal virtual void PerformClick() => Click?.Invoke(this, new RibbonControlEventArgs());
    }

    public class RibbonToggleButton : RibbonButton
    {
        public bool Checked { get; set; }
        /// <summary>The click toggles the button before the handler runs, as Office does.</summary>
        internal override void PerformClick() { Checked = !Checked; base.PerformClick(); }
    }

    public class RibbonFactory
    {
        internal RibbonFactory() { }
        internal readonly List<RibbonBase> Ribbons = new List<RibbonBase>();
        public RibbonTab CreateRibbonTab() => new RibbonTab();
        public RibbonGroup CreateRibbonGroup() => new RibbonGroup();
        public RibbonButton CreateRibbonButton() => new RibbonButton();
        public RibbonToggleButton CreateRibbonToggleButton() => new RibbonToggleButton();
    }

    /// <summary>A designer ribbon: its tabs, groups and controls; Load is raised once the host shows it.</summary>
    public class RibbonBase : Component
    {
        public RibbonBase(RibbonFactory factory) { Factory = factory; factory.Ribbons.Add(this); }
        public RibbonFactory Factory { get; }
        public string Name { get; set; }
        public string RibbonType { get; set; }
        public List<RibbonTab> Tabs { get; } = new List<RibbonTab>();
        public event RibbonUIEventHandler Load;
        internal void OnLoad() => Load?.Invoke(this, new RibbonUIEventArgs());
        public void SuspendLayout() { }
        public void ResumeLayout(bool performLayout) { }
    }

    public class RibbonCollectionBase
    {
        readonly RibbonFactory factory;
        public RibbonCollectionBase(RibbonFactory factory) { this.factory = factory; }
        protected T GetRibbon<T>() where T : RibbonBase => factory.Ribbons.OfType<T>().FirstOrDefault();
    }
}

namespace Microsoft.VisualStudio.Tools.Applications.Runtime
{
    /// <summary>The runtime's data cache for one document: the members of the host item marked [Cached] (or
    /// StartCaching'd) are written into the document when it is saved and filled back when it is opened.</summary>
    internal sealed class DocumentDataCache : ICachedDataProvider
    {
        readonly WordInterop.Document doc;
        readonly HashSet<string> started = new HashSet<string>(), stopped = new HashSet<string>();
        internal object HostItem;

        internal DocumentDataCache(WordInterop.Document doc) { this.doc = doc; doc.Writing += Collect; }

        public bool IsCacheInitialized => doc.CachedData != null;

        public void FillCachedData(object hostItem)
        {
            HostItem = hostItem;
            foreach (var f in Members(hostItem))
                if (doc.CachedData.TryGetValue(f.Name, out string v)) f.SetValue(hostItem, Convert.ChangeType(v, f.FieldType));
        }

        public void StartCaching(object hostItem, string memberName) { HostItem = hostItem; stopped.Remove(memberName); started.Add(memberName); }
        public void StopCaching(object hostItem, string memberName) { HostItem = hostItem; started.Remove(memberName); stopped.Add(memberName); }
        public bool IsCached(object hostItem, string memberName) { HostItem = hostItem; return Members(hostItem).Any(f => f.Name == memberName); }
        public bool NeedsFill(object hostItem, string memberName) => IsCacheInitialized && doc.CachedData.ContainsKey(memberName);

        IEnumerable<FieldInfo> Members(object hostItem) =>
            hostItem.GetType().GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic)
                .Where(f => !stopped.Contains(f.Name) && (f.IsDefined(typeof(CachedAttribute), false) || started.Contains(f.Name)));

        /// <summary>Before the document is written: the members' values (as text) become its cache.</summary>
        void Collect()
        {
            if (HostItem == null || doc.CustomizationRemoved || !Members(HostItem).Any()) return;
            doc.CachedData = new Dictionary<string, string>();
            foreach (var f in Members(HostItem))
            {
                object v = f.GetValue(HostItem);
                if (v != null) doc.CachedData[f.Name] = Convert.ToString(v);
            }
        }
    }
}

// Stand-in for the VSTO runtime's programming model (Microsoft.Office.Tools, .Ribbon), the members 008_BspAddinVB
// calls: the application-level add-in base (VSTO 3: made with the runtime's services, started through IStartup,
// asked for its ribbon and its COM automation object), custom task panes (docked beside the Word window while
// visible) and the read-only ribbon collection of the generated Globals.
namespace Microsoft.Office.Tools
{
    /// <summary>An application-level add-in: the runtime creates it with its services and runs the IStartup sequence;
    /// Office then asks it for its ribbon (RequestService) and its automation object (COMAddIn.Object).</summary>
    public class AddIn : IStartup
    {
        public AddIn(IRuntimeServiceProvider runtimeCallback, string primaryCookie, string identifier)
        {
            RuntimeCallback = runtimeCallback;
            ItemProvider = (IHostItemProvider)runtimeCallback.GetService(typeof(IHostItemProvider));
        }

        protected IRuntimeServiceProvider RuntimeCallback { get; }
        protected IHostItemProvider ItemProvider { get; }

        public event EventHandler Startup;
        public event EventHandler Shutdown;

        public virtual void Initialize() { }
        public virtual void FinishInitialization() { }
        public virtual void InitializeDataBindings() { }
        protected virtual void OnStartup() => Startup?.Invoke(this, EventArgs.Empty);
        protected virtual void OnShutdown() => Shutdown?.Invoke(this, EventArgs.Empty);

        protected T GetHostItem<T>(Type primaryType, string primaryCookie) => HostItems.Get<T>(ItemProvider, primaryCookie, primaryType);

        protected virtual IRibbonExtensibility CreateRibbonExtensibilityObject() => null;
        protected virtual object RequestComAddInAutomationService() => null;
        /// <summary>Office asks for a service by its interface id; IRibbonExtensibility gets the add-in's ribbon.</summary>
        protected virtual object RequestService(Guid serviceGuid) =>
            serviceGuid == typeof(IRibbonExtensibility).GUID ? CreateRibbonExtensibilityObject() : null;

        internal object Service(Guid serviceGuid) => RequestService(serviceGuid);
        internal object AutomationObject() => RequestComAddInAutomationService();
        internal void Stop() => OnShutdown();
    }

    /// <summary>The add-in's custom task panes in the Word window.</summary>
    public class CustomTaskPaneCollection
    {
        readonly WordInterop.Application app;

        public CustomTaskPaneCollection(IHostItemProvider hostItemProvider, IRuntimeServiceProvider runtimeCallback,
            string primaryCookie, string identifier, object container)
        {
            app = HostItems.Get<WordInterop.Application>(hostItemProvider, "Application");
        }

        /// <summary>A new pane holding the control, not yet visible.</summary>
        public CustomTaskPane Add(UserControl control, string title) => new CustomTaskPane(app, control, title);
    }

    /// <summary>A custom task pane: while Visible, a panel with its title and control docked at the Word window's right side.</summary>
    public class CustomTaskPane
    {
        readonly WordInterop.Application app;
        readonly Panel panel = new Panel { Dock = DockStyle.Right, Width = 200, BorderStyle = BorderStyle.FixedSingle };

        internal CustomTaskPane(WordInterop.Application app, UserControl control, string title)
        {
            this.app = app;
            control.Dock = DockStyle.Fill;
            panel.Controls.Add(control);
            panel.Controls.Add(new Label { Text = title, Dock = DockStyle.Top, Height = 20, Font = new System.Drawing.Font(Label.DefaultFont, System.Drawing.FontStyle.Bold) });
        }

        public int Width { set => panel.Width = value; }

        public bool Visible
        {
            set
            {
                var form = app.form;
                if (value && form != null && !form.IsDisposed && panel.Parent != form)
                {
                    form.Controls.Add(panel);
                    form.Controls.SetChildIndex(panel, form.Controls.Count - 1);
                }
                panel.Visible = value;
                WordInterop.Application.Changes++;
            }
        }
    }
}

namespace Microsoft.Office.Tools.Ribbon
{
    /// <summary>The designer ribbons of an add-in (none when the ribbon comes from customUI XML).</summary>
    public class RibbonReadOnlyCollection
    {
    }
}
