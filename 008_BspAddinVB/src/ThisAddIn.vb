Public Class ThisAddIn
    ' The ribbon Office loads; the key-binding entry reaches the IF pane through it.
    Friend ribbon As Bsp_Addin_Vb_Ribbon

    Private Sub ThisAddIn_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Startup

    End Sub

    Private Sub ThisAddIn_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown

    End Sub

    Protected Overrides Function CreateRibbonExtensibilityObject() As Microsoft.Office.Core.IRibbonExtensibility
        ribbon = New Bsp_Addin_Vb_Ribbon()
        Return ribbon
    End Function

    ' COMAddIn.Object for code on the Word side (a macro bound to a key).
    Protected Overrides Function RequestComAddInAutomationService() As Object
        Return New CodeVerbundenMitWordTastenkombinationen()
    End Function
End Class
