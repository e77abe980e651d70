Namespace iMESMainMenu

    ''' <summary>
    ''' A main-menu item that carries a Name, so that its text can be looked up as a resource key.
    ''' </summary>
    Public Class iMESMenuItem
        Inherits MenuItem

        Public Property Name() As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal strName As String, ByVal strText As String)
            MyBase.New(strText)
            Me.Name = strName
        End Sub

    End Class

End Namespace
