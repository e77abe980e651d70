' Stand-in for the MES application server's user service wsUSR.asmx: a user's function
' privileges, whether a function is under control, and the controls a user may always use.
<WebService(Namespace:="http://tempuri.org/MESSmartClient/wsUSR")>
Public Class wsUSR
    Inherits WebService

    ''' <summary>The system functions the user holds a privilege for.</summary>
    <WebMethod()>
    Public Function LoadUserPriv(ByVal InXml As String) As String
        Dim req As New MESRequest(InXml)
        Return Success("loaduserpriv", Query("UserPriv",
            "SELECT f.FunctionNo, f.FormName, f.FunctionKey, f.ExecutionFile, f.ControlPriv FROM SysFunction f" &
            " JOIN UserPriv p ON p.FunctionNo = f.FunctionNo WHERE Upper(p.UserNo) = Upper(@user) ORDER BY f.FunctionNo",
            "@user", req.Param("UserNo")))
    End Function

    ''' <summary>controlpriv: True when the user holds the function and its controls are managed.</summary>
    <WebMethod()>
    Public Function ChkUserFunctionControlPriv(ByVal InXml As String) As String
        Dim req As New MESRequest(InXml)
        Dim dt As DataTable = Query("ControlPriv",
            "SELECT f.ControlPriv FROM SysFunction f JOIN UserPriv p ON p.FunctionNo = f.FunctionNo" &
            " WHERE Upper(p.UserNo) = Upper(@user) AND f.FunctionNo = @fun",
            "@user", req.Param("UserNo"), "@fun", req.Param("FunctionNo"))
        Dim priv As Boolean = dt.Rows.Count > 0 AndAlso CLng(dt.Rows(0)(0)) <> 0
        Return Success("controlpriv", "ControlPriv", "Boolean", priv.ToString())
    End Function

    <WebMethod()>
    Public Function LoadUserFormUsableControl(ByVal InXml As String) As String
        Dim req As New MESRequest(InXml)
        Return Success("loaduserformusablecontrol", Query("UserFormUsableControl",
            "SELECT UserNo, FunctionNo, ControlName FROM UserUsableControl WHERE Upper(UserNo) = Upper(@user) AND FunctionNo = @fun",
            "@user", req.Param("UserNo"), "@fun", req.Param("FunctionNo")))
    End Function
End Class
