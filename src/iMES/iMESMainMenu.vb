Namespace iMESMainMenu

    ''' <summary>
    ''' A main-menu item that carries a Name, so that its text can be looked up as a resource key.
    ''' </summary>
    Public Class iMESMenuItem
        Inherits MenuItem

        Public Property Name() As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal text As String)
            MyBase.New(text)
            Me.Name = name
        End Sub

    End Class

End Namespace
