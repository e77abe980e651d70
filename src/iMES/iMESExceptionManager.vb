Namespace iMESExceptionManager

    ''' <summary>
    ''' Shows the suite's modal message dialogs: an error with its code, message and stack, or a
    ''' plain message.
    ''' </summary>
    Public Class ExceptionManager

        ''' <summary>
        ''' The values are zero-based button positions: ShowDialog compares each one with the index
        ''' of a button in its answer list, so Button2 makes the second button from the left the
        ''' AcceptButton that Enter presses.
        ''' </summary>
        Public Enum UserErrorDefaultButton
            Button1 = 0
            Button2 = 1
            Button3 = 2
        End Enum

        ''' <summary>
        ''' The code is put in front of the message as "code : message" only when a code is given,
        ''' so code "0000-202115" and message "Save failed" show as "0000-202115 : Save failed",
        ''' while an empty or Nothing code shows the message alone. A non-empty strStack adds the
        ''' Details button.
        ''' </summary>
        Public Shared Function iMESShowDialog(ByVal strCode As String, ByVal strMessage As String, ByVal strStack As String, ByVal enuButtons As MessageBoxButtons, ByVal enuIcon As MessageBoxIcon, Optional ByVal enuDefaultButton As UserErrorDefaultButton = UserErrorDefaultButton.Button1, Optional ByVal strCaption As String = "") As DialogResult
            Return ShowDialog(strCaption, If(String.IsNullOrEmpty(strCode), strMessage, strCode & " : " & strMessage), strStack, enuButtons, enuIcon, enuDefaultButton)
        End Function

        Public Shared Function iMESMsgBoxShowDialog(ByVal strMessage As String, ByVal enuStyle As MsgBoxStyle) As DialogResult
            Dim enuIcon As MessageBoxIcon = MessageBoxIcon.None
            ' A MsgBoxStyle packs three fields into one value: the bits under &H70 hold the icon,
            ' &H7 the button set and &H300 the default button. A style with no icon bits leaves
            ' the icon None, so no picture is shown.
            Select Case enuStyle And &H70
                Case MsgBoxStyle.Critical : enuIcon = MessageBoxIcon.Error
                Case MsgBoxStyle.Question : enuIcon = MessageBoxIcon.Question
                Case MsgBoxStyle.Exclamation : enuIcon = MessageBoxIcon.Exclamation
                Case MsgBoxStyle.Information : enuIcon = MessageBoxIcon.Information
            End Select
            ' The low three bits go straight to MessageBoxButtons because both enumerations number
            ' their button sets alike (OKOnly/OK = 0 up to RetryCancel = 5). Dividing the
            ' default-button bits by &H100 turns DefaultButton2 (&H100) into 1 and DefaultButton3
            ' (&H200) into 2. Passing Nothing as the stack means no Details button appears.
            Return ShowDialog("", strMessage, Nothing, CType(enuStyle And &H7, MessageBoxButtons), enuIcon, CType((enuStyle And &H300) \ &H100, UserErrorDefaultButton))
        End Function

        ''' <summary>
        ''' Builds the form frmExceptionDialog: the icon and text on top, the stack in a details box
        ''' that a Details button shows, and one button for each answer of the MessageBoxButtons.
        ''' </summary>
        Private Shared Function ShowDialog(ByVal strCaption As String, ByVal strText As String, ByVal strStack As String, ByVal enuButtons As MessageBoxButtons, ByVal enuIcon As MessageBoxIcon, ByVal enuDefaultButton As UserErrorDefaultButton) As DialogResult
            ' A form shown with ShowDialog is not disposed when it closes, so Using disposes it
            ' and its controls once the answer is returned.
            Using objForm As New Form
                objForm.Name = "frmExceptionDialog"
                objForm.Text = If(String.IsNullOrEmpty(strCaption), Application.ProductName, strCaption)
                objForm.FormBorderStyle = FormBorderStyle.FixedDialog
                objForm.StartPosition = FormStartPosition.CenterScreen
                objForm.MinimizeBox = False
                objForm.MaximizeBox = False
                ' 440 by 150 is the collapsed size. The details box placed at y = 150 lies just
                ' below the visible area, and Details grows the height to 300 to reveal it (150 +
                ' 140 = 290, leaving a 10-pixel margin).
                objForm.ClientSize = New Size(440, 150)

                Dim picIcon As New PictureBox With {.Location = New Point(12, 12), .Size = New Size(32, 32)}
                ' MessageBoxIcon's aliases share these values (Hand and Stop equal Error, Asterisk
                ' equals Information, Warning equals Exclamation), so they get the same pictures.
                ' None leaves the box empty.
                Select Case enuIcon
                    Case MessageBoxIcon.Error : picIcon.Image = SystemIcons.Error.ToBitmap()
                    Case MessageBoxIcon.Question : picIcon.Image = SystemIcons.Question.ToBitmap()
                    Case MessageBoxIcon.Exclamation : picIcon.Image = SystemIcons.Exclamation.ToBitmap()
                    Case MessageBoxIcon.Information : picIcon.Image = SystemIcons.Information.ToBitmap()
                End Select
                Dim lblMessage As New Label With {.Name = "lblMessage", .Text = strText, .Location = New Point(56, 12), .Size = New Size(372, 90)}
                Dim txtStack As New TextBox With {.Name = "txtDetails", .Text = strStack, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Location = New Point(12, 150), .Size = New Size(416, 140), .Visible = False}
                objForm.Controls.AddRange(New Control() {picIcon, lblMessage, txtStack})

                Dim objResults As DialogResult()
                ' Answers are listed left to right. Any other value, OK included, gives a single
                ' OK button.
                Select Case enuButtons
                    Case MessageBoxButtons.OKCancel : objResults = {DialogResult.OK, DialogResult.Cancel}
                    Case MessageBoxButtons.AbortRetryIgnore : objResults = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                    Case MessageBoxButtons.YesNoCancel : objResults = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                    Case MessageBoxButtons.YesNo : objResults = {DialogResult.Yes, DialogResult.No}
                    Case MessageBoxButtons.RetryCancel : objResults = {DialogResult.Retry, DialogResult.Cancel}
                    Case Else : objResults = {DialogResult.OK}
                End Select
                ' Buttons are right-aligned in 80-pixel slots with a 12-pixel margin. For three
                ' answers nLeft = 440 - 12 - 240 = 188, so the buttons start at 188, 268 and 348,
                ' and each is 75 wide, so the last ends at 423.
                Dim nLeft As Integer = objForm.ClientSize.Width - 12 - 80 * objResults.Length
                For nIdx As Integer = 0 To objResults.Length - 1
                    Dim btnAnswer As New Button With {.Name = "btn" & objResults(nIdx).ToString(), .Text = objResults(nIdx).ToString(), .DialogResult = objResults(nIdx), .Location = New Point(nLeft + 80 * nIdx, 112), .Size = New Size(75, 26)}
                    objForm.Controls.Add(btnAnswer)
                    ' Each button's DialogResult closes the modal form with that value when
                    ' clicked. If the default index is past the last button, no AcceptButton is
                    ' set.
                    If nIdx = CInt(enuDefaultButton) Then objForm.AcceptButton = btnAnswer
                Next
                ' With a single answer, Esc also presses it. This applies only when that button
                ' became the AcceptButton; otherwise CancelButton stays Nothing.
                If objResults.Length = 1 Then objForm.CancelButton = CType(objForm.AcceptButton, Button)
                If Not String.IsNullOrEmpty(strStack) Then
                    Dim btnDetails As New Button With {.Name = "btnDetails", .Text = "Details >>", .Location = New Point(12, 112), .Size = New Size(90, 26)}
                    ' The lambda captures txtStack and objForm and toggles between the collapsed
                    ' and expanded heights. The Details button has no DialogResult, so clicking it
                    ' never closes the form.
                    AddHandler btnDetails.Click, Sub()
                                                     txtStack.Visible = Not txtStack.Visible
                                                     objForm.ClientSize = New Size(440, If(txtStack.Visible, 300, 150))
                                                 End Sub
                    objForm.Controls.Add(btnDetails)
                End If
                ' Returns the DialogResult of the button clicked. Closing the form with the
                ' title-bar X returns Cancel.
                Return objForm.ShowDialog()
            End Using
        End Function

    End Class

End Namespace
