// Word host example: stands in for Word loading a VSTO document customization or add-in, no more.
// WordHost.exe <customization-or-add-in dll> [document]
// It opens the document in the Word stand-in's window, creates the entry class as the VSTO runtime does
// and offers in that window what Word would: the smart-tag actions on recognized text, Save and Close.
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualStudio.Tools.Applications.Runtime;
using Tools = Microsoft.Office.Tools.Word;
using Word = Microsoft.Office.Interop.Word;

namespace WordHost
{
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("usage: WordHost.exe <customization-or-add-in dll> [document] [entry class]");
                return 2;
            }
            Application.EnableVisualStyles();
            var host = new Host(args[0], args.Length > 1 ? args[1] : null, args.Length > 2 ? args[2] : null);
            host.Start();
            Application.Run(host.Window);
            return 0;
        }
    }

    /// <summary>Word with the document open and the customization loaded; also the runtime's services.</summary>
    public partial class Host : IRuntimeServiceProvider, IHostItemProvider
    {
        private readonly string assemblyPath;

        private readonly string entryClass;

        /// <summary>A template (.dotx, .dotm, .dot) is opened as Word does on a double click: a new document based on it.</summary>
        public Host(string assemblyPath, string document, string entryClass = null)
        {
            this.assemblyPath = Path.GetFullPath(assemblyPath);
            this.entryClass = entryClass;
            Word = new Word.Application();
            object file = document == null ? null : Path.GetFullPath(document), m = Type.Missing;
            Document = file == null ? Word.Documents.Add(ref m, ref m, ref m, ref m)
                : Path.GetExtension(document).ToLowerInvariant().StartsWith(".dot") ? Word.Documents.Add(ref file, ref m, ref m, ref m)
                : Word.Documents.Open(ref file, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m, ref m);
            Word.Visible = true;
        }

        public Word.Application Word { get; }
        public Word.Document Document { get; }
        /// <summary>The entry object of the customization once started.</summary>
        public object Customization { get; private set; }
        public Form Window { get; private set; }

        /// <summary>Loads the assembly and runs the entry class's start sequence as the runtime does.</summary>
        public void Start()
        {
            Type entry = Assembly.LoadFrom(assemblyPath).GetTypes()
                .First(t => t.IsDefined(typeof(StartupObjectAttribute), false) && (entryClass == null || t.FullName == entryClass));
            try
            {
                if (typeof(IStartup).IsAssignableFrom(entry))
                {
                    var startup = (IStartup)Activator.CreateInstance(entry, (IRuntimeServiceProvider)this);
                    Customization = startup;
                    startup.Initialize();
                    startup.FinishInitialization();
                    startup.InitializeDataBindings();
                }
                else if (typeof(Tools.DocumentBase).IsAssignableFrom(entry)) StartDocumentBase(entry);
            }
            catch (Exception ex)
            {
                Exception inner = ex is TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex;
                MessageBox.Show(inner.ToString(), "Customization could not be loaded");
            }
            Window = Word.form;
            Window.Width += 240;
            Window.Left = 100;
            Document.Closing += Shutdown;
            var save = new Button { Name = "save", Text = "Speichern", AutoSize = true };
            var close = new Button { Name = "close", Text = "Schließen", AutoSize = true };
            save.Click += (s, e) => Save();
            close.Click += (s, e) => Window.Close();
            var bar = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true };
            bar.Controls.AddRange(new Control[] { save, close });
            var side = new Panel { Dock = DockStyle.Right, Width = 240 };
            tags.SelectedIndexChanged += (s, e) => ShowActions();
            side.Controls.Add(tags);
            side.Controls.Add(actions);
            side.Controls.Add(new Label { Text = "Smarttags", Dock = DockStyle.Top });
            Window.Controls.Add(side);
            Window.Controls.Add(bar);
            Window.Controls.SetChildIndex(side, 0);
            ListSmartTags();
            ShowOfficeUi();
            ShowAddIn();
        }

        readonly ListBox tags = new ListBox { Name = "smartTags", Dock = DockStyle.Fill, IntegralHeight = false };
        readonly FlowLayoutPanel actions = new FlowLayoutPanel { Name = "actions", Dock = DockStyle.Bottom, Height = 120, FlowDirection = FlowDirection.TopDown };

        /// <summary>The customization's smart tags (none for a host item without them).</summary>
        Tools.SmartTag[] VstoSmartTags =>
            (Customization as Tools.Document)?.VstoSmartTags.Cast<Tools.SmartTag>().ToArray() ?? new Tools.SmartTag[0];

        /// <summary>Lists the recognized texts of the document whose smart tag type the customization registered.</summary>
        void ListSmartTags()
        {
            tags.Items.Clear();
            foreach (Word.SmartTag t in Document.SmartTags)
            {
                var type = VstoSmartTags.FirstOrDefault(x => x.SmartTagType == t.Name);
                if (type != null) tags.Items.Add(new Offer { Tag = t, Type = type });
            }
            ShowActions();
        }

        /// <summary>The actions of the chosen smart tag as buttons; a click runs the action on the tag's text.</summary>
        void ShowActions()
        {
            actions.Controls.Clear();
            if (!(tags.SelectedItem is Offer offer)) return;
            foreach (Tools.Action action in offer.Type.Actions)
            {
                var b = new Button { Text = action.Caption, AutoSize = true };
                b.Click += (s, e) => { action.OnClick(offer.Tag.Range.Duplicate); ListSmartTags(); };
                actions.Controls.Add(b);
            }
        }

        sealed class Offer
        {
            public Word.SmartTag Tag;
            public Tools.SmartTag Type;
            public override string ToString() => Tag.Range.Text + "  (" + Type.Caption + ")";
        }

        /// <summary>Word saving the document: the customization's BeforeSave first.</summary>
        public void Save()
        {
            if (Customization is Tools.Document doc && !doc.RaiseBeforeSave(false)) return;
            if (Customization is Tools.DocumentBase item && !item.RaiseBeforeSave(false)) return;
            try { Document.Save(); }
            catch (COMException) { }   // the save dialog cancelled: Word does not save
        }

        bool shutDown;
        /// <summary>Word closing the document: the customization shuts down.</summary>
        void Shutdown()
        {
            if (shutDown) return;
            shutDown = true;
            (Customization as Tools.Document)?.OnShutdown();
            (Customization as Tools.DocumentBase)?.Stop();
            (Customization as Microsoft.Office.Tools.AddIn)?.Stop();
        }

        object IServiceProvider.GetService(Type serviceType) =>
            serviceType == typeof(IHostItemProvider) ? this : serviceType == typeof(ICachedDataProvider) ? Cache : (object)null;

        bool IHostItemProvider.GetHostObject(string primaryType, string primaryCookie, out object hostObject)
        {
            hostObject = primaryType == typeof(Word.Application).FullName ? Word
                : primaryType == typeof(Word.Document).FullName ? (object)Document : null;
            return hostObject != null;
        }
    }
}
