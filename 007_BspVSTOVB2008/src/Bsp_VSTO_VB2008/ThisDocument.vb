' Connects a Word letter template to a customer list and to cached address fields stored in the
' document. At startup it loads customer records from an XML file next to the attached template
' and switches to print view. It then shows Word's document actions pane, whose user control is
' bound to a sorted view of those customers. Before each save, the text of six content controls is
' copied into cached public fields, and InitializeDataCache gives any field the cache left empty a
' placeholder text. The saved flags of the attached template and of Normal are set or restored
' around this work, so the startup steps alone do not mark them changed.
Imports Word = Microsoft.Office.Interop.Word
Imports Office = Microsoft.Office.Core
Imports Microsoft.Office.Tools.Word
Namespace Bsp_VSTO_VB2008
<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class ThisDocument
    Inherits Global.Microsoft.Office.Tools.Word.DocumentBase

    '"Globale" Variable, die für das Dokument gilt
    'Enthält die Klasse der Kunden
    Dim kundenDaten As KundenListe

    'Aufgabenbereich, seine Steuerelemente und der Word-Aufgabenbereich "Dokumentaktionen"
    Private ap As Microsoft.Office.Tools.ActionsPane
    ''' <summary>
    ''' User control placed inside the actions pane; AufgabenbereichDatenEinbinden finds its child
    ''' controls by their Name.
    ''' </summary>
    Private apControls As apSteuerelemente
    ''' <summary>
    ''' Word's document actions task pane; it stays Nothing until AufgabenbereichInitialisieren gets
    ''' that far, and AufgabenBereichEin checks it to decide whether to initialise again.
    ''' </summary>
    Friend tp As Word.TaskPane
    ''' <summary>
    ''' Set in Startup before AufgabenBereichEin runs; that method's Finally block writes to it, so
    ''' calling AufgabenBereichEin before this is set would throw there.
    ''' </summary>
    Private ThisTemplate As Word.Template

    'Inhalte der Steuerelemente, im Dokument zwischengespeichert
    <Global.Microsoft.VisualStudio.Tools.Applications.Runtime.CachedAttribute()> _
    Public CachedEmpfänger As String
    ''' <summary>
    ''' Like every Cached field here, its value is saved with the document and restored by
    ''' InitializeCachedData before Startup runs; a field with no stored value stays Nothing until
    ''' InitializeDataCache fills it.
    ''' </summary>
    <Global.Microsoft.VisualStudio.Tools.Applications.Runtime.CachedAttribute()> _
    Public CachedAdresse As String
    <Global.Microsoft.VisualStudio.Tools.Applications.Runtime.CachedAttribute()> _
    Public CachedPLZ As String
    <Global.Microsoft.VisualStudio.Tools.Applications.Runtime.CachedAttribute()> _
    Public CachedOrt As String
    <Global.Microsoft.VisualStudio.Tools.Applications.Runtime.CachedAttribute()> _
    Public CachedLand As String
    ''' <summary>
    ''' Filled only from rtCC_Betreff's Range.Text, so the rich text formatting is not kept in the
    ''' cache.
    ''' </summary>
    <Global.Microsoft.VisualStudio.Tools.Applications.Runtime.CachedAttribute()> _
    Public CachedBetreff As String

    ''' <summary>
    ''' Order matters: the XML must be read before AufgabenBereichEin, because the pane binding
    ''' reads kundenDaten.Kunde, and ThisTemplate must be set before it too. If a step in the Try
    ''' throws, the steps after it are skipped, but the cache defaults and the Normal flag below
    ''' still run.
    ''' </summary>
    Private Sub ThisDocument_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Startup
        ' Whether the global Normal template had unsaved changes before the startup touched it.
        Dim normalGespeichert As Boolean = Me.ThisApplication.NormalTemplate.Saved
        'Kundendaten aus XML laden
        Try
            'Datenklasse instanzieren
            kundenDaten = New KundenListe

            'Datei einlesen
            kundenDaten.ReadXml(Me.AttachedTemplate.Path & "\KundenDaten.xml")

            'Setzt alle neuen geöffneten Dokumente zunächst auf gespeichert
            Me.ThisTemplate = Me.AttachedTemplate
            ' Saved = True tells Word the template has no pending changes, so closing it after
            ' startup does not ask to save it.
            Me.ThisTemplate.Saved = True

            ' The document starts out marked as unchanged as well; edits made later clear the flag
            ' again.
            Me.Saved = True

            'Druckansicht einschalten
            Me.ActiveWindow.View.Type = Word.WdViewType.wdPrintView


            'Aufgabenbereich verfügbar machen
            AufgabenBereichEin()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        'Daten in der Dokumentenvariablen speichern, falls das Dokument mit der Vorlage neu angelegt wird
        InitializeDataCache()

        'Setzt alle neuen geöffneten Normal.dot Dokumente zunächst auf gespeichert
        ' (only if Normal was saved before: the user's own pending changes keep Word's prompt)
        If normalGespeichert Then Me.ThisApplication.NormalTemplate.Saved = True

    End Sub

    Private Sub ThisDocument_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shutdown

    End Sub

    'cachet die Steuerelementendaten, bevur die Datei abgespeichert wird
    Private Sub ThisDocument_BeforeSave(ByVal sender As Object, ByVal e As SaveEventArgs) Handles MyBase.BeforeSave
        ' Six of the eight content controls are copied; ptCC_Region and ptCC_Anrede have no cached
        ' field. Each call replaces the field, even with an error text, and BeforeSave ignores the
        ' returned result.
        CacheSteuerelementenDaten(CachedEmpfänger, ptCC_Empfänger.InnerObject)
        CacheSteuerelementenDaten(CachedAdresse, ptCC_Adresse.InnerObject)
        CacheSteuerelementenDaten(CachedPLZ, ptCC_PLZ.InnerObject)
        CacheSteuerelementenDaten(CachedOrt, ptCC_Ort.InnerObject)
        CacheSteuerelementenDaten(CachedLand, ptCC_Land.InnerObject)
        CacheSteuerelementenDaten(CachedBetreff, rtCC_Betreff.InnerObject)


    End Sub

    ''' <summary>
    ''' Builds the actions pane on first use and then shows it, and keeps Normal's saved state as it
    ''' was before the call.
    ''' </summary>
    Private Sub AufgabenBereichEin()
        'Programmierbare Aufgabenbereiche sind so einzuschalten: Verweis setzen zum MS Officeaufgabenbäreich (C:\Windows\WinSxS\......Microsoft.Office.tools.v4.0.tools.excel.dll) 
        'In Hostbereich vom Aufgebensteuerelement anzeigen ersetzen durch: Me.ActionsPane.Visible = True 
        'Dann neuer Abschnitt als Property in Excel-Worksheet mit Actions (vom Namespace Microsoft.Office.tools.excel.
        'In das Property kann das AufgabeControl verwiesen werden. (vgl. auch OffXMLActionPane)

        Dim ursprGespeichert As Boolean = True
        ' Normal's saved flag is read inside the Try and put back in Finally. Because
        ' ursprGespeichert starts as True, Normal is still marked saved even if reading the flag
        ' throws.
        Dim myTemplate As Word.Template

        myTemplate = Me.ThisApplication.NormalTemplate

        Try

            ursprGespeichert = myTemplate.Saved
            'Erfolgt nur bei der ersten Anwendung des Taskpanels
            If ap Is Nothing Or tp Is Nothing Then
                ' Runs when either reference is missing. After a successful run both are set, so
                ' later calls only make the pane visible.
                AufgabenbereichInitialisieren()
            End If

            ' If initialisation failed before tp was set, it has shown its message: no pane.
            If tp Is Nothing Then Return
            ' An early Return still passes through the Finally block, so the template flags are
            ' handled on every path.
            tp.Visible = True

            'Benötigt das sonst geschlossene OfficeAddIn schreibt alles in eine dreckige Datei namens Book1 in Excel 2010
            If tp.Visible Then
                ' Moves keyboard focus to the first control of the "Task Pane" command bar, then
                ' sends a Down arrow keystroke to the focused window.
                Me.ThisApplication.CommandBars("Task Pane").Controls(1).SetFocus()
                SendKeys.Send("{Down}")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)

        Finally
            ' Only restores a flag that was True before; if Normal already had unsaved changes,
            ' the flag stays False and Word still asks about them.
            If ursprGespeichert = True Then
                myTemplate.Saved = True
            End If

            ' The attached template is always marked saved, whatever happened in the Try.
            Me.ThisTemplate.Saved = True

        End Try

    End Sub

    'Initialisiert alle Aufgabenbereich Steuerelemente im Dokument
    Friend Function AufgabenbereichInitialisieren() As Boolean
        ' Returns True only if every step runs without throwing. Binding errors are caught inside
        ' AufgabenbereichDatenEinbinden, so they do not turn the result False. AufgabenBereichEin
        ' ignores the result and checks tp instead.
        Dim boolSuccessful As Boolean = False

        Try
            ap = Me.ActionsPane
            apControls = New apSteuerelemente
            ap.Controls.Add(apControls)
            ' Fetched after the user control has been added; this is the pane that
            ' AufgabenBereichEin makes visible.
            tp = Me.ThisApplication.TaskPanes(Word.WdTaskPanes.wdTaskPaneDocumentActions)

            'DatenBinden
            AufgabenbereichDatenEinbinden(apControls)

            boolSuccessful = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Return boolSuccessful

    End Function

    ''' <summary>
    ''' Binds the pane's controls to the customer table. The ComboBox and all the text boxes use the
    ''' same DataView object, so they share one position in the binding context. Picking a
    ''' Kontaktperson in the combo box therefore moves every text box to that customer's row.
    ''' </summary>
    Private Sub AufgabenbereichDatenEinbinden(ByVal apInnerControl As Control)
        Dim dt As DataTable
        Dim dv As DataView
        Dim cb As ComboBox

        ' kundenDaten must already hold the XML data; if ReadXml failed in Startup, this method is
        ' never reached.
        dt = kundenDaten.Kunde
        dv = New DataView(dt)


        Try
            ' Rows appear in ascending order of Kontaktperson. If that column is missing, this
            ' line throws and no binding is made.
            dv.Sort = "Kontaktperson"


            ' Lookup by control Name. A missing name returns Nothing and the next use throws, so
            ' bindings added before that point stay and the later ones are skipped.
            cb = apInnerControl.Controls("KontaktpersonComboBox")
            cb.DataSource = dv
            ' Without a DisplayMember, each list item would show the row view's type name instead
            ' of the contact.
            cb.DisplayMember = "Kontaktperson"

            ' Each binding ties the Text property to one column of the current row in dv; the
            ' column names must match the Kunde table.
            apInnerControl.Controls("KontaktpersonTextbox").DataBindings.Add("Text", dv, "Kontaktperson")
            apInnerControl.Controls("FirmaTextbox").DataBindings.Add("Text", dv, "Firma")
            apInnerControl.Controls("StraßeTextbox").DataBindings.Add("Text", dv, "Straße")
            apInnerControl.Controls("PLZTextbox").DataBindings.Add("Text", dv, "PLZ")
            apInnerControl.Controls("OrtTextbox").DataBindings.Add("Text", dv, "Ort")
            apInnerControl.Controls("RegionTextbox").DataBindings.Add("Text", dv, "Region")
            apInnerControl.Controls("LandTextbox").DataBindings.Add("Text", dv, "Land")


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    'Wenn eine neue no-Dokument.dotx-Vorlage-Datei (mit den Inhaltssteuerelementen) erzeugt wird, dann sind die Variablen mit den nachfolgenden Inhalten belegt 
    Private Sub InitializeDataCache()
        'sind bereits beim Belgen der Dokumentenvariablen Werte vorhanden, dann passiert nichts; es wird nur eine leere Dokumenten-var überprüft.
        If CachedEmpfänger Is Nothing Then CachedEmpfänger = "Empfänger nicht bekannt"
        ' Example: a new document made from the template has no stored values, so all six fields
        ' get their placeholder. A document that was saved once already holds the texts BeforeSave
        ' read, so none of them is replaced.
        If CachedAdresse Is Nothing Then CachedAdresse = "Adresse nicht bekannt"
        If CachedPLZ Is Nothing Then CachedPLZ = "PLZ nicht bekannt"
        If CachedOrt Is Nothing Then CachedOrt = "Ort nicht bekannt"
        If CachedLand Is Nothing Then CachedLand = "Land nicht bekannt"
        If CachedBetreff Is Nothing Then CachedBetreff = "Betreff nicht bekannt"

    End Sub

    'Schreibt den Inhalt des Fließtextes in die (in wrdvariablenliste befindlichen) Dokumentenvariablen; dabei sind die Dokumentenvariablen ein Text (leer) 
    Private Function CacheSteuerelementenDaten(ByRef CacheVariable As Object, ByVal cc As Word.ContentControl) As String
        ' CacheVariable is ByRef Object while the fields are String, so VB copies the new value
        ' back into the field after the call. The field ends up holding the control's text, an
        ' error text after a message box, or a missing-control text when cc is Nothing.
        Dim boolSuccessful As Boolean = False 'stellt fest, ob alles funktioniert hat am Ende der Function die Boolschon-Eigenschaft (wahr oder Falsch)

        If cc IsNot Nothing Then
            Try
                'Schreibt den Inhalt in die Datenvariable
                CacheVariable = cc.Range.Text
                boolSuccessful = True
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                CacheVariable = "Fehler beim Schreiben."
            End Try
        Else
            CacheVariable = "Inhaltssteuerelement nicht vorhanden."
        End If

        ' True only when the text was read. Because the function is declared As String, the caller
        ' receives "True" or "False".
        Return boolSuccessful

    End Function


