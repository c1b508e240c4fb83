// Word host example, the parts an application add-in needs (008_BspAddinVB): Office asks the started add-in for
// its ribbon (IRibbonExtensibility) and its COM automation object. The ribbon's customUI XML is shown as plain
// controls in the Word window (button, toggleButton, checkBox, editBox, dropDown, dynamicMenu; groups), calling
// the add-in's callbacks by name with an IRibbonControl carrying the control's tag; getEnabled, getVisible,
// getPressed and the drop-down's items are asked again when the add-in invalidates the ribbon. A drop-down item
// has its label as id. The dynamic menu's built-in buttons (idMso) run Word's command (ExecuteMso).
// The automation object's methods are offered as macros, as a key bound to a macro calling them would.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using Microsoft.Office.Core;
using Word = Microsoft.Office.Interop.Word;

namespace WordHost
{
    public partial class Host
    {
        /// <summary>The add-in's ribbon as shown, once loaded.</summary>
        public AddInRibbon Ribbon { get; private set; }
        /// <summary>What the add-in hands out as COMAddIn.Object.</summary>
        public object AutomationObject { get; private set; }

        void ShowAddIn()
        {
            if (!(Customization is Microsoft.Office.Tools.AddIn addIn)) return;
            var bar = new FlowLayoutPanel { Name = "addInRibbon", Dock = DockStyle.Top, AutoSize = true };
            try
            {
                if (addIn.Service(typeof(IRibbonExtensibility).GUID) is IRibbonExtensibility ext)
                    Ribbon = new AddInRibbon(ext, Word, bar);
                AutomationObject = addIn.AutomationObject();
            }
            catch (Exception ex) { MessageBox.Show(ex.ToString(), "Add-In could not be loaded"); }
            if (AutomationObject != null)
            {
                var box = new FlowLayoutPanel { Name = "macros", AutoSize = true, BorderStyle = BorderStyle.FixedSingle };
                box.Controls.Add(new Label { Text = "Makros (COM-Add-In):", AutoSize = true, Margin = new Padding(3, 8, 3, 3) });
                foreach (var m in AutomationObject.GetType().GetInterfaces().SelectMany(i => i.GetMethods()).Where(m => m.GetParameters().Length == 0))
                {
                    var b = new Button { Name = m.Name, Text = m.Name, AutoSize = true };
                    b.Click += (s, e) => AddInRibbon.Run(() => m.Invoke(AutomationObject, null));
                    box.Controls.Add(b);
                }
                bar.Controls.Add(box);
            }
            Window.Controls.Add(bar);
            var text = Window.Controls.OfType<TextBox>().FirstOrDefault(t => t.Dock == DockStyle.Fill);
            if (text != null) Window.Controls.SetChildIndex(text, 0);
            Window.Height = Math.Max(Window.Height, 980); Window.Top = 0;
            Window.Width = Math.Max(Window.Width, 1180); Window.Left = 0;
            Ribbon?.Load();
        }
    }

    /// <summary>A ribbon from customUI XML with its callbacks; also the IRibbonUI the add-in gets in onLoad.</summary>
    public class AddInRibbon : IRibbonUI
    {
        readonly object callbacks;
        readonly Word.Application word;
        readonly XElement ui;
        readonly Dictionary<string, Action> refresh = new Dictionary<string, Action>();

        public AddInRibbon(IRibbonExtensibility ext, Word.Application word, FlowLayoutPanel bar)
        {
            callbacks = ext;
            this.word = word;
            ui = XElement.Parse(ext.GetCustomUI("Microsoft.Word.Document"));
            // Groups from every tab are laid out side by side in one bar in this stub, and the
            // tabs themselves are not shown, unlike Word, which shows a tab's groups only while
            // that tab is selected.
            foreach (var group in ui.Descendants().Where(e => e.Name.LocalName == "group"))
            {
                var box = new FlowLayoutPanel { Name = Id(group), AutoSize = true, BorderStyle = BorderStyle.FixedSingle };
                box.Controls.Add(new Label { Text = (string)group.Attribute("label") + ":", AutoSize = true, Margin = new Padding(3, 8, 3, 3) });
                foreach (var c in group.Elements()) Add(box, c);
                var ctl = Control(group);
                refresh[Id(group)] = () => { var v = Ask(group, "getVisible", ctl); if (v != null) box.Visible = (bool)v; };
                bar.Controls.Add(box);
            }
        }

