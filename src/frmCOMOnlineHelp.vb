' Builds a read-only help page for another form of the application and fills it from three wsSYS
' services and the control lists that the caller passes in. On load, funMainExecution runs
' LoadTableMap, then LoadFormDesc, which may add a heading and an RTF description text box. It
' then builds one description table per control list (FormInfo first, then each grid in tab order)
' through LoadTableDesc, with funGetFormOrEmpty or funGetFormDesc as fallbacks, and binds each
' table through funChgResSortShow. All these tables collect in dsData, and the loop counters i and
' j are shared across methods. funChangeGridStyle then styles each bound grid, stacks it down
' pnlOnlineHelp using intSumTop, highlights the requested rows and scrolls to them.
Imports System.Xml
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors
Imports iMESUltraGrid
Imports iMESException
Imports iMESExceptionManager

''' <summary>
''' Callers fill the public fields before showing the form, because the Load handler reads all of
''' them at once.
''' </summary>
Public Class frmCOMOnlineHelp

#Region "Public Variables And Function For Other Form"
    ''' <summary>
    ''' Passed unchanged to clsKit.ExeGroupControlPriv on load; it defaults to the literal text
    ''' "Null".
    ''' </summary>
    Public PrivFunNo As String = "Null"
    ''' <summary>
    ''' Must hold a "FormInfo" table and a "TotalGridInfo" table, plus one table per grid named by
    ''' TotalGridInfo's DataTableName. Control rows need ControlName, ControlOrder, IsDividing and
    ''' ControlCaption. Tables are fetched by name without a check, so a missing one raises an
    ''' exception that funMainExecution catches and shows.
    ''' </summary>
    Public dsControlsInfo As DataSet
    ''' <summary>
    ''' Index 0 is the module number and index 1 the form name; both are upper-cased in every
    ''' request. With four or more entries, index 2 names the grid and index 3 the column to
    ''' highlight and scroll to. An optional index 4 gives how many dividing rows must come before
    ''' that column.
    ''' </summary>
    Public strModuleFormName() As String
    ''' <summary>
    ''' A flat list of pairs: an even index holds a grid name ending in "_V", and the next index
    ''' holds a ColumnName whose rows are highlighted in that grid.
    ''' </summary>
    Public strFocusName() As String
#End Region

#Region "common variables declaration"
    'variables declaration
    Private strAppResources As String
    ''' <summary>
    ''' Collects the table-map, form-description and per-control description tables; each loader
    ''' removes its own earlier table by name before reading, so repeated loads do not merge rows.
    ''' </summary>
    Private dsData As New DataSet
    ''' <summary>
    ''' Scratch result of Select calls, shared by every method; its contents only mean something
    ''' right after the line that assigns it.
    ''' </summary>
    Private drSel() As DataRow
    ''' <summary>
    ''' Reused for every service response; each LoadXml replaces the previous document.
    ''' </summary>
    Private XmlDoc As New XmlDocument
    Private InXml As String
    Private OutXml As String
    Private strIdentity As String
    Private strParameter As String
    ''' <summary>
    ''' Name of the table returned by LoadTableMap; LoadTableDesc and funGetFormOrEmpty look it up
    ''' again, so LoadTableMap must run first.
    ''' </summary>
    Private strTableMap As String
    ''' <summary>
    ''' Name of the table returned by LoadFormDesc; the fallback builders and LoadTableDesc read
    ''' descriptions from it.
    ''' </summary>
    Private strFormdesc As String
    ''' <summary>
    ''' Shared loop counters. Many methods loop with For Me.i, so a call made inside such a loop
    ''' must not loop on Me.i itself. The nested grid loop in funMainExecution uses a local i, so
    ''' its calls do not disturb it.
    ''' </summary>
    Private i, j As Integer
    ''' <summary>
    ''' Running vertical position inside pnlOnlineHelp. It starts at iugResult.Top and grows past
    ''' the description label, the text box and then each grid as they are placed.
    ''' </summary>
    Private intSumTop As Integer
    ''' <summary>
    ''' Created only by LoadFormDesc, and only after an attachment row is found; the ContentsResized
    ''' handler resizes it.
    ''' </summary>
    Private rtxDynamic As System.Windows.Forms.RichTextBox
#End Region

#Region "form_load"
    Private Sub frmCOMOnlineHelp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Data loading and binding must finish before funChangeGridStyle can style the bound
        ' grids. Resources and privileges are applied last so that they also reach the controls
        ' created at run time.
        Cursor.Current = Cursors.WaitCursor
        strAppResources = Application.StartupPath
        ' A network-deployed copy writes its attachment files under the APPDATA folder instead of
        ' the startup folder; LoadFormDesc uses strAppResources for both the zip and the extracted
        ' RTF.
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
            strAppResources = System.Environment.GetEnvironmentVariable("APPDATA") + "\zalriLor\MESSeries"
        End If
        funMainExecution()
        funChangeGridStyle()
        Call clsKit.ExeChangeResource(Me, gLanguageMode)
        Call clsKit.ExeGroupControlPriv(Me, PrivFunNo, "Null")
        Cursor.Current = Cursors.Default
    End Sub
#End Region