#Region "VSTO generated code"

    ''' <summary>
    ''' Host controls created by InitializeControls and disposed in OnShutdown; WithEvents lets
    ''' handlers attach to them with Handles clauses.
    ''' </summary>
    Friend WithEvents ActionsPane As Microsoft.Office.Tools.ActionsPane
    Friend WithEvents ptCC_Empfänger As Microsoft.Office.Tools.Word.PlainTextContentControl
    Friend WithEvents ptCC_Adresse As Microsoft.Office.Tools.Word.PlainTextContentControl
    Friend WithEvents ptCC_PLZ As Microsoft.Office.Tools.Word.PlainTextContentControl
    Friend WithEvents ptCC_Ort As Microsoft.Office.Tools.Word.PlainTextContentControl
    Friend WithEvents ptCC_Region As Microsoft.Office.Tools.Word.PlainTextContentControl
    Friend WithEvents ptCC_Land As Microsoft.Office.Tools.Word.PlainTextContentControl
    Friend WithEvents rtCC_Betreff As Microsoft.Office.Tools.Word.RichTextContentControl
    Friend WithEvents ptCC_Anrede As Microsoft.Office.Tools.Word.PlainTextContentControl
    Friend WithEvents txtBriefStart As Microsoft.Office.Tools.Word.Bookmark
    ''' <summary>
    ''' Set in Initialize from the host. Startup and AufgabenBereichEin reach NormalTemplate,
    ''' TaskPanes and CommandBars through it.
    ''' </summary>
    Friend WithEvents ThisApplication As Global.Microsoft.Office.Interop.Word.Application
