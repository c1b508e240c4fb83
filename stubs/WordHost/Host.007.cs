// Word host example, the parts a VSTO 4 document customization needs (007_BspVSTOVB2008): the entry class
// made as the runtime makes a DocumentBase (Factory and the host's services, then its start sequence and
// ribbons), the data cache service, and in the Word window what Word offers such a document: the
// customization's ribbon groups (buttons, toggle buttons), the toolbars it added (command bar buttons), the
// Document Actions task pane docked while shown.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Office.Core;
using Microsoft.Office.Tools.Ribbon;
using Microsoft.VisualStudio.Tools.Applications.Runtime;
using Tools = Microsoft.Office.Tools.Word;
using Word = Microsoft.Office.Interop.Word;

namespace WordHost
{
    public partial class Host
    {
        /// <summary>
        /// Creates the customization from its entry type, passing the shared factory and this host
        /// as service provider, then starts it. ShowOfficeUi turns the factory's ribbon groups into
        /// WinForms buttons, docks a Document Actions panel and a toolbar strip in the window, and
        /// registers sync actions. SyncOfficeUi runs after each click and on a 300 ms timer. It
        /// replays those actions, moves the task pane's content into the panel, and rebuilds the
        /// toolbar buttons only when the command bars' change count differs from the last one seen.
        /// </summary>
        readonly Tools.Factory factory = new Tools.Factory();
        DocumentDataCache cache;
        DocumentDataCache Cache => cache ?? (cache = new DocumentDataCache(Document));

        void StartDocumentBase(Type entry)
        {
            var item = (Tools.DocumentBase)Activator.CreateInstance(entry, factory, (IServiceProvider)this);
            Customization = item;
            item.Start(factory);
        }

        readonly FlowLayoutPanel officeBar = new FlowLayoutPanel { Name = "officeBar", Dock = DockStyle.Top, AutoSize = true };
        readonly FlowLayoutPanel toolbars = new FlowLayoutPanel { Name = "toolbars", AutoSize = true };
        readonly Panel documentActions = new Panel { Name = "documentActions", Dock = DockStyle.Right, Width = 400, Visible = false, AutoScroll = true };
        readonly List<Action> syncs = new List<Action>();
        readonly Timer timer = new Timer { Interval = 300 };
        int toolbarChanges = -1;

        void ShowOfficeUi()
        {
            if (Customization != null) Cache.HostItem = Customization;
            foreach (var ribbon in factory.GetRibbonFactory().Ribbons)
                foreach (var group in ribbon.Tabs.SelectMany(t => t.Groups))
                {
                    var box = new FlowLayoutPanel { Name = group.Name, AutoSize = true, BorderStyle = BorderStyle.FixedSingle };
                    box.Controls.Add(new Label { Text = group.Label + ":", AutoSize = true, Margin = new Padding(3, 8, 3, 3) });
                    foreach (var control in group.Items.OfType<RibbonButton>())
                    {
                        var toggle = control as RibbonToggleButton;
                        ButtonBase b = toggle != null ? new CheckBox { Appearance = Appearance.Button, AutoCheck = false } : (ButtonBase)new Button();
                        b.Name = control.Name; b.Text = control.Label; b.AutoSize = true;
                        b.Click += (s, e) => { control.PerformClick(); SyncOfficeUi(); };
                        box.Controls.Add(b);
                        syncs.Add(() => { b.Enabled = control.Enabled; b.Visible = control.Visible; if (toggle != null) ((CheckBox)b).Checked = toggle.Checked; });
                    }
                    syncs.Add(() => box.Visible = group.Visible);
                    officeBar.Controls.Add(box);
                }
            officeBar.Controls.Add(toolbars);
            Window.Width += documentActions.Width;
            Window.Height = Math.Max(Window.Height, 700);
            Window.Controls.Add(documentActions);
            Window.Controls.Add(officeBar);
            var text = Window.Controls.OfType<TextBox>().FirstOrDefault(t => t.Dock == DockStyle.Fill);
            if (text != null) Window.Controls.SetChildIndex(text, 0);
            timer.Tick += (s, e) => SyncOfficeUi();
            timer.Start();
            Window.FormClosed += (s, e) => timer.Dispose();
            SyncOfficeUi();
        }

        /// <summary>Brings the window's Office parts up to date with the model.</summary>
        public void SyncOfficeUi()
        {
            foreach (var sync in syncs) sync();
            var pane = Word.TaskPanes[Microsoft.Office.Interop.Word.WdTaskPanes.wdTaskPaneDocumentActions];
            if (pane.Content != null && pane.Content.Parent != documentActions)
            {
                pane.Content.Dock = DockStyle.Fill;
                documentActions.Controls.Add(pane.Content);
            }
            documentActions.Visible = pane.Visible;
            if (Word.CommandBars.Changes != toolbarChanges)
            {
                toolbarChanges = Word.CommandBars.Changes;
                toolbars.Controls.Clear();
                foreach (CommandBar bar in Word.CommandBars)
                {
                    if (bar.BuiltIn || !bar.Visible) continue;
                    foreach (CommandBarButton button in bar.Controls)
                    {
                        var b = new CheckBox { Appearance = Appearance.Button, AutoCheck = false, AutoSize = true, Text = button.Caption, Enabled = bar.Enabled,
                                               Checked = button.State == MsoButtonState.msoButtonDown };
                        b.Click += (s, e) => { button.Execute(); SyncOfficeUi(); };
                        toolbars.Controls.Add(b);
                    }
                }
            }
        }
    }
}