#Region "load tablemap of form,then change language"
    ''' <summary>
    ''' Requests the control-to-table mapping (rows with ControlName and TableName) for this module
    ''' and form. It returns -1 only when the service reports failure, which stops funMainExecution.
    ''' After success, or after a caught exception has been shown, it returns 0.
    ''' </summary>
    Private Function LoadTableMap() As Integer
        LoadTableMap = -1
        If Not IsNothing(dsData.Tables.Item(strTableMap)) Then dsData.Tables.Remove(strTableMap)
        strIdentity = clsKit.CombineXMLIdentity(gComputerName, gUserNo, clsKit.GetNow)
        ' Both keys are upper-cased, matching the upper-cased ControlName comparisons used later
        ' against the returned rows.
        strParameter = clsKit.CombineXMLParameter("moduleno", "ModuleNo", "String", strModuleFormName(0).ToUpper, "")
        strParameter &= clsKit.CombineXMLParameter("formname", "FormName", "String", strModuleFormName(1).ToUpper, "")
        InXml = clsKit.CombineXMLRequest(strIdentity, strParameter)
        Try
            OutXml = clsKit.InvokeSrv("wsSYS.LoadSystemTableMap", InXml, False, defInteger, False)
            XmlDoc.LoadXml(OutXml)
            If clsKit.ChkExecutionSuccess(XmlDoc) Then
                ' The response is read as returnvalue/systemtablemap with name, schema and value
                ' children; name becomes the table's key in dsData.
                strTableMap = XmlDoc.GetElementsByTagName("returnvalue").Item(0).SelectNodes("systemtablemap").Item(0).SelectNodes("name").Item(0).InnerXml
                Dim strSchema As String = XmlDoc.DocumentElement.GetElementsByTagName("systemtablemap").Item(0).SelectNodes("schema").Item(0).InnerXml
                Dim sr As IO.StringReader
                ' The schema is read before the data so that ReadXml builds typed columns; an
                ' empty schema or an empty value is simply skipped.
                If strSchema <> "" Then
                    sr = New IO.StringReader(strSchema)
                    dsData.ReadXmlSchema(sr)
                    sr.Close()
                End If
                Dim strData As String = XmlDoc.DocumentElement.GetElementsByTagName("systemtablemap").Item(0).SelectNodes("value").Item(0).InnerXml
                If strData <> "" Then
                    sr = New IO.StringReader(strData)
                    dsData.ReadXml(sr)
                    sr.Close()
                End If
            Else
                ' The service answered but reported failure; its code, message and stack are
                ' shown, and -1 is returned.
                ExceptionManager.iMESShowDialog(clsKit.GetExceptionCode(XmlDoc), clsKit.GetExceptionSysMsg(XmlDoc), clsKit.GetExceptionStack(XmlDoc), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
                Exit Function
            End If
        Catch ex As MESException
            ExceptionManager.iMESShowDialog(CStr(ex.ErrorCode), ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
        Catch ex As Exception
            ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
        End Try
        LoadTableMap = 0
    End Function
#End Region

#Region "load formdesc of form,then show descriptions"
    ''' <summary>
    ''' Requests per-control descriptions for this form in three languages. The row whose
    ''' ControlName equals the form name may carry a zipped RTF attachment for each language. When
    ''' one exists, it adds a heading label and a read-only RichTextBox at intSumTop and advances
    ''' intSumTop. It returns 0 when there are no rows, no form row or no attachment for the current
    ''' language; these cases only skip the text part.
    ''' </summary>
    Private Function LoadFormDesc() As Integer
        Dim byteFile As Byte()
        LoadFormDesc = -1
        If Not IsNothing(dsData.Tables.Item(strFormdesc)) Then dsData.Tables.Remove(strFormdesc)
        strIdentity = clsKit.CombineXMLIdentity(gComputerName, gUserNo, clsKit.GetNow)
        strParameter = clsKit.CombineXMLParameter("moduleno", "ModuleNo", "String", strModuleFormName(0).ToUpper, "")
        strParameter &= clsKit.CombineXMLParameter("formname", "FormName", "String", strModuleFormName(1).ToUpper, "")
        InXml = clsKit.CombineXMLRequest(strIdentity, strParameter)
        Try
            OutXml = clsKit.InvokeSrv("wsSYS.LoadSystemFormDesc", InXml, False, defInteger, False)
            XmlDoc.LoadXml(OutXml)
            If clsKit.ChkExecutionSuccess(XmlDoc) Then
                strFormdesc = XmlDoc.GetElementsByTagName("returnvalue").Item(0).SelectNodes("systemformdesc").Item(0).SelectNodes("name").Item(0).InnerXml
                Dim strSchema As String = XmlDoc.DocumentElement.GetElementsByTagName("systemformdesc").Item(0).SelectNodes("schema").Item(0).InnerXml
                Dim sr As IO.StringReader
                If strSchema <> "" Then
                    sr = New IO.StringReader(strSchema)
                    dsData.ReadXmlSchema(sr)
                    sr.Close()
                End If
                Dim strData As String = XmlDoc.DocumentElement.GetElementsByTagName("systemformdesc").Item(0).SelectNodes("value").Item(0).InnerXml
                If strData <> "" Then
                    sr = New IO.StringReader(strData)
                    dsData.ReadXml(sr)
                    sr.Close()
                    ' With no description rows, nothing is added to the panel, but the empty table
                    ' stays in dsData for the fallback builders.
                    If dsData.Tables.Item(strFormdesc).Rows.Count = 0 Then
                        LoadFormDesc = 0
                        Exit Function
                    End If
                    ' The form's own description row is keyed by the upper-cased form name in
                    ' ControlName.
                    drSel = dsData.Tables.Item(strFormdesc).Select("ControlName='" + strModuleFormName(1).ToUpper + "'")
                    If drSel.Length > 0 Then
                        ' A language mode other than these three leaves byteFile Nothing. The
                        ' label and text box are still created, but no file is written and the box
                        ' stays empty.
                        Select Case gLanguageMode.ToUpper
                            Case "EN"
                                ' A DBNull attachment converts to "", so a language without an
                                ' attachment ends here before any control is created.
                                If drSel(0).Item("AttachFile_EN").ToString = "" Then
                                    LoadFormDesc = 0
                                    Exit Function
                                End If
                                byteFile = drSel(0).Item("AttachFile_EN")
                            Case "ZH-CHT"
                                If drSel(0).Item("AttachFile_CHT").ToString = "" Then
                                    LoadFormDesc = 0
                                    Exit Function
                                End If
                                byteFile = drSel(0).Item("AttachFile_CHT")
                            Case "ZH-CHS"
                                If drSel(0).Item("AttachFile_CHS").ToString = "" Then
                                    LoadFormDesc = 0
                                    Exit Function
                                End If
                                byteFile = drSel(0).Item("AttachFile_CHS")
                        End Select
                    Else
                        LoadFormDesc = 0
                        Exit Function
                    End If

                    ' The heading label is created from the Label type itself by reflection,
                    ' giving an ordinary new Label.
                    Dim strCompleteTypeName As String = "System.Windows.Forms.Label"
                    Dim TypeLabel As Type = Reflection.Assembly.GetAssembly(GetType(Label)).GetType(strCompleteTypeName)
                    Dim dynamicLbl As Label = Activator.CreateInstance(TypeLabel)
                    Me.pnlOnlineHelp.Controls.Add(dynamicLbl)
                    dynamicLbl.Top = intSumTop - 10
                    intSumTop += dynamicLbl.Height
                    dynamicLbl.Left = Me.iugResult.Left
                    dynamicLbl.Width = Me.iugResult.Width - 20
                    dynamicLbl.Height = 30
                    dynamicLbl.ForeColor = Color.DimGray
                    dynamicLbl.Font = New Font("微軟正黑體", 14, FontStyle.Bold)
                    dynamicLbl.Text = " "
                    dynamicLbl.Name = "lblFormDesc"

                    strCompleteTypeName = "System.Windows.Forms.RichTextBox"
                    Dim TypeRichTextBox As Type = Reflection.Assembly.GetAssembly(GetType(RichTextBox)).GetType(strCompleteTypeName)
                    Me.rtxDynamic = Activator.CreateInstance(TypeRichTextBox)
                    pnlOnlineHelp.Controls.Add(rtxDynamic)
                    ' The box shows no scroll bars, so this handler keeps its height equal to its
                    ' content, and the panel scrolls instead.
                    AddHandler rtxDynamic.ContentsResized, AddressOf richTextBox_ContentsResized

                    Dim FinalPath As String
                    Dim FS As System.IO.FileStream
                    If Not byteFile Is Nothing Then
                        ' A fixed file name in strAppResources; FileMode.Create truncates any
                        ' earlier file, so each window overwrites the previous zip.
                        FinalPath = strAppResources + "\AttachFile.zip"
                        FS = New System.IO.FileStream(FinalPath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                        FS.Write(byteFile, 0, byteFile.Length)
                        FS.Close()

                        ' The zip is deleted when extraction reports failure, and the description is
                        ' loaded only from a successful one, never from an earlier window's file.
                        If Not clsKit.ZipPachage.UnCompressFile(strAppResources, FinalPath, True) Then
                            System.IO.File.Delete(FinalPath)
                        Else
                            ' The extracted description is read from AttachFile.Rtf in the same
                            ' folder as the zip.
                            rtxDynamic.LoadFile(strAppResources & "\AttachFile.Rtf", RichTextBoxStreamType.RichText)
                        End If
                    End If

                    rtxDynamic.Top = intSumTop
                    rtxDynamic.Left = Me.iugResult.Left
                    rtxDynamic.BackColor = Color.White
                    rtxDynamic.BorderStyle = BorderStyle.None
                    rtxDynamic.ScrollBars = RichTextBoxScrollBars.None
                    rtxDynamic.ReadOnly = True

                    ' Selecting all text makes SelectionType report every content kind present in
                    ' the box.
                    rtxDynamic.SelectAll()

                    ' SelectionType is a flags value, so ToString gives comma-separated names such
                    ' as "Text, Object". A part containing "Object" means some embedded object
                    ' exists.
                    Dim strType() As String = rtxDynamic.SelectionType.ToString().Split(New Char() {","c})
                    Dim blnHaveObject As Boolean = False
                    For j As Integer = 0 To strType.Length - 1
                        If strType(j).IndexOf("Object") <> -1 Then
                            blnHaveObject = True
                            Exit For
                        End If
                    Next
                    If blnHaveObject Then
                        ' Tests one character at a time and centers the paragraph of each
                        ' character that is an embedded object. At the last index the selection is
                        ' empty, so nothing there matches.
                        For i As Integer = 0 To rtxDynamic.TextLength
                            rtxDynamic.Select(i, 1)
                            If rtxDynamic.SelectionType = RichTextBoxSelectionTypes.Object Then
                                rtxDynamic.Copy()
                                rtxDynamic.SelectionAlignment = HorizontalAlignment.Center
                            End If
                        Next i
                    End If

                    ' Resets the selection to the start so that no text appears highlighted.
                    rtxDynamic.Select(0, 0)
                    ' The next control starts 20 pixels below the text box at its current height.
                    intSumTop += (rtxDynamic.Height + 20)
                End If
            Else
                ExceptionManager.iMESShowDialog(clsKit.GetExceptionCode(XmlDoc), clsKit.GetExceptionSysMsg(XmlDoc), clsKit.GetExceptionStack(XmlDoc), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
                Exit Function
            End If
        Catch ex As MESException
            ExceptionManager.iMESShowDialog(CStr(ex.ErrorCode), ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
        Catch ex As Exception
            ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
        End Try
        LoadFormDesc = 0
    End Function
#End Region

#Region "richtextbox auto adjust"
    ''' <summary>
    ''' Grows the text box to its content plus 20 pixels of padding; for example, content 340 pixels
    ''' tall gives a 360-pixel box. The width follows the grid width less 20.
    ''' </summary>
    Private Sub richTextBox_ContentsResized(ByVal sender As Object, ByVal e As ContentsResizedEventArgs)
        Me.rtxDynamic.Height = e.NewRectangle.Height + 20
        Me.rtxDynamic.Width = Me.iugResult.Width - 20
    End Sub
#End Region

#Region "load tabledesc of bacause column of table"
    ''' <summary>
    ''' Looks up the control's database table in the table map and asks wsSYS.LoadTableDesc for
    ''' descriptions of every named control in dtControlInfo. It rebuilds the result in ControlOrder
    ''' order: each control takes the first unused matching row, else its form-description row, else
    ''' an empty placeholder. The table is stored under strAssignTableName. It returns -1, leading
    ''' the caller to funGetFormOrEmpty, when there is no control info, no map table, no map row or
    ''' an empty TableName.
    ''' </summary>
    Private Function LoadTableDesc(ByVal dtControlInfo As DataTable, ByVal strAssignTableName As String, ByVal strControlName As String) As Integer
        LoadTableDesc = -1
        Dim strColumn As String
        Dim strTableName As String
        ' The old table under this name is removed before any early exit, so a -1 return leaves no
        ' stale table for funGetFormOrEmpty to collide with.
        If Not IsNothing(dsData.Tables.Item(strAssignTableName)) Then dsData.Tables.Remove(strAssignTableName)
        strParameter = ""
        strIdentity = clsKit.CombineXMLIdentity(gComputerName, gUserNo, clsKit.GetNow)
        If dtControlInfo Is Nothing OrElse dtControlInfo.Rows.Count = 0 Then Exit Function
        If dsData.Tables.Item(strTableMap) Is Nothing = False Then
            drSel = dsData.Tables.Item(strTableMap).Select("ControlName = '" + strControlName.ToUpper + "'")
            If drSel.Length > 0 Then
                If drSel(0).Item("TableName").ToString = "" Then
                    Exit Function
                Else
                    strTableName = drSel(0).Item("TableName")
                End If
            Else
                Exit Function
            End If
        Else
            Exit Function
        End If
        ' Only controls with a non-empty name become columnname values in the request.
        drSel = dtControlInfo.Select("ControlName <> ''")
        strParameter = clsKit.CombineXMLParameter("tablename", "TableName", "String", clsKit.CInput(strTableName), "")

        If drSel.Length > 0 Then
            i = 0
            While i <> drSel.Length
                ' strColumn starts as Nothing, which &= treats as an empty string.
                strColumn &= clsKit.CombineXMLValueTag(clsKit.CombineXMLValue("columnname", drSel(i).Item("ControlName")))
                i += 1
            End While
        Else
            ' With no named controls, a single empty column name is still sent.
            strColumn &= clsKit.CombineXMLValueTag(clsKit.CombineXMLValue("columnname", ""))
        End If

        strParameter &= clsKit.CombineXMLParameterMultiValue("columnname", "ColumnName", "String", strColumn, "")
        InXml = clsKit.CombineXMLRequest(strIdentity, strParameter)
        Try
            OutXml = clsKit.InvokeSrv("wsSYS.LoadTableDesc", InXml, False, defInteger, False)
            XmlDoc.LoadXml(OutXml)
            If clsKit.ChkExecutionSuccess(XmlDoc) Then
                Dim strLoadTableDesc As String = XmlDoc.GetElementsByTagName("returnvalue").Item(0).SelectNodes("loadtabledesc").Item(0).SelectNodes("name").Item(0).InnerXml
                Dim strSchema As String = XmlDoc.DocumentElement.GetElementsByTagName("loadtabledesc").Item(0).SelectNodes("schema").Item(0).InnerXml
                Dim sr As IO.StringReader
                If strSchema <> "" Then
                    sr = New IO.StringReader(strSchema)
                    dsData.ReadXmlSchema(sr)
                    sr.Close()
                End If
                Dim strData As String = XmlDoc.DocumentElement.GetElementsByTagName("loadtabledesc").Item(0).SelectNodes("value").Item(0).InnerXml
                If strData <> "" Then
                    sr = New IO.StringReader(strData)
                    dsData.ReadXml(sr)
                    sr.Close()
                    Dim dvControl As DataView = dtControlInfo.DefaultView
                    ' Reading the sorted DefaultView by position gives controls in ControlOrder,
                    ' while Rows.Count supplies how many to read.
                    dvControl.Sort = "ControlOrder"
                    Dim dtTableDesc As New DataTable
                    ' Clone copies only the columns and the table name, so rows can be added in
                    ' control order.
                    dtTableDesc = dsData.Tables.Item(strLoadTableDesc).Clone
                    With Me
                        Dim dr As DataRow
                        For .i = 0 To dtControlInfo.Rows.Count - 1
                            ' The Loaded flag lets duplicate control names take separate rows. If
                            ' two controls are named QTY and the service returns two QTY rows, the
                            ' first control takes row one and the second takes row two. With only
                            ' one QTY row, the second control falls back to the form description.
                            drSel = dsData.Tables.Item(strLoadTableDesc).Select("ColumnName='" & dvControl(.i).Item("ControlName") & "' And Loaded = False")
                            If drSel.Length > 0 Then
                                dtTableDesc.ImportRow(drSel(0))
                                drSel(0).Item("Loaded") = True
                            Else
                                drSel = dsData.Tables.Item(strFormdesc).Select("ControlName='" & dvControl(.i).Item("ControlName") & "'")
                                If drSel.Length > 0 Then
                                    dr = dtTableDesc.NewRow()
                                    dr.Item("TableName") = drSel(0).Item("FormName")
                                    dr.Item("ColumnName") = drSel(0).Item("ControlName")
                                    dr.Item("Description_CHT") = drSel(0).Item("Description_CHT")
                                    dr.Item("Description_EN") = drSel(0).Item("Description_EN")
                                    dr.Item("Description_CHS") = drSel(0).Item("Description_CHS")
                                    dr.Item("DataType") = 2
                                    dtTableDesc.Rows.Add(dr)
                                Else
                                    ' A control found in neither source still gets a row, so every
                                    ' control in dtControlInfo appears in the grid.
                                    dr = dtTableDesc.NewRow()
                                    dr.Item("TableName") = strModuleFormName(1).ToUpper
                                    dr.Item("ColumnName") = dvControl(.i).Item("ControlName")
                                    dr.Item("DataType") = 2
                                    dtTableDesc.Rows.Add(dr)
                                End If
                            End If
                        Next
                        ' Loaded is only bookkeeping for the loop above and is not shown.
                        dtTableDesc.Columns.Remove("Loaded")
                        dsData.Tables.Remove(strLoadTableDesc)
                        dsData.Tables.Add(dtTableDesc)
                        ' The clone kept the service table's name, so this lookup finds the
                        ' rebuilt table and renames it to the caller's name.
                        dsData.Tables.Item(strLoadTableDesc).TableName = strAssignTableName
                        dvControl.Dispose()
                        dvControl = Nothing
                        ' Disposing the local reference does not take the table out of dsData,
                        ' where funChgResSortShow reads it.
                        dtTableDesc.Dispose()
                        dtTableDesc = Nothing
                    End With
                End If
            Else
                ExceptionManager.iMESShowDialog(clsKit.GetExceptionCode(XmlDoc), clsKit.GetExceptionSysMsg(XmlDoc), clsKit.GetExceptionStack(XmlDoc), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
                Exit Function
            End If
        Catch ex As MESException
            ExceptionManager.iMESShowDialog(CStr(ex.ErrorCode), ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
        Catch ex As Exception
            ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
        End Try
        LoadTableDesc = 0
    End Function
#End Region

#Region "load database desc if has dataset none to formdesc"
    ''' <summary>
    ''' Fallback after LoadTableDesc returns -1; it needs the form-description table. With no map
    ''' table or no map row, container-like controls list every form-description row for that
    ''' control whose ItemName is not 'N/A'. A map row with an empty TableName maps each control to
    ''' its form-description row or a placeholder. Any other case adds an empty table, which
    ''' funChgResSortShow then skips.
    ''' </summary>
    Private Sub funGetFormOrEmpty(ByVal dtControlInfo As DataTable, ByVal strAssignTableName As String, ByVal strControlName As String)

        If dsData.Tables.Item(strFormdesc) Is Nothing = False Then
            If dtControlInfo Is Nothing OrElse dtControlInfo.Rows.Count = 0 Then Exit Sub
            Dim blnCreateTable As Boolean = False
            Dim blnGetFromForm As Boolean = False
            Dim dv As DataView
            Dim dr As DataRow
            ' The table takes the caller's name; LoadTableDesc has already removed any earlier
            ' table with that name, so the Add at the end does not clash.
            Dim dtControlDetail As New DataTable(strAssignTableName)
            dtControlDetail.Columns.Add("ModuleNo", GetType(String))
            dtControlDetail.Columns.Add("TableName", GetType(String))
            dtControlDetail.Columns.Add("ColumnName", GetType(String))
            dtControlDetail.Columns.Add("Description_CHT", GetType(String))
            dtControlDetail.Columns.Add("Description_EN", GetType(String))
            dtControlDetail.Columns.Add("Description_CHS", GetType(String))
            dtControlDetail.Columns.Add("DataType", GetType(String))
            Try
                If dsData.Tables.Item(strTableMap) Is Nothing = True Then
                    blnCreateTable = True
                Else
                    drSel = dsData.Tables.Item(strTableMap).Select("ControlName = '" + strControlName.ToUpper + "'")
                    If drSel.Length = 0 Then
                        blnCreateTable = True
                    Else
                        If drSel(0).Item("TableName").ToString = "" Then
                            blnGetFromForm = True
                        End If
                    End If
                End If
                If blnCreateTable = True Then
                    ' True when the first three characters are iug, tvw, tbg, tbp, utp or frm,
                    ' compared case-sensitively. For example, "frmOrder" passes and "txtName" does
                    ' not, so the latter gets an empty table. A name shorter than three characters
                    ' makes Substring throw, and the Catch below shows it.
                    If Not (strControlName.Substring(0, 3) <> "iug" AndAlso strControlName.Substring(0, 3) <> "tvw" AndAlso strControlName.Substring(0, 3) <> "tbg" AndAlso strControlName.Substring(0, 3) <> "tbp" AndAlso strControlName.Substring(0, 3) <> "utp") OrElse strControlName.Substring(0, 3) = "frm" Then
                        dv = New DataView(dsData.Tables.Item(strFormdesc))
                        ' Each non-'N/A' item recorded under this control becomes one row, with
                        ' ItemName as its ColumnName.
                        dv.RowFilter = "ControlName='" + strControlName.ToUpper + "' And ItemName <> 'N/A'"
                        For Me.i = 0 To dv.Count - 1
                            dr = dtControlDetail.NewRow
                            dr.Item("ModuleNo") = strModuleFormName(0).ToUpper
                            dr.Item("TableName") = strModuleFormName(1).ToUpper
                            dr.Item("ColumnName") = dv(Me.i).Item("ItemName")
                            dr.Item("Description_CHT") = dv(Me.i).Item("Description_CHT")
                            dr.Item("Description_EN") = dv(Me.i).Item("Description_EN")
                            dr.Item("Description_CHS") = dv(Me.i).Item("Description_CHS")
                            ' DataType is a String column here, so the value is stored as "2".
                            dr.Item("DataType") = 2
                            dtControlDetail.Rows.Add(dr)
                        Next
                    End If
                ElseIf blnGetFromForm = True Then
                    dv = dtControlInfo.DefaultView
                    dv.Sort = "ControlOrder"
                    For Me.i = 0 To dv.Count - 1
                        drSel = dsData.Tables.Item(strFormdesc).Select("ControlName='" & dv(Me.i).Item("ControlName") & "'")
                        If drSel.Length > 0 Then
                            dr = dtControlDetail.NewRow
                            dr.Item("ModuleNo") = drSel(0).Item("ModuleNo").ToString.ToUpper
                            dr.Item("TableName") = drSel(0).Item("FormName").ToString.ToUpper
                            dr.Item("ColumnName") = drSel(0).Item("ControlName").ToString.ToUpper
                            dr.Item("Description_CHT") = drSel(0).Item("Description_CHT")
                            dr.Item("Description_EN") = drSel(0).Item("Description_EN")
                            dr.Item("Description_CHS") = drSel(0).Item("Description_CHS")
                            dr.Item("DataType") = 2
                            dtControlDetail.Rows.Add(dr)
                        Else
                            dr = dtControlDetail.NewRow
                            dr.Item("TableName") = strModuleFormName(1).ToUpper
                            dr.Item("ColumnName") = dv(Me.i).Item("ControlName").ToString.ToUpper
                            dtControlDetail.Rows.Add(dr)
                        End If
                    Next
                End If
                ' Added even when empty; funChgResSortShow exits early on a table with no rows.
                dsData.Tables.Add(dtControlDetail)
            Catch ex As Exception
                ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
                Exit Sub
            Finally
                If Not dv Is Nothing Then
                    dv.Dispose()
                    dv = Nothing
                End If
                dtControlDetail.Dispose()
                dtControlDetail = Nothing
            End Try
        End If
    End Sub
#End Region

#Region "load formdesc for appoint controlname(dataset,treeview),then show"
    ''' <summary>
    ''' Used for grids whose TotalGridInfo row has a ValueColumnName. It builds the table only from
    ''' form descriptions, with no service call, giving one row per control in ControlOrder and a
    ''' placeholder where no description exists.
    ''' </summary>
    Private Sub funGetFormDesc(ByVal dtControlInfo As DataTable, ByVal strAssignTableName As String)

        ' Removes any table already stored under this name so that the Add below does not clash.
        If Not IsNothing(dsData.Tables.Item(strAssignTableName)) Then dsData.Tables.Remove(strAssignTableName)
        Dim dv As DataView = dtControlInfo.DefaultView
        dv.Sort = "ControlOrder"
        Dim dt As New DataTable(strAssignTableName)
        dt.Columns.Add("TableName")
        dt.Columns.Add("ColumnName")
        dt.Columns.Add("Description_CHT")
        dt.Columns.Add("Description_EN")
        dt.Columns.Add("Description_CHS")
        dt.Columns.Add("DataType")
        Dim dr As DataRow
        ' Reads the sorted view by position, so rows come out in ControlOrder.
        For Me.i = 0 To dtControlInfo.Rows.Count - 1
            drSel = dsData.Tables.Item(strFormdesc).Select("ControlName='" & dv(Me.i).Item("ControlName") & "'")
            If drSel.Length > 0 Then
                dr = dt.NewRow
                dr.Item("TableName") = drSel(0).Item("FormName")
                dr.Item("ColumnName") = drSel(0).Item("ControlName")
                dr.Item("Description_CHT") = drSel(0).Item("Description_CHT")
                dr.Item("Description_EN") = drSel(0).Item("Description_EN")
                dr.Item("Description_CHS") = drSel(0).Item("Description_CHS")
                dr.Item("DataType") = 2
                dt.Rows.Add(dr)
            Else
                dr = dt.NewRow
                dr.Item("TableName") = strModuleFormName(1).ToUpper
                dr.Item("ColumnName") = dv(Me.i).Item("ControlName")
                dr.Item("DataType") = 2
                dt.Rows.Add(dr)
            End If
        Next
        dsData.Tables.Add(dt)
        dv.Dispose()
        dv = Nothing
        dt.Dispose()
        dt = Nothing
    End Sub
#End Region

#Region "window main execution"
    ''' <summary>
    ''' Runs the loaders in the order their shared names require: table map, then form description,
    ''' then the per-control tables. FormInfo is built and bound first, then each grid in tab order.
    ''' blnGridHasbeen carries across these calls so that only the first binding uses iugResult.
    ''' </summary>
    Private Sub funMainExecution()
        Dim dtControlInfo As DataTable
        Dim dv As DataView
        Dim dr() As DataRow
        Dim blnGridHasbeen As Boolean = False
        ' Placement starts at the designer grid's top, and LoadFormDesc pushes it down if it adds
        ' the description text.
        intSumTop = Me.iugResult.Top

        ' A service failure in either loader stops the whole page, leaving only what has already
        ' been added.
        If LoadTableMap() < 0 Then Exit Sub
        If LoadFormDesc() < 0 Then Exit Sub

        Try
            If dsControlsInfo.Tables.Item("FormInfo").Rows.Count > 0 Then
                dtControlInfo = dsControlsInfo.Tables.Item("FormInfo")
                ' The form name acts as the control name when looking up the form's own database
                ' table in the map.
                If LoadTableDesc(dtControlInfo, "FormInfo", strModuleFormName(1)) < 0 Then
                    funGetFormOrEmpty(dtControlInfo, "FormInfo", strModuleFormName(1))
                End If
                funChgResSortShow(dtControlInfo, "FormInfo", blnGridHasbeen)
            End If

            dv = dsControlsInfo.Tables.Item("TotalGridInfo").DefaultView
            dv.Sort = "ControlTabIndex"
            ' Writes 1..n into the caller's Sequence column in ControlTabIndex order; tab indexes
            ' 5, 2, 9 get sequences 2, 1, 3.
            For Me.i = 1 To dv.Count
                dv.Item(Me.i - 1).Item("Sequence") = Me.i
            Next
            ' A local i keeps this loop safe from the methods below, which all loop on Me.i.
            For i As Integer = 1 To dsControlsInfo.Tables.Item("TotalGridInfo").Rows.Count
                dr = dsControlsInfo.Tables.Item("TotalGridInfo").Select("Sequence=" & i)
                If dr.Length > 0 Then
                    dtControlInfo = dsControlsInfo.Tables.Item(dr(0).Item("DataTableName"))
                    ' Grids without a ValueColumnName take descriptions from the database through
                    ' LoadTableDesc; the others use form descriptions only.
                    If String.IsNullOrEmpty(dr(0).Item("ValueColumnName").ToString) Then
                        If LoadTableDesc(dtControlInfo, dr(0).Item("DataTableName"), dr(0).Item("GridControlName")) < 0 Then
                            funGetFormOrEmpty(dtControlInfo, dr(0).Item("DataTableName"), dr(0).Item("GridControlName"))
                        End If
                    Else
                        funGetFormDesc(dtControlInfo, dr(0).Item("DataTableName"))
                    End If
                    ' The sequence number lets funChgResSortShow find this grid's GridControlName
                    ' in TotalGridInfo.
                    funChgResSortShow(dtControlInfo, dr(0).Item("DataTableName"), blnGridHasbeen, i)
                End If
            Next
            ' With nothing bound to it, the designer grid is hidden rather than shown empty.
            If iugResult.iMESUltraGrid.DataSource Is Nothing Then Me.iugResult.Visible = False
        Catch ex As Exception
            ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
            Exit Sub
        Finally
            dv.Dispose()
            dv = Nothing
            If Not dtControlInfo Is Nothing Then
                dtControlInfo.Dispose()
                dtControlInfo = Nothing
            End If
        End Try
    End Sub
#End Region

#Region "changing resource and sort ,at last shown on form"
    ''' <summary>
    ''' intGridItem is defInteger only for the FormInfo call. blnGridHasbeen is ByRef so the caller
    ''' remembers that iugResult is taken.
    ''' </summary>
    Private Sub funChgResSortShow(ByVal dtControlInfo As DataTable, _
                                  ByVal strPassTableName As String, _
                                  ByRef blnGridHasbeen As Boolean, _
                                  Optional ByVal intGridItem As Integer = defInteger)
        ' Skips a control list whose description table is missing or empty. It adds display
        ' columns and assigns each row the ControlOrder of its first unused matching control;
        ' unmatched rows go after the highest order. It sorts by ControlOrder and binds the view
        ' either to iugResult or, once iugResult holds data, to a new grid added to pnlOnlineHelp.
        If dsData.Tables.Item(strPassTableName) Is Nothing OrElse dsData.Tables.Item(strPassTableName).Rows.Count = 0 Then Exit Sub
        Dim dt As New DataTable
        Try
            dt = funChgResAddColumn(dsData.Tables.Item(strPassTableName), dtControlInfo)
            ' funChgResAddColumn returns the same table it was given, so this column is added to
            ' the table held in dsData.
            dt.Columns.Add("ControlOrder", GetType(Integer))

            Dim newcolumn As New DataColumn
            newcolumn.ColumnName = "Used"
            newcolumn.DataType = GetType(Boolean)
            newcolumn.DefaultValue = False
            ' Used is added to the caller's control table itself, so each control table must pass
            ' through here only once.
            dtControlInfo.Columns.Add(newcolumn)

            For Me.i = 0 To dt.Rows.Count - 1
                For Me.j = 0 To dtControlInfo.Rows.Count - 1
                    ' Each control pairs with at most one row. Rows A, B, A against controls A(1),
                    ' A(4), B(2) get orders 1, 2 and 4.
                    If dt.Rows(Me.i).Item("ColumnName") = dtControlInfo.Rows(j).Item("ControlName") AndAlso dtControlInfo.Rows(j).Item("Used") = False Then
                        dt.Rows(i).Item("ControlOrder") = dtControlInfo.Rows(j).Item("ControlOrder")
                        dtControlInfo.Rows(j).Item("Used") = True
                        Exit For
                    End If
                Next
            Next
            Dim dv As DataView = dt.DefaultView
            Dim maxControlOrder As Integer = 0
            ' Max returns DBNull when no row matched any control, and the count then starts from
            ' 0.
            If Not TypeOf dt.Compute("Max(ControlOrder)", "true") Is System.DBNull Then
                maxControlOrder = dt.Compute("Max(ControlOrder)", "true")
            End If
            ' Unmatched rows are numbered in their current row order after the highest order; with
            ' a maximum of 7, two such rows get 8 and 9.
            For Me.i = 0 To dv.Count - 1
                If dv(i)("ControlOrder").ToString = "" Then
                    dv(i)("ControlOrder") = maxControlOrder + 1
                    maxControlOrder = maxControlOrder + 1
                End If
            Next
            dv.Sort = "ControlOrder"

            ' With both form controls and grids, the first call to arrive binds iugResult and
            ' returns. Later calls skip this branch and reach the dynamic-grid code below.
            If dsControlsInfo.Tables.Item("FormInfo").Rows.Count > 0 AndAlso dsControlsInfo.Tables.Item("TotalGridInfo").Rows.Count > 0 Then
                If blnGridHasbeen = True Then
                Else
                    blnGridHasbeen = True
                    AddHandler iugResult.iMESUltraGrid_InitializeLayOut, AddressOf iMESUltraGrid_InitializeLayOut
                    iugResult.iMESUltraGrid.DataSource = dv

                    If intGridItem = defInteger Then
                        ' The FormInfo grid takes the form name; any other grid takes its
                        ' GridControlName. funChangeGridStyle matches these names against
                        ' strModuleFormName(2).
                        iugResult.Name = strModuleFormName(1)
                    Else
                        iugResult.Name = dsControlsInfo.Tables.Item("TotalGridInfo").Select("Sequence=" & intGridItem)(0).Item("GridControlName")
                    End If
                    Exit Sub
                End If
            ElseIf dsControlsInfo.Tables.Item("FormInfo").Rows.Count > 0 Then
                AddHandler iugResult.iMESUltraGrid_InitializeLayOut, AddressOf iMESUltraGrid_InitializeLayOut
                iugResult.iMESUltraGrid.DataSource = dv

                If intGridItem = defInteger Then
                    iugResult.Name = strModuleFormName(1)
                Else
                    iugResult.Name = dsControlsInfo.Tables.Item("TotalGridInfo").Select("Sequence=" & intGridItem)(0).Item("GridControlName")
                End If
            End If
            If dsControlsInfo.Tables.Item("TotalGridInfo").Rows.Count > 0 Then
                If iugResult.iMESUltraGrid.DataSource Is Nothing Then
                    If blnGridHasbeen = True Then
                    Else
                        ' With grids only, the first grid reuses iugResult and takes that grid's
                        ' name, with its prefix normalized below.
                        iugResult.Name = dsControlsInfo.Tables.Item("TotalGridInfo").Select("Sequence=" & intGridItem)(0).Item("GridControlName")
                        With iugResult
                            Dim intPrefixLength As Integer = 0
                            ' The prefix is every character before the first upper-case letter.
                            ' Any other length is replaced with "iug": "dgRoute" becomes
                            ' "iugRoute", "gridRoute" becomes "iugRoute", and a name with no
                            ' upper-case letter becomes "iug". Three-character prefixes such as
                            ' "tvw" are kept.
                            For Each chrName As Char In .Name
                                If Char.IsUpper(chrName) Then
                                    Exit For
                                End If
                                intPrefixLength += 1
                            Next
                            If Not intPrefixLength = 3 Then
                                .Name = "iug" + .Name.Substring(intPrefixLength)
                            End If
                        End With
                        AddHandler iugResult.iMESUltraGrid_InitializeLayOut, AddressOf iMESUltraGrid_InitializeLayOut
                        iugResult.iMESUltraGrid.DataSource = dv
                    End If
                Else
                    ' Once more than one grid is shown, iugResult and the new grids stretch with
                    ' the panel's width only, since funChangeGridStyle sets their heights.
                    iugResult.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                    Dim strCompleteTypeName As String = "iMESUltraGrid.iMESUltraGridControl"
                    Dim TypeGrid As Type = Reflection.Assembly.GetAssembly(GetType(iMESUltraGridControl)).GetType(strCompleteTypeName)
                    ' Created by reflection from the grid control's own type. Its Top is left for
                    ' funChangeGridStyle, which places every grid.
                    Dim iugDynamic As iMESUltraGridControl = Activator.CreateInstance(TypeGrid)
                    iugDynamic.ShowStatusBar = False
                    pnlOnlineHelp.Controls.Add(iugDynamic)
                    ' The layout handler is attached before DataSource is set, so the new grid's
                    ' first layout already hides the extra columns.
                    AddHandler iugDynamic.iMESUltraGrid_InitializeLayOut, AddressOf iMESUltraGrid_InitializeLayOut
                    With iugDynamic
                        .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                        .Left = Me.iugResult.Left
                        .Width = Me.iugResult.Width
                        .Name = dsControlsInfo.Tables.Item("TotalGridInfo").Select("Sequence=" & intGridItem)(0).Item("GridControlName")
                        Dim intPrefixLength As Integer = 0
                        For Each chrName As Char In .Name
                            If Char.IsUpper(chrName) Then
                                Exit For
                            End If
                            intPrefixLength += 1
                        Next
                        If Not intPrefixLength = 3 Then
                            .Name = "iug" + .Name.Substring(intPrefixLength)
                        End If
                    End With
                    iugDynamic.iMESUltraGrid.DataSource = dv

                End If
            End If
        Catch ex As Exception
            ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
            Exit Sub
        Finally
            dt.Dispose()
            dt = Nothing
        End Try
    End Sub
#End Region

#Region "add columns of changing resource(dataset,treeview),then sort and return them"
    ''' <summary>
    ''' Adds cColumnName and IsDividing to the description table in place and returns that same
    ''' table. Each row copies IsDividing from the matching control. Its caption is the translated
    ''' column name, else the control's ControlCaption, else the raw ColumnName. Dividing rows have
    ''' their caption and all three descriptions blanked so they show as empty separator rows.
    ''' </summary>
    Private Function funChgResAddColumn(ByVal dtTemp As DataTable, ByVal dtControlInfo As DataTable) As DataTable
        Dim strOriginTableName As String = dtTemp.TableName
        dtTemp.Columns.Add("cColumnName", GetType(String))
        dtTemp.Columns.Add("IsDividing", GetType(Boolean))
        Try
            For Me.i = 0 To dtTemp.Rows.Count - 1
                ' The control table is found by the description table's own name, which callers
                ' set equal to the control table's name.
                drSel = dsControlsInfo.Tables(strOriginTableName).Select("ControlName='" & dtTemp.Rows(Me.i).Item("ColumnName") & "'")
                If drSel.Length > 0 Then
                    dtTemp.Rows(Me.i).Item("IsDividing") = drSel(0).Item("IsDividing")
                End If

                Dim blnHasData As Boolean
                If dtTemp.Rows(Me.i).Item("ColumnName").ToString <> "" Then
                    ' An empty ColumnName is not translated, and an empty translation counts as no
                    ' translation.
                    blnHasData = Not String.IsNullOrEmpty(clsKit.ChgTranslateName(dtTemp.Rows(Me.i).Item("ColumnName"), gLanguageMode))
                Else
                    blnHasData = False
                End If

                If blnHasData Then
                    dtTemp.Rows(Me.i).Item("cColumnName") = clsKit.ChgTranslateName(dtTemp.Rows(Me.i).Item("ColumnName"), gLanguageMode)
                Else
                    drSel = dsControlsInfo.Tables(strOriginTableName).Select("ControlName='" & dtTemp.Rows(Me.i).Item("ColumnName") & "'")
                    If drSel.Length > 0 Then
                        If drSel(0).Item("ControlCaption").ToString <> "" Then
                            dtTemp.Rows(Me.i).Item("cColumnName") = drSel(0).Item("ControlCaption")
                        Else
                            dtTemp.Rows(Me.i).Item("cColumnName") = dtTemp.Rows(Me.i).Item("ColumnName")
                        End If
                    Else
                        dtTemp.Rows(Me.i).Item("cColumnName") = dtTemp.Rows(Me.i).Item("ColumnName")
                    End If
                End If
                Dim cRows As DataRow()
                ' Single quotes are doubled so that a name containing one still forms a valid
                ' filter.
                cRows = dtControlInfo.Select(String.Format("ControlName='{0}'", dtTemp.Rows(Me.i).Item("ColumnName").ToString().Replace("'", "''")))

                ' A DBNull or false IsDividing leaves the row's text unchanged.
                If cRows.Length > 0 AndAlso Not IsDBNull(cRows(0).Item("IsDividing")) AndAlso Convert.ToBoolean(cRows(0).Item("IsDividing")) = True Then
                    dtTemp.Rows(Me.i).Item("cColumnName") = ""
                    dtTemp.Rows(Me.i).Item("Description_CHT") = ""
                    dtTemp.Rows(Me.i).Item("Description_EN") = ""
                    dtTemp.Rows(Me.i).Item("Description_CHS") = ""
                End If
            Next
        Catch ex As Exception
            ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
        End Try
        Return dtTemp
    End Function
#End Region

#Region "grid initialize layout"
    ''' <summary>
    ''' Hides every column of the first band, then shows only cColumnName and the description column
    ''' for gLanguageMode, in that order. Both shown columns allow multi-line cells, so
    ''' funChangeGridStyle's row heights follow the text.
    ''' </summary>
    Private Sub iMESUltraGrid_InitializeLayOut(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs)
        Dim colGridDisplay As New Collection
        Dim pLayout As Infragistics.Win.UltraWinGrid.UltraGridLayout = e.Layout
        pLayout.GroupByBox.Hidden = True

        With Me
            For .i = 0 To e.Layout.Bands(0).Columns.Count - 1
                pLayout.Bands(0).Columns(.i).Hidden = True
            Next
        End With
        colGridDisplay.Add("cColumnName")

        Select Case gLanguageMode.ToUpper
            Case "EN"
                colGridDisplay.Add("DESCRIPTION_EN")
            Case "ZH-CHT"
                colGridDisplay.Add("DESCRIPTION_CHT")
            Case "ZH-CHS"
                colGridDisplay.Add("DESCRIPTION_CHS")
        End Select

        ' Widths in pixels by position: the caption column is 130 and the description column is
        ' 580.
        Dim iColumnWidth() As Integer = {130, 580}
        Dim strFormat() As String = {"", "", ""}

        With Me
            For .i = 1 To colGridDisplay.Count
                ' Collection indexes start at 1, so the width and format arrays are read at .i -
                ' 1.
                pLayout.Bands(0).Columns(CStr(colGridDisplay(.i))).Header.VisiblePosition = .i
                pLayout.Bands(0).Columns(CStr(colGridDisplay(.i))).NullText = ""
                pLayout.Bands(0).Columns(CStr(colGridDisplay(.i))).Width = iColumnWidth(.i - 1)
                pLayout.Bands(0).Columns(CStr(colGridDisplay(.i))).Format = strFormat(.i - 1)
                pLayout.Bands(0).Columns(CStr(colGridDisplay(.i))).Hidden = False
            Next
        End With

        With pLayout
            .Bands(0).Columns(CStr(colGridDisplay(1))).CellMultiLine = Infragistics.Win.DefaultableBoolean.True
            .Bands(0).Columns(CStr(colGridDisplay(2))).CellMultiLine = Infragistics.Win.DefaultableBoolean.True
        End With
        pLayout = Nothing
        colGridDisplay = Nothing
    End Sub
#End Region

#Region "change grid and form style"
    ''' <summary>
    ''' Walks the control tree depth-first, adding each parent before its children, so controls at
    ''' any depth are found.
    ''' </summary>
    Private Sub FindControl(ByVal Cctl As Control, ByVal colCtl As Collection)
        For Each ctl As Control In Cctl.Controls
            colCtl.Add(ctl)
            If ctl.HasChildren = True Then FindControl(ctl, colCtl)
        Next
    End Sub

    ''' <summary>
    ''' Runs after funMainExecution, so intSumTop already sits below the description text and every
    ''' grid is bound.
    ''' </summary>
    Private Sub funChangeGridStyle()
        ' Finds every grid on the form and, for each one, highlights the row requested through
        ' strModuleFormName and the rows named in strFocusName. It then styles the grid, sizes it
        ' to its rows and places it at intSumTop. Each row's grid top and cumulative height are
        ' recorded in dtControl, so the panel can scroll the requested row into view once every
        ' grid is placed.
        Dim colControl As New Collection
        Dim dtControl As New DataTable
        dtControl.Columns.Add("ControlName", GetType(String))
        dtControl.Columns.Add("ControlTop", GetType(Integer))
        dtControl.Columns.Add("RowName", GetType(String))
        dtControl.Columns.Add("RowHeight", GetType(Integer))
        dtControl.Columns.Add("RowHeightSum", GetType(Integer))
        colControl.Clear()
        FindControl(Me, colControl)
        Me.BackColor = Color.FromArgb(255, 255, 255)

        Dim drInsert As DataRow
        Try
            With Me
                For .i = 1 To colControl.Count
                    If TypeOf (colControl(.i)) Is iMESUltraGrid.iMESUltraGridControl Then
                        Dim ugMain = colControl(.i).iMESUltraGrid
                        ' Highlighting needs at least the grid name and column name entries, and
                        ' both must be set.
                        If strModuleFormName.Length >= 4 Then
                            Dim strColumnName As String = ""
                            If strModuleFormName(2) IsNot Nothing AndAlso strModuleFormName(3) IsNot Nothing Then
                                Dim intDividingCount As Integer = 0
                                For .j = 0 To ugMain.Rows.Count - 1
                                    ' When a fifth entry exists, the rows are counted off by
                                    ' dividing rows, and only the section after exactly that many
                                    ' dividers is searched. A divider that raises the count to the
                                    ' target is itself inside that section.
                                    If strModuleFormName.Length > 4 Then
                                        If ugMain.Rows(.j).Cells("IsDividing").Value.ToString = "True" Then
                                            intDividingCount += 1
                                        End If
                                    End If
                                    If strModuleFormName.Length > 4 AndAlso intDividingCount <> strModuleFormName(4) Then
                                        Continue For
                                    End If
                                    ' The grid name must match exactly, and ColumnName must match
                                    ' the upper-cased requested column.
                                    If colControl(.i).Name = strModuleFormName(2) AndAlso ugMain.Rows(.j).Cells("ColumnName").Value = strModuleFormName(3).ToUpper Then
                                        strColumnName &= .j & ","
                                    End If
                                Next
                                If strColumnName <> "" Then
                                    Dim strArray() As String = strColumnName.Split(","c)
                                    ' Only the first matching row index in the list gets the
                                    ' highlight.
                                    ugMain.Rows(strArray(0)).Appearance.BackColor = Color.LightBlue
                                End If
                            End If
                        End If
                        ' In "_V" grids, every row whose ColumnName equals a paired strFocusName
                        ' value is highlighted, not just the first.
                        If colControl(.i).Name.EndsWith("_V") Then
                            If Not strFocusName Is Nothing Then
                                For k As Integer = 0 To strFocusName.Length - 1 Step 2
                                    If k > strFocusName.Length - 1 Then
                                        Exit For
                                    End If
                                    If strFocusName(k) = colControl(.i).Name Then
                                        For .j = 0 To ugMain.Rows.Count - 1
                                            If ugMain.Rows(.j).Cells("ColumnName").Value = strFocusName(k + 1) Then
                                                ugMain.Rows(.j).Appearance.BackColor = Color.LightBlue
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                        ugMain.Font = New Font("微軟正黑體", 10)
                        ugMain.DisplayLayout.Appearance.BackColor = Color.White
                        ugMain.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
                        ugMain.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed
                        ugMain.DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.None
                        ugMain.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None
                        ugMain.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
                        ' Rows start 25 pixels tall, and AutoFree lets multi-line descriptions
                        ' grow them; the height sum below reads the resulting cell heights.
                        ugMain.DisplayLayout.Override.DefaultRowHeight = 25
                        ugMain.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.AutoFree
                        ugMain.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False
                        ugMain.DisplayLayout.Bands(0).Indentation = 20

                        With ugMain
                            For Me.j = 0 To .DisplayLayout.Bands(0).Columns.Count - 1
                                .DisplayLayout.Bands(0).Columns(Me.j).Header.Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                            Next
                            .DisplayLayout.Override.HeaderAppearance.BackColor = Color.FromArgb(172, 252, 230)
                            .DisplayLayout.Override.HeaderAppearance.AlphaLevel = 80
                            .DisplayLayout.Override.HeaderAppearance.BackColorAlpha = Infragistics.Win.Alpha.UseAlphaLevel
                            .DisplayLayout.Override.BorderStyleHeader = Infragistics.Win.UIElementBorderStyle.None
                            .DisplayLayout.Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Left
                            .DisplayLayout.Override.HeaderAppearance.FontData.SizeInPoints = 10
                            .DisplayLayout.Bands(0).ColHeaderLines = 1
                            ' External sort leaves row order to the bound view, which is already
                            ' sorted by ControlOrder.
                            .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.ExternalSortMulti
                            .Text = " "
                            .DisplayLayout.CaptionAppearance.ForeColor = Color.DimGray
                            .DisplayLayout.CaptionAppearance.BackColor = Color.White
                            .DisplayLayout.CaptionAppearance.TextHAlign = Infragistics.Win.HAlign.Left
                            .DisplayLayout.CaptionAppearance.FontData.SizeInPoints = 14
                            .DisplayLayout.CaptionAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                            .DisplayLayout.MaxColScrollRegions = 1
                            .DisplayLayout.MaxRowScrollRegions = 1
                            .UseAppStyling = False
                        End With
                        ' Rows of 25, 50 and 25 pixels give a total of 100, so the grid becomes
                        ' 180 pixels tall with room for caption and header. The next grid starts
                        ' 200 pixels below this grid's top.
                        Dim intTotalHeight As Integer = 0
                        For Me.j = 0 To ugMain.Rows.Count - 1
                            intTotalHeight += ugMain.Rows(Me.j).Cells(0).Height
                            drInsert = dtControl.NewRow
                            drInsert.Item("ControlName") = colControl(.i).Name
                            ' Records the grid's top before intSumTop moves past it; the scroll
                            ' step below adds row heights to it.
                            drInsert.Item("ControlTop") = intSumTop
                            drInsert.Item("RowName") = ugMain.Rows(Me.j).Cells("ColumnName").Value
                            drInsert.Item("RowHeight") = ugMain.Rows(Me.j).Cells(0).Height
                            drInsert.Item("RowHeightSum") = intTotalHeight
                            dtControl.Rows.Add(drInsert)
                        Next
                        colControl(.i).Height = 80 + intTotalHeight
                        colControl(.i).Top = intSumTop
                        intSumTop += (colControl(.i).Height + 20)
                    End If
                Next

                ' Scrolling is switched on only after every grid is placed, so the scroll range
                ' covers all of them.
                pnlOnlineHelp.AutoScroll = True
                ' The panel scrolls only when it overflows and a target grid and column were
                ' given.
                If pnlOnlineHelp.VerticalScroll.Visible = True AndAlso strModuleFormName.Length >= 4 Then
                    Dim dv As DataView = dtControl.DefaultView
                    dv.RowFilter = "ControlName='" & strModuleFormName(2) & "'"
                    For .i = 0 To dv.Count - 1
                        If dv(.i).Item("RowName") = strModuleFormName(3).ToUpper Then
                            Dim valueTop As Integer
                            ' If the target row ends more than the panel height minus 60 pixels
                            ' down its grid, the panel scrolls to the grid top plus the rows above
                            ' it, less 120, clamped to the scroll range. For example, grid top
                            ' 300, rows above 400, row end 450 and panel 350 gives 580. Otherwise
                            ' the panel scrolls to the grid's top.
                            If dv(.i).Item("RowHeightSum") + 60 > pnlOnlineHelp.Height Then
                                If .i = 0 Then
                                    valueTop = dv(.i).Item("ControlTop") - 120
                                Else
                                    ' The previous row in the filtered view belongs to the same
                                    ' grid, so its RowHeightSum is the height of everything above
                                    ' the target row.
                                    valueTop = dv(.i).Item("ControlTop") + dv(.i - 1).Item("RowHeightSum") - 120
                                End If
                                If valueTop > pnlOnlineHelp.VerticalScroll.Maximum Then
                                    valueTop = pnlOnlineHelp.VerticalScroll.Maximum
                                ElseIf valueTop < pnlOnlineHelp.VerticalScroll.Minimum Then
                                    valueTop = pnlOnlineHelp.VerticalScroll.Minimum
                                End If
                                pnlOnlineHelp.VerticalScroll.Value = valueTop
                            Else
                                pnlOnlineHelp.VerticalScroll.Value = dv(.i).Item("ControlTop")
                            End If
                            ' Only the first matching row decides the scroll position.
                            Exit For
                        End If
                    Next
                    dv.Dispose()
                    dv = Nothing
                End If
            End With
        Catch ex As Exception
            ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, ExceptionManager.UserErrorDefaultButton.Button1, "")
            Exit Sub
        Finally
            colControl = Nothing
            dtControl.Dispose()
            dtControl = Nothing
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Closes this help form.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
