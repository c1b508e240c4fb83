' Loads customer rows from an XML file beside the attached template into a Word document actions
' pane, and keeps bookmark text in cached fields that are stored with the document. The host calls
' Initialize, FinishInitialization and InitializeDataBindings in that order. Initialize builds the
' pane and bookmark wrappers and fills stored cache fields, FinishInitialization calls OnStartup,
' and the last call binds data and closes the initialization bracket. Startup adds a temporary
' toolbar whose buttons toggle the pane or convert the document, and BeforeSave copies bookmark
' text into the cached fields. The Saved flags of the Normal and attached templates are set back
' to saved around these steps, and the bookmarks' Select and Deselect handlers share fields that
' widen the bookmark being edited by one character.
Imports Word = Microsoft.Office.Interop.Word
Imports Core = Microsoft.Office.Core
Imports Microsoft.VisualStudio.Tools.Applications.Runtime

Namespace Bsp_VSTO_VB
<System.Runtime.InteropServices.ComVisible(False), _
 StartupObject(0), _
 System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class ThisDocument
    Inherits Microsoft.Office.Tools.Word.Document
    Implements IStartup

#Region "VSTO Designer Code"
    ''' <summary>
    ''' Created in InitializeControls and disposed in OnShutdown; ap later refers to this same
    ''' instance.
    ''' </summary>
    Friend WithEvents ActionsPane As Microsoft.Office.Tools.ActionsPane

    ''' <summary>
    ''' Service provider passed to the constructor; the host item and cached data services are both
    ''' looked up through it.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private RuntimeCallback As IRuntimeServiceProvider

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private HostItemHost As IHostItemProvider

    ''' <summary>
    ''' May be Nothing, which InitializeCachedData checks; StartCaching, StopCaching, IsCached and
    ''' NeedsFill call it without that check.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private DataHost As ICachedDataProvider

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), _
     System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal RuntimeCallback As IRuntimeServiceProvider)
        ' The host item provider is fetched here for the base constructor, and Initialize fetches
        ' it again into HostItemHost.
        MyBase.New(CType(RuntimeCallback.GetService(GetType(IHostItemProvider)), IHostItemProvider), RuntimeCallback, "ThisDocument", Nothing, "ThisDocument")
        Me.RuntimeCallback = RuntimeCallback
    End Sub

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub Initialize() Implements IStartup.Initialize
        ' Both services must be fetched before InitializeControls, which hands HostItemHost and
        ' RuntimeCallback to every bookmark and pane wrapper.
        Me.HostItemHost = CType(Me.RuntimeCallback.GetService(GetType(IHostItemProvider)), IHostItemProvider)
        Me.DataHost = CType(Me.RuntimeCallback.GetService(GetType(ICachedDataProvider)), ICachedDataProvider)
        Dim hostObject As Object = Nothing
        ' GetHostObject returns the Word application through its ByRef argument; ThisApplication
        ' is then used by Startup, Shutdown and the toolbar handlers.
        Me.HostItemHost.GetHostObject("Microsoft.Office.Interop.Word.Application", "Application", hostObject)
        Me.ThisApplication = CType(hostObject, Word.Application)
        Globals.ThisDocument = Me
        System.Windows.Forms.Application.EnableVisualStyles()
        ' Cached fields get their stored values first, before controls are built or the Startup
        ' handler reads them.
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
        ' Opens a BeginInit bracket that stays open until InitializeDataBindings calls
        ' EndInitialization, so it spans the OnStartup call in between.
        Me.BeginInitialization()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub FinishInitialization() Implements IStartup.FinishInitialization
        ' Runs after Initialize, so ThisApplication, ActionsPane and the bookmark fields are
        ' already set when startup code runs.
        Me.OnStartup()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub InitializeDataBindings() Implements IStartup.InitializeDataBindings
        ' BindToData is empty, so this call mainly closes the bracket opened by
        ' BeginInitialization.
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Overrides Sub OnShutdown()
        ' Bookmarks are disposed in reverse of their creation order, then the pane, and only then
        ' the base shutdown.
        Me.bkmAnrede.Dispose()
        Me.bkmBetreff.Dispose()
        Me.bkmLand.Dispose()
        Me.bkmRegion.Dispose()
        Me.bkmOrt.Dispose()
        Me.bkmPLZ.Dispose()
        Me.bkmAdresse.Dispose()
        Me.bkmEmpfänger.Dispose()
        Me.ActionsPane.Dispose()
        MyBase.OnShutdown()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeCachedData()
        ' With no cached-data service the Cached fields stay Nothing, and InitializeDataCache
        ' later gives them placeholder text.
        If Me.DataHost Is Nothing Then
            Return
        End If
        ' Stored values are written into the Cached fields only when the cache holds data, e.g.
        ' for a document saved earlier; a fresh document skips this.
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeData()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BindToData()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StartCaching(ByVal MemberName As String)
        ' Passes this document and a field name such as "CachedOrt" to the cache service.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BeginInitialization()
        ' The document's own BeginInit comes first here and its EndInit comes last in
        ' EndInitialization, which walks the bookmarks in reverse order.
        Me.BeginInit()
        Me.ActionsPane.BeginInit()
        Me.bkmEmpfänger.BeginInit()
        Me.bkmAdresse.BeginInit()
        Me.bkmPLZ.BeginInit()
        Me.bkmOrt.BeginInit()
        Me.bkmRegion.BeginInit()
        Me.bkmLand.BeginInit()
        Me.bkmBetreff.BeginInit()
        Me.bkmAnrede.BeginInit()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub EndInitialization()
        Me.bkmAnrede.EndInit()
        Me.bkmBetreff.EndInit()
        Me.bkmLand.EndInit()
        Me.bkmRegion.EndInit()
        Me.bkmOrt.EndInit()
        Me.bkmPLZ.EndInit()
        Me.bkmAdresse.EndInit()
        Me.bkmEmpfänger.EndInit()
        Me.ActionsPane.EndInit()
        Me.EndInit()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeControls()
        ' The bookmark fields stay Nothing until this runs, so BeginInitialization, OnShutdown and
        ' the event handlers all depend on it; each wrapper gets its name string twice, matching
        ' its field name.
        Me.ActionsPane = New Microsoft.Office.Tools.ActionsPane(Me.HostItemHost, Me.RuntimeCallback, "ActionsPane", Me, "ActionsPane")
        Me.bkmEmpfänger = New Microsoft.Office.Tools.Word.Bookmark(Me.HostItemHost, Me.RuntimeCallback, "bkmEmpfänger", Me, "bkmEmpfänger")
        Me.bkmAdresse = New Microsoft.Office.Tools.Word.Bookmark(Me.HostItemHost, Me.RuntimeCallback, "bkmAdresse", Me, "bkmAdresse")
        Me.bkmPLZ = New Microsoft.Office.Tools.Word.Bookmark(Me.HostItemHost, Me.RuntimeCallback, "bkmPLZ", Me, "bkmPLZ")
        Me.bkmOrt = New Microsoft.Office.Tools.Word.Bookmark(Me.HostItemHost, Me.RuntimeCallback, "bkmOrt", Me, "bkmOrt")
        Me.bkmRegion = New Microsoft.Office.Tools.Word.Bookmark(Me.HostItemHost, Me.RuntimeCallback, "bkmRegion", Me, "bkmRegion")
        Me.bkmLand = New Microsoft.Office.Tools.Word.Bookmark(Me.HostItemHost, Me.RuntimeCallback, "bkmLand", Me, "bkmLand")
        Me.bkmBetreff = New Microsoft.Office.Tools.Word.Bookmark(Me.HostItemHost, Me.RuntimeCallback, "bkmBetreff", Me, "bkmBetreff")
        Me.bkmAnrede = New Microsoft.Office.Tools.Word.Bookmark(Me.HostItemHost, Me.RuntimeCallback, "bkmAnrede", Me, "bkmAnrede")
    End Sub

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeComponents()
        CType(Me.ActionsPane, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bkmEmpfänger, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bkmAdresse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bkmPLZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bkmOrt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bkmRegion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bkmLand, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bkmBetreff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bkmAnrede, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActionsPane, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bkmEmpfänger, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bkmAdresse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bkmPLZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bkmOrt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bkmRegion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bkmLand, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bkmBetreff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bkmAnrede, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        ' Asks the cache service whether the named member still needs a value filled.
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function
#End Region

    '###############MENŸS/BUTTONS ERSTELLEN#######################
#Region "Menus/Buttons erstellen"
    ''' <summary>
    ''' Created as a temporary toolbar in Startup, deleted in Shutdown and disabled after the
    ''' document is converted.
    ''' </summary>
    Private cb As Core.CommandBar
    ''' <summary>
    ''' Its Tag "AufgabenbereichEinAus" is the value ToggleButtonState checks before changing the
    ''' button state.
    ''' </summary>
    Friend cbBtnAufgabenbereich As Core.CommandBarButton
    Private cbBtnInNormalesDokWandeln As Core.CommandBarButton
#End Region

    '###############TEXTMARKEN################
#Region "Textmarken"
    ''' <summary>
    ''' All eight share one Selected and one Deselected handler; BeforeSave reads six of them.
    ''' </summary>
    Friend WithEvents bkmEmpfänger As Microsoft.Office.Tools.Word.Bookmark
    Friend WithEvents bkmAdresse As Microsoft.Office.Tools.Word.Bookmark
    Friend WithEvents bkmPLZ As Microsoft.Office.Tools.Word.Bookmark
    Friend WithEvents bkmOrt As Microsoft.Office.Tools.Word.Bookmark
    Friend WithEvents bkmRegion As Microsoft.Office.Tools.Word.Bookmark
    Friend WithEvents bkmLand As Microsoft.Office.Tools.Word.Bookmark
    Friend WithEvents bkmBetreff As Microsoft.Office.Tools.Word.Bookmark
    Friend WithEvents bkmAnrede As Microsoft.Office.Tools.Word.Bookmark

#End Region

    '###############APPLICATION################
#Region "Application"
    Friend WithEvents ThisApplication As Word.Application
#End Region

    '###############AUFGABENBEREICH DEFINIEREN#######################
#Region "Aufgabenbereich definieren"
    ''' <summary>
    ''' ap and tp stay Nothing until AufgabenbereichInitialisieren sets them, which
    ''' AufgabenBereichEinAus uses to decide whether to initialize.
    ''' </summary>
    Private ap As Microsoft.Office.Tools.ActionsPane
    Private apControls As apSteuerelemente
    ''' <summary>
    ''' Word's Document Actions task pane; its Visible value drives both the toggle and the toolbar
    ''' button state.
    ''' </summary>
    Friend tp As Word.TaskPane
#End Region

    '###############ÜBERGREIFENDE VARIABLEN DEKLARIEREN################
#Region "Übergreifende Variablen"
    ''' <summary>
    ''' Interop bookmarks: selectedBkm is the one entered last, deselectedBkm the one currently
    ''' widened and next to be shortened.
    ''' </summary>
    Private selectedBkm As Word.Bookmark = Nothing
    Private deselectedBkm As Word.Bookmark = Nothing
    ''' <summary>
    ''' Record which half of a Select/Deselect pair ran first when the selection moves between
    ''' bookmarks.
    ''' </summary>
    Private selectedAusgeführt As Boolean = False
    Private deselectedAusgeführt As Boolean = False
    Private ThisTemplate As Word.Template
    ''' <summary>
    ''' Read and written by Shutdown; AufgabenBereichEinAus declares a local variable of the same
    ''' name.
    ''' </summary>
    Private NormalTemplateSaved As Boolean

    ''' <summary>
    ''' Filled in Startup; its Kunde table is the source of the pane's DataView.
    ''' </summary>
    Private kundenDaten As KundenListe

#End Region



    '###############KOMPONENTEN CACHEN########################
#Region "Komponenten cachen"
    ''' <summary>
    ''' Stored with the document through the cache service: BeforeSave writes them and
    ''' InitializeCachedData reads them back when the document opens.
    ''' </summary>
    <Cached()> _
    Public CachedEmpfänger As String
    <Cached()> _
    Public CachedAdresse As String
    <Cached()> _
    Public CachedPLZ As String
    <Cached()> _
    Public CachedOrt As String
    <Cached()> _
    Public CachedLand As String
    <Cached()> _
    Public CachedBetreff As String

    ''' <summary>
    ''' Or evaluates both sides, so IsCached is called for every field. A new document gets all six
    ''' placeholders; a reopened one whose CachedOrt was stored as "Berlin" keeps "Berlin".
    ''' </summary>
    Private Sub InitializeDataCache()
        If Not IsCached("CachedEmpfänger") Or CachedEmpfänger Is Nothing Then
            CachedEmpfänger = "Empfägner nicht bekannt"
        End If
        If Not IsCached("CachedAdresse") Or CachedAdresse Is Nothing Then
            CachedAdresse = "Adresse nicht bekannt"
        End If
        If Not IsCached("CachedPLZ") Or CachedPLZ Is Nothing Then
            CachedPLZ = "PLZ nicht bekannt"
        End If
        If Not IsCached("CachedOrt") Or CachedOrt Is Nothing Then
            CachedOrt = "Ort nicht bekannt"
        End If
        If Not IsCached("CachedLand") Or CachedLand Is Nothing Then
            CachedLand = "Land nicht bekannt"
        End If
        If Not IsCached("CachedBetreff") Or CachedBetreff Is Nothing Then
            CachedBetreff = "Betreff nicht bekannt"
        End If
    End Sub
#End Region


    '###############DOKUMENTEN EVENTS################

#Region "Dokumenten Events"
    Private Sub ThisDocument_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Startup
        ' Whether the global Normal template had unsaved changes before the startup touched it.
        Dim normalGespeichert As Boolean = Me.ThisApplication.NormalTemplate.Saved
        'Kundendaten aus XML laden
        Try
            ' If reading the XML throws, control jumps to Catch, skipping the toolbar and pane
            ' setup, so cb stays Nothing.
            kundenDaten = New KundenListe
            ' The customer file is expected in the same folder as the attached template.
            kundenDaten.ReadXml(Me.AttachedTemplate.Path & "\KundenDaten.xml")

            'Vorlage und neues Dokument zunächst auf gespeichert setzen
            Me.ThisTemplate = Me.AttachedTemplate
            ' Startup marks both the template and the new document unchanged.
            Me.ThisTemplate.Saved = True
            Me.Saved = True

            'Symbolleiste mit den Schaltflächen für den Aufgabenbereich und das Umwandeln in ein normales Dokument
            cb = Me.ThisApplication.CommandBars.Add("Bsp_VSTO_VB", Core.MsoBarPosition.msoBarTop, False, True)
            ' Temporary:=True keeps the button from being stored with the command bar settings.
            cbBtnAufgabenbereich = cb.Controls.Add(Core.MsoControlType.msoControlButton, Temporary:=True)
            cbBtnAufgabenbereich.Caption = "Aufgabenbereich"
            cbBtnAufgabenbereich.Tag = "AufgabenbereichEinAus"
            ' Clicks on this button run AufgabenBereichEinAus, which this handler also calls
            ' directly below to show the pane at startup.
            AddHandler cbBtnAufgabenbereich.Click, AddressOf AufgabenBereichEinAus
            cbBtnInNormalesDokWandeln = cb.Controls.Add(Core.MsoControlType.msoControlButton, Temporary:=True)
            cbBtnInNormalesDokWandeln.Caption = "In normales Dok umwandeln"
            AddHandler cbBtnInNormalesDokWandeln.Click, AddressOf InNormalesDokWandeln
            cb.Visible = True

            'Aufgabenbereich einbinden und anzeigen
            AufgabenBereichEinAus(cbBtnAufgabenbereich, False)

        Catch ex As Exception
            ' After the message, execution continues to InitializeDataCache, so placeholders are
            ' set even when startup failed.
            MessageBox.Show(ex.Message)
        End Try

        'Zwischenspeicher für die Textmarken belegen, falls das Dokument neu angelegt wird
        InitializeDataCache()

        ' Restored only if Normal was saved before startup; a Normal that already had unsaved
        ' changes is left as it was.
        If normalGespeichert Then Me.ThisApplication.NormalTemplate.Saved = True

    End Sub

    Private Sub ThisDocument_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown

        Dim normT As Word.Template = Me.ThisApplication.NormalTemplate
        ' Set outside the Try, so it runs before the toolbar is removed.
        ThisTemplate.Saved = True

        Try
            ' Captured before cb.Delete so the Finally block can restore Normal's flag even if
            ' deleting the toolbar throws.
            NormalTemplateSaved = normT.Saved
            cb.Delete()

        Catch eLoop As Exception
            MessageBox.Show(eLoop.Message)

        Finally
            If NormalTemplateSaved = True Then
                normT.Saved = True
            End If

        End Try


    End Sub

    ''' <summary>
    ''' Only the six bookmarks that have a Cached field are copied, so the stored values match the
    ''' document text at save time.
    ''' </summary>
    Private Sub ThisDocument_BeforeSave(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Word.SaveEventArgs) Handles Me.BeforeSave

        'CACHEN TEXTMARKEN Falls Ansonsten zufologende Routien nicht aufgrerufen winrdne können
        CacheTextmarkenDaten(CachedEmpfänger, bkmEmpfänger)
        ' Each String field goes to a ByRef Object parameter; Visual Basic copies the assigned
        ' value back into the field after the call.
        CacheTextmarkenDaten(CachedAdresse, bkmAdresse)
        CacheTextmarkenDaten(CachedPLZ, bkmPLZ)
        CacheTextmarkenDaten(CachedOrt, bkmOrt)
        CacheTextmarkenDaten(CachedLand, bkmLand)
        CacheTextmarkenDaten(CachedBetreff, bkmBetreff)


    End Sub


#End Region


    '###############TEXTMARKEN ÜBERPRÜFEN UND CACHEN################
#Region "Textmarken Funktionen"
    ''' <summary>
    ''' CacheVariable ends with the bookmark text, an error text or a missing-bookmark text; the
    ''' Boolean flag is converted to the String "True" or "False" for the result.
    ''' </summary>
    Private Function CacheTextmarkenDaten(ByRef CacheVariable As Object, ByVal bkm As Microsoft.Office.Tools.Word.Bookmark) As String

        Dim TextInTextMarke As Boolean = False

        If Not bkm Is Nothing Then
            Try
                CacheVariable = bkm.Text

                TextInTextMarke = True


            Catch e As Exception
                MessageBox.Show(e.Message)
                ' On a read failure the message is shown and the field holds this error text
                ' instead of stale content.
                CacheVariable = "Fehler beim Schreiben."
            End Try
        Else
            CacheVariable = "Textmarke nicht vorhanden."
        End If

        Return TextInTextMarke

    End Function

#End Region

    '###############COMMANDBARBUTTON EVENTS################
#Region "CB Button Events"
    ''' <summary>
    ''' Removes the customization, clears the pane and deletes the pane's XML schema reference; the
    ''' toolbar is disabled afterwards.
    ''' </summary>
    Private Sub InNormalesDokWandeln(ByVal ctrl As Core.CommandBarButton, ByRef Cancel As Boolean)
        Try
            RemoveCustomization()
            ActionsPane.Clear()
            ' Exit For stops at the first matching schema, so the collection is not enumerated
            ' further after an item is deleted.
            For Each xmlSchema As Word.XMLSchemaReference In XMLSchemaReferences
                If xmlSchema.NamespaceURI = "ActionsPane" Then
                    xmlSchema.Delete()
                    Exit For


                End If
            Next xmlSchema


        Catch e As Exception
            MessageBox.Show(e.Message)
        Finally
            ' In Finally, so the toolbar is disabled whether or not the steps above succeeded.
            cb.Enabled = False
        End Try


    End Sub


    ''' <summary>
    ''' At startup the pane is initialized and visibility left as is. Each later click flips
    ''' tp.Visible and sets the button down or up to match.
    ''' </summary>
    Private Sub AufgabenBereichEinAus(ByVal ctrl As Core.CommandBarButton, ByRef Cancel As Boolean)

        ' Starts as True: if reading normT.Saved throws, the Finally block still marks Normal
        ' saved.
        Dim NormalTemplateSaved As Boolean = True
        Dim normT As Word.Template = Me.ThisApplication.NormalTemplate
        Dim AufgabenbereichNeuEingebunden As Boolean = False

        Try
            NormalTemplateSaved = normT.Saved

            ' Or evaluates both operands; once ap and tp are both set, later calls skip
            ' initialization.
            If Me.ap Is Nothing Or Me.tp Is Nothing Then

                AufgabenbereichNeuEingebunden = AufgabenbereichInitialisieren()

            End If
            ' If initialisation failed before tp was set, it has shown its message: no pane.
            If tp Is Nothing Then Return

            ' On the call that has just built the pane, visibility is not flipped.
            If AufgabenbereichNeuEingebunden = False Then
                tp.Visible = Not tp.Visible
            End If

            'Taskpane als vorhanden kennzeichnen
            ToggleButtonState(cbBtnAufgabenbereich)

            If tp.Visible = True Then
                ' Focuses the first control of the "Task Pane" command bar, then SendKeys sends a
                ' Down key to the active window.
                Me.ThisApplication.CommandBars("Task Pane").Controls(1).SetFocus()
                System.Windows.Forms.SendKeys.Send("{Down}")

            End If


        Catch eLoop As Exception
            MessageBox.Show(eLoop.Message)
        Finally

            ' Finally also runs after the early Return above, so both templates are marked saved
            ' on every path.
            If NormalTemplateSaved = True Then

                normT.Saved = True

            End If

            ThisTemplate.Saved = True

        End Try


    End Sub

#End Region

    '#####################AUFGABENBEREICH EINBINDEN############################
#Region "Aufgabenbereich einbinden"
    ''' <summary>
    ''' Returns True once every step has returned; errors inside AufgabenbereichDatenEinbinden are
    ''' caught there and still give True, but errors before or in the call itself give False.
    ''' </summary>
    Friend Function AufgabenbereichInitialisieren() As Boolean

        Dim ret As Boolean = False


        Try
            'Aufgabenbereich initialisieren

            Me.ap = Me.ActionsPane
            Me.apControls = New apSteuerelemente

            Me.ap.Controls.Add(Me.apControls)

            ' tp is set before data binding, so it stays set even if binding fails.
            Me.tp = Me.ThisApplication.TaskPanes(Word.WdTaskPanes.wdTaskPaneDocumentActions)

            AufgabenbereichDatenEinbinden(Me.apControls)

            ret = True

        Catch e As Exception

            MessageBox.Show(e.Message)

        End Try

        Return ret

    End Function

    ''' <summary>
    ''' The combo box and all text boxes are bound to one DataView, so they share one position:
    ''' choosing a contact in the combo box shows that customer's other fields in the text boxes.
    ''' </summary>
    Private Sub AufgabenbereichDatenEinbinden(ByVal apInnerControl As System.Windows.Forms.Control)

        Dim cbox As System.Windows.Forms.ComboBox
        Dim kundenView As System.Data.DataView


        ' Outside the Try: if kundenDaten is Nothing, the exception reaches
        ' AufgabenbereichInitialisieren, which returns False.
        Dim kundenTable As System.Data.DataTable = Me.kundenDaten.Kunde
        kundenView = New System.Data.DataView(kundenTable)

        Try

            ' Sorting by Kontaktperson lists the names alphabetically in the combo box and sets
            ' the row order the text boxes follow.
            kundenView.Sort = "Kontaktperson"

            ' Controls(name) searches only direct children and gives Nothing for an unknown name;
            ' the following Add then throws, and later bindings are skipped.
            cbox = apInnerControl.Controls("KontaktpersonComboBox")
            cbox.DataSource = kundenView
            cbox.DisplayMember = "Kontaktperson"

            apInnerControl.Controls("KontaktpersonTextbox").DataBindings.Add("Text", kundenView, "Kontaktperson")
            apInnerControl.Controls("FirmaTextbox").DataBindings.Add("Text", kundenView, "Firma")
            apInnerControl.Controls("StraßeTextbox").DataBindings.Add("Text", kundenView, "Straße")
            apInnerControl.Controls("PLZTextbox").DataBindings.Add("Text", kundenView, "PLZ")
            apInnerControl.Controls("OrtTextbox").DataBindings.Add("Text", kundenView, "Ort")
            apInnerControl.Controls("RegionTextbox").DataBindings.Add("Text", kundenView, "Region")
            apInnerControl.Controls("LandTextbox").DataBindings.Add("Text", kundenView, "Land")


        Catch e As Exception
            MessageBox.Show(e.Message)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Acts only on a button whose Tag is "AufgabenbereichEinAus"; tp must already be set, since
    ''' its Visible value chooses down or up.
    ''' </summary>
    Friend Sub ToggleButtonState(ByVal btn As Core.CommandBarButton)

        Dim Tag As String = btn.Tag

        If Tag = "AufgabenbereichEinAus" Then
            If Me.tp.Visible = True Then
                Me.cbBtnAufgabenbereich.State = Core.MsoButtonState.msoButtonDown


            Else
                Me.cbBtnAufgabenbereich.State = Core.MsoButtonState.msoButtonUp

            End If
        End If

    End Sub

    ''' <summary>
    ''' Moving from bookmark A to B in either event order ends the same way: A shortened, B widened,
    ''' deselectedBkm pointing to B.
    ''' </summary>
    Private Sub bkmDeselect(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Word.SelectionEventArgs) Handles bkmAdresse.Deselected, bkmAnrede.Deselected, bkmBetreff.Deselected, bkmEmpfänger.Deselected, bkmLand.Deselected, bkmOrt.Deselected, bkmPLZ.Deselected, bkmRegion.Deselected


        ' The bookmark left last time is shortened by one character at its end (none when the
        ' selection leaves a bookmark before any was entered).
        If Me.deselectedBkm IsNot Nothing Then Me.deselectedBkm.End = Me.deselectedBkm.End - 1

        ' If Select for the new bookmark already ran, it becomes the one to shorten next and the
        ' pair is complete; otherwise this call only records that Deselect ran first.
        If selectedAusgeführt = True Then
            Me.deselectedBkm = Me.selectedBkm
            selectedAusgeführt = False
            deselectedAusgeführt = False
        ElseIf selectedAusgeführt = False Then
            deselectedAusgeführt = True
        End If

    End Sub

    Private Sub bkmSelect(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Word.SelectionEventArgs) Handles bkmAdresse.Selected, bkmAnrede.Selected, bkmBetreff.Selected, bkmEmpfänger.Selected, bkmLand.Selected, bkmOrt.Selected, bkmPLZ.Selected, bkmRegion.Selected

        ' The selected bookmark is lengthened by one character at its end, so text typed at its
        ' end stays inside; bkmDeselect shortens it again when it is left.
        Me.selectedBkm = CType(sender, Microsoft.Office.Tools.Word.Bookmark).InnerObject
        Me.selectedBkm.End = Me.selectedBkm.End + 1

        ' If the deselect event ran first (or no bookmark was lengthened yet), the selected
        ' bookmark is the one to shorten next time and both flags are reset; otherwise the select
        ' is only recorded as having run first.
        If deselectedAusgeführt = True Or Me.deselectedBkm Is Nothing Then
            Me.deselectedBkm = Me.selectedBkm
            selectedAusgeführt = False
            deselectedAusgeführt = False
        Else
            selectedAusgeführt = True
        End If

    End Sub

End Class
End Namespace
