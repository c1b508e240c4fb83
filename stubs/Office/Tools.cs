// Stand-in for the VSTO runtime's programming model (Microsoft.Office.Tools, .Word, .Ribbon): the host
// items, controls and smart tags customizations build on. A host item wraps the Word stand-in's object;
// the Word host (stubs/WordHost) creates the customization and drives these classes as the runtime does.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Windows.Forms;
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
}

namespace Microsoft.Office.Tools.Word
{
    /// <summary>The document host item (VSTO 2005): the customization's view of the Word document.</summary>
    public partial class Document : ISupportInitialize
    {
        public Document(IHostItemProvider hostItemProvider, IRuntimeServiceProvider runtimeCallback,
            string primaryCookie, object container, string identifier)
        {
            hostItemProvider.GetHostObject(typeof(WordInterop.Document).FullName, primaryCookie, out object doc);
            InnerObject = (WordInterop.Document)doc;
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
        internal bool RaiseBeforeSave(bool showSaveAsDialog)
        {
            var e = new SaveEventArgs(showSaveAsDialog, false);
            BeforeSave?.Invoke(this, e);
            return !e.Cancel;
        }
    }

    public delegate void SaveEventHandler(object sender, SaveEventArgs e);

    public class SaveEventArgs : CancelEventArgs
    {
        public SaveEventArgs(bool showSaveAsDialog, bool cancel) : base(cancel) { }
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
