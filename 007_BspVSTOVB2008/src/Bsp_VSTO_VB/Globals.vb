' Holds one shared ThisDocument reference that can be set only once, so a second assignment throws
' NotSupportedException.
Namespace Bsp_VSTO_VB
<System.Diagnostics.DebuggerNonUserCode()> _
Friend NotInheritable Class Globals
	
	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New()
		MyBase.New
	End Sub
	
	''' <summary>
	''' Stays Nothing until first set, so the getter returns Nothing before then.
	''' </summary>
	Private Shared _ThisDocument As ThisDocument
	Friend Shared Property ThisDocument() As ThisDocument
		Get
			Return _ThisDocument
		End Get
		Set
			If (_ThisDocument Is Nothing) Then
				_ThisDocument = value
			Else
				Throw New NotSupportedException
			End If
		End Set
	End Property
End Class
End Namespace
