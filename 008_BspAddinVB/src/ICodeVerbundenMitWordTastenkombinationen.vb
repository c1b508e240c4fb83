' Declares one COM-visible routine for callers through COM interop.
Imports System.Runtime.InteropServices
<ComVisible(True)> _
Public Interface ICodeVerbundenMitWordTastenkombinationen
    Sub WennDannSonstEinAusBlenden()

End Interface
