// Stand-in for Microsoft.Office.Core (the Office shared type library, office.dll): only the types
// and members the programs call, a section for each program that calls them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Core
{
    public enum MsoTriState
    {
        msoTrue = -1,
        msoFalse = 0
    }
}

// Stand-in for Microsoft.Office.Core (office.dll), the members 001_Kap12 uses: the WordArt presets.
namespace Microsoft.Office.Core
{
    public enum MsoPresetTextEffect
    {
        msoTextEffect1 = 0, msoTextEffect2, msoTextEffect3, msoTextEffect4, msoTextEffect5, msoTextEffect6,
        msoTextEffect7, msoTextEffect8, msoTextEffect9, msoTextEffect10, msoTextEffect11, msoTextEffect12,
        msoTextEffect13, msoTextEffect14, msoTextEffect15, msoTextEffect16, msoTextEffect17, msoTextEffect18,
        msoTextEffect19, msoTextEffect20, msoTextEffect21, msoTextEffect22, msoTextEffect23, msoTextEffect24,
        msoTextEffect25, msoTextEffect26, msoTextEffect27, msoTextEffect28, msoTextEffect29, msoTextEffect30
    }

    public enum MsoPresetTextEffectShape
    {
        msoTextEffectShapePlainText = 1, msoTextEffectShapeStop, msoTextEffectShapeTriangleUp,
        msoTextEffectShapeTriangleDown, msoTextEffectShapeChevronUp, msoTextEffectShapeChevronDown,
        msoTextEffectShapeRingInside, msoTextEffectShapeRingOutside, msoTextEffectShapeArchUpCurve,
        msoTextEffectShapeArchDownCurve, msoTextEffectShapeCircleCurve, msoTextEffectShapeButtonCurve,
        msoTextEffectShapeArchUpPour, msoTextEffectShapeArchDownPour, msoTextEffectShapeCirclePour,
        msoTextEffectShapeButtonPour, msoTextEffectShapeCurveUp, msoTextEffectShapeCurveDown,
        msoTextEffectShapeCanUp, msoTextEffectShapeCanDown, msoTextEffectShapeWave1, msoTextEffectShapeWave2,
        msoTextEffectShapeDoubleWave1, msoTextEffectShapeDoubleWave2, msoTextEffectShapeInflate,
        msoTextEffectShapeDeflate, msoTextEffectShapeInflateBottom, msoTextEffectShapeDeflateBottom,
        msoTextEffectShapeInflateTop, msoTextEffectShapeDeflateTop, msoTextEffectShapeDeflateInflate,
        msoTextEffectShapeDeflateInflateDeflate, msoTextEffectShapeFadeRight, msoTextEffectShapeFadeLeft,
        msoTextEffectShapeFadeUp, msoTextEffectShapeFadeDown, msoTextEffectShapeSlantUp,
        msoTextEffectShapeSlantDown, msoTextEffectShapeCascadeUp, msoTextEffectShapeCascadeDown
    }
}

// Stand-in for Microsoft.Office.Core (office.dll), the members 007_BspVSTOVB2008 calls: Word's command bars
// (a toolbar a customization adds with buttons raising Click, the built-in "Task Pane" bar) and ExecuteMso.
// Word hands each bar what its commands do; the Word host shows the bars a customization added.
namespace Microsoft.Office.Core
{
    public enum MsoButtonState { msoButtonUp = 0, msoButtonDown = -1 }
    public enum MsoControlType { msoControlButton = 1 }
    public enum MsoBarPosition { msoBarTop = 1 }

