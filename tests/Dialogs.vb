''' <summary>Closes the modal dialogs that the library shows while a test runs.</summary>
Public Module Dialogs

    ' Runs a check that may show the modal frmExceptionDialog; a timer reads its lblMessage and closes it.
    Public Function WithDialog(ByVal check As Func(Of Boolean), ByRef shown As String) As Boolean
        Dim text As String = Nothing
        Dim timer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim frm As Form = Application.OpenForms("frmExceptionDialog")
                                   If frm Is Nothing Then Return
                                   timer.Stop()
                                   text = frm.Controls("lblMessage").Text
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