        /// <summary>The controls on the window by id.</summary>
        public Dictionary<string, Control> Controls { get; } = new Dictionary<string, Control>();

        /// <summary>Office loading the ribbon: onLoad gets the IRibbonUI, then every control asks its callbacks.</summary>
        public void Load()
        {
            var onLoad = (string)ui.Attribute("onLoad");
            if (onLoad != null) Call(onLoad, this);
            Invalidate();
        }

        readonly List<string> invalid = new List<string>();
        int calling;

        /// <summary>As in Office, the callbacks are asked again once the add-in's code has returned.</summary>
        public void Invalidate() { invalid.AddRange(refresh.Keys.Where(k => !k.Contains("#"))); if (calling == 0) Refresh(); }
        public void InvalidateControl(string ControlID) { invalid.Add(ControlID); if (calling == 0) Refresh(); }

        void Refresh()
        {
            var ids = invalid.Distinct().ToList();
            invalid.Clear();
            foreach (var id in ids) if (refresh.TryGetValue(id, out var r)) r();
        }

        sealed class RibbonControl : IRibbonControl
        {
            public string Tag { get; set; }
        }

        static string Id(XElement e) => (string)e.Attribute("id");
        static IRibbonControl Control(XElement e) => new RibbonControl { Tag = (string)e.Attribute("tag") ?? "" };

        void Add(FlowLayoutPanel box, XElement e)
        {
            string kind = e.Name.LocalName, id = Id(e), label = (string)e.Attribute("label");
            var ctl = Control(e);
            string action = (string)e.Attribute("onAction");
            Control shown;
            switch (kind)
            {
                case "button":
                    {
                        var b = new Button { Text = label, AutoSize = true };
                        b.Click += (s, a) => Call(action, ctl);
                        shown = b;
                        break;
                    }
                case "toggleButton":
                case "checkBox":
                    {
                        var b = new CheckBox { Text = label, AutoSize = true, AutoCheck = false };
                        if (kind == "toggleButton") b.Appearance = Appearance.Button;
                        b.Click += (s, a) => { b.Checked = !b.Checked; Call(action, ctl, b.Checked); };
                        refresh[id + "#pressed"] = () => { var v = Ask(e, "getPressed", ctl); if (v != null) b.Checked = (bool)v; };
                        shown = b;
                        break;
                    }
                case "editBox":
                    {
                        var t = new TextBox { Width = 120 };
                        string last = "";
                        Action changed = () => { if (t.Text != last) { last = t.Text; Call((string)e.Attribute("onChange"), ctl, t.Text); } };
                        t.Leave += (s, a) => changed();
                        t.KeyDown += (s, a) => { if (a.KeyCode == Keys.Enter) changed(); };
                        shown = Labeled(label, t);
                        break;
                    }
                case "dropDown":
                    {
                        var d = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 120 };
                        // This stub passes the selected item's label as the selected id and never
                        // asks getItemID, unlike Office, whose dropDown onAction gets the id that
                        // getItemID returned for the item.
                        d.SelectionChangeCommitted += (s, a) => Call(action, ctl, (string)d.SelectedItem, d.SelectedIndex);
                        refresh[id + "#items"] = () =>
                        {
                            d.Items.Clear();
                            var n = Ask(e, "getItemCount", ctl);
                            for (int i = 0; i < (n == null ? 0 : (int)n); i++)
                                d.Items.Add((string)Ask(e, "getItemLabel", ctl, i) ?? "");
                        };
                        shown = Labeled(label, d);
                        break;
                    }
                case "dynamicMenu":
                    {
                        var b = new Button { Text = label + " ▼", AutoSize = true };
                        b.Click += (s, a) =>
                        {
                            var menu = new ContextMenuStrip();
                            // Only each item's idMso is used, both as its text and as the command
                            // run through ExecuteMso; unlike Office, the labels, images and custom
                            // onAction callbacks in the returned menu XML are ignored.
                            var content = XElement.Parse((string)Call((string)e.Attribute("getContent"), ctl) ?? "<menu/>");
                            foreach (var item in content.Elements())
                            {
                                string itemMso = (string)item.Attribute("idMso");
                                menu.Items.Add(itemMso, null, (s2, a2) => Run(() => word.CommandBars.ExecuteMso(itemMso)));
                            }
                            menu.Show(b, 0, b.Height);
                        };
                        shown = b;
                        break;
                    }
                // Any other element, such as a label, separator, menu, splitButton or gallery, is
                // dropped in this stub, while Office shows it.
                default: return;
            }
            shown.Name = id;
            Controls[id] = shown;
            refresh[id] = () =>
            {
                var en = Ask(e, "getEnabled", ctl);
                if (en != null) shown.Enabled = (bool)en;
                var vis = Ask(e, "getVisible", ctl);
                if (vis != null) shown.Visible = (bool)vis;
                foreach (var k in new[] { "#pressed", "#items" }) if (refresh.TryGetValue(id + k, out var r)) r();
            };
            var image = (string)e.Attribute("image");
            var loadImage = (string)ui.Attribute("loadImage");
            // The image that loadImage returns is discarded, so no control gets a picture, unlike
            // Office, which draws that image on the control.
            if (image != null && loadImage != null) Picture(loadImage, image);
            box.Controls.Add(shown);
        }

