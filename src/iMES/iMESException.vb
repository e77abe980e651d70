Namespace iMESException

    ''' <summary>
    ''' A failure of the MES suite, carrying the suite's error code (for example "0000-202115")
    ''' beside its message.
    ''' </summary>
    Public Class MESException
        Inherits Exception

        Private ReadOnly mErrorCode As String

        Public Sub New(ByVal errorCode As String, ByVal message As String)
            MyBase.New(message)
            mErrorCode = errorCode
        End Sub

        Public ReadOnly Property ErrorCode() As String
            Get
                Return mErrorCode
            End Get
        End Property

    End Class

End Namespace
