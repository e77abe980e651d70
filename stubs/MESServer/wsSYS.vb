' Stand-in for the MES application server's system service wsSYS.asmx: screen issue control,
' system functions and their controls, server times, active modules and the online help data
' (table map, form and table descriptions). Each method takes the request XML and answers
' with the reply XML; a few answer with a plain typed value for the typed client calls.
<WebService(Namespace:="http://tempuri.org/MESSmartClient/wsSYS")>
Public Class wsSYS
    Inherits WebService

    Private Const FunctionColumns As String = "SELECT FunctionNo, FormName, FunctionKey, ExecutionFile, ControlPriv FROM SysFunction"
    ' The rows of the asked form, in the asked module or, with none asked, in any.
    Private Const ModuleFormWhere As String = " WHERE (@module = '' OR Upper(ModuleNo) = Upper(@module)) AND Upper(FormName) = Upper(@form)"

    <WebMethod()>
    Public Function LoadIssueControlForm(ByVal InXml As String) As String
        Dim req As New MESRequest(InXml)
        Return Success("loadissuecontrolform", Query("IssueControlForm",
            "SELECT FormName, ControlName, EditFlag FROM IssueControl WHERE Upper(FormName) = Upper(@form)",
            "@form", req.Param("FormName")))
    End Function

    <WebMethod()>
    Public Function LoadSYSFunctionControl(ByVal InXml As String) As String
        Dim req As New MESRequest(InXml)
        Return Success("loadsysfunctioncontrol", Query("SysFunctionControl",
            "SELECT FunctionNo, ControlName, UpdateDBFlag FROM SysFunctionControl WHERE FunctionNo = @fun",
            "@fun", req.Param("FunctionNo")))
    End Function

    ''' <summary>The system functions; the condition of parameter/additional/condition is used as given.</summary>
    <WebMethod()>
    Public Function LoadSystemFunction(ByVal InXml As String) As String
        Return Success("loadsystemfunction", SystemFunctions(New MESRequest(InXml)))
    End Function

    Private Function SystemFunctions(ByVal req As MESRequest) As DataTable
        Dim condition As String = req.Condition()
        Return Query("SystemFunction", FunctionColumns & If(condition = "", "", " WHERE " & condition) & " ORDER BY FunctionNo")
    End Function

    <WebMethod()>
    Public Function GetAPServerTime(ByVal InXml As String) As String
        Return Success("apservertime", "APServerTime", "DateTime", FormatTime(Now))
    End Function

    <WebMethod()>
    Public Function GetDBServerTime(ByVal InXml As String) As String
        Dim dt As DataTable = Query("DBServerTime", "SELECT strftime('%Y/%m/%d %H:%M:%S', 'now', 'localtime') AS DBServerTime")
        Return Success("dbservertime", "DBServerTime", "DateTime", CStr(dt.Rows(0)(0)))
    End Function

    ''' <summary>ACTIVEMODULE: how many active modules have the asked number.</summary>
    <WebMethod()>
    Public Function LoadSysActiveModule(ByVal InXml As String) As String
        Dim req As New MESRequest(InXml)
        Return Success("loadsysactivemodule", ActiveModule(req.Param("ActiveModule")))
    End Function

    Private Function ActiveModule(ByVal moduleNo As String) As DataTable
        Return Query("SysActiveModule",
            "SELECT COUNT(*) AS ACTIVEMODULE FROM SysActiveModule WHERE Upper(ModuleNo) = Upper(@module) AND Active = 1",
            "@module", moduleNo)
    End Function

    <WebMethod()>
    Public Function LoadSystemTableMap(ByVal InXml As String) As String
        Dim req As New MESRequest(InXml)
        Return Success("systemtablemap", Query("SystemTableMap",
            "SELECT ModuleNo, FormName, ControlName, TableName FROM SystemTableMap" &
            ModuleFormWhere,
            "@module", req.Param("ModuleNo"), "@form", req.Param("FormName")))
    End Function

    <WebMethod()>
    Public Function LoadSystemFormDesc(ByVal InXml As String) As String
        Dim req As New MESRequest(InXml)
        Return Success("systemformdesc", Query("SystemFormDesc",
            "SELECT ModuleNo, FormName, ControlName, ItemName, Description_EN, Description_CHT, Description_CHS," &
            " AttachFile_EN, AttachFile_CHT, AttachFile_CHS FROM SystemFormDesc" &
            ModuleFormWhere,
            "@module", req.Param("ModuleNo"), "@form", req.Param("FormName")))
    End Function

    ''' <summary>The descriptions of the asked columns of a table, each row with Loaded = False.</summary>
    <WebMethod()>
    Public Function LoadTableDesc(ByVal InXml As String) As String
        Dim req As New MESRequest(InXml)
        Return Success("loadtabledesc", TableDesc(req.Param("TableName"), req.Values("ColumnName")))
    End Function

    Private Function TableDesc(ByVal tableName As String, ByVal columns As List(Of String)) As DataTable
        Dim args As New List(Of Object) From {"@table", tableName}
        For i As Integer = 0 To columns.Count - 1
            args.Add("@c" & i)
            args.Add(columns(i).ToUpperInvariant())
        Next
        Dim names As String = String.Join(", ", Enumerable.Range(0, columns.Count).Select(Function(i) "@c" & i))
        Dim dt As DataTable = Query("TableDesc",
            "SELECT TableName, ColumnName, Description_CHT, Description_EN, Description_CHS, DataType FROM TableDesc" &
            " WHERE Upper(TableName) = Upper(@table) AND Upper(ColumnName) IN (" & If(names = "", "''", names) & ")", args.ToArray())
        dt.Columns.Add("Loaded", GetType(Boolean)).DefaultValue = False
        For Each row As DataRow In dt.Rows
            row("Loaded") = False
        Next
        Return dt
    End Function

    ' ---- Methods with a typed answer, for clsKit's typed and buffer calls ----

    ''' <summary>The descriptions of the TableName/ColumnName rows of columns, returned in result.</summary>
    <WebMethod()>
    Public Function LoadTableDescByTable(ByVal InXml As String, ByVal columns As DataTable, ByRef result As DataTable) As String
        result = New DataTable("TableDesc")
        For Each t As DataRow In columns.DefaultView.ToTable(True, "TableName").Rows
            Dim names As List(Of String) = (From r As DataRow In columns.Rows Where CStr(r("TableName")) = CStr(t(0)) Select CStr(r("ColumnName"))).ToList()
            result.Merge(TableDesc(CStr(t(0)), names))
        Next
        Return Success("loadtabledescbytable", result.Copy())
    End Function

    ''' <summary>The zip of a form's help text (AttachFile_EN, _CHT or _CHS after the language mode).</summary>
    <WebMethod()>
    Public Function LoadFormAttachFile(ByVal InXml As String) As Byte()
        Dim req As New MESRequest(InXml)
        Dim dt As DataTable = Query("AttachFile",
            "SELECT " & AttachColumn(req) & " FROM SystemFormDesc WHERE Upper(FormName) = Upper(@form) AND Upper(ControlName) = Upper(@form)",
            "@form", req.Param("FormName"))
        If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)(0)) Then Throw New ApplicationException("No help file for form " & req.Param("FormName"))
        Return CType(dt.Rows(0)(0), Byte())
    End Function

    ''' <summary>Stores buffer as a form's help file for the request's language mode.</summary>
    <WebMethod()>
    Public Function SaveFormAttachFile(ByVal InXml As String, ByVal buffer As Byte()) As String
        Dim req As New MESRequest(InXml)
        Dim n As Integer = Execute("UPDATE SystemFormDesc SET " & AttachColumn(req) & " = @file WHERE Upper(FormName) = Upper(@form) AND Upper(ControlName) = Upper(@form)",
                                   "@file", buffer, "@form", req.Param("FormName"))
        Return Success("saveformattachfile", "Rows", "Integer", n.ToString())
    End Function

    Private Function AttachColumn(ByVal req As MESRequest) As String
        Select Case req.Identity("LanguageMode").ToUpperInvariant()
            Case "ZH-CHT" : Return "AttachFile_CHT"
            Case "ZH-CHS" : Return "AttachFile_CHS"
            Case Else : Return "AttachFile_EN"
        End Select
    End Function

    <WebMethod()>
    Public Function LoadSystemFunctionDataSet(ByVal InXml As String) As DataSet
        Dim ds As New DataSet()
        ds.Tables.Add(SystemFunctions(New MESRequest(InXml)))
        Return ds
    End Function

    <WebMethod()>
    Public Function GetAPServerDateTime() As DateTime
        Return Now
    End Function

    <WebMethod()>
    Public Function ChkActiveModule(ByVal InXml As String) As Boolean
        Return CLng(ActiveModule(New MESRequest(InXml).Param("ActiveModule")).Rows(0)(0)) > 0
    End Function
End Class
