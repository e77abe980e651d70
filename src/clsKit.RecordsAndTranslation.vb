' Finds rows by key values in a DataView or in a hierarchical UltraGrid, builds DataView
' row-filter strings, and applies translated captions to the controls of a form or user control.
' The grid searches are depth-first: each row is tested, then its children are searched
' recursively before its next sibling, and the first match ends the walk. The Filter helpers
' append clauses joined by "And" to a filter string that they also update by reference.
' ExeChangeResource and ExeChangeUCTResource first gather named controls, menu items and DataGrid
' column styles into one Collection, then pass it to ChgTranslateName, which derives a key from
' each name and sets Text or HeaderText.
Imports System.Data
Imports Infragistics.Win.UltraWinGrid
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Collections.ObjectModel
Imports System.Configuration
Imports System.IO
Imports System.Resources
Imports System.Windows.Forms
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors

Partial Public Class clsKit

    ''' <summary>
    ''' Returns the first non-group-by row, starting at ugrChild and moving through its later
    ''' siblings and all their descendants, whose named cell equals strFindValue, or Nothing if no
    ''' row matches. A group-by row is never tested itself, but its children are still searched.
    ''' </summary>
    Private Shared Function funFindPosition(ByVal ugrChild As UltraGridRow, ByRef strColumnName As String, ByRef strFindValue As String) As UltraGridRow
        'ugrChild:傳入的Child Row
        'strColumnName:必須比對的Column名稱
        'strFindValue:Column中比對的值

        Dim objChildRow As UltraGridRow = Nothing
        Dim objChildRow_Return As UltraGridRow = Nothing

        ' The loop walks the sibling chain at this level only, and each deeper band is handled by
        ' one level of recursion.
        objChildRow = ugrChild

        While Not objChildRow Is Nothing
            If objChildRow.IsGroupByRow = False Then
                If objChildRow.Cells.Exists(strColumnName) = True Then
                    ' A null cell is no match.
                    If Not objChildRow.Cells(strColumnName).Value Is DBNull.Value AndAlso objChildRow.Cells(strColumnName).Value = strFindValue Then
                        objChildRow_Return = objChildRow
                        Exit While
                    End If
                End If
            End If
            If objChildRow.HasChild Then
                ' Children are searched before the next sibling, so a match under an earlier row
                ' wins over a match in a later sibling. A Nothing result means the subtree had no
                ' match and the walk goes on sideways.
                objChildRow_Return = funFindPosition(objChildRow.GetChild(ChildRow.First), strColumnName, strFindValue)
                If objChildRow_Return Is Nothing Then
                    If objChildRow.HasNextSibling = True Then
                        objChildRow = objChildRow.GetSibling(SiblingRow.Next)

                    Else
                        objChildRow = Nothing
                    End If
                Else
                    Exit While
                End If
            Else
                If objChildRow.HasNextSibling = True Then
                    objChildRow = objChildRow.GetSibling(SiblingRow.Next)
                Else
                    objChildRow = Nothing
                End If
            End If
        End While

        Return objChildRow_Return

    End Function

    ''' <summary>
    ''' Makes the given columns the table's primary key and sorts the view by their names, joined
    ''' with commas in the same order. DataView.Find then matches TmpVals position by position. The
    ''' result is the row's index in the sorted view, or -1 when nothing is found or any step
    ''' throws, for example when existing rows hold duplicate key values. The table's PrimaryKey and
    ''' the view's Sort stay changed after the call.
    ''' </summary>
    Public Shared Function FindRecordPosition_ByMutiCol(ByRef dvData As DataView, ByRef TmpPmyKey() As DataColumn, ByRef TmpVals() As Object) As Integer
        'To Find the record position by primary key datacolumns
        Try
            Dim PmyKeyTexts As String
            dvData.Table.PrimaryKey = TmpPmyKey
            Dim i As Integer
            For i = 0 To UBound(TmpPmyKey)
                PmyKeyTexts = PmyKeyTexts & TmpPmyKey(i).ToString.Trim() & ","

                ' DateTime key values are converted with CDate so that a date given as text
                ' compares as a date in Find. Because arrays are references, the converted value
                ' also stays in the caller's array.
                If TmpPmyKey(i).DataType.ToString = "System.DateTime" Then TmpVals(i) = CDate(TmpVals(i))
            Next i
            ' Drops the trailing comma, so keys LOT and STEP give "LOT,STEP," and then "LOT,STEP".
            If Not PmyKeyTexts.Length < 1 Then PmyKeyTexts = PmyKeyTexts.Remove(PmyKeyTexts.Length - 1, 1)
            dvData.Sort = PmyKeyTexts

            ' The index refers to the sorted view, not to the table, so it is only meaningful
            ' while Sort stays as set here.
            Return dvData.Find(TmpVals)
        Catch ex As Exception
            Return -1
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Runs the same depth-first walk as funFindPosition from the grid's first top-level row, but a
    ''' row matches only when every key column's cell equals the value at the same index in TmpVals.
    ''' The two arrays are paired by index, so TmpVals must hold one value per key column.
    ''' </summary>
    Public Shared Function FindRecordPosition_ByMutiCol(ByRef grd As iMESUltraGrid.iMESUltraGridControl, ByRef TmpPmyKey() As DataColumn, ByRef TmpVals() As Object) As UltraGridRow
        Dim objChildRow As UltraGridRow = Nothing
        Dim objChildRow_Return As UltraGridRow = Nothing
        Dim blnFind As Boolean
        Dim i As Integer

        objChildRow = grd.iMESUltraGrid.GetRow(ChildRow.First)

        While Not objChildRow Is Nothing
            If objChildRow.IsGroupByRow = False Then
                blnFind = True
                ' If a row lacks any key column, the whole search stops at once and returns
                ' Nothing. A later row or band that does have the column is never reached.
                For i = 0 To TmpPmyKey.Length - 1
                    If objChildRow.Cells.Exists(TmpPmyKey(i).ColumnName) = False Then
                        blnFind = False
                        objChildRow_Return = Nothing
                        GoTo ExitSearch
                    End If
                Next i
                If blnFind = True Then
                    ' The first DBNull cell or unequal value rejects the row. Example: with keys
                    ' (LOT, STEP) and values ("L1", 3), a row with LOT "L1" and STEP 4 fails at i
                    ' = 1.
                    For i = 0 To TmpPmyKey.Length - 1
                        If Not objChildRow.Cells(TmpPmyKey(i).ColumnName).Value Is DBNull.Value Then
                            If Not (objChildRow.Cells(TmpPmyKey(i).ColumnName).Value = TmpVals(i)) Then
                                blnFind = False
                                Exit For
                            End If
                        Else
                            blnFind = False
                            Exit For
                        End If
                    Next i
                    If blnFind = True Then
                        objChildRow_Return = objChildRow
                        Exit While
                    End If
                End If
            End If
            If objChildRow.HasChild Then
                ' A Nothing result from the helper may also mean that a child band lacks a key
                ' column. In that case the walk continues with the next sibling here, unlike a
                ' missing column at this top level.
                objChildRow_Return = funFindPosition_Multi(objChildRow.GetChild(ChildRow.First), TmpPmyKey, TmpVals)
                If objChildRow_Return Is Nothing Then
                    If objChildRow.HasNextSibling = True Then
                        objChildRow = objChildRow.GetSibling(SiblingRow.Next)
                    Else
                        objChildRow = Nothing
                    End If
                Else
                    Exit While
                End If
            Else
                If objChildRow.HasNextSibling = True Then
                    objChildRow = objChildRow.GetSibling(SiblingRow.Next)
                Else
                    objChildRow = Nothing
                End If
            End If
        End While

ExitSearch:
        Return objChildRow_Return
    End Function

    ''' <summary>
    ''' Recursive helper for the grid search. It applies the same all-columns test to ugrChild, its
    ''' later siblings and all their descendants, and returns the first match or Nothing.
    ''' </summary>
    Public Shared Function funFindPosition_Multi(ByVal ugrChild As UltraGridRow, ByRef TmpPmyKey() As DataColumn, ByRef TmpVals() As Object) As UltraGridRow
        'ugrChild:傳入的Child Row
        'TmpPmyKey:必須比對的Column陣列
        'TmpVals:比對Column Values的參考值陣列

        Dim objChildRow As UltraGridRow = Nothing
        Dim objChildRow_Return As UltraGridRow = Nothing
        Dim i As Integer
        Dim blnFind As Boolean

        objChildRow = ugrChild
        ' The loop condition is always true because 1 converts to True. The loop ends only through
        ' Exit Do, when the row becomes Nothing or a match is found, or through the GoTo.
        Do
            If objChildRow Is Nothing Then
                Exit Do
            End If
            If objChildRow.IsGroupByRow = False Then

                blnFind = True
                For i = 0 To TmpPmyKey.Length - 1
                    ' A missing key column ends the search of this level, remaining siblings
                    ' included. The caller one level up treats the Nothing as no match.
                    If objChildRow.Cells.Exists(TmpPmyKey(i).ColumnName) = False Then
                        blnFind = False
                        objChildRow_Return = Nothing
                        GoTo ExitSearch
                    End If
                Next i
                If blnFind = True Then

                    For i = 0 To TmpPmyKey.Length - 1
                        ' A DBNull key cell never matches, as at the top level.
                        If objChildRow.Cells(TmpPmyKey(i).ColumnName).Value Is DBNull.Value OrElse Not (objChildRow.Cells(TmpPmyKey(i).ColumnName).Value = TmpVals(i)) Then
                            blnFind = False
                            Exit For
                        End If
                    Next i
                    If blnFind = True Then
                        objChildRow_Return = objChildRow
                        Exit Do
                    End If
                End If
            End If

            If objChildRow.HasChild Then
                objChildRow_Return = funFindPosition_Multi(objChildRow.GetChild(ChildRow.First), TmpPmyKey, TmpVals)
                If objChildRow_Return Is Nothing Then
                    If objChildRow.HasNextSibling = True Then
                        objChildRow = objChildRow.GetSibling(SiblingRow.Next)
                    Else
                        objChildRow = Nothing
                    End If
                Else
                    Exit Do
                End If
            Else
                If objChildRow.HasNextSibling = True Then
                    objChildRow = objChildRow.GetSibling(SiblingRow.Next)
                Else
                    objChildRow = Nothing
                End If
            End If
        Loop While 1
ExitSearch:
        Return objChildRow_Return

    End Function

    ''' <summary>
    ''' Appends a quoted equality clause and doubles each single quote in the value. Example: ""
    ''' with LOT and A'1 gives "LOT = 'A''1'". Calling again with STEP and S1 gives "LOT = 'A''1'
    ''' And STEP = 'S1'". The column name is inserted exactly as given.
    ''' </summary>
    Public Shared Function FilterByString(ByRef strFilter As String, ByRef strColumnName As String, ByRef strColumnValue As String) As String
        If strFilter = "" Then
            strFilter = strColumnName & " = '" & Replace(strColumnValue, "'", "''") & "'"
        Else
            strFilter = strFilter & " And " & strColumnName & " = '" & Replace(strColumnValue, "'", "''") & "'"
        End If

        Return strFilter
    End Function

    ''' <summary>
    ''' Same as FilterByString but without quotes around the value. Example: "" with QTY and 5 gives
    ''' "QTY = 5".
    ''' </summary>
    Public Shared Function FilterByInteger(ByRef strFilter As String, ByRef strColumnName As String, ByRef strColumnValue As Integer) As String
        If strFilter = "" Then
            strFilter = strColumnName & " = " & strColumnValue
        Else
            strFilter = strFilter & " And " & strColumnName & " = " & strColumnValue
        End If

        Return strFilter
    End Function

    ''' <summary>
    ''' Adds an inclusive range from the start of the first day to 23:59:59 of the last day, with
    ''' dates wrapped in # as DataView filters expect. Any time part of the inputs is replaced by
    ''' these fixed times. The clause ends with a space.
    ''' </summary>
    Public Shared Function FilterByDate(ByRef strFilter As String, ByRef strColumnName As String, ByRef datFromDate As Date, ByRef datEndDate As Date) As String
        If strFilter = "" Then
            strFilter = strColumnName & " >= #" & Format(datFromDate, "yyyy/MM/dd 00:00:00") & "# And " & _
                        strColumnName & " <= #" & Format(datEndDate, "yyyy/MM/dd 23:59:59") & "# "
        Else
            strFilter = strFilter & " And " & strColumnName & " >= #" & Format(datFromDate, "yyyy/MM/dd 00:00:00") & "# And " & _
                        strColumnName & " <= #" & Format(datEndDate, "yyyy/MM/dd 23:59:59") & "# "
        End If

        Return strFilter
    End Function

    ''' <summary>
    ''' Copies every entry of a binary .resources file into a dictionary, with keys and values
    ''' converted by CStr. The Using block closes the reader, and the Catch rethrows the error
    ''' unchanged to the caller.
    ''' </summary>
    Private Shared Function funReadResourceFile_Dictionary(ByVal ResourceFilePath As String) As Dictionary(Of String, String)
        Dim objResults As New Dictionary(Of String, String)
        Try

            Using Reader As New ResourceReader(ResourceFilePath)
                Dim Enumerator As IDictionaryEnumerator = Reader.GetEnumerator

                Do While Enumerator.MoveNext
                    objResults.Add(CStr(Enumerator.Key), CStr(Enumerator.Value))
                Loop
            End Using
        Catch ex As Exception
            Throw
        End Try
        Return objResults
    End Function

    ''' <summary>
    ''' Looks up the upper-cased key in a resource set loaded from the file. The result is True only
    ''' when a non-empty string was found. pResValue is assigned in every case and is Nothing when
    ''' the key is absent.
    ''' </summary>
    Private Shared Function funGetResourceValueText(ByVal sourceFile As String, ByVal pKey As String, ByRef pResValue As String) As Boolean
        Dim blnResult As Boolean = False
        Dim rs As System.Resources.ResourceSet = Nothing
        Try
            Using fs As New FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.Read)
                rs = New ResourceSet(fs)
                ' The lookup below runs after the stream is closed, so it relies on the set having
                ' read its entries when it was constructed.
                fs.Close()
            End Using
            pResValue = rs.GetString(pKey.ToUpper)
            If Not String.IsNullOrEmpty(pResValue) Then blnResult = True
        Catch ex As Exception
            Throw
        End Try
        Return blnResult
    End Function


    ''' <summary>
    ''' Builds the base name "mesresource.&lt;language&gt;", using ".en" when no language is given,
    ''' then fills oResourceManager and oResourceDictionary from the matching files in
    ''' pResourcePath. Errors are rethrown to the caller.
    ''' </summary>
    Private Shared Function funGetMultiResourceManager(ByVal pResourcePath As String, ByVal pLanguageMode As String, ByRef oResourceManager As System.Resources.ResourceManager, ByRef oResourceDictionary As Dictionary(Of String, String)()) As Boolean
        Dim blnResult As Boolean = False
        Dim strResourceBaseName As String = "mesresource"

        Try

            If Not String.IsNullOrEmpty(pLanguageMode) Then
                strResourceBaseName &= "." & pLanguageMode
            Else
                strResourceBaseName &= ".en" '預設值:en-US
            End If

            ' With no such folder, the manager is set to Nothing, the dictionary array is left
            ' untouched and the result is False.
            If Not New DirectoryInfo(pResourcePath).Exists Then
                oResourceManager = Nothing
                Return blnResult
            End If

            '取得資源檔的數量
            Dim i As Integer = 0
            Dim intFileCount As Int16
            ' The trailing * makes the pattern match both the base ".resources" file and any file
            ' whose name continues after it.
            intFileCount = New DirectoryInfo(pResourcePath).GetFiles(strResourceBaseName & ".resources*", SearchOption.TopDirectoryOnly).Count

            ' The array holds every matching file except the base one, so it has intFileCount - 1
            ' slots. With no match (intFileCount = 0) nothing is loaded, oResourceManager keeps its
            ' incoming value and the function still returns True.
            If intFileCount = 1 Then
                oResourceDictionary = Nothing
            ElseIf intFileCount > 1 Then
                ReDim oResourceDictionary(0 To intFileCount - 2)
            End If

            '依檔案名稱排序 Lexicographic
            For Each sResourceFile As String In (From x As String In My.Computer.FileSystem.GetFiles( _
                                                            pResourcePath, FileIO.SearchOption.SearchTopLevelOnly, strResourceBaseName & ".resources*") _
                                                   Order By x Descending Select x)
                ' Files are sorted in descending order. The plain base file is a prefix of every
                ' other match, so it sorts last and is the one loaded through the ResourceManager.
                ' Example: base, ".resources1" and ".resources2" give intFileCount = 3. Then "2" goes
                ' to slot 0, "1" to slot 1, and the base file goes to the manager.
                If i = intFileCount - 1 Then
                    ' The manager is built from the base name and folder rather than from
                    ' sResourceFile.
                    oResourceManager = ResourceManager.CreateFileBasedResourceManager(strResourceBaseName, pResourcePath, Nothing)
                Else
                    oResourceDictionary(i) = funReadResourceFile_Dictionary(sResourceFile)
                End If
                i += 1
            Next

            blnResult = True
        Catch ex As Exception
            Throw
        End Try
        Return blnResult
    End Function


    ''' <summary>
    ''' The two resource arguments are not read here. The key is passed to
    ''' ResourceFileHanlder.GetGlobalResValue as given, without upper-casing, and any exception
    ''' leaves the result as "".
    ''' </summary>
    Private Shared Function funGetResourceManager_Text(ByVal pKey As String, ByRef oResourceManager As System.Resources.ResourceManager, ByRef oResourceDictionary As Dictionary(Of String, String)()) As String
        Dim sResult As String = ""

        Try
            sResult = ResourceFileHanlder.GetGlobalResValue(pKey)
        Catch ex As System.Exception

        End Try

        Return sResult
    End Function

    ''' <summary>
    ''' Adds named descendants in pre-order, parents before their children. An unnamed control is
    ''' not added, but its children are still visited. A DataGrid contributes its column styles
    ''' instead of being descended into. An UltraTextEditor passed in as the parent is not searched
    ''' at all.
    ''' </summary>
    Private Shared Sub GetChildrenControl(ByVal ctlObjs As Control, ByVal SaveCollection As Collection)
        '將所有Control加入Collection以便後續轉換Language
        If TypeOf ctlObjs Is Infragistics.Win.UltraWinEditors.UltraTextEditor Then
            Exit Sub
        End If
        For Each ctlSub As Control In ctlObjs.Controls
            If ctlSub.Name <> "" Then SaveCollection.Add(ctlSub)
            If TypeOf ctlSub Is DataGrid Then
                '把Grid的Columns save進collection
                For Each GridTStyle As DataGridTableStyle In CType(ctlSub, DataGrid).TableStyles
                    For Each GridStyle As DataGridColumnStyle In GridTStyle.GridColumnStyles
                        SaveCollection.Add(GridStyle)
                    Next
                Next
            ElseIf ctlSub.HasChildren Then
                GetChildrenControl(ctlSub, SaveCollection)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Adds every nested menu item, named or not, parent before children. The top-level loop in
    ''' ExeChangeResource is stricter and skips unnamed items.
    ''' </summary>
    Private Shared Sub GetChildrenMenu(ByVal menuObj As iMESMainMenu.iMESMenuItem, ByVal SaveCollection As Collection)
        If menuObj.MenuItems.Count > 0 Then
            For Each SubMenu As iMESMainMenu.iMESMenuItem In menuObj.MenuItems
                SaveCollection.Add(SubMenu)
                If SubMenu.MenuItems.Count > 0 Then
                    GetChildrenMenu(SubMenu, SaveCollection)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The form itself goes in first so that its own caption is translated too. Menus are gathered
    ''' only for an MDI container that has a Menu.
    ''' </summary>
    Public Shared Sub ExeChangeResource(ByVal frmObj As Form, ByVal ObjLanguageMode As String)
        '讀取Form裡的Object,便利全部Object
        Dim ObjCollection As New Collection
        ObjCollection.Add(frmObj)

        If (frmObj.IsMdiContainer = True) Then
            If (frmObj.Menu Is Nothing = False) Then
                For Each FMenu As iMESMainMenu.iMESMenuItem In frmObj.Menu.MenuItems ' FormMain
                    ' An unnamed top-level menu item is left out, but its submenus are still
                    ' gathered.
                    If (FMenu.Name = "") Then
                    Else
                        ObjCollection.Add(FMenu)
                    End If
                    If FMenu.MenuItems.Count > 0 Then
                        GetChildrenMenu(FMenu, ObjCollection)

                    End If
                Next
            End If
        End If


        ' The top-level controls get the same treatment that GetChildrenControl gives to nested
        ' ones.
        For Each FControl As Control In frmObj.Controls
            If (FControl.Name = "") Then '1.有Control就繪加入Objcollection 

            Else
                ObjCollection.Add(FControl)
            End If
            If TypeOf FControl Is DataGrid Then '因為DataGrid Control下一層是PropertyName is "TableStyles",可能有多個TableStyles
                For Each tmpTableStyle As DataGridTableStyle In CType(FControl, DataGrid).TableStyles '2.抓出所有PropertyName is "TableStyles"
                    For Each tmpGridStyle As DataGridColumnStyle In tmpTableStyle.GridColumnStyles '3.抓出所有其下的PropertyName is "TableStyles"的GridColumnStyles
                        ObjCollection.Add(tmpGridStyle) '4.把所有下一層的PropertyName is "TableStyles"的Object就加入到Objcollection
                    Next
                Next

            ElseIf FControl.HasChildren Then
                ''讀取control下的所有control,有control的話就全部加入到objcollection
                GetChildrenControl(FControl, ObjCollection)

            End If
        Next

        ' Translation runs over the whole collection first. Styling follows only when the global
        ' gEnableStyle flag is set, and it receives the assembly that called this method.
        ChgTranslateName(ObjCollection, ObjLanguageMode)
        If clsGlobalVariables.gEnableStyle Then
            ChgStyle(ObjCollection, Reflection.Assembly.GetCallingAssembly)
        End If
    End Sub

    ''' <summary>
    ''' Same gathering as ExeChangeResource but for a user control, without menus and without
    ''' styling.
    ''' </summary>
    Public Shared Sub ExeChangeUCTResource(ByVal uctObj As UserControl, ByVal ObjLanguageMode As String)
        '讀取UCT裡的Object,便利全部Object

        Dim ObjCollection As New Collection
        ObjCollection.Add(uctObj)


        For Each FControl As Control In uctObj.Controls
            If (FControl.Name = "") Then '1.有Control就加入Objcollection 

            Else
                ObjCollection.Add(FControl)
            End If
            If TypeOf FControl Is DataGrid Then '因為DataGrid Control下一層是PropertyName is "TableStyles",可能有多個TableStyles
                For Each tmpTableStyle As DataGridTableStyle In CType(FControl, DataGrid).TableStyles '2.抓出所有PropertyName is "TableStyles"
                    For Each tmpGridStyle As DataGridColumnStyle In tmpTableStyle.GridColumnStyles '3.抓出所有其下的PropertyName is "TableStyles"的GridColumnStyles
                        ObjCollection.Add(tmpGridStyle) '4.把所有下一層的PropertyName is "TableStyles"的Object就加入到Objcollection
                    Next
                Next

            ElseIf FControl.HasChildren Then
                ''讀取control下的所有control,有control的話就全部加入到objcollection
                GetChildrenControl(FControl, ObjCollection)

            End If
        Next
        ChgTranslateName(ObjCollection, ObjLanguageMode)
    End Sub

    ''' <summary>
    ''' Sets each column caption in every band from the file-based resource
    ''' "mesresource.&lt;LanguageMode&gt;", or from plain "mesresource" when the mode is empty. The
    ''' lookup key is the column Key upper-cased, so "LotNo" is looked up as "LOTNO".
    ''' </summary>
    Public Shared Function TranslateGridColumnHeaderName(ByVal tmpGrid As UltraGrid, Optional ByVal LanguageMode As String = "en") As String
        Dim ResxFileName As String
        If LanguageMode = "" Then

            ResxFileName = "mesresource"
        Else
            ResxFileName = "mesresource" & "." & LanguageMode
        End If
        Dim strResourcePath As String = GetResourcePath()
        ' The manager reads its file from the folder chosen by GetResourcePath.
        Dim rmResources As ResourceManager = ResourceManager.CreateFileBasedResourceManager(ResxFileName, strResourcePath, Nothing)
        Dim bandIndex, colIndex As Integer

        For bandIndex = 0 To tmpGrid.DisplayLayout.Bands.Count - 1
            For colIndex = 0 To tmpGrid.DisplayLayout.Bands(bandIndex).Columns.Count - 1
                ' IIf evaluates both branches, so GetString runs twice per column. A missing key
                ' returns Nothing, which VB treats as equal to "", so the column keeps its current
                ' caption.
                tmpGrid.DisplayLayout.Bands(bandIndex).Columns(colIndex).Header.Caption = _
                    IIf(rmResources.GetString(tmpGrid.DisplayLayout.Bands(bandIndex).Columns(colIndex).Key.ToUpper) = "", tmpGrid.DisplayLayout.Bands(bandIndex).Columns(colIndex).Header.Caption, rmResources.GetString(tmpGrid.DisplayLayout.Bands(bandIndex).Columns(colIndex).Key.ToUpper))
            Next colIndex
        Next bandIndex
        ' Releases the resources the manager opened once every caption is set.
        rmResources.ReleaseAllResources()
    End Function
    ''' <summary>
    ''' A non-empty gAppPath always wins. Otherwise the startup folder is used, unless the app runs
    ''' from an http path with MESAutoUpdateResource set to text that converts to True, or is
    ''' network deployed. Either of those selects a folder under APPDATA.
    ''' </summary>
    Public Shared Function GetResourcePath() As String

        Dim strResourcePath As String = Application.StartupPath

        If clsGlobalVariables.gAppPath Is Nothing OrElse clsGlobalVariables.gAppPath = "" Then
            If Application.ExecutablePath.ToLower.StartsWith("http") Then
                If ConfigurationSettings.AppSettings("MESAutoUpdateResource") <> "" Then
                    If ConfigurationSettings.AppSettings("MESAutoUpdateResource") Then
                        strResourcePath = Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries"
                    End If
                End If
            End If
            ' Network deployment selects the APPDATA folder whatever the configuration setting
            ' says.
            If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
                strResourcePath = Environment.GetEnvironmentVariable("APPDATA") & "\zalriLor\MESSeries"
            End If

        Else
            strResourcePath = clsGlobalVariables.gAppPath

        End If
        Return strResourcePath
    End Function

    ''' <summary>
    ''' Translate the language by input a string variable is called pKey,better to combined "PageName_ControlName" format for easy to maintain resource file
    ''' </summary>
    ''' <param name="pKey"></param>
    ''' <param name="LanguageMode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ChgTranslateName(ByVal pKey As String, Optional ByVal LanguageMode As String = "en") As String
        ' The key is upper-cased before the lookup, and LanguageMode does not take part in it.
        Dim ResourceString As String = ""

        ResourceString = ResourceFileHanlder.GetGlobalResValue(pKey.ToUpper)

        Return ResourceString
    End Function

    ''' <summary>
    ''' Sets the Text of each collected object that has a name (HeaderText of a DataGridColumnStyle,
    ''' named by its MappingName) where its key has a translation. The key is the name without its
    ''' leading lower-case prefix, upper-cased: "btnQuery" gives "QUERY".
    ''' </summary>
    Public Shared Sub ChgTranslateName(ByVal ObjCollection As Collection, Optional ByVal LanguageMode As String = "en")
        For Each objItem As Object In ObjCollection
            ' A text editor holds data, not a caption: its name shares the key of its label.
            If TypeOf objItem Is TextBoxBase OrElse TypeOf objItem Is Infragistics.Win.UltraWinEditors.UltraTextEditor Then Continue For
            ' If() evaluates only the chosen branch, so MappingName is requested only from column
            ' styles. The members are late bound and resolved at run time.
            Dim strName As String = If(TypeOf objItem Is DataGridColumnStyle, objItem.MappingName, objItem.Name)
            If String.IsNullOrEmpty(strName) Then Continue For
            Dim nPrefixLength As Integer = 0
            ' Only an upper-case letter ends the prefix, so digits and underscores count as part
            ' of it. Example: "lbl_Name" skips "lbl_" and becomes "Name".
            Do While nPrefixLength < strName.Length AndAlso Not Char.IsUpper(strName(nPrefixLength))
                nPrefixLength += 1
            Loop
            ' A name with no upper-case letter, such as "panel1", yields no key and is skipped.
            If nPrefixLength = strName.Length Then Continue For
            Dim strText As String = ChgTranslateName(strName.Substring(nPrefixLength), LanguageMode)
            ' An empty or Nothing result leaves the existing text as it is.
            If strText = "" Then Continue For
            If TypeOf objItem Is DataGridColumnStyle Then
                objItem.HeaderText = strText
            Else
                objItem.Text = strText
            End If
        Next
    End Sub

    ''' <summary>
    ''' Translate the language by input KeyValue Pair collection variable is called oKeyCollection,better to combined "PageName_ControlName" format for easy to maintain resource file
    ''' </summary>
    ''' <param name="oKeyCollection"></param>
    ''' <param name="LanguageMode"></param>
    ''' <param name="pSetDefaultValue">默認為True，如資料庫無WORDING時，用Key值顯示。 False:用輸入的值。</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ChgTranslateName(ByRef oKeyCollection As Dictionary(Of String, String), Optional ByVal LanguageMode As String = "en", Optional ByVal pSetDefaultValue As Boolean = True) As Boolean
        ' Each value is replaced by its translation. When there is none, the value becomes the key
        ' if pSetDefaultValue is True, or stays the original value if it is False. Example:
        ' {"SAVE": "Save"} with no resource becomes "SAVE" or stays "Save". Any exception is
        ' swallowed and the result is False.
        Dim blnResult As Boolean = False
        Dim pResString As String

        ' Results are collected in a separate dictionary because assigning through the indexer
        ' while enumerating oKeyCollection would invalidate the enumerator.
        Dim TmpDct As New Dictionary(Of String, String)

        Try
            For Each kvPair As KeyValuePair(Of String, String) In oKeyCollection
                pResString = ""
                pResString = ResourceFileHanlder.GetGlobalResValue(kvPair.Key.ToUpper)
                If pResString <> "" Then
                    TmpDct.Add(kvPair.Key, pResString)
                Else
                    If pSetDefaultValue Then
                        TmpDct.Add(kvPair.Key, kvPair.Key)
                    Else
                        TmpDct.Add(kvPair.Key, kvPair.Value)
                    End If
                End If
            Next
            ' Write-back happens only after all lookups succeed, so a failed lookup leaves the
            ' caller's dictionary unchanged.
            For Each kvPair As KeyValuePair(Of String, String) In TmpDct
                oKeyCollection(kvPair.Key) = kvPair.Value
            Next
            blnResult = True
        Catch ex As Exception

        End Try

        Return blnResult
    End Function

End Class
