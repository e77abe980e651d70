''' <summary>
''' Shared sentinel defaults mark unset values: -999 for integer, single and double, "Null" for
''' strings, and two fixed early dates; defNullInteger uses -9999, which differs from defInteger.
''' </summary>
Module modConstant
    Public MEMO As String
    Public Const defInteger As Integer = -999
    Public Const defString As String = "Null"
    Public Const defSingle As Single = -999.0
    Public Const defDouble As Double = -999.0
    Public ReadOnly defDateTime As DateTime = #12/31/1900#
    Public ReadOnly defNullDate As DateTime = #12/31/1910#
    Public Const strAddTagLabel As String = "extrabase"
    Public Const strAddTagName As String = "ExtraBase"
    Public Const defWinErrCode As String = "0000-899999"
    Public Const defNullInteger As Integer = -9999
End Module
