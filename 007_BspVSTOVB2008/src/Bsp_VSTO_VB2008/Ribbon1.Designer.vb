Imports System
Imports Microsoft.Office.Tools.Ribbon

Namespace Bsp_VSTO_VB2008
Partial Class Ribbon1
    Inherits RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Erforderlich für die Unterstützung des Windows.Forms-Klassenkompositions-Designers
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'Setzen Sie diesen Aufruf nicht im Codeditor zurück.
        Me.InitializeComponent()

    End Sub

    'Neue Bereinigungsprozeduren nur direkt über dieser Codezeile hinzufügen
    '(Fügen Sie nur innerhalb des Bereinigungscodes hinzu).
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Erforderlich für den Visual Studio-Designer
    Private components As System.ComponentModel.IContainer

    'HINWEIS: Die folgende Prozedur ist für den Windows.Forms-Klassen-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows.Forms-Klassen-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Tab1 = Me.Factory.CreateRibbonTab
        Me.Tab2 = Me.Factory.CreateRibbonTab
        Me.grpBsp_VSTO = Me.Factory.CreateRibbonGroup
        Me.tglDokumentAktionen = Me.Factory.CreateRibbonToggleButton
        Me.btnVSTOEntfernen = Me.Factory.CreateRibbonButton
        Me.Tab1.SuspendLayout()
        Me.Tab2.SuspendLayout()
        Me.grpBsp_VSTO.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab1.Label = "TabAddIns"
        Me.Tab1.Name = "Tab1"
        '
        'Tab2
        '
        Me.Tab2.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab2.ControlId.OfficeId = "TabHome"
        Me.Tab2.Groups.Add(Me.grpBsp_VSTO)
        Me.Tab2.Label = "TabHome"
        Me.Tab2.Name = "Tab2"
        '
        'grpBsp_VSTO
        '
        Me.grpBsp_VSTO.Items.Add(Me.tglDokumentAktionen)
        Me.grpBsp_VSTO.Items.Add(Me.btnVSTOEntfernen)
        Me.grpBsp_VSTO.Label = "Bsp_VSTO"
        Me.grpBsp_VSTO.Name = "grpBsp_VSTO"
        '
        'tglDokumentAktionen
        '
        Me.tglDokumentAktionen.Label = "Aufgabenbereich"
        Me.tglDokumentAktionen.Name = "tglDokumentAktionen"
        Me.tglDokumentAktionen.OfficeImageId = "ViewDocumentActionsPane"
        Me.tglDokumentAktionen.ShowImage = True
        '
        'btnVSTOEntfernen
        '
        Me.btnVSTOEntfernen.Label = "In normales Dok umwandeln"
        Me.btnVSTOEntfernen.Name = "btnVSTOEntfernen"
        '
        'Ribbon1
        '
        Me.Name = "Ribbon1"
        Me.RibbonType = "Microsoft.Word.Document"
        Me.Tabs.Add(Me.Tab1)
        Me.Tabs.Add(Me.Tab2)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.Tab2.ResumeLayout(False)
        Me.Tab2.PerformLayout()
        Me.grpBsp_VSTO.ResumeLayout(False)
        Me.grpBsp_VSTO.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents Tab2 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents grpBsp_VSTO As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents tglDokumentAktionen As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents btnVSTOEntfernen As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class

<System.Diagnostics.DebuggerNonUserCode(), _
 System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    <System.Diagnostics.DebuggerNonUserCode()>
    Friend ReadOnly Property Ribbon1() As Ribbon1
        Get
            Return Me.GetRibbon(Of Ribbon1)()
        End Get
    End Property

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub
End Class
End Namespace
