Imports System.Reflection

''' <summary>Closes the modal dialogs that the library shows while a test runs.</summary>
Public Module Dialogs

    ' Runs a check that may show the modal frmExceptionDialog or a MsgBox (Mono's MessageBoxForm, its text in
    ' msgbox_text); a timer reads the first message and closes every such dialog until the check returns.
    Public Function WithDialog(ByVal check As Func(Of Boolean), ByRef shown As String) As Boolean
        Dim text As String = Nothing
        Dim timer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim frm As Form = Application.OpenForms("frmExceptionDialog")
                                   If frm IsNot Nothing Then
                                       text = If(text, frm.Controls("lblMessage").Text)
                                   Else
                                       frm = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                       If frm Is Nothing Then Return
                                       text = If(text, CStr(frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)))
                                   End If
                                   frm.Close()
                               End Sub
        timer.Start()
        Try
            Return check()
        Finally
            timer.Dispose()
            shown = text
        End Try
    End Function

End Module
