Imports System.Reflection

''' <summary>Answers the modal dialogs that a handler under test opens: an InputBox takes the next queued
''' text, a message box the next queued result (OK when none is queued); message texts are kept.</summary>
Public Class Answers
    Implements IDisposable

    Private ReadOnly timer As New Timer With {.Interval = 50}
    Private ReadOnly queue As New Queue(Of Object)
    Private last As Form
    Public ReadOnly Messages As New List(Of String)

    Public Sub New()
        AddHandler timer.Tick, AddressOf Tick
        timer.Start()
    End Sub

    Public Sub Add(ParamArray replies() As Object)
        For Each r As Object In replies
            queue.Enqueue(r)
        Next
    End Sub

    Public ReadOnly Property Pending As Integer
        Get
            Return queue.Count
        End Get
    End Property

    Private Sub Tick(sender As Object, e As EventArgs)
        Dim f As Form = Application.OpenForms.OfType(Of Form).FirstOrDefault(Function(x) x.Modal AndAlso x IsNot last)
        If f Is Nothing Then Return
        Dim t As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If t Is Nothing AndAlso queue.Count = 0 Then Return
        last = f
        If t Is Nothing Then
            f.Controls.OfType(Of TextBox).First.Text = CStr(queue.Dequeue)
            f.AcceptButton.PerformClick()
        Else
            Messages.Add(CStr(t.GetValue(f)))
            f.DialogResult = If(queue.Count = 0, DialogResult.OK, CType(queue.Dequeue, DialogResult))
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
