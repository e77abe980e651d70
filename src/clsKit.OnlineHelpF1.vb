' On an F1 key press caught by a keyboard hook, collects the labels, grids, list views, tree views
' and tab pages of the active form into a DataSet and opens frmCOMOnlineHelp with it, after
' closing any help form already open. KeyboardHookProc makes two passes over the same control
' list. The first records label rows in FormInfo and one TotalGridInfo row per grid-like control,
' numbered by Sequence. After ExeCalculateTabIndex runs on both tables, the second pass finds each
' grid's row again by that number and builds its column table. The focused control gives the
' target sent as strModuleFormName, and the data reaches the new form through fields set by
' reflection.
Option Explicit On
Option Strict Off
Imports System.Data.OleDb
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win

Partial Public Class clsKit
    Partial Public Class clsOnlineHelp

        ''' <summary>
        ''' Runs for each keyboard event passed to the hook; the work happens only when nCode is
        ''' non-negative and F1 is down. Any exception inside the main block is shown in an error
        ''' dialog, and the return value depends only on whether F1 was seen, so a failed build
        ''' still returns 1.
        ''' </summary>
        Public Shared Function KeyboardHookProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
            ' Set as soon as F1 is seen and never reset, it decides the final return. By Windows
            ' hook convention a nonzero return marks the key as handled.
            Dim nOpenFlag As Boolean = False
            Dim sModule As String, sFunction As String, strTarget As String
            Dim tabFormInfo As DataTable, dt1 As DataTable, dt2 As DataTable, objValueDataTable As DataTable

            '只有此鉤子響應鍵盤F1時，nCode才會等于HC_ACTION
            If nCode >= 0 Then
                ' The key state is read from KeyboardInfo; wParam and lParam are never read by
                ' this method.
                If KeyboardInfo.GetKeyState(Keys.F1).IsPressed Then
                    nOpenFlag = True
                    Try
                        Dim nIdx As Integer, nIdx1 As Integer, nIdx2 As Integer, nIdx3 As Integer, nFormIndex As Integer = 0
                        Dim vFocusForm As Form
                        Dim objGridRow As DataRow, drGridInfo() As DataRow
                        Dim nGridSeq As Integer, dsControlInfo As DataSet, dvTemp As DataView
                        Dim colCtrlsByLevel As Collection, colCtrls As Collection, colControlSequence As ArrayList
                        Dim boolCalTabIndex As Boolean, bolChkFlag As Boolean
                        Dim strFocusName As String
                        Dim lstGroupBoxType As List(Of String)

                        ' Matches each open form's handle against the Win32 active window. If none
                        ' matches, nFormIndex stays 0 and the first open form is used.
                        For nIdx = 0 To Application.OpenForms.Count - 1
                            If Application.OpenForms(nIdx).Handle = GetActiveWindow() Then
                                nFormIndex = nIdx
                                Exit For
                            End If
                        Next

                        '透過鍵盤Hook處理時，使用 Windows API :GetActiveWindow抓取 Active的視窗控制項，通過 nFormIndex代入系統OpenForms 取得vFocusForm。
                        If Application.OpenForms(nFormIndex).IsMdiContainer Then
                            ' For an MDI parent the help targets the active child, which is
                            ' Nothing when no child is open; the check below then skips the whole
                            ' build.
                            vFocusForm = Application.OpenForms(nFormIndex).ActiveMdiChild
                        Else
                            vFocusForm = Application.OpenForms(nFormIndex)
                        End If

                        '過濾表單
                        If Application.OpenForms(nFormIndex).Name <> "frmCOMOnlineHelp" AndAlso Application.OpenForms(nFormIndex).Name <> "frmExceptionDialog" AndAlso Application.OpenForms(nFormIndex).Name <> "MainForm" AndAlso Application.OpenForms(nFormIndex).Name <> "frmLogin" AndAlso vFocusForm IsNot Nothing Then

                            ' All working collections start empty on each F1 press. nGridSeq
                            ' counts grid-like controls in the first pass and is reset before the
                            ' second, so both passes produce the same numbers.
                            nGridSeq = 0 : dsControlInfo = New DataSet : colCtrlsByLevel = New Collection : colCtrls = New Collection : colControlSequence = New ArrayList
                            boolCalTabIndex = False : strFocusName = ""

                            colCtrls.Clear()
                            ' The form itself is the first item, so the first-pass loop meets it
                            ' before its controls and sets sModule and sFunction from it;
                            ' FindSubControl is handed the same collection to add the form's
                            ' controls to.
                            colCtrls.Add(vFocusForm)
                            FindSubControl(vFocusForm, colCtrls)

                            ' FormInfo holds one row per kept label; the columns written below
                            ' (ControlName, TempTabIndex, TabPageName, ControlVisible, and later
                            ' ControlOrder) must exist in the table funCreateTable returns.
                            tabFormInfo = funCreateTable(tabFormInfo, "FormInfo")
                            '建立一個GridTable具有TabPageIndex資訊
                            Dim tabTotalGridInfo As New DataTable("TotalGridInfo")
                            ' One row per grid-like control, plus one per value table. Sequence
                            ' links a row to its GridInfo table across both passes, TempTabIndex
                            ' feeds the tab-order calculation, and TabVisible decides whether the
                            ' table is kept.
                            tabTotalGridInfo.Columns.Add("Sequence", GetType(Integer))
                            tabTotalGridInfo.Columns.Add("DataTableName", GetType(String))
                            tabTotalGridInfo.Columns.Add("GridControlName", GetType(String))
                            tabTotalGridInfo.Columns.Add("TabVisible", GetType(Boolean))
                            tabTotalGridInfo.Columns.Add("TabPageName", GetType(String))
                            tabTotalGridInfo.Columns.Add("TempTabIndex", GetType(String))
                            tabTotalGridInfo.Columns.Add("ControlTabIndex", GetType(Double))
                            tabTotalGridInfo.Columns.Add("ValueColumnName", GetType(String))
                            ' Type names matched against each ancestor of a label when deciding
                            ' whether the label lies in a query box or in a hidden group box.
                            lstGroupBoxType = New List(Of String) From {"GroupBox", "UltraGroupBox", "UltraExpandableGroupBox", "UltraExpandableGroupBoxPanel"}
                            '帶值處理(Ref)
                            For nIdx1 = 1 To colCtrls.Count
                                ' A control is skipped only when its Tag is a clsControlTag with
                                ' UseOnlineHelp off; controls with any other Tag, or none, are
                                ' processed.
                                If TypeOf CType(colCtrls(nIdx1), Control).Tag Is TagInformation.clsControlTag AndAlso Not CType(CType(colCtrls(nIdx1), Control).Tag, TagInformation.clsControlTag).UseOnlineHelp Then
                                    Continue For
                                End If

                                If TypeOf (colCtrls(nIdx1)) Is Form Then '取Model及Form Name
                                    sFunction = colCtrls(nIdx1).Name
                                    ' Form.ToString gives the full type name followed by ", Text:
                                    ' ...", so the part before the first dot is the root
                                    ' namespace. Its first two characters, e.g. "XY" from
                                    ' "XY.frmTest, Text: Test", go through TransformModuleNo to
                                    ' give sModule.
                                    Dim arrName() As String = colCtrls(nIdx1).ToString.Split(CChar("."))
                                    sModule = Mid(arrName(0), 1, 2)
                                    sModule = TransformModuleNo(sModule)
                                End If

                                ' Only labels become FormInfo rows; a label is dropped when it is
                                ' hidden or when its text is "%".
                                If TypeOf (colCtrls(nIdx1)) Is Label OrElse TypeOf (colCtrls(nIdx1)) Is Infragistics.Win.Misc.UltraLabel Then
                                    bolChkFlag = True

                                    If colCtrls(nIdx1).Visible = False Then
                                        bolChkFlag = False
                                    End If

                                    If colCtrls(nIdx1).Text = "%" Then
                                        bolChkFlag = False
                                    End If

                                    colCtrlsByLevel.Clear()
                                    ' colCtrlsByLevel is reused for every control, so it is
                                    ' cleared before FindParentControl fills it with this
                                    ' control's ancestors.
                                    FindParentControl(CType(colCtrls.Item(nIdx1), Control), colCtrlsByLevel)
                                    Dim strTabName As String = ""
                                    For nIdx2 = 1 To colCtrlsByLevel.Count

                                        ' An ancestor that is an iMESBarChartControl, a listed
                                        ' group box named gbxQuery, or a hidden group box of any
                                        ' listed type drops the label and ends the walk, so no
                                        ' later tab page can set the flag back.
                                        If colCtrlsByLevel(nIdx2).GetType.Name = "iMESBarChartControl" OrElse (lstGroupBoxType.Contains(colCtrlsByLevel(nIdx2).GetType.Name) AndAlso colCtrlsByLevel(nIdx2).Name = "gbxQuery") OrElse (lstGroupBoxType.Contains(colCtrlsByLevel(nIdx2).GetType.Name) AndAlso colCtrlsByLevel(nIdx2).Visible = False) Then '20240430 ADD 過濾Condition ，因為Condition是透過Invisible來關閉，如果該Panel是包在TabControl裡面，則透過尋找最上層的TabPage來判斷該控件是否有效
                                            bolChkFlag = False
                                            Exit For
                                        End If

                                        ' A tab page ancestor records its name and sets the flag
                                        ' back to True. Control.Visible reads False when any
                                        ' parent is hidden, so a label on an unselected tab page
                                        ' would otherwise be dropped; this also overrides the "%"
                                        ' check. Tab page labels are later copied into that page's
                                        ' own table.
                                        If colCtrlsByLevel(nIdx2).GetType.Name = "TabPage" OrElse colCtrlsByLevel(nIdx2).GetType.Name = "UltraTabPageControl" Then
                                            strTabName = colCtrlsByLevel(nIdx2).Name.ToString
                                            bolChkFlag = True
                                        End If
                                    Next

                                    If bolChkFlag Then
                                        objGridRow = tabFormInfo.NewRow
                                        '將IMES Object的屬性存入DataTable
                                        If colCtrls(nIdx1).Name().ToString <> "" Then
                                            Dim nControlNameLength As Integer = 0
                                            'IMES Object會根據iMESControlTag自動帶入TabIndex，TabIndex存入DataTable 以便後續處理控件優先序
                                            Dim strMatchName As String = colCtrls(nIdx1).Name().ToString
                                            ' Counts the leading characters before the first
                                            ' uppercase letter; e.g. "lblLotNo" gives 3 and
                                            ' ControlName "LOTNO". A name with no uppercase letter
                                            ' counts its full length and leaves ControlName empty.
                                            For nCharIdx As Integer = 0 To strMatchName.Length - 1
                                                Dim nCharCode As Char = strMatchName(nCharIdx)
                                                If [Char].IsUpper(nCharCode) = True Then Exit For
                                                nControlNameLength = nControlNameLength + 1
                                            Next
                                            objGridRow("ControlName") = colCtrls(nIdx1).Name().ToString.Substring(nControlNameLength).ToUpper '取Control的.Name
                                            colControlSequence.Clear()
                                            ' colControlSequence is cleared before each
                                            ' FindTabIndex call so nothing carries over from the
                                            ' previous control.
                                            Dim StrTempTabIndex As String = FindTabIndex(CType(colCtrls(nIdx1), Control), colControlSequence)
                                            objGridRow("TempTabIndex") = StrTempTabIndex '儲存"."連接的TabIndex數值，為了可以比日期大小
                                            objGridRow("TabPageName") = strTabName '儲存TabPageName
                                            objGridRow("ControlVisible") = bolChkFlag '儲存控件Visible，針對GroupBox包TabControl判斷用
                                            tabFormInfo.Rows.Add(objGridRow)
                                        End If
                                    End If
                                End If

                                ' Grids, list views, data grids, tree views and both tab page
                                ' kinds each get a TotalGridInfo row; the second pass tests the
                                ' same types in the same order, which keeps the Sequence numbers
                                ' aligned.
                                If TypeOf (colCtrls(nIdx1)) Is iMESUltraGrid.iMESUltraGridControl OrElse TypeOf (colCtrls(nIdx1)) Is ListView OrElse TypeOf (colCtrls(nIdx1)) Is DataGrid OrElse TypeOf (colCtrls(nIdx1)) Is TreeView OrElse TypeOf (colCtrls(nIdx1)) Is TabPage OrElse TypeOf (colCtrls(nIdx1)) Is Infragistics.Win.UltraWinTabControl.UltraTabPageControl Then

                                    nGridSeq = nGridSeq + 1
                                    '建立TotalGridData Table儲存各Grid的TabPageIndex
                                    objGridRow = tabTotalGridInfo.NewRow
                                    objGridRow("Sequence") = nGridSeq
                                    objGridRow("DataTableName") = "GridInfo" & nGridSeq
                                    '20240430 ADD
                                    colCtrlsByLevel.Clear()
                                    ' Walks the control's ancestors; when several are tab pages,
                                    ' the last one in colCtrlsByLevel sets TabPageName and
                                    ' TabVisible. A standard TabPage is always marked visible,
                                    ' while an UltraTabPageControl uses its Tab's Visible.
                                    FindParentControl(CType(colCtrls(nIdx1), Control), colCtrlsByLevel)
                                    For nIdx2 = 1 To colCtrlsByLevel.Count
                                        If colCtrlsByLevel(nIdx2).GetType.Name = "TabPage" OrElse colCtrlsByLevel(nIdx2).GetType.Name = "UltraTabPageControl" Then
                                            objGridRow("TabPageName") = colCtrlsByLevel(nIdx2).Name
                                            If colCtrlsByLevel(nIdx2).GetType.Name = "UltraTabPageControl" Then '20240430 ADD   IMES原生TabControl取值較困難，需透過內建Object來取值
                                                objGridRow("TabVisible") = colCtrlsByLevel(nIdx2).Tab.Visible
                                            Else
                                                objGridRow("TabVisible") = True
                                            End If
                                        End If
                                    Next
                                    colControlSequence.Clear()
                                    Dim strTempTabIndex As String = FindTabIndex(CType(colCtrls(nIdx1), Control), colControlSequence)
                                    objGridRow("TempTabIndex") = strTempTabIndex '儲存"."連接的TabIndex數值，為了可以比日期大小
                                    ' TabVisible still DBNull (its ToString gives "") means no tab
                                    ' page ancestor was found, so the control's own Visible
                                    ' decides.
                                    If objGridRow("TabVisible").ToString = "" Then objGridRow("TabVisible") = colCtrls(nIdx1).Visible '非TabPage上的Grid以Grid的visible

                                    Dim strTargetColumnName As String = ""

                                    '2015/04/16 ADD
                                    '表單可以帶特定資料值到onlineHelp的Grid裡面
                                    If funUseUltraGridRowValueOnlineHelp(colCtrls(nIdx1), strTargetColumnName) Then
                                        Dim objValueGridRow As DataRow = tabTotalGridInfo.NewRow
                                        ' The value row copies every field of the grid row, so it
                                        ' shares the grid's tab page, visibility and TempTabIndex.
                                        ' E.g. a grid with Sequence 3 gives a value row with
                                        ' Sequence 4 and DataTableName "GridInfo3_V", and nGridSeq
                                        ' moves to 4 so the next grid gets 5.
                                        objValueGridRow.ItemArray = TryCast(objGridRow.ItemArray.Clone, Object())
                                        objValueGridRow("Sequence") += 1
                                        objValueGridRow("DataTableName") = "GridInfo" & objGridRow("Sequence").ToString & "_V" '增加"_V"是為了當contrlName為xxx_WD時 會碰到dsControlInfo.Tables.Add(dt1發生錯誤
                                        objValueGridRow("ValueColumnName") = strTargetColumnName
                                        tabTotalGridInfo.Rows.Add(objValueGridRow)

                                        nGridSeq = nGridSeq + 1
                                    End If

                                    ' The grid row is added after its value row; lookups below go
                                    ' by Sequence, not by row position.
                                    tabTotalGridInfo.Rows.Add(objGridRow)
                                End If
                            Next


                            '計算TabIndex
                            If tabFormInfo.Rows.Count > 0 Then
                                ' ExeCalculateTabIndex returns the table used from here on.
                                ' ControlTabIndex is not set anywhere in this method, so every
                                ' later sort on it depends on this call.
                                tabFormInfo = ExeCalculateTabIndex(tabFormInfo)
                            End If
                            If tabTotalGridInfo.Rows.Count > 0 Then
                                tabTotalGridInfo = ExeCalculateTabIndex(tabTotalGridInfo)
                            End If

                            '產出帶Grid控件資訊表單
                            nGridSeq = 0
                            ' Second pass over the same list: it records the focused control as
                            ' the help target, then builds one GridInfo table per grid-like
                            ' control.
                            For nIdx1 = 1 To colCtrls.Count
                                ' Only the first focused control in list order sets strTarget;
                                ' boolCalTabIndex blocks later ones. If no control is focused,
                                ' strTarget stays Nothing and the form info ends with an empty
                                ' item.
                                If colCtrls(nIdx1).Focused = True AndAlso boolCalTabIndex = False Then
                                    ' A focused grid gives "parent name,column key,band index";
                                    ' e.g. an active cell in column LOT_ID of the second band
                                    ' under parent gridLot gives "gridLot,LOT_ID,1". The band
                                    ' index comes from comparing band ToString values with each
                                    ' band of the parent's iMESUltraGrid. Without an active cell
                                    ' only the parent name is sent.
                                    If colCtrls(nIdx1).GetType.Name = "UltraGrid" Then
                                        strTarget = colCtrls(nIdx1).Parent.Name
                                        If colCtrls(nIdx1).ActiveCell IsNot Nothing Then
                                            strTarget += "," & colCtrls(nIdx1).ActiveCell.Column.Key
                                            For nIdx2 = 0 To colCtrls(nIdx1).Parent.iMESUltraGrid.DisplayLayout.Bands.count - 1
                                                Dim strBandName As String = colCtrls(nIdx1).ActiveCell.Band.ToString
                                                If strBandName = colCtrls(nIdx1).Parent.iMESUltraGrid.DisplayLayout.Bands(nIdx2).ToString Then
                                                    strTarget = strTarget & "," & nIdx2
                                                End If
                                            Next
                                        End If
                                    ElseIf colCtrls(nIdx1).GetType.Name = "EmbeddableTextBoxWithUIPermissions" Then
                                        ' The focused control is an editor inside a cell, so
                                        ' Parent is the grid and Parent.Parent the owning control
                                        ' that names the target. When Parent is an UltraTextEditor
                                        ' or UltraDayView there is no grid cell, so column and
                                        ' band are left off.
                                        strTarget = colCtrls(nIdx1).Parent.Parent.Name
                                        If colCtrls(nIdx1).Parent.GetType.Name <> "UltraTextEditor" AndAlso colCtrls(nIdx1).Parent.GetType.Name <> "UltraDayView" Then
                                            strTarget += "," & colCtrls(nIdx1).Parent.ActiveCell.Column.Key
                                            For nIdx2 = 0 To colCtrls(nIdx1).Parent.Parent.iMESUltraGrid.DisplayLayout.Bands.count - 1
                                                Dim strBandName As String = colCtrls(nIdx1).Parent.ActiveCell.Band.ToString
                                                If strBandName = colCtrls(nIdx1).Parent.Parent.iMESUltraGrid.DisplayLayout.Bands(nIdx2).ToString Then
                                                    strTarget = strTarget & "," & nIdx2
                                                End If
                                            Next
                                        End If

                                        Dim strFocusColumnName As String = ""
                                        ' If the owning control supplies a value column, the
                                        ' active row's value in that column is sent as a focus
                                        ' name pair; with no active row nothing is added.
                                        If funUseUltraGridRowValueOnlineHelp(colCtrls(nIdx1).Parent.Parent, strFocusColumnName) Then
                                            If colCtrls(nIdx1).Parent.Parent.iMESUltraGrid.ActiveRow IsNot Nothing Then
                                                ' The "_V" name matches the GridControlName given to
                                                ' the value table, so the help form can find the row
                                                ' value under it.
                                                strFocusName += "," & colCtrls(nIdx1).Parent.Parent.Name & "_V"
                                                strFocusName += "," & colCtrls(nIdx1).Parent.Parent.iMESUltraGrid.ActiveRow.Cells(strFocusColumnName).Value
                                            End If
                                        End If
                                    Else
                                        '2014/10/01 ADD 處理表單內查詢時的帶值(主檔的值)
                                        If colCtrls(nIdx1).Name.ToString <> "" Then
                                            ' Same prefix stripping as in the first pass, so the
                                            ' name can match a FormInfo ControlName.
                                            Dim nControlNameLength As Integer = 0
                                            Dim strMatchName As String = colCtrls(nIdx1).Name().ToString
                                            For nCharIdx As Integer = 0 To strMatchName.Length - 1
                                                Dim nCharCode As Char = strMatchName(nCharIdx)
                                                If [Char].IsUpper(nCharCode) = True Then Exit For
                                                nControlNameLength = nControlNameLength + 1
                                            Next
                                            ' A FormInfo row with a tab page means the control
                                            ' lies on that page, which becomes the first part of
                                            ' the target; otherwise the form's name is used. E.g.
                                            ' "txtLotNo" on page tabMain gives "tabMain,LOTNO".
                                            drGridInfo = tabFormInfo.Select("TabPageName <> '' And ControlName='" & colCtrls(nIdx1).Name.Substring(nControlNameLength) & "'")
                                            If drGridInfo.Length > 0 Then
                                                strTarget = drGridInfo(0)("TabPageName")
                                            Else
                                                strTarget = vFocusForm.Name
                                            End If
                                            strTarget = strTarget + "," + colCtrls(nIdx1).Name.Substring(nControlNameLength).ToString.ToUpper
                                        End If
                                    End If
                                    ' Set even when the focused control yields no target, so focus
                                    ' on any later control is ignored.
                                    boolCalTabIndex = True
                                End If

                                ' Skipped here as in the first pass, so that both passes count the same controls.
                                If TypeOf CType(colCtrls(nIdx1), Control).Tag Is TagInformation.clsControlTag AndAlso Not CType(CType(colCtrls(nIdx1), Control).Tag, TagInformation.clsControlTag).UseOnlineHelp Then Continue For
                                If TypeOf (colCtrls(nIdx1)) Is iMESUltraGrid.iMESUltraGridControl OrElse TypeOf (colCtrls(nIdx1)) Is ListView OrElse TypeOf (colCtrls(nIdx1)) Is DataGrid OrElse TypeOf (colCtrls(nIdx1)) Is TreeView OrElse TypeOf (colCtrls(nIdx1)) Is TabPage OrElse TypeOf (colCtrls(nIdx1)) Is Infragistics.Win.UltraWinTabControl.UltraTabPageControl Then
                                    ' nGridSeq advances through the same controls as in the first
                                    ' pass, so the Select by Sequence finds the row made for this
                                    ' control. The value-table branch below adds one more,
                                    ' matching the extra number the first pass gave.
                                    nGridSeq = nGridSeq + 1
                                    drGridInfo = tabTotalGridInfo.Select("Sequence=" & nGridSeq)
                                    drGridInfo(0)("GridControlName") = colCtrls(nIdx1).Name
                                    ' dt1 was set to Nothing after the previous control, so each
                                    ' control gets its own table named by DataTableName, e.g.
                                    ' "GridInfo2".
                                    dt1 = funCreateTable(dt1, CStr(drGridInfo(0)("DataTableName")))
                                    Dim nColNo As Integer = 1

                                    If TypeOf (colCtrls(nIdx1)) Is iMESUltraGrid.iMESUltraGridControl Then
                                        ' Band 0 is always listed. A deeper band is listed only
                                        ' when the grid has rows and at least one top-level row
                                        ' has a first child; otherwise this band and all deeper
                                        ' ones are skipped.
                                        For nIdx2 = 0 To colCtrls(nIdx1).iMESUltraGrid.DisplayLayout.Bands.Count - 1
                                            If nIdx2 > 0 Then
                                                If colCtrls(nIdx1).iMESUltraGrid.DisplayLayout.Rows.Count = 0 Then Exit For
                                                Dim boolChildRowExist As Boolean = False
                                                For nIdx3 = 0 To colCtrls(nIdx1).iMESUltraGrid.DisplayLayout.Rows.Count - 1
                                                    If colCtrls(nIdx1).iMESUltraGrid.DisplayLayout.Rows(nIdx3).GetChild(ChildRow.First) IsNot Nothing Then
                                                        boolChildRowExist = True
                                                        Exit For
                                                    End If
                                                Next

                                                If boolChildRowExist = False Then
                                                    Exit For
                                                End If
                                            End If
                                            If colCtrls(nIdx1).iMESUltraGrid.DisplayLayout.Bands(nIdx2).Columns.Count <> 0 Then
                                                For nIdx3 = 0 To colCtrls(nIdx1).iMESUltraGrid.DisplayLayout.Bands(nIdx2).Columns.Count - 1
                                                    ' Only columns passing funChkGridColumnUseOnlineHelp
                                                    ' are listed; TempOrder takes the header's
                                                    ' VisiblePosition so columns follow their on-screen
                                                    ' order rather than their index.
                                                    If funChkGridColumnUseOnlineHelp(CType(colCtrls(nIdx1).iMESUltraGrid.DisplayLayout.Bands(nIdx2).Columns(nIdx3), UltraGridColumn)) Then
                                                        objGridRow = dt1.NewRow

                                                        objGridRow("ControlName") = colCtrls(nIdx1).iMESUltraGrid.DisplayLayout.Bands(nIdx2).Columns(nIdx3).Key.ToString.ToUpper
                                                        objGridRow("ControlCaption") = colCtrls(nIdx1).iMESUltraGrid.DisplayLayout.Bands(nIdx2).Columns(nIdx3).Header.Caption
                                                        objGridRow("TempOrder") = colCtrls(nIdx1).iMESUltraGrid.DisplayLayout.Bands(nIdx2).Columns(nIdx3).Header.VisiblePosition
                                                        dt1.Rows.Add(objGridRow)
                                                    End If
                                                Next
                                                ' The view is sorted by TempOrder and limited to
                                                ' rows with no ControlOrder yet, which are exactly
                                                ' the rows just added for this band, since every
                                                ' earlier row already got an order.
                                                dvTemp = dt1.DefaultView
                                                dvTemp.Sort = "TempOrder"
                                                dvTemp.RowFilter = "ControlOrder is Null"
                                                If nIdx2 > 0 AndAlso dvTemp.Count > 0 AndAlso dvTemp.Item(0)("ControlName") <> "EMPTY" Then '20240314 ADD nIdx2>0 條件是為了第0層底下的欄位在同一層，不要產生分隔行
                                                    '新增分類的row
                                                    objGridRow = dt1.NewRow
                                                    objGridRow("ControlName") = "DIVIDING" & nIdx2
                                                    objGridRow("ControlOrder") = nColNo
                                                    objGridRow("IsDividing") = True
                                                    dt1.Rows.Add(objGridRow)
                                                    ' Setting ControlOrder takes the row out of the
                                                    ' "ControlOrder is Null" filter, so the view shrinks
                                                    ' by one each turn and the loop ends. The divider
                                                    ' takes nColNo and the band's columns follow, e.g.
                                                    ' divider 5, then 6, 7, 8, and the next band starts at 9.
                                                    While dvTemp.Count > 0
                                                        dvTemp.Item(0)("ControlOrder") = nColNo + 1
                                                        nColNo = nColNo + 1
                                                    End While
                                                    nColNo = nColNo + 1
                                                Else
                                                    ' When the first column of a deeper band is named
                                                    ' EMPTY, that row itself is renamed and serves as
                                                    ' the divider instead of adding one; it still takes
                                                    ' the next number in the loop below.
                                                    If nIdx2 > 0 AndAlso dvTemp.Count > 0 AndAlso dvTemp.Item(0)("ControlName") = "EMPTY" Then '20241128 ADD 原先Grid
                                                        dvTemp.Item(0)("ControlName") = "DIVIDING"
                                                    End If
                                                    ' Band 0, or a deeper band with an EMPTY first
                                                    ' column, numbers its rows from nColNo with no gap;
                                                    ' e.g. three band-0 columns take 1, 2, 3 and leave
                                                    ' nColNo at 4.
                                                    While dvTemp.Count > 0
                                                        dvTemp.Item(0)("ControlOrder") = nColNo
                                                        nColNo = nColNo + 1
                                                    End While
                                                End If
                                            End If
                                        Next

                                        Dim strTargetColumnName As String = ""

                                        '2015/04/16 ADD
                                        '表單可以帶特定資料值到onlineHelp的Grid裡面
                                        If funUseUltraGridRowValueOnlineHelp(colCtrls(nIdx1), strTargetColumnName) Then
                                            ' The value table takes the next Sequence, the same
                                            ' one the first pass gave its cloned row, and its
                                            ' GridControlName gets "_V" so it differs from the
                                            ' grid's own entry.
                                            nGridSeq = nGridSeq + 1
                                            Dim drValueGridInfo() As DataRow = tabTotalGridInfo.Select("Sequence=" & nGridSeq)
                                            drValueGridInfo(0)("GridControlName") = colCtrls(nIdx1).Name & "_V"
                                            dt2 = funCreateTable(dt2, CStr(drValueGridInfo(0)("DataTableName")))
                                            ' objValueDataTable is passed to
                                            ' funUseUltraGridRowValueOnlineHelp_GetDataSource and
                                            ' then read: each row's value in the target column
                                            ' becomes one entry, numbered 1, 2, 3 in source order.
                                            ' This table is added to the DataSet at once, without
                                            ' the TabVisible check applied to dt1.
                                            funUseUltraGridRowValueOnlineHelp_GetDataSource(colCtrls(nIdx1), objValueDataTable)
                                            For i As Integer = 0 To objValueDataTable.Rows.Count - 1
                                                Dim vRow As DataRow = dt2.NewRow
                                                vRow("ControlName") = objValueDataTable.Rows(i)(strTargetColumnName).ToString
                                                vRow("TempOrder") = i + 1
                                                vRow("ControlOrder") = i + 1
                                                dt2.Rows.Add(vRow)
                                            Next
                                            dsControlInfo.Tables.Add(dt2)
                                            ' The next grid's values get a table of their own.
                                            dt2 = Nothing
                                        End If
                                    ElseIf TypeOf (colCtrls(nIdx1)) Is DataGrid Then
                                        ' A DataGrid bound to a DataView lists the mapping names
                                        ' of its first table style's column styles; any other
                                        ' source is read through a late-bound Columns collection,
                                        ' which Option Strict Off allows. Both number their rows
                                        ' on from nColNo.
                                        If colCtrls(nIdx1).DataSource.GetType.Name = "DataView" Then
                                            For nIdx2 = 0 To colCtrls(nIdx1).TableStyles(0).GridColumnStyles.Count - 1
                                                objGridRow = dt1.NewRow()
                                                objGridRow("ControlName") = colCtrls(nIdx1).TableStyles(0).GridColumnStyles(nIdx2).MappingName.ToString.ToUpper
                                                objGridRow("ControlOrder") = nColNo
                                                nColNo = nColNo + 1
                                                dt1.Rows.Add(objGridRow)
                                            Next
                                        Else
                                            For nIdx2 = 0 To colCtrls(nIdx1).DataSource.Columns.Count - 1
                                                objGridRow = dt1.NewRow()
                                                objGridRow("ControlName") = colCtrls(nIdx1).DataSource.columns(nIdx2).ColumnName.ToString.ToUpper
                                                objGridRow("ControlOrder") = nColNo
                                                nColNo = nColNo + 1
                                                dt1.Rows.Add(objGridRow)
                                            Next
                                        End If
                                    ElseIf TypeOf (colCtrls(nIdx1)) Is ListView Then
                                        ' A ListView lists its column header texts in column
                                        ' order.
                                        For nIdx2 = 0 To colCtrls(nIdx1).Columns.Count - 1
                                            objGridRow = dt1.NewRow()
                                            objGridRow("ControlName") = colCtrls(nIdx1).Columns(nIdx2).Text.ToString.ToUpper
                                            objGridRow("ControlOrder") = nColNo
                                            nColNo = nColNo + 1
                                            dt1.Rows.Add(objGridRow)
                                        Next
                                    ElseIf TypeOf (colCtrls(nIdx1)) Is TreeView Then
                                        ' Nodes holds only the top-level nodes, so child nodes are
                                        ' not listed.
                                        For nIdx2 = 0 To colCtrls(nIdx1).Nodes.Count - 1
                                            objGridRow = dt1.NewRow()
                                            objGridRow("ControlName") = colCtrls(nIdx1).Nodes(nIdx2).Text.ToString.ToUpper
                                            objGridRow("ControlOrder") = nColNo
                                            nColNo = nColNo + 1
                                            dt1.Rows.Add(objGridRow)
                                        Next
                                    ElseIf TypeOf (colCtrls(nIdx1)) Is TabPage OrElse TypeOf (colCtrls(nIdx1)) Is Infragistics.Win.UltraWinTabControl.UltraTabPageControl Then 'TabControl及TabPage上的控件才計算tab index順序
                                        ' A tab page's table is made from copies of the FormInfo
                                        ' labels recorded under that page's name. ImportRow copies
                                        ' values by column name, and the copies are then ordered
                                        ' by ControlTabIndex and numbered from 1. A page with no
                                        ' such labels leaves dt1 empty.
                                        Dim drTabInfo As DataRow() = tabFormInfo.Select("TabPageName='" & colCtrls(nIdx1).Name & "'") '取得該TabPage的資訊
                                        If drTabInfo.Length > 0 Then
                                            For nIdx2 = 0 To drTabInfo.Length - 1
                                                dt1.ImportRow(drTabInfo(nIdx2)) '重組TabPage的控件資料
                                            Next

                                            dvTemp = dt1.DefaultView
                                            dvTemp.Sort = "ControlTabIndex" 'tab index排序
                                            For nIdx2 = 1 To dvTemp.Count
                                                dvTemp(nIdx2 - 1)("ControlOrder") = nIdx2
                                            Next
                                        End If
                                    End If
                                    ' An empty table marks its entry hidden, so neither the table
                                    ' nor, after the cleanup below, its TotalGridInfo row reaches
                                    ' the help form.
                                    If dt1.Rows.Count = 0 Then
                                        drGridInfo(0)("TabVisible") = False
                                    End If
                                    '該處判斷為具有TabPage的Grid控件資訊，若有過濾掉ds2.Tables.Add(dt1) 若為Tab控件上的陣列資訊，則會影響到其他不是Tab上的Grid資訊
                                    If drGridInfo(0)("TabVisible") = True Then
                                        dsControlInfo.Tables.Add(dt1)
                                    End If
                                    ' Cleared so the next control starts from Nothing rather than
                                    ' this table, which may already belong to the DataSet.
                                    dt1 = Nothing
                                End If
                            Next

                            'remove tabpage sub control
                            drGridInfo = tabFormInfo.Select("TabPageName <> '' Or ControlVisible = False")
                            ' Labels on tab pages were already copied into their page tables and
                            ' labels with ControlVisible False are dropped, so FormInfo keeps only
                            ' form-level labels. Deleted rows drop out of DefaultView, which the
                            ' numbering below relies on.
                            If drGridInfo.Length > 0 Then
                                For nIdx1 = 0 To drGridInfo.Length - 1
                                    drGridInfo(nIdx1).Delete()
                                Next
                            End If

                            '原Grid就不顯示於Online Help
                            drGridInfo = tabTotalGridInfo.Select("TabVisible = False")
                            ' Entries marked hidden are dropped; their dt1 tables were not added
                            ' to the DataSet above.
                            If drGridInfo.Length > 0 Then
                                For nIdx1 = 0 To drGridInfo.Length - 1
                                    drGridInfo(nIdx1).Delete()
                                Next
                            End If

                            ' Entries with neither a tab page nor a GridControlName are dropped
                            ' together with any table of the same name, so each remaining entry
                            ' names a control or a page.
                            drGridInfo = tabTotalGridInfo.Select("(TabPageName = '' or TabPageName is null) and (GridControlName = '' or GridControlName is null)")
                            If drGridInfo.Length > 0 Then
                                For nIdx1 = 0 To drGridInfo.Length - 1
                                    If dsControlInfo.Tables.Contains(drGridInfo(nIdx1)("DataTableName").ToString) Then
                                        dsControlInfo.Tables.Remove(drGridInfo(nIdx1)("DataTableName").ToString)
                                    End If
                                    drGridInfo(nIdx1).Delete()
                                Next
                            End If

                            '計算FormInfo的TabIndex順序
                            dvTemp = tabFormInfo.DefaultView
                            ' ControlOrder for form-level labels becomes 1..n in ControlTabIndex
                            ' order, counting only the rows left after the deletions.
                            dvTemp.Sort = "ControlTabIndex"
                            For nIdx1 = 1 To dvTemp.Count
                                dvTemp.Item(nIdx1 - 1)("ControlOrder") = nIdx1
                            Next

                            '計算GridData的TabIndex順序
                            dvTemp = tabTotalGridInfo.DefaultView
                            ' Sequence is renumbered 1..n in ControlTabIndex order; the first-pass
                            ' numbers are no longer needed because DataTableName now links each
                            ' entry to its table.
                            dvTemp.Sort = "ControlTabIndex"
                            For nIdx1 = 1 To dvTemp.Count
                                dvTemp.Item(nIdx1 - 1)("Sequence") = nIdx1
                            Next

                            ' The DataSet now holds the per-control tables plus these two summary
                            ' tables, and the help form receives it as dsControlsInfo.
                            dsControlInfo.Tables.Add(tabFormInfo)
                            dsControlInfo.Tables.Add(tabTotalGridInfo)

                            Dim objFormNameDT As New DataTable()
                            objFormNameDT.Columns.Add("FormIndex", GetType(Integer))
                            objFormNameDT.Columns.Add("FormName", GetType(String))
                            ' Open help forms are found first and closed afterwards, so OpenForms
                            ' is not changed while it is walked. The strModuleFormName field,
                            ' which this method sets on each help form it opens, is read by
                            ' reflection; its first two items give a name such as "XY.frmTest".
                            For nIdx1 = 0 To Application.OpenForms.Count - 1
                                If Application.OpenForms.Item(nIdx1).Name = "frmCOMOnlineHelp" Then
                                    Dim strmsg As Object = Application.OpenForms.Item(nIdx1).GetType.InvokeMember("strModuleFormName", Reflection.BindingFlags.GetField, Nothing, Application.OpenForms.Item(nIdx1), New Object() {})
                                    Dim strFormName As String = (strmsg(0) & "." & strmsg(1))
                                    objGridRow = objFormNameDT.NewRow
                                    objGridRow("FormIndex") = nIdx1
                                    objGridRow("FormName") = strFormName
                                    objFormNameDT.Rows.Add(objGridRow)
                                    strmsg = Nothing
                                End If
                            Next

                            If objFormNameDT.Rows.Count > 0 Then
                                For nIdx1 = 0 To objFormNameDT.Rows.Count - 1
                                    Application.OpenForms.Item(objFormNameDT.Rows(nIdx1).Item("FormIndex")).Close()
                                Next
                            End If

                            ' The help form is created by type name from this assembly, taking the
                            ' assembly name as the root namespace; CreateInstance returns Nothing
                            ' when no such type exists, and then nothing is shown.
                            Dim objAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
                            Dim frmHelp As Form = CType(objAssembly.CreateInstance(objAssembly.GetName.Name & ".frmCOMOnlineHelp"), Form)

                            If frmHelp IsNot Nothing Then

                                ' arrFormInfo holds the module, the form name and the target
                                ' parts, so its length follows the target: e.g.
                                ' "XY,frmTest,gridLot,LOT_ID,1" splits into five items.
                                Dim strFormInfo As String = sModule + "," + sFunction + "," + strTarget
                                Dim arrFormInfo() As String = strFormInfo.Split(CChar(","))

                                ' strFocusName starts with a comma, so it is trimmed before
                                ' splitting; e.g. ",gridLot_V,A001" gives {"gridLot_V","A001"}. An
                                ' empty string gives Nothing.
                                Dim arrFocusName() As String = CType(IIf(String.IsNullOrEmpty(strFocusName), Nothing, strFocusName.Trim(CChar(",")).Split(CChar(","))), String())

                                Dim frmHelpType As Type = frmHelp.GetType
                                ' The three fields are set by reflection on the new instance
                                ' before Show, so they hold this press's data when the form
                                ' appears.
                                frmHelpType.InvokeMember("strModuleFormName", Reflection.BindingFlags.SetField, Nothing, frmHelp, New Object() {arrFormInfo})
                                frmHelpType.InvokeMember("dsControlsInfo", Reflection.BindingFlags.SetField, Nothing, frmHelp, New Object() {dsControlInfo})
                                frmHelpType.InvokeMember("strFocusName", Reflection.BindingFlags.SetField, Nothing, frmHelp, New Object() {arrFocusName})
                                frmHelpType = Nothing
                                frmHelp.Show()
                            End If

                            colCtrls = Nothing
                            colCtrlsByLevel = Nothing
                            colControlSequence = Nothing
                            dvTemp.Dispose()
                            dvTemp = Nothing
                            tabFormInfo.Dispose()
                            tabFormInfo = Nothing
                            tabTotalGridInfo.Dispose()
                            tabTotalGridInfo = Nothing
                            dsControlInfo.Dispose()
                            dsControlInfo = Nothing
                            objFormNameDT.Dispose()
                            objFormNameDT = Nothing
                            objAssembly = Nothing

                        End If
                    Catch ex As Exception
                        ' Errors are shown to the user rather than thrown out of the hook;
                        ' nOpenFlag is already True, so F1 is still reported as handled.
                        iMESExceptionManager.ExceptionManager.iMESShowDialog(defWinErrCode, ex.Message, ex.StackTrace, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, iMESExceptionManager.ExceptionManager.UserErrorDefaultButton.Button1, "")
                    End Try
                End If
            End If
            ' An F1 press returns 1 and any other key 0, whether or not the help form opened.
            Try
                If nOpenFlag = True Then
                    Return 1
                Else
                    Return 0
                End If
            Catch ex As Exception
            End Try
        End Function

    End Class

End Class
