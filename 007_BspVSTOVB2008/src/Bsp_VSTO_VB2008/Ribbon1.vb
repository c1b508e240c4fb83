' The ribbon toggle opens Word's built-in Document Actions pane. The button removes the VSTO
' customization from the document, empties its actions pane and deletes the matching XML schema
' reference. It then hides its own ribbon group.
Imports Microsoft.Office.Tools.Ribbon
Imports Word = Microsoft.Office.Interop.Word
Imports System.Windows.Forms

Namespace Bsp_VSTO_VB2008
Public Class Ribbon1

    Private Sub Ribbon1_Load(ByVal sender As System.Object, ByVal e As RibbonUIEventArgs) Handles MyBase.Load

    End Sub

    Private Sub tglDokumentAktionen_Click(sender As Object, e As RibbonControlEventArgs) Handles tglDokumentAktionen.Click
        ' Runs the built-in Office command by its control id.
        Globals.ThisDocument.Application.CommandBars.ExecuteMso("ViewDocumentActionsPane")

    End Sub

    Private Sub btnVSTOEntfernen_Click(sender As Object, e As RibbonControlEventArgs) Handles btnVSTOEntfernen.Click
        Dim doc As Microsoft.Office.Tools.Word.Document = Globals.ThisDocument.Base
        Try
            doc.RemoveCustomization()
            Globals.ThisDocument.ActionsPane.Clear()
            ' Reset document.
            For Each sRef As Word.XMLSchemaReference In doc.XMLSchemaReferences
                ' Only the first matching reference is deleted. Leaving the loop at once stops the
                ' enumeration after an item has been removed.
                If sRef.NamespaceURI = "ActionsPane" Then
                    sRef.Delete()
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' Any error is shown to the user instead of being rethrown.
            MessageBox.Show(ex.Message)
        Finally
            ' The group is hidden whether or not the removal succeeded.
            Me.grpBsp_VSTO.Visible = False
        End Try

    End Sub
End Class
End Namespace
