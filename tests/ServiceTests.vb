Imports System.IO
Imports System.Xml
Imports Infragistics.Win.UltraWinEditors

''' <summary>Screen rights, server time and active modules, and every way of
''' calling the MES service, through clsKit against the running stand-in server (user ADMIN).</summary>
Public Class ServiceTests
    Implements IDisposable

    ' Screens named like the server data's forms (the server's IssueControl and SysFunction rows).
    Private Class QueryScreen
        Inherits frmBasisTemplat
        Public Sub New()
            MyBase.New(True)
            Name = "frmExampleQuery"
        End Sub
    End Class

    Private Class DefScreen
        Inherits frmDefTemplat
        Public Sub New()
            Name = "frmExampleDef"
        End Sub
    End Class

    ' The library finds the server through MESSeries.exe.config beside the runner.
    Private ReadOnly saved As String() = {clsGlobalVariables.gUserNo, clsGlobalVariables.gComputerName, clsGlobalVariables.gLanguageMode}

    Public Sub New()
        clsGlobalVariables.gUserNo = "ADMIN"
        clsGlobalVariables.gComputerName = "PC1"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        clsGlobalVariables.gUserNo = saved(0)
        clsGlobalVariables.gComputerName = saved(1)
        clsGlobalVariables.gLanguageMode = saved(2)
        clsGlobalVariables.dsControl = New DataSet()
        clsGlobalVariables.tblSysFunction = Nothing
    End Sub

    Private Const QueryControls As String = "btnQuery,txtSearchFieldValue,cboSearchFieldValue,cboSearchFieldName"

    ''' <summary>The controls of names (comma separated) that are disabled or read-only.</summary>
    Private Shared Function Locked(ByVal frm As Form, ByVal names As String) As String
        Return String.Join(",", names.Split(","c).Where(Function(n)
                                                             Dim c As Control = frm.Controls.Find(n, True)(0)
                                                             Return Not c.Enabled OrElse (TypeOf c Is UltraTextEditor AndAlso CType(c, UltraTextEditor).ReadOnly)
                                                         End Function))
    End Function

    ''' <summary>A request of the current user with String parameters given as name, value pairs.</summary>
    Private Shared Function Request(ByVal ParamArray nameValues() As String) As String
        Dim para As String = ""
        For i As Integer = 0 To nameValues.Length - 1 Step 2
            para &= clsKit.CombineXMLParameter(nameValues(i), "String", nameValues(i + 1), "")
        Next
        Return clsKit.CombineXMLRequest(clsKit.CombineXMLIdentity(clsGlobalVariables.gComputerName, clsGlobalVariables.gUserNo, clsKit.GetNow), para)
    End Function

    Private Shared Function Node(ByVal reply As String, ByVal name As String) As String
        Dim doc As New XmlDocument()
        doc.LoadXml(reply)
        Assert.True(clsKit.ChkExecutionSuccess(doc), reply)
        Return doc.SelectSingleNode("//" & name).InnerText
    End Function

    ''' <summary>The lines that the server logged for calls with LogOn by this user.</summary>
    Private Shared Function LogLines(ByVal user As String) As String()
        Dim file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/MESServer/bin/MESServer.log")
        Return IO.File.ReadAllLines(file).Where(Function(l) l.Contains(" user=" & user & " ")).ToArray()
    End Function

    <Fact>
    Public Sub ExeIssueControl()
        Using frm As New QueryScreen, def As New DefScreen
            clsKit.ExeIssueControl(0, frm)
            Assert.Equal("", Locked(frm, QueryControls))
            ' By form: the server's data leaves only the search field name locked.
            clsKit.ExeIssueControl(2, frm)
            Assert.Equal("cboSearchFieldName", Locked(frm, QueryControls))
            clsKit.ExeIssueControl(1, frm)
            Assert.Equal(QueryControls, Locked(frm, QueryControls))
            ' A form without rows is locked whole, all but Close.
            clsKit.ExeIssueControl(2, def)
            Assert.Equal("btnApply,btnConfirm,txtCreator", Locked(def, "btnApply,btnConfirm,btnClose,txtCreator"))
        End Using
    End Sub

    <Fact>
    Public Sub FailureReplyReachesDialogAndLocksScreen()
        ' The identity goes into the request unescaped: the server cannot read it and answers with a failure.
        clsGlobalVariables.gUserNo = "R&D"
        Using frm As New QueryScreen
            Dim shown As String = Nothing
            Dialogs.WithDialog(Function() clsKit.ExeIssueControl(2, frm) = 0, shown)
            Assert.StartsWith("0000-899999 : An error occurred while parsing EntityName", shown)
            Assert.Equal(QueryControls, Locked(frm, QueryControls))
        End Using
    End Sub

    <Fact>
    Public Sub ExeGroupControlPriv()
        Assert.True(clsKit.funChkUserFunctionControlPriv("EXP0002"))
        Assert.False(clsKit.funChkUserFunctionControlPriv("EXP0003"))
        Using frm As New DefScreen
            Const Buttons As String = "btnApply,btnConfirm,btnClose"
            ' Plain control: GUEST does not hold EXP0002, so the screen stays as it is.
            clsGlobalVariables.gUserNo = "GUEST"
            clsKit.ExeGroupControlPriv(frm, "EXP0002")
            Assert.Equal("", Locked(frm, Buttons))
            ' Advanced control: both buttons are under control, ADMIN may use btnConfirm.
            clsGlobalVariables.gUserNo = "ADMIN"
            clsKit.ExeGroupControlPriv(frm, "EXP0002")
            Assert.Equal("btnApply", Locked(frm, Buttons))
            ' Another user's usable controls: none.
            clsKit.ExeGroupControlPriv(frm, "EXP0002", "GUEST")
            Assert.Equal("btnApply,btnConfirm", Locked(frm, Buttons))
            clsKit.ExeGroupControlPriv(frm, "EXP0002")
            ' The usable controls cannot be read (the user goes unescaped into the request): its
            ' failure alone is shown, and the function's rules still apply.
            Dim shown As String = Nothing
            Dialogs.WithDialog(Function()
                                   clsKit.ExeGroupControlPriv(frm, "EXP0002", "R&D")
                                   Return True
                               End Function, shown)
            Assert.StartsWith("0000-899999 : An error occurred while parsing EntityName", shown)
            Assert.Equal("btnApply,btnConfirm", Locked(frm, Buttons))
            ' The functions found by the forms' names, the query screen's first.
            Using query As New QueryScreen
                clsKit.ExeGroupControlPriv(query, "Null")
            End Using
            clsKit.ExeGroupControlPriv(frm, "Null")
            Assert.Equal("btnApply", Locked(frm, Buttons))
        End Using
    End Sub

    <Fact>
    Public Sub ServerTimeAndActiveModule()
        Assert.InRange(clsKit.funGetAPServerTime(), Now.AddMinutes(-1), Now.AddMinutes(1))
        Assert.InRange(clsKit.funGetDBServerTime(), Now.AddMinutes(-1), Now.AddMinutes(1))
        Assert.True(clsKit.funIdetiryActiveModule("SYS"))
        Assert.False(clsKit.funIdetiryActiveModule("RPT"))
    End Sub

    <Fact>
    Public Sub XmlStringVariants()
        ' A user of its own, to find this test's lines in the server's log.
        Dim user As String = "U" & Now.Ticks
        clsGlobalVariables.gUserNo = user
        Assert.InRange(CDate(Node(clsKit.InvokeSrv("wsSYS.GetAPServerTime"), "value")), Now.AddMinutes(-1), Now.AddMinutes(1))
        Assert.Equal("1", Node(clsKit.InvokeSrv("wsSYS.LoadSysActiveModule", Request("ActiveModule", "SYS")), "ACTIVEMODULE"))
        Assert.Equal("0", Node(clsKit.InvokeSrv("wsSYS.LoadSysActiveModule", Request("ActiveModule", "RPT"), LogOn:=True), "ACTIVEMODULE"))
        Assert.Equal("1", Node(clsKit.InvokeSrv("wsSYS.LoadSysActiveModule", New Object() {Request("ActiveModule", "WIP")}, LogOn:=True), "ACTIVEMODULE"))
        Assert.Equal(2, LogLines(user).Count(Function(l) l.Contains(" method=wsSYS.LoadSysActiveModule ")))
    End Sub

    <Fact>
    Public Sub TableAndDataSetVariants()
        Dim dt As DataTable = Nothing
        Node(clsKit.InvokeSrv("wsUSR.LoadUserPriv", Request("UserNo", "ADMIN"), dt), "loaduserpriv")
        Assert.Equal({"EXP0001", "EXP0002"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("FunctionNo").ToString()))
        Dim ds As DataSet = Nothing
        Node(clsKit.InvokeSrv("wsSYS.LoadIssueControlForm", Request("FormName", "frmExampleQuery"), ds), "loadissuecontrolform")
        Assert.Equal("cboSearchFieldName", ds.Tables(0).Select("EditFlag = 0")(0)("ControlName"))
        ' A table among the parameters, and one back.
        Dim columns As New DataTable("Columns")
        columns.Columns.Add("TableName") : columns.Columns.Add("ColumnName")
        columns.Rows.Add("PART", "PART_NO") : columns.Rows.Add("PART", "STATUS")
        Dim result As DataTable = Nothing
        Node(clsKit.InvokeSrv_DataTableParameter("wsSYS.LoadTableDescByTable", New Object() {Request(), columns}, result), "loadtabledescbytable")
        Assert.Equal("Part number", result.Select("ColumnName = 'PART_NO'")(0)("Description_EN"))
        Assert.Equal(2, result.Rows.Count)
    End Sub

    <Fact>
    Public Sub AsyncVariants()
        Dim ar As IAsyncResult = clsKit.BeginInvokeSrv("wsSYS.LoadSysActiveModule", Request("ActiveModule", "SYS"))
        Assert.Equal("1", Node(clsKit.EndInvokeSrv(ar), "ACTIVEMODULE"))
        Dim ds As DataSet = Nothing
        ar = clsKit.BeginInvokeSrv("wsUSR.LoadUserPriv", Request("UserNo", "ADMIN"), ds)
        Node(clsKit.EndInvokeSrv(ar, ds), "loaduserpriv")
        Assert.Equal(2, ds.Tables(0).Rows.Count)
        ' The handler may be called on a pool thread or through this thread's message loop.
        Dim reply As String = Nothing
        clsKit.invokeSrv_Async("wsSYS.LoadSysActiveModule", Request("ActiveModule", "WIP"), handler:=Sub(sender, e) reply = CStr(e.Result))
        Dim until As Date = Now.AddSeconds(20)
        While reply Is Nothing AndAlso Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.Equal("1", Node(reply, "ACTIVEMODULE"))
    End Sub

    <Fact>
    Public Sub TypedVariants()
        ' A Byte() buffer goes with the XML (the server stores it as a form's help file) and comes back from invokeSrvByte.
        clsGlobalVariables.gLanguageMode = "zh-CHS"
        Dim req As String = Request("FormName", "FRMEXAMPLEDEF")
        Dim file As Byte() = {80, 75, 3, 4}
        Assert.Equal("1", Node(clsKit.InvokeSrv("wsSYS.SaveFormAttachFile", req, file), "value"))
        Assert.Equal(file, clsKit.invokeSrvByte("wsSYS.LoadFormAttachFile", New Object() {req}))
        Assert.Equal("1", Node(clsKit.InvokeSrv("wsSYS.SaveFormAttachFile", req, CType(Nothing, Byte()), LogOn:=True), "value"))
        ' A failure reply in place of the bytes becomes an MESException with the server's code.
        Dim ex As iMESException.MESException = Assert.Throws(Of iMESException.MESException)(Function() clsKit.invokeSrvByte("wsSYS.LoadFormAttachFile", New Object() {req}))
        Assert.Equal("0000-899999", ex.ErrorCode)
        Assert.Equal("No help file for form FRMEXAMPLEDEF", ex.Message)
        ' The condition of the request's additional part picks the functions.
        Dim rpt As String = clsKit.CombineXMLRequest(clsKit.CombineXMLIdentity("PC1", "ADMIN", clsKit.GetNow), clsKit.CombineXMLAdditional(clsKit.CombineAddXML_Condition("ModuleNo = 'RPT'")))
        Assert.Equal({"EXR-01"}, clsKit.invokeSrvDataSet("wsSYS.LoadSystemFunctionDataSet", New Object() {rpt}).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("FunctionKey").ToString()))
        Assert.InRange(clsKit.invokeSrvDateTime("wsSYS.GetAPServerDateTime", Nothing), Now.AddMinutes(-1), Now.AddMinutes(1))
        Assert.True(clsKit.invokeSrvBoolean("wsSYS.ChkActiveModule", New Object() {Request("ActiveModule", "WIP")}))
    End Sub

    <Fact>
    Public Sub ModuleAndSession()
        Dim user As String = "U" & Now.Ticks
        clsGlobalVariables.gUserNo = user
        Assert.Equal("1", Node(clsKit.invokeSrv_Session("wsSYS.LoadSysActiveModule", Request("ActiveModule", "SYS")), "ACTIVEMODULE"))
        Assert.Equal("1", Node(clsKit.InvokeSrv_Module("wsSYS.LoadSysActiveModule", Request("ActiveModule", "SYS"), COM_Kit.wsInvoke._enuInvokeType._Edit, {"PART_NO", "STATUS"}, LogOn:=True), "ACTIVEMODULE"))
        Dim ds As DataSet = Nothing
        Node(clsKit.InvokeSrv_Module("wsUSR.LoadUserPriv", Request("UserNo", "ADMIN"), ds, LogOn:=True), "loaduserpriv")
        Assert.Equal(2, ds.Tables(0).Rows.Count)
        ' Without LogOn nothing is logged.
        clsKit.InvokeSrv_Module("wsSYS.LoadSysActiveModule", Request("ActiveModule", "SYS"), COM_Kit.wsInvoke._enuInvokeType._Add, {"X"})
        Dim lines As String() = LogLines(user)
        Assert.Equal(2, lines.Length)
        Assert.EndsWith(" method=wsSYS.LoadSysActiveModule type=_Edit keys=PART_NO,STATUS", lines(0))
        Assert.EndsWith(" method=wsUSR.LoadUserPriv type=_Load keys=", lines(1))
    End Sub

End Class
