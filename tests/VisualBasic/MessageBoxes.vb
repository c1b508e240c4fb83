Imports System.Collections.Generic
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Answers the modal message boxes (and other dialogs) that a job shows, so that a test can drive the
''' program's own form: a WinForms timer, ticking in the modal loop, closes each open dialog with the
''' next answer and keeps its text.
''' </summary>
Public NotInheritable Class MessageBoxes
    Implements IDisposable

    Private ReadOnly timer As New Timer With {.Interval = 50}
    Private ReadOnly answers As Queue(Of DialogResult)
    Public ReadOnly Texts As New List(Of String)
    ''' <summary>Runs on each dialog before it is closed: what a person types into it.</summary>
    Public Property Typing As Action(Of Form)

    Public Sub New(ParamArray answers As DialogResult())
        Me.answers = New Queue(Of DialogResult)(answers)
        AddHandler timer.Tick, Sub(s, e) CloseDialogs()
        timer.Start()
    End Sub

    Private Sub CloseDialogs()
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not form.Modal Then Continue For
            Texts.Add(TextOf(form))
            If Typing IsNot Nothing Then Typing.Invoke(form)
            form.DialogResult = If(answers.Count > 0, answers.Dequeue(), DialogResult.OK)
        Next
    End Sub

    Private Shared Function TextOf(form As Form) As String
        Dim field As FieldInfo = form.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        Return If(field IsNot Nothing, CStr(field.GetValue(form)), form.Text)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Stop()
        timer.Dispose()
    End Sub
End Class
