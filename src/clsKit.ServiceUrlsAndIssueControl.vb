' Provides shared helpers for three jobs: pointing web service URLs at configured hosts, locking
' or unlocking a form's controls from per-form permission rows, and building a localized error
' message. URL rewriting splits the URL on "/" and rebuilds it with a host taken from
' MESSeries.exe.config or from a value cached in clsGlobalVariables, switching to https when
' gEnableSSL is set. ExeIssueControl gathers a form's named controls and either locks them all
' through funIssueControl_ReadOnly or hands them to funIssueControl. funIssueControl loads
' permission rows through funLoadIssueControlForm and falls back to the all-locked path when
' loading fails or returns nothing. ChgTranslateName_Msg looks up an error code in a file-based
' resource set and replaces [%key%] markers in the message text with resource strings.
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors
Imports System.IO
Imports System.IO.StringReader
Imports System.Windows.Forms
Imports System.Text
Imports iMESWinFormUserControl

Partial Public Class clsKit
    ''' <summary>判斷字串是否為 Boolean 值</summary>
    ''' <param name="strBoolean">[in] 字串</param>
    ''' <param name="strBooleanValue">[out] 轉換後的 Boolean 字串值</param>
    Public Shared Function IsBoolean(ByRef strBoolean As String, Optional ByRef strBooleanValue As String = "Null") As Boolean
        ' Accepts Y/N, T/F, YES/NO, TRUE/FALSE, 是/否 and ON/OFF, trimmed and case-insensitive; a
        ' recognized word returns True and writes "True" or "False" to strBooleanValue, while any
        ' other input returns False and leaves strBooleanValue unchanged. Example: " yes " trims
        ' and upper-cases to "YES", so the result is True and strBooleanValue is "True"; "maybe"
        ' returns False.
        Dim boolBooleanFlag As Boolean

        ' In VB a Nothing string compares equal to "", so a Nothing argument also returns False
        ' here without reaching the Select.
        If strBoolean = "" Then
            boolBooleanFlag = False
            Return boolBooleanFlag
        End If

        ' Select Case True takes the first case whose expression is True; the first case rejects
        ' every word outside the accepted twelve, so Case Else can only see a negative word (N, F,
        ' NO, FALSE, 否, OFF).
        Select Case True
            Case (Trim(UCase(strBoolean)) <> "Y" And Trim(UCase(strBoolean)) <> "N" _
                    And Trim(UCase(strBoolean)) <> "T" And Trim(UCase(strBoolean)) <> "F" _
                    And Trim(UCase(strBoolean)) <> "YES" And Trim(UCase(strBoolean)) <> "NO" _
                    And Trim(UCase(strBoolean)) <> "TRUE" And Trim(UCase(strBoolean)) <> "FALSE" _
                    And Trim(UCase(strBoolean)) <> "是" And Trim(UCase(strBoolean)) <> "否" _
                   And Trim(UCase(strBoolean)) <> "ON" And Trim(UCase(strBoolean)) <> "OFF")
                boolBooleanFlag = False

            Case (Trim(UCase(strBoolean)) = "Y") Or (Trim(UCase(strBoolean)) = "T") _
                Or (Trim(UCase(strBoolean)) = "YES") Or (Trim(UCase(strBoolean)) = "TRUE") _
                Or (Trim(UCase(strBoolean)) = "是") Or (Trim(UCase(strBoolean)) = "ON")
                boolBooleanFlag = True
                strBooleanValue = "True"

            Case Else
                boolBooleanFlag = True
                strBooleanValue = "False"
        End Select

        Return boolBooleanFlag
    End Function
    ''' <summary>
    ''' Rewrites the URL only when it splits on "/" into exactly six parts and the config supplies a
    ''' host; otherwise wsUrl comes back as it was.
    ''' </summary>
    Public Shared Function LocalizeWebService(ByVal wsUrl As String, ByVal BU As String, Optional ByVal Customize As Boolean = False) As String
        Dim url As String = wsUrl
        Dim arrUrl() As String = wsUrl.Split("/")
        Dim sHostName As String = ""

        ' The host is read from the config element named by BU, from the CusWebServiceHost or
        ' MesWebServiceHost attribute, and the file is re-parsed on every call.
        If Customize = True Then
            sHostName = funGetConfig(BU, "CusWebServiceHost")
        Else
            sHostName = funGetConfig(BU, "MesWebServiceHost")
        End If
        If arrUrl.Length = 6 AndAlso sHostName <> "" Then
            url = arrUrl(0).ToString + "/" + arrUrl(1).ToString + "/" + sHostName + "/" + arrUrl(4).ToString + "/" + arrUrl(5).ToString
            If clsGlobalVariables.gEnableSSL Then url = url.Replace("http://", "https://")
        End If

        Return url
    End Function
    ''' <summary>
    ''' Streams through the config file and returns the attributeName value of the first element
    ''' whose name matches sectionName exactly; "" means no such element carries that attribute.
    ''' Errors are passed back to the caller.
    ''' </summary>
    Private Shared Function funGetConfig(ByVal sectionName As String, ByVal attributeName As String) As String
        Dim sAttributeValue As String = ""
        Dim sConfigFile As String
        Dim objXmlTextReader As Xml.XmlTextReader = Nothing

        Try
            '取得 .config 的完整路徑名稱
            sConfigFile = funGetFullNameOfConfigFile()

            '解析XML的文件物件
            objXmlTextReader = New Xml.XmlTextReader(sConfigFile)
            ' With no resolver the reader does not fetch external DTDs or entities that the file
            ' references.
            objXmlTextReader.XmlResolver = Nothing

            '開始進行尋找
            Do While objXmlTextReader.Read
                '如果節點是區段 (Element) 的話
                If (objXmlTextReader.NodeType = Xml.XmlNodeType.Element) Then
                    '找到指定 sectionName 的節點
                    If (objXmlTextReader.Name = sectionName) Then
                        '假如擁有屬性，則繼續查詢
                        If (objXmlTextReader.HasAttributes) Then
                            '直接轉到指定屬性名稱的屬性節點
                            If (objXmlTextReader.MoveToAttribute(attributeName)) Then
                                '取得該節點的值
                                sAttributeValue = objXmlTextReader.GetAttribute(attributeName)
                                ' Stops at the first match, so later elements with the same name
                                ' are never consulted.
                                Exit Do
                            End If
                        End If
                    End If
                End If
            Loop

            '返回找到的數值
            Return sAttributeValue
        Catch ex As Exception
            '不處理, 拋給呼叫者處理
            Throw ex
        Finally
            ' Runs on every exit path, whether found, not found or failed, so the file handle is
            ' released.
            If Not objXmlTextReader Is Nothing Then
                objXmlTextReader.Close()
                objXmlTextReader = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the config path from the executable's folder, or, for a network-deployed application,
    ''' from the deployment URL. Example: "C:\App\MESSeries.exe" gives
    ''' "C:\App\MESSeries.exe.config".
    ''' </summary>
    Private Shared Function funGetFullNameOfConfigFile() As String
        Dim app_path As String
        Dim file_name As String = "MESSeries.exe.config"

        Try
            'get application physical location for either Windows and Web application
            Dim start As Integer
            Dim iIndex As Integer
            ' When the path starts with http, the folder is cut at the last "/" instead of the
            ' last "\".
            If Application.ExecutablePath.ToLower().StartsWith("http") Then
                start = 0
                iIndex = Application.ExecutablePath.LastIndexOf("/") + 1
            Else
                start = 0
                iIndex = Application.ExecutablePath.LastIndexOf("\") + 1
            End If
            ' iIndex is one past the last separator, so Substring(0, iIndex) keeps the trailing
            ' separator and file_name can be appended directly.
            app_path = Application.ExecutablePath.Substring(start, iIndex)

            '若是網路佈署的Windows程式, 則擷取網址
            '若是網頁版的程式, 則上面取得的路徑就是實體路徑

            If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
                ' Falls back to UpdateLocation when ActivationUri is Nothing; IIf evaluates both
                ' branches and returns Object, which is converted to Uri.
                Dim curURI As Uri = IIf(System.Deployment.Application.ApplicationDeployment.CurrentDeployment.ActivationUri Is Nothing, System.Deployment.Application.ApplicationDeployment.CurrentDeployment.UpdateLocation, System.Deployment.Application.ApplicationDeployment.CurrentDeployment.ActivationUri)

                Dim tempStr As String

                tempStr = curURI.ToString()
                ' Drops any query string so the path cut below works on the bare URL.
                If tempStr.IndexOf("?") <> -1 Then
                    tempStr = tempStr.Substring(0, tempStr.IndexOf("?"))
                End If
                app_path = tempStr.Replace("/ClickOnce/MESSeries.application", "") + "/"
            End If

            Return app_path & file_name

        Catch ex As Exception
            '不處理, 拋給呼叫者處理
            Throw ex
        End Try
    End Function

    ''''<summary>SFCWebService的路徑重新定位</summary>
    ''''<param name="wsUrl">[in] wsUrl, webService完整的URL路徑(http://主機名.域名/web服務目錄/web服務設定檔)</param>
    ''''<remarks>重新定位後路徑</remarks>
    Public Shared Function LocalizeWebService_SFC(ByVal wsUrl As String) As String
        '在重新定位後wsUrl的格式會成為 http(s)://主機名/服務檔 這樣的格式
        Dim arrUrl() As String = wsUrl.Split("/")
        If Trim(clsGlobalVariables.gSFCWebServiceHost) <> "" Then
            wsUrl = arrUrl(0).ToString + "/" + arrUrl(1).ToString + "/" + clsGlobalVariables.gSFCWebServiceHost + "/" + arrUrl(4).ToString
            If clsGlobalVariables.gEnableSSL Then wsUrl = wsUrl.Replace("http://", "https://")
        End If
        Return wsUrl
    End Function

    ''''<summary>EAIWebService的路徑重新定位</summary>
    ''''<param name="wsUrl">[in] wsUrl, webService完整的URL路徑</param>
    ''''<remarks>重新定位後路徑</remarks>
    Public Shared Function LocalizeWebService_EAI(ByVal wsUrl As String) As String
        '在重新定位後wsUrl的格式會成為 http(s)://主機名/wsEAI.asmx 這樣的格式
        Dim arrUrl() As String = wsUrl.Split("/")

        ' The result is always "scheme//host/wsEAI.asmx", whatever path the incoming URL had; only
        ' parts 0 and 1 of the split are reused.
        Dim objXmlReader As New Xml.XmlDocument
        ' gERPWebServiceHost is a shared cache that this function and LocalizeWebService_ERP both
        ' fill and read, so whichever runs first loads it for both. An empty value makes the file
        ' be read again on the next call.
        If IsNothing(clsGlobalVariables.gERPWebServiceHost) = True OrElse clsGlobalVariables.gERPWebServiceHost = "" Then
            'Load XML file

            'Windows Application
            Dim App_Path As String = Application.StartupPath
            ' Path.Combine with a single argument returns it unchanged, so the path is simply the
            ' startup folder plus "\MESSeries.exe.config".
            Dim sPath As String = System.IO.Path.Combine(App_Path + "\MESSeries.exe.config")

            objXmlReader.Load(sPath)

            ' Takes the first Environment child of the root and then its first Production child;
            ' if either is absent, a null reference exception propagates to the caller.
            Dim xmlEnvironmentElement As Xml.XmlNode = objXmlReader.DocumentElement.SelectNodes("Environment").Item(0)
            Dim xmlEnvironment As Xml.XmlElement
            xmlEnvironment = DirectCast(xmlEnvironmentElement.SelectNodes("Production").Item(0), Xml.XmlElement)
            ' GetAttribute returns "" for a missing attribute, which leaves the cache empty and
            ' the URL host unchanged.
            clsGlobalVariables.gERPWebServiceHost = xmlEnvironment.GetAttribute("ERPWebServiceHost")
        End If
        If Trim(clsGlobalVariables.gERPWebServiceHost) <> "" Then
            wsUrl = arrUrl(0).ToString + "/" + arrUrl(1).ToString + "/" + clsGlobalVariables.gERPWebServiceHost + "/wsEAI.asmx"

        End If
        ' Unlike the SFC and ERP versions, the https switch here applies even when no host was
        ' configured.
        If clsGlobalVariables.gEnableSSL Then wsUrl = wsUrl.Replace("http://", "https://")
        Return wsUrl
    End Function

    ''''<summary>ERPWebService的路徑重新定位</summary>
    ''''<param name="wsUrl">[in] wsUrl, webService完整的URL路徑</param>
    ''''<remarks>重新定位後路徑</remarks>
    Public Shared Function LocalizeWebService_ERP(ByVal wsUrl As String) As String
        '在重新定位後wsUrl的格式會成為 http(s)://主機名/服務檔 這樣的格式
        Dim arrUrl() As String = wsUrl.Split("/")

        Dim objXmlReader As New Xml.XmlDocument
        If IsNothing(clsGlobalVariables.gERPWebServiceHost) = True OrElse clsGlobalVariables.gERPWebServiceHost = "" Then
            'Load XML file

            'Windows Application
            Dim App_Path As String = Application.StartupPath
            Dim sPath As String = System.IO.Path.Combine(App_Path + "\MESSeries.exe.config")

            objXmlReader.Load(sPath)

            Dim xmlEnvironmentElement As Xml.XmlNode = objXmlReader.DocumentElement.SelectNodes("Environment").Item(0)
            Dim xmlEnvironment As Xml.XmlElement
            xmlEnvironment = DirectCast(xmlEnvironmentElement.SelectNodes("Production").Item(0), Xml.XmlElement)
            clsGlobalVariables.gERPWebServiceHost = xmlEnvironment.GetAttribute("ERPWebServiceHost")
        End If
        If Trim(clsGlobalVariables.gERPWebServiceHost) <> "" Then
            wsUrl = arrUrl(0).ToString + "/" + arrUrl(1).ToString + "/" + clsGlobalVariables.gERPWebServiceHost + "/" + arrUrl(4).ToString
        End If
        If clsGlobalVariables.gEnableSSL Then wsUrl = wsUrl.Replace("http://", "https://")
        Return wsUrl
    End Function

    ''''<summary>Control Issue 設定</summary>
    ''''<param name="IssueState">[in] 設定方式</param>
    ''''<param name="objForm">[in] Form Object</param>
    ''''<returns>Return 值為 Integer
    '''' Control Issue 設定成功, Return 值為 0
    '''' </returns>
    Public Shared Function ExeIssueControl(ByVal IssueState As Integer, ByVal objForm As Form) As Integer
        '將滑鼠指標顯示成漏斗狀圖示
        Cursor.Current = Cursors.WaitCursor

        ' IssueState 0 leaves every control as it is; 1 locks everything; any other value applies
        ' the per-form settings from the service.
        If IssueState = 0 Then
        Else
            Dim objControl As Control
            Dim colControl As New Collection
            ' Only the form's direct controls are walked here; descendants are added by
            ' GetChildrenControl, which receives the same collection.
            For Each objControl In objForm.Controls
                ' Unnamed controls, labels and group boxes are not collected, but their children
                ' still are, because the HasChildren check below runs for them too.
                If objControl.Name <> "" Then
                    If (TypeOf objControl Is Label) Or (TypeOf objControl Is GroupBox) Then

                    Else
                        colControl.Add(objControl)
                    End If
                End If
                ' DataGrid children are never descended into.
                If TypeOf objControl Is DataGrid Then

                Else
                    If objControl.HasChildren = True Then
                        GetChildrenControl(objControl, colControl)
                    End If
                End If
            Next

            ' Both paths receive the same flat collection built above.
            If IssueState = 1 Then
                '唯讀方式
                funIssueControl_ReadOnly(colControl)
            Else
                '依設定方式
                funIssueControl(colControl, objForm.Name)
            End If

            '將滑鼠指標變為原來預設狀態
            Cursor.Current = Cursors.Default
        End If
    End Function

    ''''<summary>依設定控制項讀寫方式</summary>
    ''''<param name="colControl">[in] 控制項集合</param>
    Private Shared Function funIssueControl(ByVal colControl As Collection, ByVal FormName As String) As String
        '將滑鼠指標顯示成漏斗狀圖示
        Cursor.Current = Cursors.WaitCursor

        Dim objDs As New DataSet
        Dim flag As Boolean = False

        ' A load failure, a result with no tables or a table with no rows all lock every control,
        ' so a form with no configured rows ends up read-only.
        If funLoadIssueControlForm(objDs, FormName) < 0 Then
            funIssueControl_ReadOnly(colControl)
            Exit Function
        End If

        '假如沒有設定任何控制項, 則所有控制項為唯讀
        If objDs.Tables.Count = 0 Then
            funIssueControl_ReadOnly(colControl)
            Exit Function
        End If

        If objDs.Tables(0).Rows.Count = 0 Then
            funIssueControl_ReadOnly(colControl)
            Exit Function
        End If

        ' flag is always True from here on, so the flag tests inside the loop always pass.
        flag = True

        Dim objControl As Object
        ' Late binding on Object lets Name, Enabled and Readonly be set without casting to each
        ' control type.
        For Each objControl In colControl

            '對按鈕的處理
            If (TypeOf objControl Is UltraButton) Or (TypeOf objControl Is Button) Then
                ' Close, cancel, exit, confirm, apply and OK buttons keep their current Enabled
                ' state; every other button is enabled only if a row exists with ControlName equal
                ' to its Name and EditFlag = 1.
                If objControl.Name.ToString.ToUpper = "BTNCLOSE" Then
                ElseIf objControl.Name.ToString.ToUpper = "BTNCANCEL" Then
                ElseIf objControl.Name.ToString.ToUpper = "BTNEXIT" Then
                ElseIf objControl.Name.ToString.ToUpper = "BTNCONFIRM" Then
                ElseIf objControl.Name.ToString.ToUpper = "BTNAPPLY" Then
                ElseIf objControl.Name.ToString.ToUpper = "BTNOK" Then
                ElseIf flag = True Then

                    If objDs.Tables(0).Select("ControlName='" + objControl.name + "' And EditFlag=1").Length > 0 Then
                        objControl.Enabled = True
                    Else
                        objControl.Enabled = False
                    End If
                End If
            ElseIf (TypeOf objControl Is UltraComboEditor) Or (TypeOf objControl Is UltraNumericEditor) Or (TypeOf objControl Is RadioButton) _
            Or (TypeOf objControl Is ComboBox) Or (TypeOf objControl Is CheckBox) Or (TypeOf objControl Is NumericUpDown) _
            Or (TypeOf objControl Is UltraCheckEditor) _
            Then
                If flag = True Then

                    If objDs.Tables(0).Select("ControlName='" + objControl.name + "' And EditFlag=1").Length > 0 Then
                        objControl.Enabled = True
                    Else
                        objControl.Enabled = False
                    End If
                End If
            ElseIf (TypeOf objControl Is UltraTextEditor) Or (TypeOf objControl Is RichTextBox) Or (TypeOf objControl Is TextBox) Then
                If flag = True Then

                    ' Text controls are made read-only rather than disabled. The gray fore color
                    ' is set only when locking and is not reset when a control is unlocked.
                    If objDs.Tables(0).Select("ControlName='" + objControl.name + "' And EditFlag=1").Length > 0 Then
                        objControl.Readonly = False
                    Else
                        objControl.ForeColor = Color.Gray
                        objControl.Readonly = True
                    End If
                End If
            End If
        Next

        objDs.Dispose()

        '將滑鼠指標變為原來預設狀態
        Cursor.Current = Cursors.Default
    End Function
    ''''<summary>所有控制項為唯讀方式</summary>
    ''''<param name="colControl">[in] 控制項集合</param>
    Private Shared Function funIssueControl_ReadOnly(ByVal colControl As Collection) As String
        '將滑鼠指標顯示成漏斗狀圖示
        Cursor.Current = Cursors.WaitCursor

        ' Only close, cancel and exit buttons stay as they are; confirm, apply and OK buttons are
        ' disabled here, unlike in funIssueControl.
        Dim objControl As Object
        For Each objControl In colControl

            '對按鈕的處理
            If (TypeOf objControl Is UltraButton) Or (TypeOf objControl Is Button) Then
                If objControl.Name.ToString.ToUpper = "BTNCLOSE" Then
                ElseIf objControl.Name.ToString.ToUpper = "BTNCANCEL" Then
                ElseIf objControl.Name.ToString.ToUpper = "BTNEXIT" Then
                Else
                    objControl.Enabled = False
                End If
            ElseIf (TypeOf objControl Is UltraComboEditor) Or (TypeOf objControl Is UltraNumericEditor) Or (TypeOf objControl Is RadioButton) _
            Or (TypeOf objControl Is ComboBox) Or (TypeOf objControl Is CheckBox) Or (TypeOf objControl Is NumericUpDown) _
            Or (TypeOf objControl Is UltraCheckEditor) _
             Then
                objControl.Enabled = False
            ElseIf (TypeOf objControl Is UltraTextEditor) Or (TypeOf objControl Is RichTextBox) Or (TypeOf objControl Is TextBox) Then
                objControl.ForeColor = Color.Gray
                objControl.Readonly = True
            End If
        Next

        '將滑鼠指標變為原來預設狀態
        Cursor.Current = Cursors.Default
    End Function

    ''''<summary>讀取Issue Control設定檔</summary>
    ''''<param name="dsTemp">[out] DataSet 物件</param>
    ''''<returns>成功, 則 Return 値爲 0; 
    '''' 失敗, 則 Return <para>'                       -1 : 查詢 Issue Control 資料失敗, Return "查詢 Issue Control 資料失敗"</para></returns>
    Private Shared Function funLoadIssueControlForm(ByRef dsTemp As DataSet, ByVal FormName As String) As Integer
        '將滑鼠指標顯示成漏斗狀圖示
        Cursor.Current = Cursors.WaitCursor

        '將回傳值設定為-1
        funLoadIssueControlForm = -1

        Dim strRequestXML As String
        Dim strResponseXML As String
        Dim strIdentity As String
        Dim strParameter As String
        ' The request carries an identity block (computer name, user number, current time) and a
        ' single formname parameter holding the form's Name.
        strIdentity = CombineXMLIdentity(clsGlobalVariables.gComputerName, clsGlobalVariables.gUserNo, GetNow)
        strParameter = CombineXMLParameter("formname", "FormName", "String", FormName, "")
        strRequestXML = CombineXMLRequest(strIdentity, strParameter)
        Try
            Dim objXmlDocument As New Xml.XmlDocument
            ' Calls the LoadIssueControlForm service operation; the response is expected to hold a
            ' loadissuecontrolform element with schema and value children.
            strResponseXML = InvokeSrv("wsSYS.LoadIssueControlForm", strRequestXML, False, defInteger, False)
            objXmlDocument.LoadXml(strResponseXML)

            If (ChkExecutionSuccess(objXmlDocument) = True) Then
                Dim strXMLSchema As String = objXmlDocument.DocumentElement.GetElementsByTagName("loadissuecontrolform").Item(0).SelectNodes("schema").Item(0).InnerXml
                If strXMLSchema <> "" Then
                    Dim objStringReader As New StringReader(strXMLSchema)
                    ' The schema is read before the data so the rows load into the tables and
                    ' column types the schema defines.
                    dsTemp.ReadXmlSchema(objStringReader)
                    objStringReader.Close()
                End If

                Dim strXMLValue As String = objXmlDocument.DocumentElement.GetElementsByTagName("loadissuecontrolform").Item(0).SelectNodes("value").Item(0).InnerXml
                If strXMLValue <> "" Then
                    Dim objStringReader As New StringReader(strXMLValue)
                    ' If the value part is empty, dsTemp keeps only the schema tables with no
                    ' rows, which funIssueControl then treats as "lock everything".
                    dsTemp.ReadXml(objStringReader)
                    objStringReader.Close()
                End If
            Else
                ' A service-reported failure is shown in a dialog and the function returns -1.
                iMESExceptionManager.ExceptionManager.iMESShowDialog(GetExceptionCode(objXmlDocument), GetExceptionSysMsg(objXmlDocument), GetExceptionStack(objXmlDocument), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
                Exit Function
            End If
            objXmlDocument = Nothing

        Catch ex As Exception  'No fatal system error nouse system error message, using application message instead 
            ' Any exception, such as a missing element in the response, is shown in a dialog and
            ' also returns -1.
            iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            Exit Function
        End Try
        '將回傳值設定為0
        funLoadIssueControlForm = 0

        '將滑鼠指標變為原來預設狀態
        Cursor.Current = Cursors.Default
    End Function
    ''''<summary>Get Resource manager Language String</summary>
    ''''<param name="ErrorCode">[in] ErrorCode</param>
    ''''<param name="ErrorName">[in] Message String</param>
    ''''<returns>Resource manager Language String</returns>
    Public Shared Function ChgTranslateName_Msg(ByVal ErrorCode As String, ByVal ErrorName As String) As String
        Dim sLanguage_MsgName As String
        Dim sLanguage_MesResourceName As String
        Dim appPath As String
        Dim itemName As String


        ' Resource base names get the language mode as a suffix. Example: mode "X" uses
        ' msg_name.X.resources and mesresource.X.resources, and an empty mode uses
        ' msg_name.resources and mesresource.resources.
        If clsGlobalVariables.gLanguageMode = "" Then
            sLanguage_MsgName = "msg_name"
            sLanguage_MesResourceName = "mesresource"
        Else
            sLanguage_MsgName = "msg_name." + clsGlobalVariables.gLanguageMode
            sLanguage_MesResourceName = "mesresource." + clsGlobalVariables.gLanguageMode
        End If


        appPath = System.Windows.Forms.Application.StartupPath
        ' A non-empty gAppPath takes priority. Otherwise the startup folder is used, replaced by a
        ' fixed folder under APPDATA when the app runs from an http path with
        ' MESAutoUpdateResource true, or when it is network deployed.
        If clsGlobalVariables.gAppPath Is Nothing OrElse clsGlobalVariables.gAppPath = "" Then
            If System.Windows.Forms.Application.ExecutablePath.ToLower().StartsWith("http") Then
                If System.Configuration.ConfigurationSettings.AppSettings("MESAutoUpdateResource") <> "" Then
                    If CBool(System.Configuration.ConfigurationSettings.AppSettings("MESAutoUpdateResource")) Then
                        appPath = Environment.GetEnvironmentVariable("APPDATA") + "\zalriLor\MESSeries"
                    End If
                End If
            End If
            If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
                appPath = Environment.GetEnvironmentVariable("APPDATA") + "\zalriLor\MESSeries"
            End If
        Else
            appPath = clsGlobalVariables.gAppPath
        End If


        '檢查文件
        If Dir(appPath & "\" & sLanguage_MsgName & ".resources", FileAttribute.Normal) = "" Then
            MsgBox(appPath & "\" & sLanguage_MsgName & ".resources" & vbCrLf & "is not exist,ChgTranslateName_Msg failed!!", MsgBoxStyle.Exclamation)
            Exit Function
        End If
        If Dir(appPath & "\" & sLanguage_MesResourceName & ".resources", FileAttribute.Normal) = "" Then
            MsgBox(appPath & "\" & sLanguage_MesResourceName & ".resources" & vbCrLf & "is not exist,ChgTranslateName_Msg failed!!", MsgBoxStyle.Exclamation)
            Exit Function
        End If

        Dim rm As Resources.ResourceManager

        ' The file-based manager looks for "<base name>.resources" in appPath; only the msg_name
        ' set is used for the code lookup.
        rm = Resources.ResourceManager.CreateFileBasedResourceManager(sLanguage_MsgName, appPath, Nothing)
        Dim sMesCode As String
        Try
            ' The code is looked up trimmed and upper-cased; a missing key gives Nothing, which
            ' compares equal to "" below, so no text is appended.
            sMesCode = rm.GetString(ErrorCode.Trim.ToUpper)
        Catch ex As Exception
            sMesCode = ""
        End Try

        rm.ReleaseAllResources()
        rm = Nothing

        Dim tmpName As String = ""
        ' Replaces each [%key%] marker in ErrorName with its resource text. Example: "Lot [%LOT%]
        ' done" finds "[%" at 5 and "%]" at 10, appends "Lot ", looks up "LOT", then continues
        ' from 12 and appends " done".
        If InStr(ErrorName, "[%", CompareMethod.Text) > 0 Then
            'mode :Run
            Dim resManager As Resources.ResourceManager = Nothing
            Dim ResourceHashTbl() As Dictionary(Of String, String) = Nothing
            Dim res As String
            Dim iLastBegin As Integer = 1
            Dim iBegin As Integer = 1

            While iBegin <> 0
                iBegin = InStr(iLastBegin, ErrorName, "[%", CompareMethod.Text)

                If iBegin = 0 Then
                    tmpName = tmpName + Mid(ErrorName, iLastBegin)
                Else
                    Dim KeyEnd As Integer = InStr(iBegin + 2, ErrorName, "%]", CompareMethod.Text)
                    ' An unterminated "[%" stops the scan and copies the rest of the message
                    ' literally.
                    If KeyEnd = 0 Then
                        tmpName = tmpName + Mid(ErrorName, iLastBegin)
                        iBegin = 0
                    Else
                        Dim iBegin_Temp As Integer = InStr(iBegin + 2, ErrorName, "[%", CompareMethod.Text)
                        ' The next "[%" lies beyond this "%]", or there is none, so the marker is
                        ' not nested and its key is the text between the two delimiters.
                        If iBegin_Temp = 0 OrElse iBegin_Temp > KeyEnd Then
                            tmpName = tmpName + Mid(ErrorName, iLastBegin, iBegin - iLastBegin)

                            itemName = Mid(ErrorName, iBegin + 2, KeyEnd - iBegin - 2)
                            Try
                                ' resManager and ResourceHashTbl start as Nothing, and the same pair
                                ' is passed for every key of this message.
                                res = funGetResourceManager_Text(itemName.ToUpper, resManager, ResourceHashTbl)
                            Catch ex As Exception
                                ' A lookup that throws falls back to the key itself; an empty
                                ' result, just below, does the same.
                                res = itemName
                            End Try

                            If res = "" Then
                                tmpName = tmpName + itemName
                            Else
                                tmpName = tmpName + res
                            End If
                            iLastBegin = KeyEnd + 2

                        Else
                            '巢狀 [% %]: 取 %] 之前最近的 [% 開始
                            Dim KeyBeginRev As Integer = InStrRev(ErrorName, "[%", KeyEnd, CompareMethod.Text)

                            tmpName = tmpName + Mid(ErrorName, iLastBegin, KeyBeginRev - iLastBegin)

                            itemName = Mid(ErrorName, KeyBeginRev + 2, KeyEnd - KeyBeginRev - 2)
                            Try
                                res = funGetResourceManager_Text(itemName.ToUpper, resManager, ResourceHashTbl)
                            Catch ex As Exception
                                res = itemName
                            End Try

                            If res = "" Then
                                tmpName = tmpName + itemName
                            Else
                                tmpName = tmpName + res
                            End If
                            iLastBegin = KeyEnd + 2
                        End If
                    End If
                End If
            End While
            resManager = Nothing

            ResourceHashTbl = Nothing
        End If

        ' The output is the error code, then " : " and its translation if one was found, then a
        ' line break and the translated message.
        Dim FinalMesCode As String = ErrorCode
        If sMesCode <> "" Then
            FinalMesCode = FinalMesCode + " : " + sMesCode
        End If

        ' tmpName is empty when ErrorName has no "[%" marker, so the original message is used
        ' unchanged.
        If tmpName = "" Then
            FinalMesCode = FinalMesCode & vbCrLf & ErrorName
        Else
            FinalMesCode = FinalMesCode & vbCrLf & tmpName
        End If

        Return FinalMesCode
    End Function


End Class
