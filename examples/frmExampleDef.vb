''' <summary>
''' A definition screen on the template, with its creator and reviser filled in.
''' </summary>
Public Class frmExampleDef
    Inherits frmDefTemplat

    Public PrivFunNo As String = "EXP0002"

    Public Sub New()
        MyBase.New("ADMIN", Now, "ADMIN", Now)
        Name = "frmExampleDef"
        Text = "Part definition"
    End Sub

    ' The screen opens with the rights that the server gives this function's controls.
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        clsKit.ExeGroupControlPriv(Me, PrivFunNo)
    End Sub

End Class
