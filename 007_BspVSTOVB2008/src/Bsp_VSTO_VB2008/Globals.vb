' Keeps shared references to the document host item, the Word tools factory and the ribbon
' collection, so that ribbon handlers can reach them. ThisDocument and Factory accept one value
' and reject any later one. Ribbons builds its collection lazily from the factory, so Factory must
' be assigned before Ribbons is first read.
Namespace Bsp_VSTO_VB2008
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
Partial Friend NotInheritable Class Globals

    Private Shared _factory As Global.Microsoft.Office.Tools.Word.Factory

    Private Shared _ThisDocument As ThisDocument

    Private Shared _ThisRibbonCollection As ThisRibbonCollection

    ''' <summary>
    ''' The private constructor means the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    Friend Shared Property ThisDocument() As ThisDocument
        Get
            Return _ThisDocument
        End Get
        Set(ByVal value As ThisDocument)
            ' Once a value is held, any further assignment throws NotSupportedException.
            If (_ThisDocument Is Nothing) Then
                _ThisDocument = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared Property Factory() As Global.Microsoft.Office.Tools.Word.Factory
        Get
            Return _factory
        End Get
        Set(ByVal value As Global.Microsoft.Office.Tools.Word.Factory)
            ' This is the same write-once rule as ThisDocument.
            If (_factory Is Nothing) Then
                _factory = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared ReadOnly Property Ribbons() As ThisRibbonCollection
        Get
            ' The collection is created on the first read and reused afterwards. It needs _factory
            ' to be set already.
            If (_ThisRibbonCollection Is Nothing) Then
                _ThisRibbonCollection = New ThisRibbonCollection(_factory.GetRibbonFactory())
            End If
            Return _ThisRibbonCollection
        End Get
    End Property
End Class
End Namespace