#End Region

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Word.Factory, ByVal serviceProvider As Global.System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "ThisDocument", "ThisDocument")
        ' Must be set here, because InitializeControls, called later from Initialize, creates
        ' every host control through Globals.Factory.
        Globals.Factory = factory
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
    Protected Overrides Sub Initialize()
        ' The sequence is: host application and globals, then cached values, then control
        ' wrappers, then their settings.
        MyBase.Initialize()
        Me.ThisApplication = Me.GetHostItem(Of Global.Microsoft.Office.Interop.Word.Application)(GetType(Global.Microsoft.Office.Interop.Word.Application), "Application")
        Globals.ThisDocument = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        ' Cached fields are filled before the controls exist and before Startup. This is what lets
        ' InitializeDataCache tell stored values apart from absent ones.
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
    Protected Overrides Sub FinishInitialization()
        ' Raises Startup, which runs ThisDocument_Startup after all initialisation has finished.
        Me.OnStartup()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
    Protected Overrides Sub InitializeDataBindings()
        ' BindToData runs between BeginInit and EndInit, so the controls apply their settings only
        ' once binding is done.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeCachedData()
        ' Without a DataHost there is no document cache, and the Cached fields keep their default
        ' Nothing.
        If (Me.DataHost Is Nothing) Then
        Else
            ' Values are copied into the fields only when the cache has been set up.
            If Me.DataHost.IsCacheInitialized Then
                Me.DataHost.FillCachedData(Me)
            End If
        End If
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
    Private Sub InitializeData()
    End Sub

    ''' <summary>
    ''' Empty because no data sources are declared here; the pane is bound at run time by
    ''' AufgabenbereichDatenEinbinden instead.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
    Private Sub BindToData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StartCaching(ByVal MemberName As String)
        ' Adds the named member to the document's cache through DataHost; StopCaching and IsCached
        ' below work on the same per-member list.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BeginInitialization()
        ' The document is opened first and every control after it; EndInitialization closes them
        ' in the reverse order.
        Me.BeginInit()
        Me.ActionsPane.BeginInit()
        CType(Me.ptCC_Empfänger, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptCC_Adresse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptCC_PLZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptCC_Ort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptCC_Region, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptCC_Land, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rtCC_Betreff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptCC_Anrede, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBriefStart, System.ComponentModel.ISupportInitialize).BeginInit()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
    Private Sub EndInitialization()
        ' EndInit calls run in reverse order of BeginInitialization, so the document itself is
        ' completed last.
        CType(Me.txtBriefStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptCC_Anrede, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rtCC_Betreff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptCC_Land, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptCC_Region, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptCC_Ort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptCC_PLZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptCC_Adresse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptCC_Empfänger, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ActionsPane.EndInit()
        Me.EndInit()
    End Sub

    '' Hinweis: Die folgende Prozedur ist für die Zusammenarbeit mit dem VSTO-Designer erforderlich.
    '' Sie kann mit dem VSTO-Designer geändert werden.  
    '' Verwenden Sie nicht den Code-Editor zum Ändern.
    ''
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
    Private Sub InitializeControls()
        ' Every wrapper is created with this document as its host; the creation order matches the
        ' order of the BeginInit lists.
        Me.ActionsPane = Globals.Factory.CreateActionsPane(Nothing, Nothing, "ActionsPane", "ActionsPane", Me)
        Me.ptCC_Empfänger = Globals.Factory.CreatePlainTextContentControl(Nothing, Nothing, "1303698938", "ptCC_Empfänger", Me)
        Me.ptCC_Adresse = Globals.Factory.CreatePlainTextContentControl(Nothing, Nothing, "1334175496", "ptCC_Adresse", Me)
        Me.ptCC_PLZ = Globals.Factory.CreatePlainTextContentControl(Nothing, Nothing, "1334175503", "ptCC_PLZ", Me)
        Me.ptCC_Ort = Globals.Factory.CreatePlainTextContentControl(Nothing, Nothing, "1334175507", "ptCC_Ort", Me)
        Me.ptCC_Region = Globals.Factory.CreatePlainTextContentControl(Nothing, Nothing, "1334175510", "ptCC_Region", Me)
        Me.ptCC_Land = Globals.Factory.CreatePlainTextContentControl(Nothing, Nothing, "1334175514", "ptCC_Land", Me)
        Me.rtCC_Betreff = Globals.Factory.CreateRichTextContentControl(Nothing, Nothing, "1334175528", "rtCC_Betreff", Me)
        Me.ptCC_Anrede = Globals.Factory.CreatePlainTextContentControl(Nothing, Nothing, "1334175534", "ptCC_Anrede", Me)
        ' The bookmark is created through the same factory; its wrapper is disposed first in
        ' OnShutdown.
        Me.txtBriefStart = Globals.Factory.CreateBookmark(Nothing, Nothing, "txtBriefStart", "txtBriefStart", Me)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
    Private Sub InitializeComponents()
        CType(Me.ActionsPane, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptCC_Empfänger, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptCC_Adresse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptCC_PLZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptCC_Ort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptCC_Region, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptCC_Land, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rtCC_Betreff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ptCC_Anrede, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBriefStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'ActionsPane
        '
        Me.ActionsPane.AutoSize = False
        Me.ActionsPane.AutoValidate = Global.System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        CType(Me.ActionsPane, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptCC_Empfänger, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptCC_Adresse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptCC_PLZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptCC_Ort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptCC_Region, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptCC_Land, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rtCC_Betreff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ptCC_Anrede, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBriefStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        ' Asks DataHost whether the named cached member still has to be filled from the document
        ' cache.
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
    Protected Overrides Sub OnShutdown()
        ' Disposes the wrappers in reverse order of creation, ActionsPane last, before the base
        ' class finishes shutting down.
        CType(Me.txtBriefStart, System.IDisposable).Dispose()
        CType(Me.ptCC_Anrede, System.IDisposable).Dispose()
        CType(Me.rtCC_Betreff, System.IDisposable).Dispose()
        CType(Me.ptCC_Land, System.IDisposable).Dispose()
        CType(Me.ptCC_Region, System.IDisposable).Dispose()
        CType(Me.ptCC_Ort, System.IDisposable).Dispose()
        CType(Me.ptCC_PLZ, System.IDisposable).Dispose()
        CType(Me.ptCC_Adresse, System.IDisposable).Dispose()
        CType(Me.ptCC_Empfänger, System.IDisposable).Dispose()
        CType(Me.ActionsPane, System.IDisposable).Dispose()
        MyBase.OnShutdown()
    End Sub

End Class
End Namespace
