' Shared helpers on clsKit that paint owner-drawn tab headers, map two-letter module codes to
' longer names, replace [%KEY%] tokens in messages with text from a file-based resource set, and
' call the MES web service. Almost every service wrapper follows the same sequence. It creates a
' fresh wsInvoke proxy inside Using, sets its Url from LocalizeWebService with the Customize flag,
' and enables decompression. It overrides Timeout only when the caller passed something other than
' defInteger, makes one call, and lets the proxy be disposed. The Begin and End wrappers each
' build their own proxy, so the IAsyncResult is the only link the caller must carry from a
' BeginInvokeSrv overload to its matching EndInvokeSrv overload. invokeWS_Dynamic instead compiles
' a proxy at run time from a service's WSDL and calls one method by reflection.
Option Strict Off
Option Explicit On 

Imports System
Imports System.Reflection
Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports System.Web.Services
Imports System.Web.Services.Description
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml
Imports iMESException
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class clsKit


    'Tab 控件背景顏色
    Public Shared Sub ChangeTabControlBackColor(ByVal pTabControl As System.Windows.Forms.TabControl, ByVal e As System.Windows.Forms.DrawItemEventArgs)
        ' Meant to run from a TabControl's DrawItem handler, where e supplies the tab index, its
        ' bounds and the Graphics to paint on. Any exception while painting is swallowed, so a bad
        ' index or a disposed control just leaves the tab unpainted instead of breaking the paint
        ' cycle.
        Try
            ' On every tab's draw call, the strip to the right of the last tab header is repainted
            ' white, starting 5 pixels above the tab row and 5 pixels taller than it. For example,
            ' a last tab at X=150, Width=60, Y=2, Height=20 in a 400-pixel-wide control gives a
            ' strip at (210, -3) sized 190 by 25. A control with no pages makes GetTabRect(-1)
            ' throw, and the catch absorbs it.
            Dim rightSide As Rectangle = pTabControl.GetTabRect(pTabControl.TabPages.Count() - 1)
            Dim rightArea As New RectangleF(rightSide.X + rightSide.Width, rightSide.Y - 5, pTabControl.Width - (rightSide.X + rightSide.Width), rightSide.Height + 5)
            Dim newBackBrush As Brush = New SolidBrush(Color.White)
            Dim thisPage As TabPage = pTabControl.TabPages(e.Index)
            e.Graphics.FillRectangle(newBackBrush, rightArea)
            newBackBrush.Dispose()
            Dim tabBounds As Rectangle = e.Bounds
            Dim cg As System.Drawing.Graphics = e.Graphics
            Dim myBackBrush As Brush
            Dim sf As New StringFormat
            ' Text is drawn 2 pixels below the tab top and centred horizontally through sf;
            ' vertical alignment keeps the StringFormat default.
            Dim tabTextArea As New RectangleF(e.Bounds.X, e.Bounds.Y + 2, e.Bounds.Width, e.Bounds.Height - 2)
            sf.Alignment = StringAlignment.Center
            Dim strTitle As String = thisPage.Text

            ' Only the selected tab gets its background filled, using the page's own BackColor,
            ' with text in the page's ForeColor; other tabs keep whatever background is already
            ' there and get black text.
            If pTabControl.SelectedIndex = e.Index Then
                myBackBrush = New SolidBrush(thisPage.BackColor)
                cg.FillRectangle(myBackBrush, tabBounds)
                myBackBrush.Dispose()
                myBackBrush = New SolidBrush(thisPage.ForeColor)
                cg.DrawString(strTitle, pTabControl.Font, myBackBrush, tabTextArea, sf)
            Else
                myBackBrush = New SolidBrush(Color.Black)
                cg.DrawString(strTitle, pTabControl.Font, myBackBrush, tabTextArea, sf)
            End If
            ' Both branches leave exactly one undisposed brush in myBackBrush, so this single
            ' Dispose covers the text brush of whichever branch ran.
            myBackBrush.Dispose()
            sf.Dispose()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' 轉換各模塊名
    ''' </summary>
    ''' <param name="pModuleNo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function TransformModuleNo(ByVal pModuleNo As String) As String
        ' Maps a short module code to its longer name by matching the start of each "code,name"
        ' pair. For example, "WP" finds "WP,WIP" and returns "WIP", and "BR" also returns "WIP".
        ' An unknown code returns "". A null code makes StartsWith throw, which is caught, so ""
        ' comes back then too.
        Dim rtnModuleNo As String = ""
        Dim TmpValue() As String = {"IU,ISU", "SS,SYS", "UR,USR", "ET,ENT", "EP,EQP", _
                                    "ML,MTL", "OP,OP", "PD,PRD", "PS,PRS", "QC,QC", _
                                    "SD,SMD", "ES,EMS", "IV,INV", "OE,OE", "PM,PM", _
                                    "RT,RPT", "SC,SPC", "WP,WIP", "AT,AUT", "DT,DT", _
                                    "MA,MSA", "IW,IEW", "BR,WIP", "FA,FMA", "RD,RTD"}
        Try

            ' Array.Find returns the first entry that starts with the argument, so an argument
            ' shorter than two letters resolves by array order: "O" matches "OP,OP" before
            ' "OE,OE", and an empty string matches "IU,ISU". With no match Find returns Nothing,
            ' which VB's = treats as equal to "", so the split is skipped.
            rtnModuleNo = Array.Find(TmpValue, _
                   Function(TmpItem As String) TmpItem.StartsWith(pModuleNo))
            If Not rtnModuleNo = "" Then
                ' Every entry holds exactly one comma, so element 1 is the long name.
                rtnModuleNo = rtnModuleNo.Split(New [Char]() {","c})(1)
            End If

        Catch ex As Exception
        End Try
        Return rtnModuleNo

    End Function

    ' Translate the message input by user according to current Cultrue.
    Public Shared Function ChgTranslateErrorMsg(ByVal strMessage As String) As String
        ' With no language mode the base name is "mesresource"; otherwise it is
        ' "mesresource.<mode>". The file looked for is that base name plus ".resources".
        Dim resourcefilename As String
        If clsGlobalVariables.gLanguageMode = "" Then
            resourcefilename = "mesresource"
        Else
            resourcefilename = "mesresource." & clsGlobalVariables.gLanguageMode
        End If
        ' Chooses the folder that holds the resource file. An explicit gAppPath wins. Otherwise
        ' the startup folder is used, replaced by a fixed folder under APPDATA when the executable
        ' path starts with http and the MESAutoUpdateResource setting is true.
        Dim str_ApplicationPath As String = Application.StartupPath
        If clsGlobalVariables.gAppPath Is Nothing OrElse clsGlobalVariables.gAppPath = "" Then
            '增加Web方式的多國語系方法
            If Application.ExecutablePath.ToLower().StartsWith("http") Then
                ' Only a non-empty setting reaches CBool; text that is not a boolean makes CBool
                ' throw, and nothing in this function catches it.
                If System.Configuration.ConfigurationSettings.AppSettings("MESAutoUpdateResource") <> "" Then
                    If CBool(System.Configuration.ConfigurationSettings.AppSettings("MESAutoUpdateResource")) Then
                        str_ApplicationPath = System.Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries"
                    End If
                End If
            End If

            ' This check runs after the http check, so a network-deployed ClickOnce install always
            ' reads resources from the APPDATA folder when gAppPath is empty.
            If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
                str_ApplicationPath = System.Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries"
            End If
        Else
            str_ApplicationPath = clsGlobalVariables.gAppPath
        End If
        Dim strText As String
        Dim strTranslateErrorMessage As String
        ' A missing resource file is reported in a message box and the function returns Nothing,
        ' so callers must be ready for a null result.
        If Dir(str_ApplicationPath & "\" & resourcefilename & ".resources") = "" Then
            MsgBox(str_ApplicationPath & "\" & resourcefilename & ".resources" & vbCrLf & "is not exist,ChgTranslateName_Msg failed!!", MsgBoxStyle.Exclamation)
            Return Nothing
        Else
            strText = ""
            ' The token pass runs only when the message contains "[%". Otherwise strText stays
            ' empty and the original message is returned below. Each "[%KEY%]" is replaced by the
            ' resource string for the upper-cased KEY, and text outside tokens is copied as is.
            If InStr(strMessage, "[%", CompareMethod.Text) > 0 Then
                ' The file-based manager reads resourcefilename.resources from
                ' str_ApplicationPath. It is released after the loop so its resource sets are
                ' closed.
                Dim MyResourceManager As System.Resources.ResourceManager = System.Resources.ResourceManager.CreateFileBasedResourceManager(resourcefilename, str_ApplicationPath, Nothing)
                Dim StartPosition As Integer = 1
                Dim strCodeType As String
                Dim strCodeTypeValue As String
                Dim tmpStartPosition As Integer = 1
                ' StartPosition marks the first character not yet copied. The loop ends when no
                ' further "[%" is found or when an opening marker has no closing "%]".
                While tmpStartPosition <> 0
                    tmpStartPosition = InStr(StartPosition, strMessage, "[%", CompareMethod.Text)
                    If tmpStartPosition = 0 Then
                        ' No more tokens remain, so the rest of the message is appended;
                        ' tmpStartPosition is already 0, which ends the loop.
                        strText = strText & Mid$(strMessage, StartPosition)
                    Else
                        Dim tmpEndPosition As Integer = InStr(tmpStartPosition + 2, strMessage, "%]", CompareMethod.Text)
                        ' An unclosed "[%" is not treated as a token, so everything from
                        ' StartPosition onward, including the marker, is copied literally.
                        If tmpEndPosition = 0 Then
                            strText = strText & Mid$(strMessage, StartPosition)
                            tmpStartPosition = 0
                        Else
                            Dim tmpNextStartPosition As Integer = InStr(tmpStartPosition + 2, strMessage, "[%", CompareMethod.Text)
                            ' Simple case: no other "[%" opens before this "%]". For "Lot
                            ' [%lotno%] held", "Lot " is copied, key LOTNO is looked up, and
                            ' copying resumes just past "%]".
                            If tmpNextStartPosition = 0 OrElse tmpNextStartPosition > tmpEndPosition Then
                                strText = strText & Mid$(strMessage, StartPosition, tmpStartPosition - StartPosition)
                                strCodeType = Mid$(strMessage, tmpStartPosition + 2, tmpEndPosition - tmpStartPosition - 2)
                                Try
                                    ' A lookup that throws keeps the key as written. A missing key
                                    ' gives Nothing, which the = "" test below treats as empty, so
                                    ' the raw key text is appended in that case as well.
                                    strCodeTypeValue = MyResourceManager.GetString(strCodeType.ToUpper)
                                Catch ex As Exception
                                    strCodeTypeValue = strCodeType
                                End Try
                                If strCodeTypeValue = "" Then
                                    strText = strText & strCodeType
                                Else
                                    strText = strText & strCodeTypeValue
                                End If
                                StartPosition = tmpEndPosition + 2
                            Else

                                ' A second "[%" appears before the closing "%]", so the token is
                                ' taken from the last "[%" before that close. For "A[%x[%ok%]B",
                                ' the close is at position 9 and the nearest opener is at 5.
                                ' "A[%x" is copied literally, OK is looked up, and "B" is appended
                                ' on the next pass.
                                Dim tmpNearestStartPosition As Integer
                                tmpNearestStartPosition = InStrRev(strMessage, "[%", tmpEndPosition, CompareMethod.Text)
                                strText = strText & Mid$(strMessage, StartPosition, tmpNearestStartPosition - StartPosition)
                                strCodeType = Mid$(strMessage, tmpNearestStartPosition + 2, tmpEndPosition - tmpNearestStartPosition - 2)
                                Try
                                    strCodeTypeValue = MyResourceManager.GetString(strCodeType.ToUpper)
                                Catch ex As Exception
                                    strCodeTypeValue = strCodeType
                                End Try
                                If strCodeTypeValue = "" Then
                                    strText = strText & strCodeType
                                Else
                                    strText = strText & strCodeTypeValue
                                End If
                                StartPosition = tmpEndPosition + 2

                            End If

                        End If
                    End If
                End While
                MyResourceManager.ReleaseAllResources()
                MyResourceManager = Nothing
            End If

            ' A translated result always starts with vbCrLf, because strTranslateErrorMessage
            ' begins as Nothing and & treats Nothing as an empty string.
            If strText = "" Then
                strTranslateErrorMessage = strTranslateErrorMessage & vbCrLf & strMessage
            Else
                strTranslateErrorMessage = strTranslateErrorMessage & vbCrLf & strText
            End If

        End If
        Return strTranslateErrorMessage.ToString

    End Function


#Region "****************InvokeSrv以下為異步調用*****************"

    ''' <summary>
    ''' 同步方式訪問Website服務
    ''' </summary>
    ''' <param name="Method">方法名</param>
    ''' <param name="Customize">webservice地址(選項)</param>
    ''' <param name="TimeOut">超時時限(選項，單位毫秒)</param>
    ''' <returns>返回值</returns>
    ''' <remarks></remarks>
    Public Shared Function InvokeSrv(ByVal Method As String, Optional ByVal Customize As Boolean = False, Optional ByVal TimeOut As Integer = defInteger) As String
        ' Calls a service method that takes no arguments, passing Nothing as the parameter list.
        ' Exceptions from the proxy propagate unchanged because the catch only rethrows.
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    ' The proxy's own default timeout stays in force unless the caller supplied a
                    ' value other than defInteger; the same rule holds in every wrapper below.
                    tmpObj.Timeout = TimeOut
                End If

                ' 2022/2/19 移除Enable參數
                Return tmpObj.invokeSrv(Method, Nothing)
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 同步方式訪問Website服務
    ''' </summary>
    ''' <param name="Method">方法名</param>
    ''' <param name="InXml">信息XML</param>
    ''' <param name="Customize">webservice地址(選項)</param>
    ''' <param name="TimeOut">超時時限(選項，單位毫秒)</param>
    ''' <param name="LogOn">是否記錄Log(選項，默認不記錄)</param>
    ''' <returns>返回值</returns>
    ''' <remarks></remarks>
    Public Shared Function InvokeSrv(ByVal Method As String, ByVal InXml As String, Optional ByVal Customize As Boolean = False, Optional ByVal TimeOut As Integer = defInteger, Optional ByVal LogOn As Boolean = False) As String
        ' Sends InXml as the single argument. With LogOn, the call goes to invokeSrv_EnableLog,
        ' which receives the flag itself, so that route is only ever taken with True.
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    tmpObj.Timeout = TimeOut
                End If

                ' 2022/2/19 移除Enable參數
                If LogOn Then
                    Return tmpObj.invokeSrv_EnableLog(Method, New Object() {InXml}, LogOn)
                Else
                    Return tmpObj.invokeSrv(Method, New Object() {InXml})
                End If

            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' pDataTable is passed ByRef straight through to invokeSrv_DataTable, so whatever the proxy
    ''' assigns to it reaches the caller's variable alongside the returned string.
    ''' </summary>
    Public Shared Function InvokeSrv(ByVal Method As String, ByVal InXml As String, ByRef pDataTable As DataTable, Optional ByVal Customize As Boolean = False, Optional ByVal TimeOut As Integer = defInteger) As String
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    tmpObj.Timeout = TimeOut
                End If
                Return tmpObj.invokeSrv_DataTable(Method, InXml, pDataTable)
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same shape as the DataTable overload, with pDataSet passed ByRef to invokeSrv_DataSet.
    ''' </summary>
    Public Shared Function InvokeSrv(ByVal Method As String, ByVal InXml As String, ByRef pDataSet As DataSet, Optional ByVal Customize As Boolean = False, Optional ByVal TimeOut As Integer = defInteger) As String
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    tmpObj.Timeout = TimeOut
                End If
                Return tmpObj.invokeSrv_DataSet(Method, InXml, pDataSet)
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 同步方式訪問Website服務，方法參數
    ''' </summary>
    ''' <param name="Method">方法名</param>
    ''' <param name="InXml">信息XML</param>
    ''' <param name="buffer">二進制參數</param>
    ''' <param name="Customize">webservice地址(選項)</param>
    ''' <param name="TimeOut">超時時限(選項，單位毫秒)</param>
    ''' <param name="LogOn">是否記錄Log(選項，默認不記錄)</param>
    ''' <returns>返回值</returns>
    ''' <remarks></remarks>
    Public Shared Function InvokeSrv(ByVal Method As String, ByVal InXml As String, buffer As Byte(), Optional ByVal Customize As Boolean = False, Optional ByVal TimeOut As Integer = defInteger, Optional ByVal LogOn As Boolean = False) As String
        ' The argument array is built as InXml then buffer, so the service receives the XML first
        ' and the binary data second.
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    tmpObj.Timeout = TimeOut
                End If

                '原先的invokesrv方法調interface就會自動產生多一個bool參數

                ' 2022/2/19 移除Enable參數
                If LogOn Then
                    Return tmpObj.invokeSrv_EnableLog(Method, New Object() {InXml, buffer}, LogOn)
                Else
                    Return tmpObj.invokeSrv(Method, New Object() {InXml, buffer})
                End If
            End Using
        Catch ex As Exception
            Throw

        End Try
    End Function

    ''' <summary>
    ''' General form: the caller's parameters array is sent as is, so its length and order must fit
    ''' the target service method.
    ''' </summary>
    Public Shared Function InvokeSrv(ByVal Method As String, ByVal parameters As Object(), Optional ByVal Customize As Boolean = False, Optional ByVal TimeOut As Integer = defInteger, Optional ByVal LogOn As Boolean = False) As String
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    tmpObj.Timeout = TimeOut
                End If
                If LogOn Then
                    Return tmpObj.invokeSrv_EnableLog(Method, parameters, LogOn)
                Else
                    Return tmpObj.invokeSrv(Method, parameters)
                End If
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 同步方式訪問Website服務，方法參數,用於處理輸入參數中包含DataTable的場景
    ''' </summary>
    ''' <param name="Method">方法名</param>
    ''' <param name="parameters">輸入參數</param>
    ''' <param name="dtResultDataTable">傳入參數包含DataTable</param>
    ''' <param name="Customize">webservice地址(選項)</param>
    ''' <param name="TimeOut">超時時限(選項，單位毫秒)</param>
    ''' <returns>返回值</returns>
    ''' <remarks></remarks>
    Public Shared Function InvokeSrv_DataTableParameter(ByVal Method As String, ByVal parameters As Object(), ByRef dtResultDataTable As DataTable, Optional ByVal Customize As Boolean = False, Optional ByVal TimeOut As Integer = defInteger) As String
        ' For calls where an input parameter is itself a DataTable. Parameters go through
        ' unchanged, and dtResultDataTable is passed ByRef so a table assigned by the proxy
        ' reaches the caller.
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    tmpObj.Timeout = TimeOut
                End If
                Return tmpObj.invokeSrv_DataTableParameter(Method, parameters, dtResultDataTable)
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    '''    啟動異步呼叫
    ''' </summary>
    ''' <param name="Method">的服務的方法</param>
    ''' <param name="InXml">方法所需參數</param>
    ''' <param name="Customize">是否客制化</param>
    ''' <param name="callback">異步完成後重載</param>
    ''' <param name="asyncState">狀態物件</param>
    ''' <param name="TimeOut">超時設定</param>
    ''' <param name="LogOn">是否紀錄 Log</param>
    ''' <returns>Inavaible</returns>
    ''' <remarks></remarks>
    Public Shared Function BeginInvokeSrv(ByVal Method As String, ByVal InXml As String, Optional ByVal Customize As Boolean = False, Optional ByVal callback As AsyncCallback = Nothing, Optional ByVal asyncState As Object = Nothing, Optional ByVal TimeOut As Integer = defInteger, Optional ByVal LogOn As Boolean = False) As IAsyncResult
        ' Starts the call and returns at once with an IAsyncResult. The result string is read by
        ' passing that IAsyncResult to the EndInvokeSrv overload without a DataSet, either inside
        ' callback or later. asyncState is carried through for the callback to read.
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    tmpObj.Timeout = TimeOut
                End If

                ' 2022/2/19 移除Enable參數
                If LogOn Then
                    Return tmpObj.BegininvokeSrv_EnableLog(Method, New Object() {InXml}, LogOn, callback, asyncState)
                Else
                    Return tmpObj.BegininvokeSrv(Method, New Object() {InXml}, callback, asyncState)
                End If
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    '''    啟動異步呼叫
    ''' </summary>
    ''' <param name="Method">的服務的方法</param>
    ''' <param name="InXml">方法所需參數</param>
    ''' <param name="Customize">是否客制化</param>
    ''' <param name="callback">異步完成後重載</param>
    ''' <param name="pDataSet">傳出DataSet參數</param>
    ''' <param name="asyncState">狀態物件</param>
    ''' <param name="TimeOut">超時設定</param>
    ''' <returns>Inavaible</returns>
    ''' <remarks></remarks>
    Public Shared Function BeginInvokeSrv(ByVal Method As String, ByVal InXml As String, ByRef pDataSet As DataSet, Optional ByVal Customize As Boolean = False, Optional ByVal callback As AsyncCallback = Nothing, Optional ByVal asyncState As Object = Nothing, Optional ByVal TimeOut As Integer = defInteger) As IAsyncResult
        ' DataSet variant of the asynchronous start; pair it with the EndInvokeSrv overload that
        ' takes pDataSet, which reads back through EndinvokeSrv_DataSet.
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    tmpObj.Timeout = TimeOut
                End If

                ' 2022/2/19 移除Enable參數
                Return tmpObj.BegininvokeSrv_DataSet(Method, InXml, pDataSet, callback, asyncState)

            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    '''    結束異步呼叫
    ''' </summary>
    ''' <param name="result">BegininvokeSrv 傳回值</param>
    ''' <param name="Customize">是否客制化</param>
    ''' <returns>方法回傳ＸＭＬ</returns>
    ''' <remarks>客制化，匯入Log，依照擴充模組，結束異步呼叫</remarks>
    Public Shared Function EndInvokeSrv(ByVal result As IAsyncResult, Optional ByVal Customize As Boolean = False) As String
        ' Builds a new proxy just to finish the call. The IAsyncResult from BeginInvokeSrv is the
        ' only state carried between the two steps, and no Timeout is set here.
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                Return tmpObj.EndinvokeSrv(result)

            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    '''    結束異步呼叫
    ''' </summary>
    ''' <param name="result">BegininvokeSrv 傳回值</param>
    ''' <param name="Customize">是否客制化</param>
    ''' <returns>方法回傳ＸＭＬ</returns>
    ''' <remarks>結束異步呼叫，返回值為DataSet</remarks>
    Public Shared Function EndInvokeSrv(ByVal result As IAsyncResult, ByRef pDataSet As DataSet, Optional ByVal Customize As Boolean = False) As String
        ' Completes a BeginInvokeSrv that was started with a DataSet. pDataSet is passed ByRef, so
        ' the data read back reaches the caller.
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                Return tmpObj.EndinvokeSrv_DataSet(result, pDataSet)

            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' 異步方式訪問Website服務
    ''' </summary>
    ''' <param name="Method">方法名</param>
    ''' <param name="InXml">信息XML</param>
    ''' <param name="Customize">webservice地址(選項)</param>
    ''' <param name="handler">處理返回結果事件句柄</param>
    ''' <param name="TimeOut">超時時限(選項，單位毫秒)</param>
    ''' <remarks>返回值為異步事件，方法參數InXml</remarks>
    Public Shared Sub invokeSrv_Async(ByVal Method As String, ByVal InXml As String, Optional ByVal Customize As Boolean = False, Optional ByVal handler As wsInvoke.invokeSrvCompletedEventHandler = Nothing, Optional ByVal TimeOut As Integer = defInteger)
        ' Event-based call that returns nothing. The handler is attached before invokeSrvAsync
        ' starts, so a completion raised through invokeSrvCompleted reaches it.
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    tmpObj.Timeout = TimeOut
                End If
                '添加事件處理
                AddHandler tmpObj.invokeSrvCompleted, handler
                tmpObj.invokeSrvAsync(Method, New Object() {InXml})
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub


#End Region

#Region "****************InvokeSrv以下根據各返回值類型改寫*****************"


    ''' <summary>
    ''' 考慮到傳輸,特殊情況下invokeSrv返回byte(),以下方法從返回XML串轉爲byte()
    ''' </summary>
    ''' <param name="Method">調用的方法</param>
    ''' <param name="parameters">參數列表</param>
    ''' <param name="Customize">是否為客戶流程</param>
    ''' <param name="TimeOut">超時時間</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function invokeSrvByte(ByVal Method As String, ByVal parameters As Object(), Optional ByVal Customize As Boolean = False, Optional ByVal TimeOut As Integer = defInteger) As Byte()
        ' For services that return binary data. A String result is read as a status XML document.
        ' If ChkExecutionSuccess rejects it, an MESException is thrown carrying the code and
        ' system message read from that XML. A string that is not XML makes LoadXml throw.
        Try
            Dim rtnObj As Object
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    tmpObj.Timeout = TimeOut
                End If
                ' rtnObj is captured inside Using and only inspected after the proxy has been
                ' disposed.
                rtnObj = tmpObj.invokeSrv(Method, parameters)
            End Using
            If TypeOf rtnObj Is String Then
                Dim returnXml As New XmlDocument
                returnXml.LoadXml(rtnObj.ToString)
                If Not ChkExecutionSuccess(returnXml) Then
                    Throw New MESException(GetExceptionCode(returnXml), GetExceptionSysMsg(returnXml))
                End If
            End If

            ' Any non-string result is cast directly to Byte(), and a null result comes back as
            ' Nothing, since TypeOf Nothing Is String is False.
            Return CType(rtnObj, Byte())
        Catch ex As MESException
            Throw
        Catch ex As Exception
            Throw
        End Try
    End Function

   
    ''' <summary>
    ''' 考慮到傳輸,特殊情況下invokeSrv返回 Dataset 的數據,以下方法從返回XML串轉爲 Dataset
    ''' </summary>
    ''' <param name="Method">調用的方法</param>
    ''' <param name="parameters">參數列表</param>
    ''' <param name="Customize">是否為客戶流程</param>
    ''' <param name="TimeOut">超時時間</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function invokeSrvDataSet(ByVal Method As String, ByVal parameters As Object(), Optional ByVal Customize As Boolean = False, Optional ByVal TimeOut As Integer = defInteger) As DataSet
        ' rtnObj is declared outside Try so the cast after the block can reach it.
        Dim rtnObj As Object = Nothing
        Try
            '此類別 using dispose 的功能是及時釋放不能複用的資源 IP port ...
            '如不釋放 在Time-Wait時間內不能訪問
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    tmpObj.Timeout = TimeOut
                End If
                rtnObj = tmpObj.invokeSrv(Method, parameters)
            End Using
            ' A null result returns Nothing; any other result that is not a DataSet makes the
            ' final CType throw InvalidCastException.
            If rtnObj Is Nothing Then Return Nothing
        Catch ex As MESException
            Throw
        Catch ex As Exception
            Throw
        End Try
        Return CType(rtnObj, DataSet)
    End Function

   
    ''' <summary>
    ''' 考慮到傳輸,特殊情況下invokeSrv返回 DateTime 的數據,以下方法從返回XML串轉爲 DateTime
    ''' </summary>
    ''' <param name="Method">調用的方法</param>
    ''' <param name="parameters">參數列表</param>
    ''' <param name="Customize">是否為客戶流程</param>
    ''' <param name="TimeOut">超時時間</param>
    ''' <returns>返回時間 DateTime.MinValue表示返回為Null</returns>
    ''' <remarks></remarks>
    Public Shared Function invokeSrvDateTime(ByVal Method As String, ByVal parameters As Object(), Optional ByVal Customize As Boolean = False, Optional ByVal TimeOut As Integer = defInteger) As DateTime
        Dim rtnObj As Object = Nothing
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    tmpObj.Timeout = TimeOut
                End If
                rtnObj = tmpObj.invokeSrv(Method, parameters)
            End Using
            ' A null result is reported as DateTime.MinValue. Because Option Strict is Off, the
            ' final CType from Object uses VB's run-time conversion, so a string that parses as a
            ' date is also accepted.
            If rtnObj Is Nothing Then Return DateTime.MinValue
        Catch ex As MESException
            Throw
        Catch ex As Exception
            Throw
        End Try
        Return CType(rtnObj, DateTime)
    End Function

    
    ''' <summary>
    ''' 考慮到傳輸,特殊情況下invokeSrv返回 Boolean 的數據,以下方法從返回XML串轉爲 Boolean
    ''' </summary>
    ''' <param name="Method">調用的方法</param>
    ''' <param name="parameters">參數列表</param>
    ''' <param name="Customize">是否為客戶流程</param>
    ''' <param name="TimeOut">超時時間</param>
    ''' <returns>返回値:服務器返回的XML資料</returns>
    ''' <remarks></remarks>
    Public Shared Function invokeSrvBoolean(ByVal Method As String, ByVal parameters As Object(), Optional ByVal Customize As Boolean = False, Optional ByVal TimeOut As Integer = defInteger) As Boolean
        Dim rtnObj As Object = Nothing
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    tmpObj.Timeout = TimeOut
                End If
                rtnObj = tmpObj.invokeSrv(Method, parameters)
            End Using

        Catch ex As MESException
            Throw
        Catch ex As Exception
            Throw
        End Try
        ' A null result converts to False, and a string result is converted by VB's run-time
        ' rules, so "True" and "False" texts are accepted.
        Return CType(rtnObj, Boolean)
    End Function


#End Region

#Region "*****************調用WebService並保存登入信息session******************"

    '根據MO在WebService保存登入信息(session)
    '2017/3/1由於此方法定義參數與InvokeSrv相同,react碼修改爲使用此方法呼叫,因此改爲Public
    Public Shared Function invokeSrv_Session(ByVal Method As String, ByVal InXml As String, Optional ByVal Customize As Boolean = False, Optional ByVal TimeOut As Integer = defInteger) As String
        ' Same call shape as the single-XML InvokeSrv, but routed to the proxy's
        ' invokeSrv_Session.
        Try
            Using tmpObj As New wsInvoke.wsInvoke
                '修改成多國語言
                tmpObj.Url = LocalizeWebService(tmpObj.Url.ToString, Customize)
                '壓縮後傳送(選項:一定要)
                tmpObj.EnableDecompression = True
                '設置超時時間(選項)
                If TimeOut <> defInteger Then
                    tmpObj.Timeout = TimeOut
                End If
                Return tmpObj.invokeSrv_Session(Method, New Object() {InXml})
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region


    Private Shared Function funGetClassName(ByVal url As String) As String
        Dim Arr1() As String = url.Split("/")
        Dim Arr2() As String = Arr1(Arr1.Length - 1).Split(".")
        Return Arr2(0)
    End Function

    ''' <summary>
    ''' 動態調用Web服務
    ''' </summary>
    ''' <param name="WebServiceURL">Web服務的URL地址</param>
    ''' <param name="MethodName">方法名稱</param>
    ''' <param name="InXml">傳入參數XML</param>
    ''' <returns>返回值XML</returns>
    ''' <remarks>WebServiceURL形式為http://localhost:7802/GM.ashx</remarks>
    Public Shared Function invokeWS_Dynamic(ByVal WebServiceURL As String, ByVal MethodName As String, ByVal InXml As String) As String
        ' Every call downloads the WSDL and compiles a new in-memory assembly, so it costs far
        ' more than the fixed-proxy InvokeSrv family. A failure at any step (download, parse,
        ' compile, type lookup or invocation) surfaces as an exception.
        Dim strOutXml As String = ""
        Dim ReturnObj As Object = Nothing
        Dim myClassName As String = ""
        Try
            myClassName = funGetClassName(WebServiceURL)
            Dim description As ServiceDescription
            ' The description is fetched from the service URL with "?WSDL" appended. Using closes
            ' both the stream and the WebClient once the description has been parsed.
            Using Client As New WebClient, stream As Stream = Client.OpenRead(WebServiceURL + "?WSDL")
                description = ServiceDescription.Read(stream)
            End Using
            'Initialize a service description importer.
            Dim Importer As New ServiceDescriptionImporter
            ' With an empty app-setting key and base URL, the generated proxy keeps the service
            ' address written in the WSDL.
            Importer.AddServiceDescription(description, "", "")
            'Generate a proxy client.
            Dim nmspace As New System.CodeDom.CodeNamespace
            Dim unit As New System.CodeDom.CodeCompileUnit
            unit.Namespaces.Add(nmspace)
            Importer.Import(nmspace, unit)
            'Step 3:  Compile the assembly
            Dim ic As System.CodeDom.Compiler.CodeDomProvider
            ic = New Microsoft.VisualBasic.VBCodeProvider
            Dim parameters As New System.CodeDom.Compiler.CompilerParameters()
            parameters.GenerateExecutable = False
            parameters.GenerateInMemory = True
            parameters.ReferencedAssemblies.Add("System.dll")
            parameters.ReferencedAssemblies.Add("System.XML.dll")
            parameters.ReferencedAssemblies.Add("System.Web.Services.dll")
            parameters.ReferencedAssemblies.Add("System.Data.dll")
            ' Compiles a library kept in memory against the four framework assemblies listed. All
            ' compiler errors are joined, one per line, into a single exception message.
            Dim results As CompilerResults = ic.CompileAssemblyFromDom(parameters, unit)
            ' Check For Errors
            If results.Errors.HasErrors Then
                Dim sb As New System.Text.StringBuilder()
                For Each cerror As CompilerError In results.Errors
                    sb.Append(cerror.ToString())
                    sb.Append(System.Environment.NewLine)
                Next
                Throw New Exception(sb.ToString())
            End If
            Dim assembly As System.Reflection.Assembly
            assembly = results.CompiledAssembly
            ' (8) Create an instance of the WebService class
            Dim t As Type = assembly.GetType(myClassName, True, True)
            Dim obj As Object = Activator.CreateInstance(t)

            Dim mi As MethodInfo = Nothing
            ' GetMethod matches the exact name and returns Nothing when none exists. The Invoke
            ' below then fails inside the inner Try, so the problem is reported as "InvokeSrv
            ' Fail!" with the URL.
            mi = t.GetMethod(MethodName)

            ' (9) Invoke the web service
            Try
                ' The method is called with exactly one argument, the XML string, so the service
                ' method must take a single string. Invoke wraps a service fault in
                ' TargetInvocationException, so the inner message is reported when there is one.
                ReturnObj = mi.Invoke(obj, New Object() {InXml})
            Catch ex As Exception
                Throw New Exception("InvokeSrv Fail!" & vbCrLf & WebServiceURL & vbCrLf & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message))
            End Try

            ' TryCast turns a return value that is not a string into Nothing instead of throwing.
            strOutXml = TryCast(ReturnObj, String)
        Catch ex As Exception
            Throw
        End Try
        Return strOutXml
    End Function

End Class
