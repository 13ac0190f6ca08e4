Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Answers the MsgBox and InputBox dialogs that a job shows, as a user would, and keeps the text
''' of each. Each answer goes to the next InputBox, which is cancelled once none is left; a MsgBox is closed.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Seen As New List(Of String)
    Private ReadOnly answers As Queue(Of String)
    Private ReadOnly handled As New HashSet(Of Form)
    Private WithEvents tmr As New Timer With {.Interval = 100}

    Public Sub New(ParamArray answers() As String)
        Me.answers = New Queue(Of String)(answers)
        tmr.Start()
    End Sub

    Private Sub tmr_Tick(sender As Object, e As EventArgs) Handles tmr.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible OrElse Not handled.Add(f) Then Continue For
            Dim box = f.Controls.OfType(Of TextBox).FirstOrDefault()
            If box Is Nothing Then
                Seen.Add(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                f.Close()
            Else
                Seen.Add(f.Controls.OfType(Of Label).First().Text)
                If answers.Count = 0 Then
                    f.Close()
                Else
                    box.Text = answers.Dequeue()
                    f.AcceptButton.PerformClick()
                End If
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmr.Dispose()
    End Sub

End Class
