' Keeps one shared reference to the ThisDocument instance so other code can reach the document
' object. ThisDocument.Initialize stores itself here during startup.
Option Strict On
Option Explicit On

Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports System
Imports System.Windows.Forms

<System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend NotInheritable Class Globals

    <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Shared Property ThisDocument() As ThisDocument
        Get
            Return _ThisDocument
        End Get
        Set
            ' Only the first assignment is accepted. Any later set throws NotSupportedException,
            ' even when it passes the same instance.
            If (Not (_ThisDocument) Is Nothing) Then
                Throw New NotSupportedException
            End If
            _ThisDocument = value
        End Set
    End Property

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Private Shared _ThisDocument As ThisDocument
End Class
