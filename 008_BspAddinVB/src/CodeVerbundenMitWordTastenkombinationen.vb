''' <summary>
''' COM-visible class that exposes WennDannSonstEinAusBlenden through an interface; the method opens
''' the If-field task pane for the active document through the add-in's ribbon.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class CodeVerbundenMitWordTastenkombinationen
    Implements ICodeVerbundenMitWordTastenkombinationen

    Public Sub WennDannSonstEinAusBlenden() Implements ICodeVerbundenMitWordTastenkombinationen.WennDannSonstEinAusBlenden
        Globals.ThisAddIn.ribbon.AddinDialogMailMergeInsertIf(Globals.ThisAddIn.Application.ActiveDocument)
    End Sub
End Class
