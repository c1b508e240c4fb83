' A Word document customization that registers a smart tag for uppercase codes and offers two
' actions that subscript the digits inside a recognized code. The host runtime calls the IStartup
' members. Initialize fetches services and the Word application, registers the document in
' Globals, creates the actions pane and opens the BeginInit pairs. InitializeDataBindings closes
' those pairs. FinishInitialization raises Startup, where the smart tag is built. Both actions
' send Word smart tags to ChemCodeBearbeiten, which subscripts digits and removes the tag once
' formatted.
Option Explicit On

Imports Word = Microsoft.Office.Interop.Word
Imports Microsoft.VisualStudio.Tools.Applications.Runtime

Imports System.Windows.Forms
Imports System.Text.RegularExpressions

<StartupObjectAttribute(0), _
 System.Runtime.InteropServices.ComVisibleAttribute(False), _
 System.Security.Permissions.PermissionSetAttribute(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class ThisDocument
    Inherits Microsoft.Office.Tools.Word.Document
    Implements IStartup

    ''' <summary>
    ''' Created in InitializeControls and disposed in OnShutdown, so it is not usable before
    ''' Initialize has run.
    ''' </summary>
    Friend WithEvents ActionsPane As Microsoft.Office.Tools.ActionsPane

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private RuntimeCallback As IRuntimeServiceProvider

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private HostItemHost As IHostItemProvider

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private DataHost As ICachedDataProvider

    Friend WithEvents ThisApplication As Microsoft.Office.Interop.Word.Application

    ' ### Smart Tag - Erstellen ### '
    Const m_stNameSpace As String = "www.Kap22.com/Beispiele#ChemCode"

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New(ByVal RuntimeCallback As IRuntimeServiceProvider)
        ' The base document is built from the host item provider that the callback supplies. The
        ' callback is kept so Initialize can query further services.
        MyBase.New(CType(RuntimeCallback.GetService(GetType(IHostItemProvider)), IHostItemProvider), RuntimeCallback, "ThisDocument", Nothing, "ThisDocument")
        Me.RuntimeCallback = RuntimeCallback
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub Initialize() Implements IStartup.Initialize
        Me.HostItemHost = CType(Me.RuntimeCallback.GetService(GetType(IHostItemProvider)), IHostItemProvider)
        Me.DataHost = CType(Me.RuntimeCallback.GetService(GetType(ICachedDataProvider)), ICachedDataProvider)
        Dim hostObject As Object = Nothing
        ' GetHostObject fills hostObject through its ByRef argument, which is why the variable is
        ' declared first and cast afterwards.
        Me.HostItemHost.GetHostObject("Microsoft.Office.Interop.Word.Application", "Application", hostObject)
        Me.ThisApplication = CType(hostObject, Microsoft.Office.Interop.Word.Application)
        ' Because Globals allows a single assignment, a second call to Initialize on any instance
        ' would throw here.
        Globals.ThisDocument = Me
        System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
        ' Opens BeginInit on the document and the pane; EndInitialization must close them later in
        ' reverse order.
        Me.BeginInitialization()
    End Sub

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub FinishInitialization() Implements IStartup.FinishInitialization
        Me.OnStartup()
    End Sub

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeDataBindings() Implements IStartup.InitializeDataBindings
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Overrides Sub OnShutdown()
        ' The pane is released before the base shutdown runs.
        Me.ActionsPane.Dispose()
        MyBase.OnShutdown()
    End Sub

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeCachedData()
        ' DataHost is Nothing when the runtime offers no cache service, so cached data is then
        ' skipped.
        If (Me.DataHost Is Nothing) Then
            Return
        End If
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeData()
    End Sub

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub BindToData()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StartCaching(ByVal MemberName As String)
        ' Unlike InitializeCachedData, this helper and the other cache helpers do not check
        ' DataHost for Nothing.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.ActionsPane.BeginInit()
    End Sub

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub EndInitialization()
        ' Ends the pane before the document, the reverse of BeginInitialization.
        Me.ActionsPane.EndInit()
        Me.EndInit()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeControls()
        Me.ActionsPane = New Microsoft.Office.Tools.ActionsPane(Me.HostItemHost, Me.RuntimeCallback, "ActionsPane", Me, "ActionsPane")
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeComponents()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    Private Sub ThisDocument_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Startup

        ' Smart tags are registered only once Startup fires. Setting AttachedTemplate.Saved to
        ' True marks the template as unchanged, so Word treats it as unmodified when closing.
        Call SmartTagsErstellen()
        Me.AttachedTemplate.Saved = True

    End Sub

    Private Sub ThisDocument_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown

    End Sub

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses bind their Click events once SmartTagsErstellen
    ''' assigns them.
    ''' </summary>
    Private WithEvents ChemCodeFormatieren As Microsoft.Office.Tools.Word.Action
    Private WithEvents AlleChemCodeFormatieren As Microsoft.Office.Tools.Word.Action

    Private Sub SmartTagsErstellen()

        ' The regular expression matches whole words that start with an uppercase ASCII letter
        ' followed by uppercase letters or digits. For example, "H2O" and "CO2" match, "Na" does
        ' not because of the lowercase letter, and "2H" does not because it starts with a digit.
        ' Plain uppercase words such as "OK" match too.
        Dim stChem As New Microsoft.Office.Tools.Word.SmartTag(m_stNameSpace, "chemischer Code")
        ' muss ein Element im Dokumentnamensraum sein -> 'Wort' oder 'chemischer Code' sollte ausgewählt werden.

        ' Nur Großbuchst., dann Großbuchst. und Zahlen
        stChem.Expressions.Add(New Regex("\b[A-Z][A-Z0-9]*\b"))

        ' ## Actions zufügen
        ChemCodeFormatieren = New Microsoft.Office.Tools.Word.Action("Code formatieren")
        AlleChemCodeFormatieren = New Microsoft.Office.Tools.Word.Action("Alle Codes formatieren")
        ' Both actions are attached to this one tag, so both appear on every recognized code.
        stChem.Actions = New Microsoft.Office.Tools.Word.Action() {ChemCodeFormatieren, AlleChemCodeFormatieren}

        ' Add these SmartTags to the collection of SmartTags
        VstoSmartTags.Add(stChem)

    End Sub

    ' ## Actions ausführen: der Smart Tag, auf dem die Aktion gewählt wurde
    Private Sub ChemCodeFormatieren_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Word.ActionEventArgs) Handles ChemCodeFormatieren.Click
        ' Takes the first Word smart tag on the range where the action was chosen; the collection
        ' is 1-based.
        Call ChemCodeBearbeiten(e.Range.SmartTags(1))
    End Sub

    ' ## alle Smart Tags mit chem. Code im Dokument; rückwärts, weil bearbeitete Tags gelöscht werden
    Private Sub AlleChemCodeFormatieren_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Word.ActionEventArgs) Handles AlleChemCodeFormatieren.Click
        ' With tags 1, 2 and 3, deleting tag 1 in a forward loop shifts tag 2 into index 1, so it
        ' would be skipped. Tags without digits are not deleted and are simply passed over.
        For i As Integer = Me.SmartTags.Count To 1 Step -1
            ' Smart tags from other recognizers are left untouched.
            If Me.SmartTags(i).Name = m_stNameSpace Then
                Call ChemCodeBearbeiten(Me.SmartTags(i))
            End If
        Next
    End Sub

    Private Sub ChemCodeBearbeiten(ByVal st As Word.SmartTag)
        ' Selected*textes* mit chem. Code *NUMMER* wird *NUMMER* *tiefgestellt* und *als Smart Tag gelöscht* 
        ' ** jeweils ohne Leerzeichen **

        Try
            Dim gefunden As Boolean = False

            ' Characters yields one-character ranges. For "H2SO4", only "2" and "4" pass IsNumeric
            ' and become subscript, while H, S and O keep their formatting.
            For Each r As Word.Range In st.Range.Characters
                If IsNumeric(r.Text) Then
                    ' Word uses -1 as its True value for this integer property.
                    r.Font.Subscript = -1
                    gefunden = True
                End If
            Next

            ' A code without digits, such as "NACL", keeps its tag, so it stays clickable and is
            ' checked again by later runs.
            If gefunden Then
                st.Delete()
            End If

        Catch ex As Exception
            ' The catch sits inside each per-tag call. A failing tag shows its message, and the
            ' loop in AlleChemCodeFormatieren_Click continues with the next tag.
            MessageBox.Show(ex.Message)
        End Try
    End Sub

End Class
