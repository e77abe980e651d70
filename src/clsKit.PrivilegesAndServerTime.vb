' Asks the application server, through XML requests built with the CombineXML helpers and sent by
' InvokeSrv, for function and control privileges and for the application and database server
' clocks. funExeGroupControlPriv drives the control path. It first loads the function's control
' table with funLoadSYSFunctionControl, then the user's usable-control list with
' funLoadUserFormUsableControl, and sets Enabled on each passed control from the two.
' funGetFunctionNo maps a form name to its function number, first from the cached table in
' clsGlobalVariables.dsControl and otherwise from the server, whose answer also fills that cache.
' Each request carries an identity built from the computer name, the logged-in user and the local
' time from GetNow, and errors raised inside the requests are shown in dialogs rather than passed
' to the caller.
Partial Public Class clsKit

#Region "use Database_Access(clsDBA.vb)"

#Region "Function Privileges Control"
    ''' <summary>
    ''' Sets Enabled on every control in colControl whose runtime type is in the list below.
    ''' Controls flagged UpdateDBFlag=1 in the function's control table are disabled, and unflagged
    ''' ones are enabled. A control named in the user's usable-control list is then enabled again.
    ''' UserNo "Null" stands for the logged-in user, and the properties are late-bound through
    ''' Object.
    ''' </summary>
    Private Shared Function funExeGroupControlPriv(ByVal colControl As Collection, ByVal FunctionNo As String, Optional ByVal UserNo As String = "Null") As String
        Dim iexecution As Integer = -1
        Dim dtCurrent As DataTable = Nothing

        Cursor.Current = Cursors.WaitCursor

        Dim dsTemp As New DataSet
        Dim bUseHideColumn As Boolean = False

        Try
            ' With no control table, or one with no rows, the method stops before any control is
            ' touched, so every control keeps its current state.
            dtCurrent = funLoadSYSFunctionControl(FunctionNo)
            If dtCurrent Is Nothing OrElse dtCurrent.Rows.Count = 0 Then Exit Function

            ' Both branches pass UserNo through unchanged, and the callee turns "Null" into the
            ' logged-in user's number.
            If UserNo = "Null" Then
                iexecution = funLoadUserFormUsableControl(dsTemp, FunctionNo, "Null")
                If iexecution < 0 Then
                    bUseHideColumn = False
                End If
            Else
                iexecution = funLoadUserFormUsableControl(dsTemp, FunctionNo, UserNo)
                If iexecution < 0 Then
                    bUseHideColumn = False
                End If
            End If

            ' The usable-control override is applied only when the service returned a first table
            ' with at least one row. An empty or failed load therefore leaves only the
            ' UpdateDBFlag rule in force.
            If dsTemp.Tables.Count = 0 OrElse dsTemp.Tables(0).Rows.Count = 0 Then
                bUseHideColumn = False
            Else
                bUseHideColumn = True
            End If

            For Each ctl As Object In colControl
                Select Case TypeName(ctl)
                    ' TypeName gives the runtime class name without its namespace, so a control of
                    ' any other class, or a subclass with its own name, is skipped and keeps its
                    ' state.
                    Case "TextBox", "RichTextBox", "UltraTextEditor", "RadioButton", "IGRadioButton", "ComboBox", "UltraComboEditor", "CheckBox", "IGCheckBox", "NumericUpDown", "ListBox", "Button", "UltraButton", "TabPage", "UltraTabPageControl"
                        ' For example, a button named btnSave with a row UpdateDBFlag=1 and
                        ' ControlName 'btnSave' is disabled, and a button with no such row is
                        ' enabled.
                        If dtCurrent.Select("UpdateDBFlag=1 AND ControlName='" & ctl.name & "'").Length > 0 Then
                            ctl.Enabled = False
                        Else
                            ctl.Enabled = True
                        End If
                        ' This runs after the flag test, so a listed control ends enabled even
                        ' when the flag rule has just disabled it.
                        If bUseHideColumn AndAlso dsTemp.Tables(0).Select("ControlName='" & ctl.name & "'").Length > 0 Then
                            ctl.Enabled = True
                        End If
                End Select
            Next
        Catch ex As iMESException.MESException
            iMESExceptionManager.ExceptionManager.iMESShowDialog(ex.ErrorCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
        Catch ex As Exception
            iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
        Finally
            ' The dataset filled by funLoadUserFormUsableControl lives only for this call and is
            ' released on every path.
            dsTemp.Dispose()
        End Try

        Cursor.Current = Cursors.Default
    End Function

    ''' <summary>
    ''' Returns True only when the service succeeds and its controlpriv element holds a value that
    ''' CBool reads as true. Every other outcome returns False, because b starts False and the
    ''' Boolean default from Exit Function is also False.
    ''' </summary>
    Public Shared Function funChkUserFunctionControlPriv(ByVal FunctionNo As String) As Boolean
        Cursor.Current = Cursors.WaitCursor

        Dim b As Boolean = False
        Dim sOutRequest As String
        Dim sOutResult As String
        Dim sOutIdentity As String
        Dim tmpXMLHeader As String
        Dim xmlDoc As New System.Xml.XmlDocument

        ' The identity and parameters are built outside Try, so an error while building them
        ' reaches the caller instead of a dialog.
        sOutIdentity = CombineXMLIdentity(clsGlobalVariables.gComputerName, clsGlobalVariables.gUserNo, clsKit.GetNow)
        tmpXMLHeader = CombineXMLParameter("userno", "UserNo", "String", clsGlobalVariables.gUserNo, "")
        tmpXMLHeader = tmpXMLHeader & CombineXMLParameter("functionno", "FunctionNo", "String", FunctionNo, "")
        sOutRequest = CombineXMLRequest(sOutIdentity, tmpXMLHeader)

        Try
            sOutResult = InvokeSrv("wsUSR.ChkUserFunctionControlPriv", sOutRequest, False, defInteger, False)
            xmlDoc.LoadXml(sOutResult)

            If ChkExecutionSuccess(xmlDoc) Then 'ExecutionCode = 0000
                If xmlDoc.GetElementsByTagName("controlpriv").Count > 0 Then
                    ' Only the first controlpriv element and its first value child are read. Text
                    ' that CBool cannot convert is caught by the general handler below, and the
                    ' method returns False.
                    b = CBool(xmlDoc.GetElementsByTagName("controlpriv").Item(0).SelectNodes("value").Item(0).InnerXml)
                Else
                    ' A success reply without controlpriv is shown to the user as a message titled
                    ' with the function number.
                    MsgBox(ChgTranslateName_Msg("0000-200003", "[%ControlPriv%] [%is wrong%]!"), MsgBoxStyle.Exclamation, FunctionNo)
                    Exit Function
                End If
            Else
                iMESExceptionManager.ExceptionManager.iMESShowDialog(GetExceptionCode(xmlDoc), GetExceptionSysMsg(xmlDoc), GetExceptionStack(xmlDoc), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
                Exit Function
            End If

            xmlDoc = Nothing
        Catch ex As iMESException.MESException
            iMESExceptionManager.ExceptionManager.iMESShowDialog(ex.ErrorCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
        Catch ex As Exception
            iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
        Finally
            If xmlDoc IsNot Nothing Then xmlDoc = Nothing
        End Try

        Cursor.Current = Cursors.Default
        Return b
    End Function

    ''' <summary>
    ''' Fills the caller's dsTemp with the controls this user may use on the function. It returns 0
    ''' after a successful read, and -1 when the service reports failure or any step throws. A
    ''' UserNo of "Null" sends the logged-in user's number.
    ''' </summary>
    Private Shared Function funLoadUserFormUsableControl(ByRef dsTemp As DataSet, ByVal FunctionNo As String, Optional ByVal UserNo As String = "Null") As Integer
        Cursor.Current = Cursors.WaitCursor


        Dim i As Integer = -1
        Dim xmlDoc As New System.Xml.XmlDocument

        Dim xmlSchema As String
        Dim sOutRequest As String
        Dim sOutIdentity As String
        Dim tmpXMLHeader As String
        Dim tmpXMLParameter As String

        sOutIdentity = CombineXMLIdentity(clsGlobalVariables.gComputerName, clsGlobalVariables.gUserNo, clsKit.GetNow)

        If UserNo = "Null" Then
            tmpXMLParameter = CombineXMLParameter("userno", "UserNo", "String", clsGlobalVariables.gUserNo, "")
        Else
            tmpXMLParameter = CombineXMLParameter("userno", "UserNo", "String", UserNo, "")
        End If

        tmpXMLHeader = tmpXMLParameter & CombineXMLParameter("functionno", "FunctionNo", "String", FunctionNo, "")
        sOutRequest = CombineXMLRequest(sOutIdentity, tmpXMLHeader)

        Try
            Dim sOutResult As String = InvokeSrv("wsUSR.LoadUserFormUsableControl", sOutRequest, False, defInteger, False)
            xmlDoc.LoadXml(sOutResult)

            If ChkExecutionSuccess(xmlDoc) Then 'ExecutionCode = 0000
                'Schema
                xmlSchema = xmlDoc.DocumentElement.GetElementsByTagName("loaduserformusablecontrol").Item(0).SelectNodes("schema").Item(0).InnerXml
                ' The schema is read before the data so the rows fit the columns it defines. An
                ' empty schema or value string is skipped and leaves dsTemp unchanged.
                If xmlSchema <> "" Then
                    Dim lsrReader As New System.IO.StringReader(xmlSchema)
                    dsTemp.ReadXmlSchema(lsrReader)
                    lsrReader.Close()
                End If

                'Data
                Dim xmlData As String = xmlDoc.DocumentElement.GetElementsByTagName("loaduserformusablecontrol").Item(0).SelectNodes("value").Item(0).InnerXml
                If xmlData <> "" Then
                    Dim lsrReader As New System.IO.StringReader(xmlData)
                    dsTemp.ReadXml(lsrReader)
                    lsrReader.Close()
                End If
            Else
                iMESExceptionManager.ExceptionManager.iMESShowDialog(GetExceptionCode(xmlDoc), GetExceptionSysMsg(xmlDoc), GetExceptionStack(xmlDoc), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
                Return i
            End If

            ' i becomes 0 only after both reads finish. An exception part-way through can leave
            ' some tables or rows in dsTemp while the method still returns -1.
            i = 0
            xmlDoc = Nothing
        Catch ex As iMESException.MESException
            iMESExceptionManager.ExceptionManager.iMESShowDialog(ex.ErrorCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
        Catch ex As Exception
            iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
        Finally
            If xmlDoc IsNot Nothing Then xmlDoc = Nothing
        End Try

        Cursor.Current = Cursors.Default
        Return i
    End Function

    ''' <summary>
    ''' Returns the first table the service describes for the function, or Nothing after any
    ''' failure, once the error has been shown. Callers must therefore check for Nothing as well as
    ''' zero rows.
    ''' </summary>
    Private Shared Function funLoadSYSFunctionControl(ByVal FunctionNo As String) As DataTable
        Dim sOutIdentity As String
        Dim sOutRequest As String
        Dim tmpXMLHeader As String = Nothing
        Dim sOut As String
        Dim dsTemp As DataSet = Nothing

        sOutIdentity = CombineXMLIdentity(clsGlobalVariables.gComputerName, clsGlobalVariables.gUserNo, clsKit.GetNow)
        tmpXMLHeader = tmpXMLHeader & CombineXMLParameter("functionno", "FunctionNo", "String", FunctionNo, "")
        sOutRequest = CombineXMLRequest(sOutIdentity, tmpXMLHeader)
        Dim xmlDoc As System.Xml.XmlDocument = Nothing

        Try
            sOut = InvokeSrv("wsSYS.LoadSYSFunctionControl", sOutRequest, False, defInteger, False)
            xmlDoc = New System.Xml.XmlDocument
            xmlDoc.LoadXml(sOut)

            If ChkExecutionSuccess(xmlDoc) Then 'ExecutionCode = 0000
                dsTemp = New DataSet
                'Schema
                Dim sOutSchema As String = xmlDoc.DocumentElement.GetElementsByTagName("loadsysfunctioncontrol").Item(0).SelectNodes("schema").Item(0).InnerXml
                If sOutSchema <> "" Then
                    Dim lsrReader As New System.IO.StringReader(sOutSchema)
                    dsTemp.ReadXmlSchema(lsrReader)
                    lsrReader.Close()
                End If

                'Data
                Dim sOutData As String = xmlDoc.DocumentElement.GetElementsByTagName("loadsysfunctioncontrol").Item(0).SelectNodes("value").Item(0).InnerXml
                If sOutData <> "" Then
                    Dim lsrReader As New System.IO.StringReader(sOutData)
                    ' InferSchema adds any tables or columns in the data that the schema did not
                    ' declare, instead of dropping them.
                    dsTemp.ReadXml(lsrReader, XmlReadMode.InferSchema)
                    lsrReader.Close()
                End If

                ' The copy is taken before Finally disposes dsTemp, so the returned table is not
                ' part of that set. If neither schema nor data arrived, Tables(0) does not exist,
                ' and the error goes to the general handler, which returns Nothing.
                Return dsTemp.Tables(0).Copy
            Else
                ' This exception is caught by the first handler just below, so the service error
                ' appears as a dialog and the method returns Nothing.
                Throw New iMESException.MESException(GetExceptionCode(xmlDoc), GetExceptionSysMsg(xmlDoc))
            End If
        Catch ex As iMESException.MESException
            iMESExceptionManager.ExceptionManager.iMESShowDialog(ex.ErrorCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
        Catch ex As Exception
            iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
        Finally
            If dsTemp IsNot Nothing Then
                dsTemp.Dispose()
                dsTemp = Nothing
            End If
            If xmlDoc IsNot Nothing Then xmlDoc = Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the function number for FormName, or "Null" when neither the cache nor the server
    ''' has a matching row.
    ''' </summary>
    Private Shared Function funGetFunctionNo(ByVal FormName As String) As String
        Dim sOut As String = "Null"
        ' The cached function table is used when it holds this form. Otherwise the server is asked,
        ' and the answer is merged into the shared dsControl.
        If clsGlobalVariables.dsControl.Tables(clsGlobalVariables.tblSysFunction) IsNot Nothing AndAlso clsGlobalVariables.dsControl.Tables(clsGlobalVariables.tblSysFunction).Select("FormName = '" & FormName & "'").Length > 0 Then
            sOut = clsGlobalVariables.dsControl.Tables(clsGlobalVariables.tblSysFunction).Select("FormName = '" & FormName & "'")(0).Item("FunctionNo").ToString
        Else
            Dim sOutIdentity As String
            Dim tmpXMLHeader As String
            Dim sOutRequest As String
            Dim xmlSchema As String
            Dim xmlData As String
            Dim sOutResult As String

            sOutIdentity = CombineXMLIdentity(clsGlobalVariables.gComputerName, clsGlobalVariables.gUserNo, clsKit.GetNow)
            ' The server filter compares upper-cased names and doubles apostrophes, so a form
            ' named frm'Lot is sent as Upper(FormName) = 'FRM''LOT'.
            tmpXMLHeader = CombineXMLAdditional(CombineAddXML_Condition("Upper(FormName) = '" & FormName.ToUpper.Replace("'", "''") & "'"))
            sOutRequest = CombineXMLRequest(sOutIdentity, tmpXMLHeader)
            Dim xmlDoc As New System.Xml.XmlDocument
            Try
                sOutResult = InvokeSrv("wsSYS.LoadSystemFunction", sOutRequest, False, defInteger, False)
                xmlDoc.LoadXml(sOutResult)

                If ChkExecutionSuccess(xmlDoc) Then
                    ' The table name comes from the response and replaces the global before the
                    ' lookup, so later cache checks search the table this reply filled.
                    clsGlobalVariables.tblSysFunction = xmlDoc.GetElementsByTagName("returnvalue").Item(0).SelectNodes("loadsystemfunction").Item(0).SelectNodes("name").Item(0).InnerXml

                    'Schema
                    xmlSchema = xmlDoc.DocumentElement.GetElementsByTagName("loadsystemfunction").Item(0).SelectNodes("schema").Item(0).InnerXml
                    If xmlSchema <> "" Then
                        Dim lsrReader As New System.IO.StringReader(xmlSchema)
                        clsGlobalVariables.dsControl.ReadXmlSchema(lsrReader)
                        lsrReader.Close()
                    End If

                    'Data
                    xmlData = xmlDoc.DocumentElement.GetElementsByTagName("loadsystemfunction").Item(0).SelectNodes("value").Item(0).InnerXml
                    If xmlData <> "" Then
                        Dim lsrReader As New System.IO.StringReader(xmlData)
                        clsGlobalVariables.dsControl.ReadXml(lsrReader, XmlReadMode.InferSchema)
                        lsrReader.Close()
                    End If

                    ' Tables returns Nothing for an unknown name, so a reply without that table
                    ' leaves sOut at "Null" without throwing.
                    If clsGlobalVariables.dsControl.Tables(clsGlobalVariables.tblSysFunction) IsNot Nothing Then
                        If clsGlobalVariables.dsControl.Tables(clsGlobalVariables.tblSysFunction).Select("FormName = '" & FormName & "'").Length > 0 Then
                            sOut = clsGlobalVariables.dsControl.Tables(clsGlobalVariables.tblSysFunction).Select("FormName = '" & FormName & "'")(0).Item("FunctionNo").ToString
                        End If
                    End If
                Else
                    iMESExceptionManager.ExceptionManager.iMESShowDialog(GetExceptionCode(xmlDoc), GetExceptionSysMsg(xmlDoc), GetExceptionStack(xmlDoc), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
                End If
            Catch ex As Exception
                iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            Finally
                xmlDoc = Nothing
            End Try
        End If


        Return sOut
    End Function
#End Region

    ''' <summary>
    ''' Returns the application server's clock, parsed from the value child of apservertime. Only a
    ''' successful parse returns through dtTemp. Every other path leaves by Exit Function and yields
    ''' the default Date value, not defDateTime.
    ''' </summary>
    Public Shared Function funGetAPServerTime() As Date
        Dim sOutResult As String

        Dim dtTemp As Date = defDateTime

        Dim xmlDoc As New System.Xml.XmlDocument

        Try
            Dim sOutIdentity As String = CombineXMLIdentity(clsGlobalVariables.gComputerName, clsGlobalVariables.gUserNo, clsKit.GetNow)
            Dim tmpXMLHeader As String = ""
            sOutResult = InvokeSrv("wsSYS.GetAPServerTime", CombineXMLRequest(sOutIdentity, tmpXMLHeader), False, defInteger, False)

            xmlDoc.LoadXml(sOutResult)

            If ChkExecutionSuccess(xmlDoc) Then 'ExecutionCode = 0000
                If xmlDoc.GetElementsByTagName("apservertime").Count > 0 Then
                    ' CDate parses the text using the client's current culture, so the server's
                    ' date format must be one that culture accepts, or the general handler catches
                    ' the error.
                    dtTemp = CDate(xmlDoc.GetElementsByTagName("apservertime").Item(0).SelectNodes("value").Item(0).InnerXml)
                Else
                    MsgBox(ChgTranslateName_Msg("0000-200003", "[%GetAPServerTime%] [%is wrong%]!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If
            Else
                iMESExceptionManager.ExceptionManager.iMESShowDialog(GetExceptionCode(xmlDoc), GetExceptionSysMsg(xmlDoc), GetExceptionStack(xmlDoc), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
                Exit Function
            End If

            xmlDoc = Nothing
        Catch ex As iMESException.MESException
            iMESExceptionManager.ExceptionManager.iMESShowDialog(ex.ErrorCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            Exit Function
        Catch ex As Exception
            iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            Exit Function
        Finally

        End Try

        Return dtTemp
    End Function

    ''' <summary>
    ''' Works like funGetAPServerTime, but calls wsSYS.GetDBServerTime and reads the dbservertime
    ''' element, with the same default-Date result on each failure path.
    ''' </summary>
    Public Shared Function funGetDBServerTime() As Date
        Dim sOutResult As String

        Dim dtTemp As Date = defDateTime

        Dim xmlDoc As New System.Xml.XmlDocument

        Try
            Dim sOutIdentity As String = CombineXMLIdentity(clsGlobalVariables.gComputerName, clsGlobalVariables.gUserNo, clsKit.GetNow)
            Dim tmpXMLHeader As String = ""
            sOutResult = InvokeSrv("wsSYS.GetDBServerTime", CombineXMLRequest(sOutIdentity, tmpXMLHeader), False, defInteger, False)

            xmlDoc.LoadXml(sOutResult)

            If ChkExecutionSuccess(xmlDoc) Then 'ExecutionCode = 0000
                If xmlDoc.GetElementsByTagName("dbservertime").Count > 0 Then
                    dtTemp = CDate(xmlDoc.GetElementsByTagName("dbservertime").Item(0).SelectNodes("value").Item(0).InnerXml)
                Else
                    MsgBox(ChgTranslateName_Msg("0000-200003", "[%GetDBServerTime%] [%is wrong%]!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If
            Else
                iMESExceptionManager.ExceptionManager.iMESShowDialog(GetExceptionCode(xmlDoc), GetExceptionSysMsg(xmlDoc), GetExceptionStack(xmlDoc), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
                Exit Function
            End If

            xmlDoc = Nothing
        Catch ex As iMESException.MESException
            iMESExceptionManager.ExceptionManager.iMESShowDialog(ex.ErrorCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            Exit Function
        Catch ex As Exception
            iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
            Exit Function
        Finally

        End Try

        Return dtTemp
    End Function
#End Region

    ''' <summary>
    ''' Gives the local time as a four-digit year, two-digit month and day, and a 24-hour time to
    ''' the second. Each request identity in this class uses this string.
    ''' </summary>
    Public Shared Function GetNow() As String
        ' In a custom format, "/" and ":" become the current culture's date and time separators,
        ' so the text can differ between machines with different regional settings.
        Return Now.ToString("yyyy/MM/dd HH:mm:ss")
    End Function

    ''' <summary>
    ''' Uses the same pattern as GetNow for any given Date, so the output also follows the current
    ''' culture's separators.
    ''' </summary>
    Public Shared Function GetFormatTime(ByVal d As Date) As String
        Return d.ToString("yyyy/MM/dd HH:mm:ss")
    End Function

End Class
