' Shared helpers of clsKit for calling web services, loading assemblies, marking DataTable rows,
' looking up function keys and resource strings, and asking the server whether a module is active.
' Services are reached in two ways: by compiling a proxy at runtime from the service's WSDL, or
' through the wsInvoke proxy with a localized URL. The nested clsOnlineHelp installs one keyboard
' hook on the UI thread when a form is attached and removes it when an attached form closes. Its
' shared helpers walk control trees and turn nested tab indices into one sortable number.
Imports System.Net
Imports System.Web
Imports System.Web.Services.Description
Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports System.Xml
Imports iMESException
Imports COM_Kit.wsInvoke
Imports iMESExceptionManager.ExceptionManager
Imports System.Net.Mail
Imports System.Data.OleDb
Imports iMESWinFormUserControl
Imports Infragistics.Win.UltraWinTree
Imports iMESMainMenu
Imports System.Deployment.Application
Imports System.Text
Partial Public Class clsKit

    ''' <summary>
    ''' Downloads the WSDL, imports it into a CodeDom unit, compiles that unit in memory with the VB
    ''' compiler, creates the type named by funGetClassName(url), and calls its invokeSrv or
    ''' invokeSrv_EnableLog method by reflection. This whole download and compile runs again on
    ''' every call. The result comes back as a String, or as Nothing when the called method returns
    ''' some other type.
    ''' </summary>
    Public Shared Function invokeSrv_Direct(ByVal url As String, ByVal Method As String, ByVal InXml As String, Optional ByVal PerformanceLog As Boolean = False) As String
        Dim retStr As String = ""
        Dim retVal As Object = Nothing
        Dim objName As String = ""

        Try
            objName = funGetClassName(url)

            Dim objSchema As System.Web.Services.Description.ServiceDescription
            ' The Using block disposes both the stream and the WebClient once the description has
            ' been parsed.
            Using objWClient As New Net.WebClient, reader As System.IO.Stream = objWClient.OpenRead(url & "?WSDL")
                objSchema = System.Web.Services.Description.ServiceDescription.Read(reader)
            End Using

            Dim objImporter As New System.Web.Services.Description.ServiceDescriptionImporter
            objImporter.AddServiceDescription(objSchema, "", "")

            Dim objNamespace As New System.CodeDom.CodeNamespace
            Dim objCompileUnit As New CodeDom.CodeCompileUnit
            objCompileUnit.Namespaces.Add(objNamespace)
            ' The CodeNamespace has no name, so the generated proxy classes sit in the global
            ' namespace and the bare class name from funGetClassName can find them.
            objImporter.Import(objNamespace, objCompileUnit)

            Dim objParas As New CompilerParameters
            objParas.GenerateExecutable = False
            ' The assembly is kept in memory only and no file is written.
            objParas.GenerateInMemory = True
            objParas.ReferencedAssemblies.Add("System.dll") '在編譯期間參照且會加到產生的檔案。
            objParas.ReferencedAssemblies.Add("System.XML.dll") '在編譯期間參照且會加到產生的檔案。
            objParas.ReferencedAssemblies.Add("System.Web.Services.dll") '在編譯期間參照且會加到產生的檔案。
            objParas.ReferencedAssemblies.Add("System.Data.dll") '在編譯期間參照且會加到產生的檔案。

            Dim objCom As VBCodeProvider
            Dim objResults As CompilerResults
            objCom = New VBCodeProvider
            objResults = objCom.CompileAssemblyFromDom(objParas, objCompileUnit)

            ' All compiler errors are joined, one per line, into a single exception message, so
            ' the caller sees every error at once.
            If objResults.Errors.HasErrors Then
                Dim strb As New StringBuilder
                For Each err As CompilerError In objResults.Errors
                    strb.Append(err.ToString)
                    strb.Append(Environment.NewLine)
                Next

                Throw New Exception(strb.ToString)
            End If

            Dim objAssembly As Reflection.Assembly

            objAssembly = objResults.CompiledAssembly
            ' The lookup ignores case and throws if the type is absent, because throwOnError is
            ' True.
            Dim objType As Type = objAssembly.GetType(objName, True, True)
            Dim obj As Object = Activator.CreateInstance(objType)

            Dim minfo As System.Reflection.MethodInfo = Nothing
            Dim MethodStr As String = ""

            If PerformanceLog Then
                MethodStr = "invokeSrv_EnableLog"
            Else
                MethodStr = "invokeSrv"
            End If

            ' The method is chosen by name alone, so the log variant takes a third Boolean
            ' argument and the plain one takes two.
            minfo = objType.GetMethod(MethodStr)

            Dim oPara() As Object

            Try

                ' The request XML goes in a one-element array that becomes the second argument of
                ' the proxy method, after the service method name.
                oPara = {InXml}

                If PerformanceLog Then
                    retVal = minfo.Invoke(obj, New Object() {Method, oPara, PerformanceLog})
                Else
                    retVal = minfo.Invoke(obj, New Object() {Method, oPara})
                End If

            Catch ex As Exception
                ' Reflection wraps anything the called method throws in a
                ' TargetInvocationException, so the inner message is preferred because it carries
                ' the real cause.
                Throw New Exception("InvokeSrv Fail!" & vbCrLf & url & vbCrLf & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message))
            End Try

            retStr = TryCast(retVal, String)
        Catch ex As Exception

            ' A plain Throw keeps the original stack trace.
            Throw
        End Try

        Return retStr
    End Function


    ''' <summary>
    ''' Calls the wsInvoke proxy's invokeSrv_Module after rewriting its URL with LocalizeWebService,
    ''' whose result depends on Customize. Decompression is enabled, so compressed responses are
    ''' accepted. The request XML is sent as a one-element object array, and the proxy is disposed
    ''' when the Using block exits, including on Return.
    ''' </summary>
    Public Shared Function InvokeSrv_Module(ByVal Method As String, ByVal InXml As String,
                                    Optional ByVal pInvokeType As _enuInvokeType = _enuInvokeType._Load,
                                    Optional ByVal LogKeyFields() As String = Nothing,
                                    Optional ByVal Customize As Boolean = False,
                                    Optional ByVal TimeOut As Int32 = defInteger,
                                    Optional ByVal LogOn As Boolean = False) As String
        Try
            '----Parameter control----
            Using ws As New wsInvoke.wsInvoke

                ws.Url = LocalizeWebService(ws.Url.ToString, Customize)

                ws.EnableDecompression = True

                ' defInteger means keep the proxy's default timeout. Any other value, in milliseconds,
                ' replaces it.
                If TimeOut <> defInteger Then ws.Timeout = TimeOut

                Return ws.invokeSrv_Module(Method, New Object() {InXml}, pInvokeType, LogKeyFields, LogOn)

            End Using

        Catch ex As Exception
            Throw

        End Try

    End Function


    ''' <summary>
    ''' Does the same setup as the other overload, but calls invokeSrv_Module_DataSet. That call can
    ''' fill pDataSet by reference as well as return the response string.
    ''' </summary>
    Public Shared Function InvokeSrv_Module(ByVal Method As String, ByVal InXml As String, ByRef pDataSet As DataSet,
                                    Optional ByVal pInvokeType As _enuInvokeType = _enuInvokeType._Load,
                                    Optional ByVal LogKeyFields() As String = Nothing,
                                    Optional ByVal Customize As Boolean = False,
                                    Optional ByVal TimeOut As Int32 = defInteger,
                                    Optional ByVal LogOn As Boolean = False) As String
        Try
            '----Parameter control----
            Using ws As New wsInvoke.wsInvoke

                ws.Url = LocalizeWebService(ws.Url.ToString, Customize)

                ws.EnableDecompression = True

                If TimeOut <> defInteger Then ws.Timeout = TimeOut

                Return ws.invokeSrv_Module_DataSet(Method, New Object() {InXml}, pInvokeType, LogKeyFields, LogOn, pDataSet)

            End Using

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Resolves pFileName against the application's base directory, or, when ClickOnce-deployed,
    ''' against the deployment root, then loads it with Assembly.LoadFrom. Every failure shows a
    ''' dialog and returns Nothing instead of throwing, so callers must check for Nothing.
    ''' </summary>
    Public Shared Function LoadAssembly(ByVal pFileName As String) As Reflection.Assembly

        Dim strLocation As String = AppDomain.CurrentDomain.BaseDirectory()

        Try
            If ApplicationDeployment.IsNetworkDeployed Then
                ' ActivationUri is preferred, and UpdateLocation is used when the application was
                ' not activated through a URI.
                Dim deployUri As Uri = CType(IIf(ApplicationDeployment.CurrentDeployment.ActivationUri Is Nothing, ApplicationDeployment.CurrentDeployment.UpdateLocation, ApplicationDeployment.CurrentDeployment.ActivationUri), Uri)
                ' Removes the manifest path so the file resolves beside it, e.g.
                ' "<root>/ClickOnce/MESSeries.application" becomes "<root>", and the file is then
                ' loaded from "<root>/pFileName".
                strLocation = deployUri.ToString.Replace("/ClickOnce/MESSeries.application", "")
            End If

            Dim assemblyPath As String = strLocation & "/" & pFileName

            ' A missing local file raises MESException with that code and the path, which the
            ' first Catch turns into a dialog.
            If Not funCheckFileExist(assemblyPath) Then
                Throw New MESException("0000-202115", assemblyPath)
            End If

            Return System.Reflection.Assembly.LoadFrom(assemblyPath)
        Catch ex As MESException
            Call iMESShowDialog(ex.ErrorCode, "Load Assembly Fail!" & vbCrLf & ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return Nothing
        Catch ex As Exception
            Call iMESShowDialog(defWinErrCode, "Load Assembly Fail!" & vbCrLf & ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return Nothing
        End Try

    End Function

    'Check file existence
    Private Shared Function funCheckFileExist(ByVal strFilePath As String) As Boolean
        ' For network-deployed or http-launched applications the path is a URL, which File.Exists
        ' cannot check, so True is returned and LoadFrom is left to fail.
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed OrElse System.Windows.Forms.Application.ExecutablePath.ToLower.StartsWith("http") Then
        Else
            If Not System.IO.File.Exists(strFilePath) Then Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Ensures a Boolean "Select" column with default False exists, then sets Select to True on
    ''' each row whose ColumnName value, as a string, exactly equals any entry of strtemp. For
    ''' example, strtemp {"A","C"} over rows A, B, C marks A and C. Rows already True stay True, and
    ''' nothing is marked when ColumnName is absent.
    ''' </summary>
    Public Shared Sub funCOMSearch_Multi_select(ByVal ColumnName As String, ByVal strtemp() As String, ByRef dttemp As DataTable)
        Dim i As Integer
        Dim DataRows As DataRow
        If Not dttemp.Columns.Contains("Select") Then
            Dim dlHasColumnName As New DataColumn
            dlHasColumnName.ColumnName = "Select"
            dlHasColumnName.DataType = System.Type.GetType("System.Boolean")
            dlHasColumnName.DefaultValue = False
            dttemp.Columns.Add(dlHasColumnName)
        End If
        ' Commits the added column and any pending changes, so only the selections made below
        ' count as this call's edits.
        dttemp.AcceptChanges()
        For i = 0 To strtemp.Length - 1
            If dttemp.Columns.Contains(ColumnName) Then
                For Each DataRows In dttemp.Rows
                    If DataRows(ColumnName).ToString = strtemp(i) Then
                        DataRows.BeginEdit()
                        DataRows("Select") = True
                    End If
                Next
            End If
        Next
        ' AcceptChanges ends the edits opened by BeginEdit and commits them, leaving every row
        ' Unchanged.
        dttemp.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Returns the name that ChgTranslateName gives for the number in "en", followed by the row's
    ''' FunctionKey in parentheses, e.g. "Name(F5)". It returns "" when gSYSFunctionTable is not
    ''' loaded or has no matching row.
    ''' </summary>
    Public Shared Function funGetFunctionKey(ByVal FucntionNo As String) As String
        Dim DataRows() As DataRow
        Dim FunctionKey As String = ""
        If gSYSFunctionTable IsNot Nothing Then
            ' Single quotes are doubled so the number cannot break the Select filter expression.
            DataRows = gSYSFunctionTable.Select("FunctionNo = '" & Replace(FucntionNo, "'", "''") & "'")
            If DataRows.Length > 0 Then
                FunctionKey = ChgTranslateName(FucntionNo, "en") & "(" & DataRows(0).Item("FunctionKey") & ")"
            Else
            End If
        Else
        End If

        Return FunctionKey
    End Function

    ''' <summary>
    ''' Sends the module name to wsSYS.LoadSysActiveModule inside a request built from the identity
    ''' and one parameter. On success it loads the returned schema and data into a DataSet and
    ''' returns True only when the first row's ACTIVEMODULE is greater than 0. A failed execution,
    ''' an empty value, a missing table or no rows all give False.
    ''' </summary>
    Public Shared Function funIdetiryActiveModule(ByVal ActiveModule As String) As Boolean
        Dim RtnFlag As Boolean = False

        Dim RtnValue As String
        Dim xmld As New XmlDocument
        Dim strschema, strvalue As String
        Dim sr As System.IO.StringReader
        Dim Req, Para, strRequest, strResponse As String
        Try
            Req = CombineXMLIdentity(gComputerName, gUserNo, GetNow)

            Para = CombineXMLParameter("activemodule", "ActiveModule", "String", CInput(ActiveModule), "")

            strRequest = CombineXMLRequest(Req, Para)

            strResponse = InvokeSrv("wsSYS.LoadSysActiveModule", strRequest)

            xmld.LoadXml(strResponse)

            If ChkExecutionSuccess(xmld) = True Then
                Dim ds As DataSet = New DataSet
                Try
                    ' The "name" element gives the name of the table to read from the DataSet. If
                    ' any element on this path is missing, an exception is raised and rethrown.
                    RtnValue = xmld.GetElementsByTagName("returnvalue").Item(0).SelectNodes("loadsysactivemodule").Item(0).SelectNodes("name").Item(0).InnerXml
                    strschema = xmld.DocumentElement.GetElementsByTagName("loadsysactivemodule").Item(0).SelectNodes("schema").Item(0).InnerXml
                    ' The schema is read before the data so that column types come from it rather
                    ' than being inferred from the XML.
                    If Not strschema = "" Then
                        sr = New System.IO.StringReader(strschema)
                        ds.ReadXmlSchema(sr)
                        sr.Close()
                    End If
                    strvalue = xmld.DocumentElement.GetElementsByTagName("loadsysactivemodule").Item(0).SelectNodes("value").Item(0).InnerXml
                    If Not strvalue = "" Then
                        sr = New System.IO.StringReader(strvalue)
                        ds.ReadXml(sr)
                        sr.Close()
                        If Not ds.Tables(RtnValue) Is Nothing Then
                            If Not ds.Tables(RtnValue).Rows.Count.Equals(0) Then
                                ' The column value is compared with 0 through late-bound
                                ' conversion.
                                If ds.Tables(RtnValue).Rows(0)("ACTIVEMODULE") > 0 Then
                                    RtnFlag = True
                                End If
                            End If
                        End If
                    End If
                Finally
                    If Not ds Is Nothing Then
                        ds.Dispose()
                    End If
                End Try
            Else

            End If
        Catch ex As Exception
            Throw
        Finally
            xmld = Nothing
        End Try

        Return RtnFlag
    End Function


    Public Shared Function GetGlobalResourceDictionary_Once(ByVal pLanguageMode As String) As Dictionary(Of String, String)
        Return ResourceFileHanlder.GetGlobalResourceDictionary_Once(pLanguageMode)
    End Function


    ''' <summary>
    ''' Returns the dictionary's value for PairKey, or PairKey itself when the key is missing or
    ''' maps to an empty string. For example, a missing "Save" returns "Save". A dictionary that is
    ''' Nothing raises an exception, which is rethrown.
    ''' </summary>
    Public Shared Function GetResValueOnce(ByVal PairKey As String, ByVal ResourceDictionaryOnce As Dictionary(Of String, String), Optional ByVal pLanguageMode As String = "en") As String
        Dim retValue As String
        retValue = PairKey
        Try
            If ResourceDictionaryOnce.ContainsKey(PairKey) Then
                If Not String.IsNullOrEmpty(ResourceDictionaryOnce(PairKey)) Then retValue = ResourceDictionaryOnce(PairKey)
            End If
        Catch ex As Exception
            Throw
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Holds one parameter's type, value and description as strings.
    ''' </summary>
    Public Structure _SingleParameter
        Dim DataType As String
        Dim ParaValue As String
        Dim ParaDesc As String

        Sub New(ByVal pType As String, ByVal pValue As String, ByVal pDesc As String)
            Me.DataType = pType
            Me.ParaValue = pValue
            Me.ParaDesc = pDesc
        End Sub

    End Structure

    Partial Public Class clsOnlineHelp
        ''' <summary>
        ''' WH_KEYBOARD is the thread-level keyboard hook type that funSetWindowsHook installs.
        ''' </summary>
        Private Const WH_KEYBOARD = 2
        Private Const WH_KEYBOARD_LL = 13

        ''' <summary>
        ''' The delegate is kept in a field so the garbage collector cannot reclaim it while user32
        ''' still holds the callback.
        ''' </summary>
        Private m_KbdHookProc As HookProc


        Public Declare Auto Function SetWindowsHookEx Lib "user32.dll" Alias "SetWindowsHookEx" (ByVal idHook As Integer, ByVal lpfn As HookProc, ByVal hInstance As System.IntPtr, ByVal threadId As Integer) As Integer

        Public Declare Auto Function UnhookWindowsHookEx Lib "user32.dll" Alias "UnhookWindowsHookEx" (ByVal idHook As Integer) As Boolean

        Public Declare Auto Function CallNextHookEx Lib "user32.dll" Alias "CallNextHookEx" (ByVal idHook As Integer, ByVal nCode As Integer, ByVal wParam As System.IntPtr, ByVal lParam As System.IntPtr) As Integer

        <System.Runtime.InteropServices.DllImport("kernel32.dll")> Private Shared Function GetCurrentThreadId() As Integer
        End Function

        <System.Runtime.InteropServices.DllImport("kernel32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> Private Shared Function GetModuleHandle(ByVal lpModuleName As String) As System.IntPtr
        End Function

        <System.Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True)> Private Shared Function GetActiveWindow() As System.IntPtr
        End Function

        ''' <summary>
        ''' The hook handle is shared by all instances, and 0 means no hook is installed. Only one
        ''' hook exists at a time, whichever instance installed it.
        ''' </summary>
        Private Shared m_HookHandle As Int32 = 0


        Public Sub New()

        End Sub

        Public Sub AddEventToForm(ByVal objForm As Form)
            Try
                'add event
                funSetWindowsHook()
                ' Each attached form removes the shared hook when it closes. Exceptions here are
                ' swallowed, so AddEventToForm never throws.
                AddHandler objForm.FormClosing, AddressOf Me.funUnhookWindowsHook
            Catch ex As Exception

            End Try

        End Sub

        Private Sub funSetWindowsHook()
            Try
                If m_HookHandle = 0 Then
                    m_KbdHookProc = New HookProc(AddressOf KeyboardHookProc)
                    ' A module handle of zero together with the current thread's id installs a
                    ' hook for this UI thread only.
                    m_HookHandle = clsKit.clsOnlineHelp.SetWindowsHookEx(clsKit.clsOnlineHelp.WH_KEYBOARD, m_KbdHookProc, IntPtr.Zero, clsKit.clsOnlineHelp.GetCurrentThreadId())
                    If (m_HookHandle = 0) Then
                        MessageBox.Show("呼叫 SetWindowsHookEx 失敗!")
                    End If
                End If
            Catch ex As Exception

            End Try

        End Sub

        Private Sub funUnhookWindowsHook(ByVal sender As Object, ByVal e As EventArgs)

            Try
                If (m_HookHandle <> 0) Then

                    Dim retKeybd As Boolean = clsKit.clsOnlineHelp.UnhookWindowsHookEx(m_HookHandle)

                    If (Not retKeybd) Then
                        MessageBox.Show("呼叫 UnhookWindowsHookEx 失敗!")
                    End If

                    ' Resetting to 0 lets a later AddEventToForm install the hook again.
                    m_HookHandle = 0
                End If
            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Creates the control-listing table with its fixed columns when given Nothing. Otherwise
        ''' it clears the rows and keeps the existing columns. ControlTabIndex is later filled from
        ''' TempTabIndex by ExeCalculateTabIndex.
        ''' </summary>
        Private Shared Function funCreateTable(ByVal dtTemp As DataTable, ByVal TableName As String) As DataTable

            If dtTemp Is Nothing Then
                dtTemp = New DataTable(TableName)
                dtTemp.Columns.Add("ControlName", GetType(String))
                dtTemp.Columns.Add("ControlCaption", GetType(String))
                dtTemp.Columns.Add("TempOrder", GetType(Integer))
                dtTemp.Columns.Add("ControlOrder", GetType(Integer))
                dtTemp.Columns.Add("TempTabIndex", GetType(String))
                dtTemp.Columns.Add("ControlTabIndex", GetType(Double))
                dtTemp.Columns.Add("TabPageName", GetType(String))
                dtTemp.Columns.Add("ControlVisible", GetType(Boolean))
                dtTemp.Columns.Add("IsDividing", GetType(Boolean))
            Else
                dtTemp.Clear()
            End If

            Return dtTemp

        End Function


        ''' <summary>
        ''' Adds every descendant of Cctl depth-first, each parent before its own children. Cctl
        ''' itself is not added.
        ''' </summary>
        Private Shared Sub FindSubControl(ByVal Cctl As Control, ByRef colCtls As Collection)

            Dim Sctl As Control

            For Each Sctl In Cctl.Controls
                colCtls.Add(Sctl)

                If Sctl.HasChildren Then
                    FindSubControl(Sctl, colCtls)
                End If
            Next

        End Sub


        ''' <summary>
        ''' Recurses before adding, so the collection runs from the outermost ancestor below the
        ''' Form down to ctl itself.
        ''' </summary>
        Private Shared Sub FindParentControl(ByVal ctl As Control, ByRef colCtl As Collection)

            If ctl.Parent IsNot Nothing AndAlso Not (TypeOf ctl.Parent Is Form) Then
                FindParentControl(ctl.Parent, colCtl)
                colCtl.Add(ctl)
            Else
                colCtl.Add(ctl)
            End If

        End Sub


        ''' <summary>
        ''' Appends TabIndex values from the outermost non-Form ancestor down to ctl and returns
        ''' them comma-joined. For example, a textbox with TabIndex 5 in a panel with 2 gives "2,5".
        ''' Entries already in aryTemp are included.
        ''' </summary>
        Private Shared Function FindTabIndex(ByVal ctl As Control, ByVal aryTemp As ArrayList) As String

            If ctl.Parent IsNot Nothing AndAlso Not (TypeOf ctl.Parent Is Form) Then
                FindTabIndex(ctl.Parent, aryTemp)
                aryTemp.Add(ctl.TabIndex)
            Else
                aryTemp.Add(ctl.TabIndex)
            End If

            Dim sTabIndex As String = ""

            For i As Integer = 0 To aryTemp.Count - 1
                sTabIndex += aryTemp(i) & ","
            Next

            ' Drops the trailing comma. The list always has at least ctl's own entry, so the
            ' string is never empty here.
            sTabIndex = sTabIndex.Substring(0, sTabIndex.Length - 1)

            Return sTabIndex

        End Function


        ''' <summary>
        ''' Reads row 0 first, so the table must have at least one row. The first pass finds the
        ''' deepest path length, aryCount. The second pass gives each level two decimal digits, with
        ''' the outermost level weighted highest, which makes numeric order follow nesting.
        ''' </summary>
        Private Shared Function ExeCalculateTabIndex(ByVal dtTemp As DataTable) As DataTable

            Dim Tabarray() As String = dtTemp.Rows(0)("TempTabIndex").ToString.Split(",")
            Dim aryCount As Integer = Tabarray.Length

            Dim count1, Count2, Count3 As Integer

            For count1 = 0 To dtTemp.Rows.Count - 1
                Tabarray = dtTemp.Rows(count1)("TempTabIndex").ToString.Split(",")
                If Tabarray.Length > aryCount Then aryCount = Tabarray.Length
            Next

            For count1 = 0 To dtTemp.Rows.Count - 1
                Tabarray = dtTemp.Rows(count1)("TempTabIndex").ToString.Split(",")
                Dim TabOrder As Double = 0
                Count2 = 0
                For Count3 = aryCount - 1 To 0 Step -1
                    If Count2 <= aryCount - 1 Then

                        ' With aryCount 3, "2,5" gives 2*10^4 + 5*10^2 = 20500 and "2,5,1" gives
                        ' 20501, so a container sorts just before its children. Order holds only
                        ' while each tab index stays between 0 and 99.
                        TabOrder = TabOrder + CDbl(Tabarray(Count2)) * (10 ^ (2 * Count3))
                    Else
                        Exit For
                    End If
                    Count2 = Count2 + 1
                    ' Stops once this row's own path is used up, leaving the lower digits at zero
                    ' for shorter paths.
                    If Tabarray.Length = Count2 Then Exit For
                Next
                dtTemp.Rows(count1)("ControlTabIndex") = TabOrder
            Next

            Return dtTemp

        End Function

    End Class


End Class