    public class CommandBars : IEnumerable
    {
        internal readonly List<CommandBar> List = new List<CommandBar>();
        /// <summary>What the application does for a built-in command (ExecuteMso).</summary>
        internal Action<string> Execute = id => throw new COMException("Der Befehl " + id + " ist nicht verfügbar.");
        internal int Changes;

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
        string caption = "";
        internal CommandBarControl(CommandBar bar) { Bar = bar; }
        /// <summary>What SetFocus does (for a built-in control, set by the application).</summary>
        internal Action Focus = () => { };
        public string Caption { get { return caption; } set { caption = value ?? ""; Bar.Changed(); } }
        public string Tag { get; set; }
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
            if (Bar.Enabled) Click?.Invoke(this, ref cancel);
        }
    }
}

// Stand-in for Microsoft.Office.Core (office.dll), the members 008_BspAddinVB calls: the ribbon interfaces an
// add-in implements or is handed (IRibbonExtensibility, IRibbonUI, IRibbonControl). The Word host builds the ribbon from the add-in's customUI XML and implements IRibbonUI.
namespace Microsoft.Office.Core
{
    /// <summary>Implemented by an add-in's ribbon class: Office asks it for its customUI XML.</summary>
    [ComVisible(true), Guid("000C0396-0000-0000-C000-000000000046")]
    public interface IRibbonExtensibility
    {
        string GetCustomUI(string RibbonID);
    }

    /// <summary>The loaded ribbon (handed to the onLoad callback): Invalidate makes Office ask the callbacks again.</summary>
    public interface IRibbonUI
    {
        void Invalidate();
        void InvalidateControl(string ControlID);
    }

    /// <summary>The control a callback is called for: its tag from the customUI XML.</summary>
    public interface IRibbonControl
    {
        string Tag { get; }
    }
}

// Stand-in for Microsoft.Office.Core (office.dll), the members 013_Kap05CS calls.
namespace Microsoft.Office.Core
{
    public enum MsoAutomationSecurity
    {
        msoAutomationSecurityLow = 1,
        msoAutomationSecurityForceDisable = 3
    }
}

// Stand-in for Microsoft.Office.Core (office.dll), the members 017_Kap13 calls: the custom document
// properties (Word's Document.CustomDocumentProperties, reached by reflection).
namespace Microsoft.Office.Core
{
    public enum MsoDocProperties
    {
        msoPropertyTypeNumber = 1,
        msoPropertyTypeString = 4
    }

    /// <summary>A document's custom properties: 1-based by number or by name (case-insensitive, as Office).</summary>
    public class DocumentProperties : IEnumerable
    {
        internal readonly List<DocumentProperty> List = new List<DocumentProperty>();
        internal Action Changed = () => { };

        public int Count => List.Count;
        public DocumentProperty this[object Index]
        {
            get
            {
                var p = Index is string s ? List.FirstOrDefault(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase))
                                          : List.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
                return p ?? throw new ArgumentException("Ungültiger Prozeduraufruf oder ungültiges Argument");
            }
        }
        public DocumentProperty Add(string Name, bool LinkToContent, MsoDocProperties Type, object Value)
        {
            if (List.Any(x => string.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)))
                throw new ArgumentException("Ungültiger Prozeduraufruf oder ungültiges Argument");
            var p = new DocumentProperty(this, Name, Type, Value);
            List.Add(p);
            Changed();
            return p;
        }
        public IEnumerator GetEnumerator() { return List.ToList().GetEnumerator(); }
    }

    public class DocumentProperty
    {
        readonly DocumentProperties owner;
        object value;
        internal DocumentProperty(DocumentProperties owner, string name, MsoDocProperties type, object value)
        {
            this.owner = owner; Name = name; Type = type; Value = value;
        }
        public string Name { get; }
        public MsoDocProperties Type { get; }
        /// <summary>Kept as the property's type: Number an int, String.</summary>
        public object Value
        {
            get { return value; }
            set
            {
                switch (Type)
                {
                    case MsoDocProperties.msoPropertyTypeNumber: this.value = Convert.ToInt32(value); break;
                    default: this.value = Convert.ToString(value); break;
                }
                owner.Changed();
            }
        }
        public void Delete() { owner.List.Remove(this); owner.Changed(); }
    }
}
