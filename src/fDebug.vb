' Appends log lines to a text box, marshalling off-thread calls onto the UI thread, and hides
' instead of closing.
Imports System.ComponentModel

Public Class fDebug

	Public Sub Log(Level As Integer, Source As String, Message As String)
		If TextBox2.InvokeRequired Then
			Me.BeginInvoke(Sub() TextBox2.AppendText(Source & ": " & Message & vbCrLf))
			Exit Sub
		End If
		TextBox2.AppendText(Source & ": " & Message & vbCrLf)

	End Sub

	Private Sub fDebug_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
		e.Cancel = True
		Me.Hide()
	End Sub

End Class
