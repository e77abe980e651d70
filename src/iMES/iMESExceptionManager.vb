Namespace iMESExceptionManager

    ''' <summary>
    ''' Shows the suite's modal message dialogs: an error with its code, message and stack, or a
    ''' plain message.
    ''' </summary>
    Public Class ExceptionManager

        Public Enum UserErrorDefaultButton
            Button1 = 0
            Button2 = 1
            Button3 = 2
        End Enum

        Public Shared Function iMESShowDialog(ByVal code As String, ByVal message As String, ByVal stack As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, Optional ByVal defaultButton As UserErrorDefaultButton = UserErrorDefaultButton.Button1, Optional ByVal caption As String = "") As DialogResult
            Return ShowDialog(caption, If(String.IsNullOrEmpty(code), message, code & " : " & message), stack, buttons, icon, defaultButton)
        End Function

        Public Shared Function iMESMsgBoxShowDialog(ByVal message As String, ByVal style As MsgBoxStyle) As DialogResult
            Dim icon As MessageBoxIcon = MessageBoxIcon.None
            Select Case style And &H70
                Case MsgBoxStyle.Critical : icon = MessageBoxIcon.Error
                Case MsgBoxStyle.Question : icon = MessageBoxIcon.Question
                Case MsgBoxStyle.Exclamation : icon = MessageBoxIcon.Exclamation
                Case MsgBoxStyle.Information : icon = MessageBoxIcon.Information
            End Select
            Return ShowDialog("", message, Nothing, CType(style And &H7, MessageBoxButtons), icon, CType((style And &H300) \ &H100, UserErrorDefaultButton))
        End Function

        ''' <summary>
        ''' Builds the form frmExceptionDialog: the icon and text on top, the stack in a details box
        ''' that a Details button shows, and one button for each answer of the MessageBoxButtons.
        ''' </summary>
        Private Shared Function ShowDialog(ByVal caption As String, ByVal text As String, ByVal stack As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal defaultButton As UserErrorDefaultButton) As DialogResult
            Using frm As New Form
                frm.Name = "frmExceptionDialog"
                frm.Text = If(String.IsNullOrEmpty(caption), Application.ProductName, caption)
                frm.FormBorderStyle = FormBorderStyle.FixedDialog
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.MinimizeBox = False
                frm.MaximizeBox = False
                frm.ClientSize = New Size(440, 150)

                Dim pic As New PictureBox With {.Location = New Point(12, 12), .Size = New Size(32, 32)}
                Select Case icon
                    Case MessageBoxIcon.Error : pic.Image = SystemIcons.Error.ToBitmap()
                    Case MessageBoxIcon.Question : pic.Image = SystemIcons.Question.ToBitmap()
                    Case MessageBoxIcon.Exclamation : pic.Image = SystemIcons.Exclamation.ToBitmap()
                    Case MessageBoxIcon.Information : pic.Image = SystemIcons.Information.ToBitmap()
                End Select
                Dim lbl As New Label With {.Name = "lblMessage", .Text = text, .Location = New Point(56, 12), .Size = New Size(372, 90)}
                Dim txtStack As New TextBox With {.Name = "txtDetails", .Text = stack, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Location = New Point(12, 150), .Size = New Size(416, 140), .Visible = False}
                frm.Controls.AddRange(New Control() {pic, lbl, txtStack})

                Dim results As DialogResult()
                Select Case buttons
                    Case MessageBoxButtons.OKCancel : results = {DialogResult.OK, DialogResult.Cancel}
                    Case MessageBoxButtons.AbortRetryIgnore : results = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                    Case MessageBoxButtons.YesNoCancel : results = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                    Case MessageBoxButtons.YesNo : results = {DialogResult.Yes, DialogResult.No}
                    Case MessageBoxButtons.RetryCancel : results = {DialogResult.Retry, DialogResult.Cancel}
                    Case Else : results = {DialogResult.OK}
                End Select
                Dim x As Integer = frm.ClientSize.Width - 12 - 80 * results.Length
                For i As Integer = 0 To results.Length - 1
                    Dim btn As New Button With {.Name = "btn" & results(i).ToString(), .Text = results(i).ToString(), .DialogResult = results(i), .Location = New Point(x + 80 * i, 112), .Size = New Size(75, 26)}
                    frm.Controls.Add(btn)
                    If i = CInt(defaultButton) Then frm.AcceptButton = btn
                Next
                If results.Length = 1 Then frm.CancelButton = CType(frm.AcceptButton, Button)
                If Not String.IsNullOrEmpty(stack) Then
                    Dim btnDetails As New Button With {.Name = "btnDetails", .Text = "Details >>", .Location = New Point(12, 112), .Size = New Size(90, 26)}
                    AddHandler btnDetails.Click, Sub()
                                                     txtStack.Visible = Not txtStack.Visible
                                                     frm.ClientSize = New Size(440, If(txtStack.Visible, 300, 150))
                                                 End Sub
                    frm.Controls.Add(btnDetails)
                End If
                Return frm.ShowDialog()
            End Using
        End Function

    End Class

End Namespace
