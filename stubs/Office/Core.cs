// Stand-in for Microsoft.Office.Core (the Office shared type library, office.dll): only the types
// and members the programs call. Other areas add theirs in Core.NNN.cs files of this namespace.
namespace Microsoft.Office.Core
{
    public enum MsoTriState
    {
        msoTrue = -1,
        msoFalse = 0,
        msoCTrue = 1,
        msoTriStateToggle = -3,
        msoTriStateMixed = -2
    }
}
