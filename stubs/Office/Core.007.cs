// Stand-in for Microsoft.Office.Core (office.dll), the members 007_BspVSTOVB2008 calls: Word's command bars
// (a toolbar a customization adds with buttons raising Click, the built-in "Task Pane" bar) and ExecuteMso.
// Word hands each bar what its commands do; the Word host shows the bars a customization added.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Core
{
    public enum MsoButtonState { msoButtonUp = 0, msoButtonDown = -1, msoButtonMixed = 2 }
    public enum MsoControlType { msoControlButton = 1 }
    public enum MsoBarPosition { msoBarLeft = 0, msoBarTop = 1, msoBarRight = 2, msoBarBottom = 3, msoBarFloating = 4 }

    public class CommandBars : IEnumerable
    {
        internal readonly List<CommandBar> List = new List<CommandBar>();
        /// <summary>What the application does for a built-in command (ExecuteMso).</summary>
        internal Action<string> Execute = id => throw new COMException("Der Befehl " + id + " ist nicht verfügbar.");
        internal int Changes;

        public int Count => List.Count;
        public CommandBar this[object Index]
        {
            get
            {
                var b = Index is string s ? List.FirstOrDefault(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase))
                                          : List.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
                return b ?? throw new ArgumentException("Ungültiger Prozeduraufruf oder ungültiges Argument");
            }
        }
        public IEnumerator GetEnumerator() { return List.ToList().GetEnumerator(); }

        /// <summary>A new (custom) toolbar, not yet visible.</summary>
        public CommandBar Add([Optional] object Name, [Optional] object Position, [Optional] object MenuBar, [Optional] object Temporary)
        {
            string name = Name == null || Name is Missing ? "Benutzerdefiniert " + (List.Count + 1) : Name.ToString();
            if (List.Any(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase)))
                throw new ArgumentException("Ungültiger Prozeduraufruf oder ungültiges Argument");
            var b = new CommandBar(this, name, false);
            List.Add(b);
            Changes++;
            return b;
        }

        public void ExecuteMso(string idMso) { Execute(idMso); Changes++; }
    }

    public class CommandBar
    {
        readonly CommandBars owner;
        bool visible, enabled = true;
        internal CommandBar(CommandBars owner, string name, bool builtIn) { this.owner = owner; Name = name; BuiltIn = builtIn; Controls = new CommandBarControls(this); }
        internal void Changed() { owner.Changes++; }
        public string Name { get; }
        public bool BuiltIn { get; }
        public CommandBarControls Controls { get; }
        public bool Visible { get { return visible; } set { visible = value; Changed(); } }
        public bool Enabled { get { return enabled; } set { enabled = value; Changed(); } }
        public void Delete()
        {
            if (BuiltIn) throw new COMException("Eine integrierte Symbolleiste kann nicht gelöscht werden.");
            owner.List.Remove(this);
            Changed();
        }
    }

    public class CommandBarControls : IEnumerable
    {
        internal readonly List<CommandBarControl> List = new List<CommandBarControl>();
        readonly CommandBar bar;
        internal CommandBarControls(CommandBar bar) { this.bar = bar; }
        public int Count => List.Count;
        public CommandBarControl this[object Index]
        {
            get
            {
                var c = Index is string s ? List.FirstOrDefault(x => x.Caption == s) : List.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
                return c ?? throw new ArgumentException("Ungültiger Prozeduraufruf oder ungültiges Argument");
            }
        }
        public IEnumerator GetEnumerator() { return List.ToList().GetEnumerator(); }

        public CommandBarControl Add([Optional] object Type, [Optional] object Id, [Optional] object Parameter, [Optional] object Before, [Optional] object Temporary)
        {
            var c = new CommandBarButton(bar);
            int before = Before == null || Before is Missing ? List.Count + 1 : Convert.ToInt32(Before);
            List.Insert(Math.Max(0, Math.Min(List.Count, before - 1)), c);
            bar.Changed();
            return c;
        }
    }

    public class CommandBarControl
    {
        internal readonly CommandBar Bar;
        string caption = "", tag = "";
        bool enabled = true, visible = true;
        internal CommandBarControl(CommandBar bar) { Bar = bar; }
        /// <summary>What SetFocus does (for a built-in control, set by the application).</summary>
        internal Action Focus = () => { };
        public string Caption { get { return caption; } set { caption = value ?? ""; Bar.Changed(); } }
        public string Tag { get { return tag; } set { tag = value ?? ""; } }
        public bool Enabled { get { return enabled; } set { enabled = value; Bar.Changed(); } }
        public bool Visible { get { return visible; } set { visible = value; Bar.Changed(); } }
        public void SetFocus() { Focus(); }
    }

    public delegate void _CommandBarButtonEvents_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);

    public class CommandBarButton : CommandBarControl
    {
        MsoButtonState state;
        internal CommandBarButton(CommandBar bar) : base(bar) { }
        public MsoButtonState State { get { return state; } set { state = value; Bar.Changed(); } }
        public event _CommandBarButtonEvents_ClickEventHandler Click;

        /// <summary>A person clicking the button.</summary>
        internal void Execute()
        {
            bool cancel = false;
            if (Enabled && Bar.Enabled) Click?.Invoke(this, ref cancel);
        }
    }
}