        static Control Labeled(string label, Control c)
        {
            var p = new FlowLayoutPanel { AutoSize = true, WrapContents = false, Margin = new Padding(0) };
            p.Controls.Add(new Label { Text = label + ":", AutoSize = true, Margin = new Padding(3, 6, 0, 0) });
            p.Controls.Add(c);
            p.Tag = c;
            return p;
        }

        /// <summary>A get... callback the XML names (null when it names none).</summary>
        object Ask(XElement e, string attribute, params object[] args)
        {
            var name = (string)e.Attribute(attribute);
            return name == null ? null : Call(name, args);
        }

        /// <summary>The image callback (loadImage): an error in it leaves the control without a picture, as Office does.</summary>
        void Picture(string loadImage, string image)
        {
            try { Method(loadImage).Invoke(callbacks, new object[] { image }); }
            catch (Exception ex) { Console.Error.WriteLine("loadImage " + image + ": " + (ex.InnerException ?? ex).Message); }
        }

        MethodInfo Method(string name) =>
            callbacks.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public)
            ?? throw new MissingMethodException(callbacks.GetType().Name, name);

        /// <summary>Calls the add-in's callback; an error in it is shown as Office shows add-in UI errors.</summary>
        public object Call(string name, params object[] args)
        {
            object result = null;
            calling++;
            try { Run(() => result = Method(name).Invoke(callbacks, args)); }
            finally { calling--; }
            if (calling == 0 && invalid.Count > 0) Refresh();
            return result;
        }

        internal static void Run(Action a)
        {
            try { a(); }
            catch (Exception ex)
            {
                var inner = ex is TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex;
                // This stub shows a message box for every callback error, while Office shows
                // add-in user interface errors only when its option for them is turned on.
                MessageBox.Show(inner.Message + "\r\n\r\n" + inner.StackTrace, "Benutzeroberflächenfehler des Add-Ins");
            }
        }
    }
}
