// Stand-in for the VSTO runtime's programming model (Microsoft.Office.Tools, .Ribbon), the members 008_BspAddinVB
// calls: the application-level add-in base (VSTO 3: made with the runtime's services, started through IStartup,
// asked for its ribbon and its COM automation object), custom task panes (docked beside the Word window while
// visible) and the read-only ribbon collection of the generated Globals.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using Microsoft.Office.Core;
using Microsoft.VisualStudio.Tools.Applications.Runtime;
using WordInterop = Microsoft.Office.Interop.Word;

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
            Identifier = identifier;
        }

        protected IRuntimeServiceProvider RuntimeCallback { get; }
        protected IHostItemProvider ItemProvider { get; }
        public string Identifier { get; }

        public event EventHandler Startup;
        public event EventHandler Shutdown;

        public virtual void Initialize() { }
        public virtual void FinishInitialization() { }
        public virtual void InitializeDataBindings() { }
        protected virtual void OnStartup() => Startup?.Invoke(this, EventArgs.Empty);
        protected virtual void OnShutdown() => Shutdown?.Invoke(this, EventArgs.Empty);

        protected T GetHostItem<T>(Type primaryType, string primaryCookie)
        {
            ItemProvider.GetHostObject(primaryType.FullName, primaryCookie, out object item);
            return (T)item;
        }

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
    public class CustomTaskPaneCollection : IEnumerable
    {
        readonly List<CustomTaskPane> list = new List<CustomTaskPane>();
        readonly WordInterop.Application app;

        public CustomTaskPaneCollection(IHostItemProvider hostItemProvider, IRuntimeServiceProvider runtimeCallback,
            string primaryCookie, string identifier, object container)
        {
            hostItemProvider.GetHostObject(typeof(WordInterop.Application).FullName, "Application", out object a);
            app = (WordInterop.Application)a;
        }

        public int Count => list.Count;
        public CustomTaskPane this[int index] => list[index];
        public IEnumerator GetEnumerator() => list.GetEnumerator();

        /// <summary>A new pane holding the control, not yet visible.</summary>
        public CustomTaskPane Add(UserControl control, string title)
        {
            var pane = new CustomTaskPane(app, control, title);
            list.Add(pane);
            return pane;
        }
    }

    /// <summary>A custom task pane: while Visible, a panel with its title and control docked at the Word window's side.</summary>
    public class CustomTaskPane
    {
        readonly WordInterop.Application app;
        readonly Panel panel = new Panel { Dock = DockStyle.Right, Width = 200, BorderStyle = BorderStyle.FixedSingle };
        bool visible;

        internal CustomTaskPane(WordInterop.Application app, UserControl control, string title)
        {
            this.app = app;
            Control = control;
            Title = title;
            control.Dock = DockStyle.Fill;
            panel.Controls.Add(control);
            panel.Controls.Add(new Label { Text = title, Dock = DockStyle.Top, Height = 20, Font = new System.Drawing.Font(Label.DefaultFont, System.Drawing.FontStyle.Bold) });
        }

        public UserControl Control { get; }
        public string Title { get; }
        public MsoCTPDockPosition DockPosition { get; set; } = MsoCTPDockPosition.msoCTPDockPositionRight;
        public int Width { get => panel.Width; set => panel.Width = value; }

        public bool Visible
        {
            get => visible;
            set
            {
                visible = value;
                var form = app.form;
                if (value && form != null && !form.IsDisposed && panel.Parent != form)
                {
                    panel.Dock = DockPosition == MsoCTPDockPosition.msoCTPDockPositionLeft ? DockStyle.Left : DockStyle.Right;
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
    public class RibbonReadOnlyCollection : IEnumerable
    {
        readonly List<object> ribbons = new List<object>();
        public int Count => ribbons.Count;
        public IEnumerator GetEnumerator() => ribbons.GetEnumerator();
    }
}
