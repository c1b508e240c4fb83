// Stand-in for Microsoft.Office.Core (office.dll), the members 008_BspAddinVB calls: the ribbon interfaces an
// add-in implements or is handed (IRibbonExtensibility, IRibbonUI, IRibbonControl) and the dock positions of a
// custom task pane. The Word host builds the ribbon from the add-in's customUI XML and implements IRibbonUI.
using System.Runtime.InteropServices;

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

    /// <summary>The control a callback is called for: its id and tag from the customUI XML.</summary>
    public interface IRibbonControl
    {
        string Id { get; }
        object Context { get; }
        string Tag { get; }
    }

    public enum MsoCTPDockPosition
    {
        msoCTPDockPositionLeft = 0, msoCTPDockPositionTop = 1, msoCTPDockPositionRight = 2,
        msoCTPDockPositionBottom = 3, msoCTPDockPositionFloating = 4
    }
}
