' Gathers shared helpers of clsKit: replacing "[%code%]" markers in message text with resource
' lookups, comparing the client's file version with one fetched from a SOAP web service,
' converting integers to base 36, 34 and 16 strings, checking typed input and setting up forms and
' explorer bars. Resource files and MainMenu.xml are located the same way: gAppPath when set,
' otherwise the startup folder, which is switched to a folder under APPDATA when the app runs from
' an http path with MESAutoUpdateResource true, or is network deployed. The version check runs
' GetClientVersion and GetServerVersion, and the latter uses GetModuleName and funBuildSOAPMessage
' to build its request.
Option Strict Off
Option Explicit On

Imports System.Configuration
Imports System.IO
Imports System.Text
Imports System.Net
Imports System.Reflection
Imports System.Xml
Imports Infragistics.Win.UltraWinExplorerBar
Imports Infragistics.Win

Partial Public Class clsKit

    ''' <summary>
    ''' Returns ErrorName with each "[%code%]" marker replaced by the text that
    ''' funGetResourceManager_Text finds for the upper-cased code. Text without markers comes back
    ''' unchanged. If either resource file is missing, a message box is shown and the function ends
    ''' with no value set, so the caller gets Nothing.
    ''' </summary>
    Public Shared Function ChgTranslateName_Content(ByVal ErrorName As String) As String
        Dim defaultResourceFile As String
        Dim actualResourceFile As String

        ' With a language mode the files carry it as a suffix; for a mode "en" they are
        ' "msg_name.en.resources" and "mesresource.en.resources".
        If gLanguageMode = "" Then
            defaultResourceFile = "msg_name"
            actualResourceFile = "mesresource"
        Else
            defaultResourceFile = "msg_name." & gLanguageMode
            actualResourceFile = "mesresource." & gLanguageMode
        End If

        Dim ResourceFilePath As String = System.Windows.Forms.Application.StartupPath

        ' gAppPath overrides every other choice. If the setting is not empty and not a Boolean,
        ' CType throws, and with no Try here the exception reaches the caller.
        If gAppPath Is Nothing OrElse gAppPath = "" Then
            If (System.Windows.Forms.Application.ExecutablePath.ToLower.StartsWith("http")) Then
                If (ConfigurationSettings.AppSettings.Item("MESAutoUpdateResource") <> "") Then
                    If CType(ConfigurationSettings.AppSettings.Item("MESAutoUpdateResource"), Boolean) Then
                        ResourceFilePath = System.Environment.GetEnvironmentVariable("APPDATA") + "\zalriLor\MESSeries"
                    End If
                End If
            End If
            If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
                ResourceFilePath = System.Environment.GetEnvironmentVariable("APPDATA") + "\zalriLor\MESSeries"
            End If
        Else
            ResourceFilePath = gAppPath
        End If

        ' Dir returns "" when no file matches, so both files must exist before any marker is
        ' looked up, even though neither name is passed to the lookup here.
        If Dir(ResourceFilePath + "\" + defaultResourceFile + ".resources", FileAttribute.Normal) = "" Then
            MsgBox(ResourceFilePath + "\" + defaultResourceFile + ".resources" & vbCrLf & "is not exist,ChgTranslateName_Msg failed!!", MsgBoxStyle.Exclamation)

            Exit Function
        End If
        If Dir(ResourceFilePath + "\" + actualResourceFile + ".resources", FileAttribute.Normal) = "" Then
            MsgBox(ResourceFilePath + "\" + actualResourceFile + ".resources" & vbCrLf & "is not exist,ChgTranslateName_Msg failed!!", MsgBoxStyle.Exclamation)

            Exit Function
        End If
        ' ErrorContent stays "" when ErrorName holds no "[%", and the final check then returns
        ' ErrorName itself.
        Dim ErrorContent As String = ""

        If InStr(ErrorName, "[%", CompareMethod.Text) > 0 Then 'GetRes
            Dim resManager As System.Resources.ResourceManager = Nothing
            Dim ResourceHashTbl() As Generic.Dictionary(Of String, String)
            Dim strOldErrorCode As String
            Dim strChineseValue As String

            ' intBegin marks the first character not yet copied into ErrorContent; each pass
            ' copies plain text up to a marker, then the marker's translation, and moves intBegin
            ' past its "%]".
            Dim intBegin As Integer = 1
            Dim intStartPoint As Integer = 1
            Do While intStartPoint <> 0
                ' When no further marker exists, the rest of the string from intBegin is copied
                ' as-is and the zero ends the loop.
                intStartPoint = InStr(intBegin, ErrorName, "[%", CompareMethod.Text)
                If intStartPoint = 0 Then
                    ErrorContent = ErrorContent & Mid(ErrorName, intBegin)
                Else
                    Dim intEndPoint As Integer
                    intEndPoint = InStr(intStartPoint + 2, ErrorName, "%]", CompareMethod.Text)
                    If intEndPoint = 0 Then
                        '如果没找到结尾标记, 则将所有内容写入ErrorContent并结束
                        ErrorContent = ErrorContent & Mid(ErrorName, intBegin)
                        intStartPoint = 0
                    Else
                        'Check whether there are two or more "[%" together, if this like this, then choose the nearest one
                        Dim intNearestStartPoint As Integer
                        ' An opening "[%" found before the closing "%]" means the markers are
                        ' nested or stray, and the innermost one is translated instead.
                        intNearestStartPoint = InStr(intStartPoint + 2, ErrorName, "[%", CompareMethod.Text)
                        If intNearestStartPoint = 0 OrElse intNearestStartPoint > intEndPoint Then
                            ErrorContent = ErrorContent & Mid(ErrorName, intBegin, intStartPoint - intBegin)
                            strOldErrorCode = Mid(ErrorName, intStartPoint + 2, intEndPoint - intStartPoint - 2)
                            Try
                                ' The same resManager and ResourceHashTbl variables are passed to
                                ' every lookup within one call. A failed lookup falls back to the
                                ' raw code, and so does an empty result.
                                strChineseValue = funGetResourceManager_Text(strOldErrorCode.ToUpper, resManager, ResourceHashTbl)
                            Catch ex As Exception
                                strChineseValue = strOldErrorCode
                            End Try
                            If strChineseValue = "" Then
                                ErrorContent = ErrorContent & strOldErrorCode
                            Else
                                ErrorContent = ErrorContent & strChineseValue
                            End If
                            ' The "%]" is two characters long, so copying resumes right after it.
                            intBegin = intEndPoint + 2
                        Else
                            Dim intNearestStartPoint2 As Integer
                            ' InStrRev searching backward from the "%]" finds the last "[%" before
                            ' it. For "a[%x[%Y%]b" it finds position 5, so "a[%x" is copied
                            ' literally, "Y" is looked up, and "b" is added on the next pass.
                            intNearestStartPoint2 = InStrRev(ErrorName, "[%", intEndPoint, CompareMethod.Text)
                            ErrorContent = ErrorContent & Mid(ErrorName, intBegin, intNearestStartPoint2 - intBegin)
                            strOldErrorCode = Mid(ErrorName, intNearestStartPoint2 + 2, intEndPoint - intNearestStartPoint2 - 2)
                            Try
                                strChineseValue = funGetResourceManager_Text(strOldErrorCode.ToUpper, resManager, ResourceHashTbl)
                            Catch ex As Exception
                                strChineseValue = strOldErrorCode
                            End Try
                            If strChineseValue = "" Then
                                ErrorContent = ErrorContent & strOldErrorCode
                            Else
                                ErrorContent = ErrorContent & strChineseValue
                            End If
                            intBegin = intEndPoint + 2
                        End If
                    End If
                End If
            Loop
            resManager = Nothing
            ResourceHashTbl = Nothing
        End If

        ' An empty result also occurs when nothing was collected, so the original text is returned
        ' rather than "".
        If ErrorContent = "" Then
            Return ErrorName
        Else
            Return ErrorContent
        End If
    End Function

    ''' <summary>
    ''' Shows a warning when the server reports a version that differs from the file version of the
    ''' assembly that called this method. Nothing happens when the server version is "", which
    ''' GetServerVersion returns unless the app runs from an http base directory. Every exception is
    ''' swallowed, and no value is ever assigned to the result.
    ''' </summary>
    Public Shared Function ChkVersion() As String   'Check Version
        Try
            'Get Server Version
            Dim strClientVersion As String = GetClientVersion(Assembly.GetCallingAssembly)
            Dim strServerVersion As String = GetServerVersion()

            If strServerVersion <> "" Then
                If strClientVersion <> strServerVersion Then
                    MsgBox("The client version(" & strClientVersion & ") is different with server(" & strServerVersion & ")." & vbCrLf _
                    & "Please close module and launch again.", MsgBoxStyle.Exclamation)
                End If

            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Upper-cases the full name of the assembly that contains this code and keeps the part before
    ''' the first comma, the simple name. Split always yields at least one element, so the length
    ''' check always passes.
    ''' </summary>
    Public Shared Function GetModuleName() As String
        Dim strModuleName As String = ""

        Try
            Dim strAssembly As String = Reflection.Assembly.GetExecutingAssembly.FullName
            Dim strAssemblyArr As String() = strAssembly.ToUpper.Split(",")
            If strAssemblyArr.Length > 0 Then
                strModuleName = strAssemblyArr(0)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            GetModuleName = strModuleName
        End Try
    End Function

    ''' <summary>
    ''' Reads the Windows file version resource of the given assembly's file on disk, which may
    ''' differ from its assembly version. On failure the exception propagates, and the value set in
    ''' Finally is not seen.
    ''' </summary>
    Public Shared Function GetClientVersion(ByRef pCallingAssembly As Assembly) As String
        Dim strVersion As String = ""
        Try
            Dim fnvi As FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(pCallingAssembly.Location)
            strVersion = fnvi.FileVersion
        Catch ex As Exception
            Throw ex
        Finally
            GetClientVersion = strVersion
        End Try
    End Function

    ''' <summary>
    ''' Posts a SOAP 1.1 GetAssemblyVersion request, carrying this module's name, to
    ''' wsExecutingSource.asmx beside the app's http base directory, then cuts the reply text
    ''' between the first result start tag and the following end tag. No XML parser is used, so only
    ''' that plain tag form is recognised.
    ''' </summary>
    Public Shared Function GetServerVersion() As String
        Dim strVersion As String = ""
        Try
            ' A base directory that is a local path means no web service to ask, so the function
            ' ends early and the Finally block returns "".
            If Not AppDomain.CurrentDomain.BaseDirectory.ToLower.StartsWith("http") Then Exit Function

            Dim strAssemblyName As String = GetModuleName()
            Dim SoapUrl As String = "http://tempuri.org/MESSmartClient/wsExecutingSource/GetAssemblyVersion"
            Dim URL As String = AppDomain.CurrentDomain.BaseDirectory + "wsExecutingSource.asmx"
            Dim req As HttpWebRequest = WebRequest.Create(URL)
            req.Method = "POST"
            req.ContentType = "text/xml; charset=utf-8"
            ' ASMX services pick the web method from the SoapAction header, so it must match the
            ' operation named in the body built by funBuildSOAPMessage.
            req.Headers.Add("SoapAction", SoapUrl)
            Dim post As String = funBuildSOAPMessage(strAssemblyName)
            Dim PostArray As Byte() = Nothing
            PostArray = System.Text.Encoding.UTF8.GetBytes(post)
            ' ContentLength is the byte count of the UTF-8 body, not its character count, and it
            ' must be set before the request stream is opened.
            req.ContentLength = PostArray.Length
            Dim strm As IO.Stream = req.GetRequestStream
            strm.Write(PostArray, 0, PostArray.Length)
            strm.Close()
            If Not strm Is Nothing Then strm = Nothing

            Dim hrp As HttpWebResponse = req.GetResponse
            Dim receiveStream As IO.StreamReader = New IO.StreamReader(hrp.GetResponseStream)
            Dim rtntext As String = receiveStream.ReadToEnd
            receiveStream.Close()
            If Not receiveStream Is Nothing Then receiveStream = Nothing

            If Not req Is Nothing Then req = Nothing
            If Not hrp Is Nothing Then hrp = Nothing

            'Get return content
            Dim intPos As Integer = rtntext.IndexOf("<GetAssemblyVersionResult>") + "<GetAssemblyVersionResult>".Length
            strVersion = rtntext.Substring(intPos, rtntext.Length - intPos)
            intPos = strVersion.IndexOf("</GetAssemblyVersionResult>")
            strVersion = strVersion.Substring(0, intPos)
        Catch ex As Exception
        Finally
            ' Any network or parse failure leaves strVersion at "", because the Catch is empty.
            GetServerVersion = strVersion
        End Try
    End Function

    ''' <summary>
    ''' Writes the SOAP envelope with Body and a GetAssemblyVersion element holding assemblyName
    ''' into a memory stream. It then decodes the bytes back to a string, because the request is
    ''' sent as text. Any failure returns "".
    ''' </summary>
    Private Shared Function funBuildSOAPMessage(ByVal AssemblyName As String) As String
        Dim strReturn As String = ""
        Try
            Dim ms As New System.IO.MemoryStream(1024)
            Dim xtw As New System.Xml.XmlTextWriter(ms, System.Text.Encoding.UTF8)
            xtw.WriteStartDocument()
            xtw.WriteStartElement("soap", "Envelope", "http://schemas.xmlsoap.org/soap/envelope/")
            xtw.WriteAttributeString("xmlns", "xsi", Nothing, "http://www.w3.org/2001/XMLSchema-instance")
            xtw.WriteAttributeString("xmlns", "xsd", Nothing, "http://www.w3.org/2001/XMLSchema")
            xtw.WriteAttributeString("xmlns", "soap", Nothing, "http://schemas.xmlsoap.org/soap/envelope/")
            xtw.WriteStartElement("Body", "http://schemas.xmlsoap.org/soap/envelope/")
            xtw.WriteStartElement(Nothing, "GetAssemblyVersion", "http://tempuri.org/MESSmartClient/wsExecutingSource")
            xtw.WriteElementString("assemblyName", AssemblyName)
            xtw.WriteEndElement()
            xtw.WriteEndElement()
            ' WriteEndDocument closes the still-open Envelope element. Flush pushes the writer's
            ' buffered bytes into ms before the buffer is read.
            xtw.WriteEndDocument()
            xtw.Flush()

            ' GetBuffer returns the whole internal array, which can be longer than the data
            ' written, so ms.Length rather than bb.Length bounds the decode. The char array, sized
            ' from the byte count, is large enough because UTF-8 never yields more chars than
            ' bytes.
            Dim bb As [Byte]() = ms.GetBuffer()
            Dim utf8Decoder As System.Text.Decoder = System.Text.Encoding.UTF8.GetDecoder()
            Dim cc As [Char]() = New [Char](bb.Length) {}
            ' The three bytes of the UTF-8 BOM are skipped, and only the written part of the
            ' buffer is decoded.
            Dim intCount As Integer = utf8Decoder.GetChars(bb, 3, CInt(ms.Length) - 3, cc, 0)
            strReturn = New [String](cc, 0, intCount)

            xtw.Close()
            ms.Close()

        Catch ex As Exception
        Finally
            funBuildSOAPMessage = strReturn
        End Try
    End Function

    ''' <summary>
    ''' Locks the explorer bar against user changes by turning off group and item dragging, dropping
    ''' and renaming. It also hides default item images and the default context menu, limits item
    ''' text to two lines and opens every group.
    ''' </summary>
    Public Shared Sub setUtrExplorerBar(ByRef uebBar As UltraExplorerBar)
        uebBar.GroupSettings.AllowDrag = Infragistics.Win.DefaultableBoolean.False
        uebBar.GroupSettings.AllowEdit = Infragistics.Win.DefaultableBoolean.False
        uebBar.GroupSettings.AllowItemDrop = Infragistics.Win.DefaultableBoolean.False
        uebBar.ItemSettings.AllowDragCopy = Infragistics.Win.UltraWinExplorerBar.ItemDragStyle.Disabled
        uebBar.ItemSettings.AllowDragMove = Infragistics.Win.UltraWinExplorerBar.ItemDragStyle.Disabled
        uebBar.ItemSettings.AllowEdit = Infragistics.Win.DefaultableBoolean.False
        uebBar.ItemSettings.UseDefaultImage = Infragistics.Win.DefaultableBoolean.False
        uebBar.ItemSettings.MaxLines = 2
        uebBar.ShowDefaultContextMenu = False

        uebBar.Groups.ExpandAll()

    End Sub

    ''' <summary>Conversion a Decimal Number to a 36-decimal Number
    ''' 
    ''' </summary>
    ''' <param name="OrgValue">The Value you want Conversion</param>
    ''' <remarks>
    ''' Reversion following conversion program using decimal 
    ''' </remarks>
    Public Shared Function Tran10_36(ByVal OrgValue As Long) As String
        Try
            Dim TmpValue As Integer
            Dim TmpString As String = ""
            '十进制整数转换为36进制，START
            Do
                TmpValue = CInt(OrgValue Mod 36)
                If TmpValue > 9 Then
                    '余数大于9时，转换为对应的36及以上进制数
                    TmpString = Chr(TmpValue + 55) & TmpString
                Else
                    TmpString = TmpValue & TmpString
                End If
                OrgValue = OrgValue \ 36
            Loop Until OrgValue = 0 '既半整数，要转换的数转换完毕
            '十进制整数转换为36进制，END
            Tran10_36 = TmpString
        Catch ex As Exception
            Tran10_36 = ""
            ' The rethrow sends the exception to the caller, so the "" set above is never
            ' returned.
            Throw
        End Try
    End Function

    ''' <summary>Conversion a Decimal Number to a 34-decimal Number
    ''' 
    ''' </summary>
    ''' <param name="OrgValue">The Value you want Conversion</param>
    ''' <remarks>
    ''' Reversion following conversion program using decimal 
    ''' </remarks>
    Public Shared Function Tran10_34(ByVal OrgValue As Long) As String
        Try
            Dim TmpValue As Integer
            Dim TmpString As String = ""
            '十进制整数转换为34进制，START
            Do
                TmpValue = CInt(OrgValue Mod 34)
                If TmpValue < 10 Then
                    TmpString = TmpValue & TmpString
                ElseIf TmpValue > 9 AndAlso TmpValue < 18 Then
                    TmpString = Chr(TmpValue + 55) & TmpString
                ElseIf TmpValue > 17 AndAlso TmpValue < 23 Then
                    TmpString = Chr(TmpValue + 56) & TmpString
                Else
                    TmpString = Chr(TmpValue + 57) & TmpString
                End If
                OrgValue = OrgValue \ 34
            Loop Until OrgValue = 0 '既半整数，要转换的数转换完毕
            '十进制整数转换为34进制，END
            Tran10_34 = TmpString
        Catch ex As Exception
            Tran10_34 = ""
            Throw
        End Try
    End Function

    ''' <summary>Conversion a Decimal Number to a 16-decimal Number
    ''' 
    ''' </summary>
    ''' <param name="OrgValue">The Value you want Conversion</param>
    ''' <remarks>
    ''' Reversion following conversion program using decimal 
    ''' </remarks>
    Public Shared Function Tran10_16(ByVal OrgValue As Long) As String

        Try
            Dim TmpValue As Integer
            Dim TmpString As String = ""
            '十进制整数转换为16进制，START
            Do
                TmpValue = CInt(OrgValue Mod 16)
                If TmpValue < 10 Then
                    TmpString = TmpValue & TmpString
                Else
                    TmpString = Chr(TmpValue + 55) & TmpString
                End If
                OrgValue = OrgValue \ 16
            Loop Until OrgValue = 0 '既半整数，要转换的数转换完毕
            '十进制整数转换为16进制，END
            Tran10_16 = TmpString
        Catch ex As Exception
            Tran10_16 = ""
            Throw
        End Try
    End Function


    ''' <summary>
    ''' For checking user control value's datatype
    ''' </summary>
    ''' <param name="DataType">0:Integer 1:String 2:Percent 3:Date 4:Boolean</param>
    ''' <param name="CheckValue">the value you want to check</param>
    ''' <returns>if it is false then you should make user input other value</returns>
    Public Shared Function CheckDataType(ByVal DataType As Integer, ByVal CheckValue As String) As Boolean

        Dim strMsg As String

        Try
            CheckDataType = False

            Select Case DataType
                Case 0  'Integer
                    ' IsNumeric also accepts decimals and signs, so "12.5" passes the Integer
                    ' case.
                    If Not IsNumeric(CheckValue) Then
                        strMsg = ChgTranslateName_Msg("0000-203091", "[%Must be Numeric%]")
                        iMESExceptionManager.ExceptionManager.iMESMsgBoxShowDialog(strMsg, MsgBoxStyle.Exclamation)

                        Exit Function
                    End If
                Case 1 'String

                Case 2  'Percent
                    ' A trailing "%" is stripped before the numeric test, so "12.5%" passes and
                    ' "abc%" fails. A lone "%" leaves "", which IsNumeric rejects.
                    If Right(CheckValue, 1) = "%" Then
                        If Not IsNumeric(Mid(CheckValue, 1, Len(CheckValue) - 1)) Then
                            strMsg = ChgTranslateName_Msg("0000-200014", "[%Must be Percent Value%]")
                            iMESExceptionManager.ExceptionManager.iMESMsgBoxShowDialog(strMsg, MsgBoxStyle.Exclamation)

                            Exit Function
                        End If
                    Else
                        If Not IsNumeric(CheckValue) Then
                            strMsg = ChgTranslateName_Msg("0000-200014", "[%Must be Percent Numeric Value%]")
                            iMESExceptionManager.ExceptionManager.iMESMsgBoxShowDialog(strMsg, MsgBoxStyle.Exclamation)

                            Exit Function
                        End If
                    End If

                Case 3  'Date
                    If Not IsDate(CheckValue) Then
                        strMsg = ChgTranslateName_Msg("0000-200012", "[%Must be DataTime%]")
                        iMESExceptionManager.ExceptionManager.iMESMsgBoxShowDialog(strMsg, MsgBoxStyle.Exclamation)

                        Exit Function
                    End If

                    ' The value must read back exactly in the "yyyy/MM/dd HH:mm:ss" form, so a
                    ' value without leading zeros or seconds fails here even though IsDate
                    ' accepted it. The invariant culture keeps "/" and ":" as written, whatever the
                    ' current culture's separators.
                    If CheckValue.ToString <> Convert.ToDateTime(CheckValue).ToString("yyyy/MM/dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) Then
                        strMsg = ChgTranslateName_Msg("0000-410023", "[%INPUT DATA TYPE IS NOT IN CONSONANCE WITH YYYY/MM/DD HH:MM:SS,PLEASE CHECK INUPT CONTENT%]")
                        iMESExceptionManager.ExceptionManager.iMESMsgBoxShowDialog(strMsg, MsgBoxStyle.Exclamation)

                        Exit Function
                    End If
                Case 4  'Boolean
                    If Not IsBoolean(CheckValue) Then
                        strMsg = ChgTranslateName_Msg("0000-200013", "[%Must be Boolean%]")
                        iMESExceptionManager.ExceptionManager.iMESMsgBoxShowDialog(strMsg, MsgBoxStyle.Exclamation)

                        Exit Function
                    End If
            End Select

            CheckDataType = True

        Catch ex As Exception
            CheckDataType = False
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Form.BackColor does not reach the client area of an MDI parent, which is drawn by its
    ''' MdiClient child control, so that control's colour is set instead.
    ''' </summary>
    Public Shared Sub setMDIBackColor(ByRef mdifrm As Form)
        Dim MDIBackColor As Color = Color.LightSteelBlue

        For Each ctl As Control In mdifrm.Controls
            If TypeOf ctl Is System.Windows.Forms.MdiClient Then
                ctl.BackColor = MDIBackColor
            End If
        Next

    End Sub

    ''' <summary>
    ''' Resolves MainMenu.xml with the same folder rules as the resource files. The empty Catch
    ''' means a bad MESAutoUpdateResource value leaves the startup-folder path in place rather than
    ''' raising an error.
    ''' </summary>
    Public Shared Function GetMainMenuFileName() As String
        Dim MainMenuPath As String = System.Windows.Forms.Application.StartupPath + "\MainMenu.xml"
        Try
            If gAppPath Is Nothing OrElse gAppPath = "" Then
                If (System.Windows.Forms.Application.ExecutablePath.ToLower.StartsWith("http")) Then
                    If (ConfigurationSettings.AppSettings.Item("MESAutoUpdateResource") <> "") Then
                        If CType(ConfigurationSettings.AppSettings.Item("MESAutoUpdateResource"), Boolean) Then
                            MainMenuPath = System.Environment.GetEnvironmentVariable("APPDATA") + "\zalriLor\MESSeries\MainMenu.xml"
                        End If
                    End If
                End If
                If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
                    MainMenuPath = System.Environment.GetEnvironmentVariable("APPDATA") + "\zalriLor\MESSeries\MainMenu.xml"
                End If
            Else
                MainMenuPath = gAppPath + "\MainMenu.xml"
            End If
        Catch ex As Exception
        Finally
            GetMainMenuFileName = MainMenuPath
        End Try
    End Function

    ''' <summary>
    ''' Collects the form's named controls, except labels and group boxes, and passes them to
    ''' funExeGroupControlPriv with the function number and user. FunctionNo "Null" is a marker
    ''' string that triggers a lookup from the form's name. The work is skipped when no number is
    ''' found or funChkUserFunctionControlPriv returns False.
    ''' </summary>
    Public Shared Function ExeGroupControlPriv(ByVal objForm As Form, ByVal FunctionNo As String, Optional ByVal UserNo As String = "Null") As Integer

        Dim ctl As Control
        Dim GrpColl As Collection

        Cursor.Current = Cursors.WaitCursor

        ' The lookup may itself return "Null", which the next check treats as no function number.
        If FunctionNo = "Null" Then FunctionNo = funGetFunctionNo(objForm.Name)
        If FunctionNo = "Null" Then
            Exit Function
        End If

        Dim IsAdvancedMode As Boolean = funChkUserFunctionControlPriv(FunctionNo)

        If Not IsAdvancedMode Then Exit Function

        GrpColl = New Collection
        For Each ctl In objForm.Controls
            If ctl.Name <> "" Then
                ' The name filter applies only to top-level controls here; nested ones are
                ' gathered by GetChildrenControl into the same collection.
                If Not TypeOf ctl Is Label AndAlso Not TypeOf ctl Is GroupBox Then GrpColl.Add(ctl)
            End If
            ' DataGrid children are never walked, while every other container with children is
            ' searched through GetChildrenControl.
            If TypeOf ctl Is DataGrid Then
            ElseIf ctl.HasChildren Then
                GetChildrenControl(ctl, GrpColl)
            End If
        Next ctl

        If UserNo = "Null" Then
            funExeGroupControlPriv(GrpColl, FunctionNo, "Null")
        Else
            funExeGroupControlPriv(GrpColl, FunctionNo, UserNo)
        End If
        ' The wait cursor set at the start is restored only on this path; the early exits above
        ' leave it unchanged.
        Cursor.Current = Cursors.Default

    End Function

End Class
