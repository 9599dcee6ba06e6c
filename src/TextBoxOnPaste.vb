''' <summary>
''' Subclasses a text box's window to intercept paste messages, raising Pasted with the clipboard
''' text instead of letting the box paste it; non-text pastes and all other messages go through
''' unchanged.
''' </summary>
Class TextBoxOnPaste
    Inherits NativeWindow

    Const WM_PASTE As Integer = &H302
    Private tb As TextBox
    Sub New(tb As TextBox)
        Me.tb = tb
        MyBase.AssignHandle(tb.Handle)
    End Sub

    Public Event Pasted(s As String)

    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case m.Msg
            Case WM_PASTE
                Dim str As String
                Dim isString As Boolean = Clipboard.GetDataObject().GetDataPresent(DataFormats.Text)
                If isString Then
                    str = CStr(Clipboard.GetDataObject().GetData(DataFormats.Text))
                    ' The base WndProc is skipped here, so the box inserts nothing itself, and any
                    ' change must come from Pasted handlers.
                    RaiseEvent Pasted(str)
                Else
                    MyBase.WndProc(m)
                End If
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub
End Class
