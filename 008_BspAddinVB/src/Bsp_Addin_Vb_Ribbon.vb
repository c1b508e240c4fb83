' Word ribbon callbacks for a mail-merge add-in. Word loads the ribbon XML through GetCustomUI,
' passes the IRibbonUI to OnLoad, and then calls the getX callbacks again whenever a control is
' invalidated. The shared ribbon field set in OnLoad must exist before RibbonNeuInitialisieren or
' ShowDataBaseGroup run, because both invalidate through it. Merge-field names are cached in
' m_MergeFieldListe and feed the dropdown callbacks. The database field name, the chosen merge
' field and the numeric flag come from separate ribbon controls and are combined only in
' ChangeSELECT_Click, which rewrites the query of the document's first Database field.
Imports Word = Microsoft.Office.Interop.Word
Imports System.Windows.Forms


<System.Runtime.InteropServices.ComVisible(True)> _
Public Class Bsp_Addin_Vb_Ribbon
    Implements Microsoft.Office.Core.IRibbonExtensibility
    ''' <summary>
    ''' Stays Nothing until Word calls OnLoad, so every method here that invalidates controls
    ''' depends on OnLoad having run first.
    ''' </summary>
    Friend Shared ribbon As Microsoft.Office.Core.IRibbonUI

    '--- Members for Wenn...Dann...Sonst ---------------------
    Dim ucIfField As IfFieldBauen

    '--- Members and methods for Seriendruck ---------------
    Dim m_MergeFieldListe As ArrayList
    Dim tblDatenbank As Word.Table = Nothing
    ''' <summary>
    ''' The Database field whose \s query ChangeSELECT_Click rewrites; ShowDataBaseGroup sets it,
    ''' and it is replaced by the new field after each rewrite.
    ''' </summary>
    Dim fldDB As Word.Field
    ''' <summary>
    ''' These three hold the inputs for the WHERE clause and are filled by the edit box, dropdown
    ''' and checkbox callbacks; an empty name makes DBVoraussetzungen refuse the rewrite.
    ''' </summary>
    Dim fldNameDB As String = ""
    Dim fldNameSD As String = ""
    Dim isNumerisch As Boolean = False

     ''' <summary>
     ''' Holds both the pressed state of the toggle and the visibility of the group tagged
     ''' InsertDatabaseGroup; ShowDataBaseGroup clears it when no Database field exists.
     ''' </summary>
     Friend Shared InsertDatabaseToggle As Boolean = False

#Region "IRibbonExtensibility Member"
    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements Microsoft.Office.Core.IRibbonExtensibility.GetCustomUI
        ' GetResourceText matches this name case-insensitively against the manifest resources and
        ' returns Nothing when none matches.
        Return GetResourceText("Bsp_Addin_VB.Bsp_Addin_Vb_Ribbon.xml")
    End Function
#End Region

