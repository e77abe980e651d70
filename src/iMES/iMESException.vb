Namespace iMESException

    ''' <summary>
    ''' A failure of the MES suite, carrying the suite's error code (for example "0000-202115")
    ''' beside its message.
    ''' </summary>
    Public Class MESException
        Inherits Exception

        Private ReadOnly mstrErrorCode As String

        Public Sub New(ByVal strErrorCode As String, ByVal strMessage As String)
            MyBase.New(strMessage)
            mstrErrorCode = strErrorCode
        End Sub

        Public ReadOnly Property ErrorCode() As String
            Get
                Return mstrErrorCode
            End Get
        End Property

    End Class

End Namespace