#Region "Ribbon Callbacks"
    Public Sub OnLoad(ribbonUI As Microsoft.Office.Core.IRibbonUI)
        ribbon = ribbonUI
    End Sub

    ' Bilder für die Gruppe Schaltflächen bereitstellen
    Public Function ribbon_getImages(ByVal imageID As String) As stdole.IPictureDisp
        ' The imageID from the ribbon XML is used directly as the resource key, and the resource
        ' object is converted to the IPictureDisp the ribbon requires.
        Return PictureConverter.ImageToPictureDisp _
        (My.Resources.ResourceManager.GetObject(imageID))
    End Function

    Public Sub RibbonNeuInitialisieren(ByVal doc As Word.Document)
        ' Invalidate makes Word query every callback again, including the dropdown count and
        ' labels that read the list below.
        ribbon.Invalidate()
        ' Only a merge main document has merge fields to list; for any other document the existing
        ' list is emptied rather than discarded, so the dropdown count becomes zero.
        If doc.MailMerge.MainDocumentType <> Word.WdMailMergeMainDocType.wdNotAMergeDocument Then
            If Not m_MergeFieldListe Is Nothing Then
                m_MergeFieldListe = Nothing
            End If
            m_MergeFieldListe = New ArrayList
            ' The list created on the line above is replaced by the one FieldTools returns.
            m_MergeFieldListe = FieldTools.MergeFieldListeHolen(doc)
        Else
            If Not m_MergeFieldListe Is Nothing Then
                m_MergeFieldListe.Clear()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Dynamic menu callback that returns menu XML with two built-in buttons identified by idMso;
    ''' qq holds one double-quote character for the attribute values.
    ''' </summary>
    Public Function menu_GetContent(ByVal control As Microsoft.Office.Core.IRibbonControl) As String
        Dim xmlMenu As String = ""
        Dim qq As String = """"

        ' Generates a string containing custom XML for the menu defined in the
        ' group Seriendruck starten. The instruction tags and ids are for Word 2007.
        xmlMenu = "<menu xmlns=" + qq + _
         "http://schemas.microsoft.com/office/2006/01/customui" + qq + ">" + _
            "<button idMso=" + qq + "EnvelopesAndLabelsDialog" + qq + " />" + _
            "<button idMso=" + qq + "LabelsDialog" + qq + "/>" + _
        "</menu>"

        Return xmlMenu
    End Function

    Public Sub AddinMailMergeStartMenus_Click(ByVal control As Microsoft.Office.Core.IRibbonControl)
        ' The clicked control's Tag holds the idMso of the built-in command to run; the ribbon and
        ' the merge-field list are refreshed afterwards.
        Globals.ThisAddIn.Application.CommandBars.ExecuteMso(control.Tag)

        RibbonNeuInitialisieren(Globals.ThisAddIn.Application.ActiveDocument)
    End Sub

    Public Sub ShowDataBaseGroup_Click(ByVal control As Microsoft.Office.Core.IRibbonControl, _
ByVal isPressed As Boolean)
        InsertDatabaseToggle = isPressed
        ShowDataBaseGroup()
    End Sub


    ''' <summary>
    ''' With the toggle on, this opens Word's Insert Database dialog and keeps the toggle on only if
    ''' the document then holds a Database field, whatever the dialog returned; that field goes into
    ''' fldDB. Both controls are invalidated in either case, so Word reads the pressed state and
    ''' group visibility again.
    ''' </summary>
    Friend Sub ShowDataBaseGroup()
        If InsertDatabaseToggle Then
            ' rng is used only to reach the document that DatabaseField_Holen searches.
            Dim rng As Word.Range = Globals.ThisAddIn.Application.Selection().Range()
            rng.MoveEnd(Unit:=Word.WdUnits.wdCharacter, Count:=2)
            Dim lngResult As Integer = Globals.ThisAddIn.Application.Dialogs(Word.WdWordDialog.wdDialogMailMergeInsertDatabase).Show()
            If lngResult = 0 Then
                fldDB = DatabaseField_Holen(rng)
                If Not fldDB Is Nothing Then
                    InsertDatabaseToggle = True
                Else
                    InsertDatabaseToggle = False
                End If
            Else
                fldDB = DatabaseField_Holen(rng)
                If Not fldDB Is Nothing Then
                    InsertDatabaseToggle = True
                Else
                    InsertDatabaseToggle = False
                End If
            End If
        End If

        ribbon.InvalidateControl("InsertDatabase")
        ribbon.InvalidateControl("ShowDatabaseGroup")
    End Sub

    ''' <summary>
    ''' Searches the whole document that owns rng, not only rng itself, returns the first Database
    ''' field found, and returns Nothing when there is none.
    ''' </summary>
    Friend Function DatabaseField_Holen(ByVal rng As Word.Range) As Word.Field
        Dim retFld As Word.Field = Nothing
        For Each fld As Word.Field In rng.Document.Fields
            If fld.Type = Word.WdFieldType.wdFieldDatabase Then
                retFld = fld
                Exit For
            End If
        Next fld

        Return retFld
    End Function

    Public Sub DatabaseFieldName_OnChange(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal text As String)
        fldNameDB = text

    End Sub

    Public Sub MergeFieldName_Select(control As Microsoft.Office.Core.IRibbonControl, _
selectedID As String, selectedIndex As Integer)
        fldNameSD = selectedID
    End Sub

    Public Sub checkNumerisch_Click(control As Microsoft.Office.Core.IRibbonControl, pressed As Boolean)
        isNumerisch = pressed
    End Sub

    ''' <summary>
    ''' Each missing name gets its own message, so two messages can appear before False is returned.
    ''' </summary>
    Public Function DBVoraussetzungen() As Boolean
        Dim wertBack As Boolean = True
        If fldNameDB.Length < 1 Then
            wertBack = False
            MessageBox.Show("Geben Sie bitte einen Feldnamen ein.")
        End If
        If fldNameSD.Length < 1 Then
            wertBack = False
            MessageBox.Show("Wählen Sie bitte ein Seriendruckfeld aus.")
        End If
        Return wertBack
    End Function

    Public Sub ChangeSELECT_Click(ByVal control As Microsoft.Office.Core.IRibbonControl)
        If Not DBVoraussetzungen() Then Return
        ' fldDB comes from ShowDataBaseGroup, and the code text of that Database field carries the
        ' SQL after its \s switch.
        Dim fldSelect As String = fldDB.Code.Text
        Dim anfST, endST, feldCode, select_WHERE As String
        Dim posEndST As Integer

        Dim StSelect As String

        'Erster Test ist sinnvoll, wenn kein WHERE vorhanden ist
        Dim posWHERE As Integer = fldSelect.IndexOf("\s")
        ' Without an \s switch there is no query to change, so the click does nothing.
        If posWHERE = -1 Then
            Return
        Else
            ' Skipping 4 characters passes over \s, a space and the opening quote, so StSelect
            ' starts at the SQL text and posEndST finds its closing quote.
            StSelect = fldSelect.Substring(posWHERE + 4)
            posEndST = StSelect.IndexOf(""""c)
            endST = StSelect

            feldCode = fldNameSD
            ' The compared value is written as a nested MERGEFIELD for the chosen merge field.
            anfST = "{ " & "Mergefield " & feldCode & " }"
            select_WHERE = ""
            feldCode = ""

            endST = endST.Substring(0, posEndST)
            ' A query rewritten before already has a WHERE clause: the new one replaces it.
            If endST.Contains(" WHERE [") Then endST = endST.Remove(endST.IndexOf(" WHERE ["))
            ' Text values are wrapped in single quotes for SQL; when the numeric box is checked,
            ' the merge field goes in bare.
            If Not isNumerisch Then
                anfST = "'" & anfST & "'"
            End If
            ' Example: fldNameDB Nr, fldNameSD Kunde and not numeric give  WHERE [Nr]='{
            ' Mergefield Kunde }'.
            select_WHERE = " WHERE [" & fldNameDB & "]" & "=" & anfST

            ' A query that ends in DESC loses those four characters before the WHERE clause is
            ' appended.
            If endST.EndsWith("DESC") Then
                endST = endST.Remove(endST.Length - 4) + select_WHERE
            Else
                endST = endST + select_WHERE
            End If
            ' Joins the text up to and including the opening quote, the new SQL, and the rest from
            ' the closing quote onward, all in braces. For example, DATABASE \s "SELECT * FROM T"
            ' becomes { DATABASE \s "SELECT * FROM T WHERE [Nr]='{ Mergefield Kunde }'" }.
            feldCode = "{ " & fldSelect.Substring(0, posWHERE + 4) & endST & fldSelect.Substring(posWHERE + 4 + posEndST) & " }"

            MessageBox.Show(feldCode)
            ' The old field's result range marks where the replacement goes, so it is taken before
            ' Delete removes the field.
            Dim rng As Word.Range = fldDB.Result
            fldDB.Delete()
            FieldTools.FeldCodeEinfuegen(feldCode, rng)

            ' Feld aktualisieren
            Dim fldNew As Word.Field = DatabaseField_Holen(rng)
            ' The new field is the one a further click rewrites; the old one is deleted.
            fldDB = fldNew
            ' Updating runs the new query so the field result reflects the WHERE clause.
            fldNew.Update()
        End If


    End Sub

    Public Function ShowDataBaseGroup_GetPressed(control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Return InsertDatabaseToggle
    End Function
#End Region

    Public Function DataBaseGroup_getVisible(control As Microsoft.Office.Core.IRibbonControl) As Boolean
        ' Only the group tagged InsertDatabaseGroup follows the toggle; any other tag falls
        ' through, and the function returns False, the Boolean default.
        Select Case control.Tag
            Case "InsertDatabaseGroup"
                Return InsertDatabaseToggle
            Case Else
        End Select
    End Function

#Region "DropDown DropDownFeldListe"
    ''' <summary>
    ''' Returns 0 before any list exists; on an exception the message is shown and the function
    ''' returns 0, the Integer default.
    ''' </summary>
    Public Function dropDownFeldListe_getItemCount(ByVal control As Microsoft.Office.Core.IRibbonControl) As Integer
        Try
            If Not m_MergeFieldListe Is Nothing Then
                Return m_MergeFieldListe.Count
            Else
                Return 0
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Function

    Public Function dropDownFeldListe_getItemLabel(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal index As System.Int32) As String
        ' Word supplies index values from 0 up to the item count minus one, as returned by
        ' dropDownFeldListe_getItemCount.
        Return m_MergeFieldListe.Item(index).ToString()
    End Function
#End Region

#Region "Verschiedene Dialoge per Tag Click"
    Public Sub OnRulesButton_Click(ByVal control As Microsoft.Office.Core.IRibbonControl)
        Dim app As Word.Application = Globals.ThisAddIn.Application
        ' The Tag selects the action: three tags open Word's built-in merge dialogs, three add a
        ' MERGEREC, MERGESEQ or NEXT field at the selection without PreserveFormatting, and
        ' IfField opens the add-in's task pane.
        Select Case control.Tag
            Case "AskField"
                app.Dialogs.Item(Word.WdWordDialog.wdDialogMailMergeInsertAsk).Show()
            Case "FillinField"
                app.Dialogs.Item(Word.WdWordDialog.wdDialogMailMergeInsertFillIn).Show()
            Case "MergeRecordField"
                app.ActiveDocument.Fields.Add(app.Selection.Range, Word.WdFieldType.wdFieldMergeRec, , False)
            Case "MergeSeqField"
                app.ActiveDocument.Fields.Add(app.Selection.Range, Word.WdFieldType.wdFieldMergeSeq, , False)
            Case "MergeNextField"
                app.ActiveDocument.Fields.Add(app.Selection.Range, Word.WdFieldType.wdFieldNext, , False)
                ' After the NEXT field is added, the window shows field results rather than field
                ' codes.
                app.ActiveWindow.View.ShowFieldCodes = False
            Case "SetField"
                app.Dialogs.Item(Word.WdWordDialog.wdDialogMailMergeInsertSet).Show()
            Case "IfField"
                AddinDialogMailMergeInsertIf(Globals.ThisAddIn.Application.ActiveDocument)
            Case Else
        End Select
    End Sub
#End Region

    '--- Wenn...Dann...Sonst 100 / 443 --------------------------------------
#Region "Ein, Ausblenden Wenn...Dann...Sonst"
    ''' <summary>
    ''' Each call builds a new IfFieldBauen and a new pane, and ucIfField refers only to the newest
    ''' one.
    ''' </summary>
    Friend Sub AddinDialogMailMergeInsertIf(ByVal doc As Word.Document)
        ucIfField = New IfFieldBauen
        Dim aufgabenbereichPane As Microsoft.Office.Tools.CustomTaskPane = _
                    Globals.ThisAddIn.CustomTaskPanes.Add(ucIfField, "Wann...Dann...Sonst")
        ' The pane is passed to IfFieldInitialisieren together with the document before it is
        ' sized and shown.
        ucIfField.IfFieldInitialisieren(doc, aufgabenbereichPane)

        aufgabenbereichPane.Width = 269
        aufgabenbereichPane.Visible = True
    End Sub

    ''' <summary>
    ''' Enables the bound controls only while the active document is a merge main document.
    ''' </summary>
    Public Function sdAktiviert_getEnabled(control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Dim doc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument
        If doc.MailMerge.MainDocumentType = Word.WdMailMergeMainDocType.wdNotAMergeDocument Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region

#Region "Helper"
    ''' <summary>
    ''' Scans the manifest resource names case-insensitively, reads the first match as text, and
    ''' returns Nothing when no name matches.
    ''' </summary>
    Private Shared Function GetResourceText(ByVal resourceName As String) As String
        Dim asm As System.Reflection.Assembly = _
            System.Reflection.Assembly.GetExecutingAssembly()
        Dim resourceNames() As String = _
            asm.GetManifestResourceNames()
        For i As Integer = 0 To resourceNames.Length - 1
            If String.Compare(resourceName, resourceNames(i), _
                StringComparison.OrdinalIgnoreCase) = 0 Then
                Using resourceReader As IO.StreamReader = _
                    New IO.StreamReader(asm.GetManifestResourceStream( _
                        resourceNames(i)))
                    If resourceReader IsNot Nothing Then
                        Return resourceReader.ReadToEnd()
                    End If
                End Using
            End If
        Next i
        Return Nothing
    End Function
#End Region

End Class
