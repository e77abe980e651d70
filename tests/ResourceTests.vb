Imports System.IO
Imports System.Resources
Imports Infragistics.Win.UltraWinGrid

''' <summary>Resource dictionaries and translating texts.</summary>
Public Class ResourceTests
    Implements IDisposable

    ' The versioned files of "en" (QUERY in each, other keys in some), one "zh" file and the code texts.
    Private Shared ReadOnly Folder As String = MakeResources()
    ''' <summary>
    ''' Snapshot of the shared globals, taken by the field initialiser before New changes any of
    ''' them. Dispose writes them back by index, so one test's path, language, flag, dictionary and
    ''' function table do not leak into the next test.
    ''' </summary>
    Private ReadOnly mSaved As Object() = {clsGlobalVariables.gAppPath, clsGlobalVariables.gLanguageMode, clsGlobalVariables.gLoadResurceFileFlag, clsGlobalVariables.gResourceDictionary, clsGlobalVariables.gSYSFunctionTable}

    ''' <summary>
    ''' Writes a binary .resources file from alternating arguments: pairs(0) is a key and pairs(1)
    ''' its value, and so on, so the count must be even. Leaving the Using disposes the writer, and
    ''' that is when the file is actually produced.
    ''' </summary>
    Friend Shared Sub WriteResources(ByVal file As String, ParamArray pairs As String())
        Using w As New ResourceWriter(file)
            For i As Integer = 0 To pairs.Length - 1 Step 2
                w.AddResource(pairs(i), pairs(i + 1))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Builds one temp folder per test run; the GUID in "N" format is 32 hex digits with no dashes.
    ''' The base "en" file and its copies suffixed "1", "05", "S3" and "12" form a ranked set. QUERY
    ''' sits in each copy so the winning copy is visible. THREE and ONE sit in only two copies each,
    ''' to show which copy wins a key they share.
    ''' </summary>
    Private Shared Function MakeResources() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "comkit-res-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim res As String = Path.Combine(dir, "mesresource.en.resources")
        WriteResources(res, "QUERY", "Query base", "BASE", "Base only", "LOT", "Lot", "HOLD", "on hold", "LOTNO", "Lot number", "EXP0001", "Example query")
        WriteResources(res & "1", "QUERY", "Query 1", "ONE", "From 1")
        WriteResources(res & "05", "QUERY", "Query 05", "FIVE", "From 05", "THREE", "05 wins")
        WriteResources(res & "S3", "QUERY", "Query S3", "THREE", "From S3", "ONE", "S3 wins")
        WriteResources(res & "12", "QUERY", "Query 12")
        WriteResources(Path.Combine(dir, "mesresource.zh.resources"), "QUERY", "查詢")
        ' Message texts keyed by message code, read by ChgTranslateName_Msg and
        ' ChgTranslateName_Content.
        WriteResources(Path.Combine(dir, "msg_name.en.resources"), "0000-100001", "Lot not found")
        Return dir
    End Function

    ''' <summary>
    ''' Clearing gLoadResurceFileFlag makes the global dictionary load again from this folder on
    ''' first use, instead of reusing one loaded by an earlier test.
    ''' </summary>
    Public Sub New()
        clsGlobalVariables.gAppPath = Folder
        clsGlobalVariables.gLanguageMode = "en"
        clsGlobalVariables.gLoadResurceFileFlag = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        clsGlobalVariables.gAppPath = mSaved(0)
        clsGlobalVariables.gLanguageMode = mSaved(1)
        clsGlobalVariables.gLoadResurceFileFlag = mSaved(2)
        clsGlobalVariables.gResourceDictionary = mSaved(3)
        clsGlobalVariables.gSYSFunctionTable = mSaved(4)
    End Sub

    <Fact>
    Public Sub VersionedGlobalDictionary()
        ' No language means "en"; the dictionary loads on first use.
        clsGlobalVariables.gLanguageMode = Nothing
        Assert.Equal(Folder, clsKit.GetResourcePath())
        ' 12 over 05 (5) over S3 (3) over 1 over the plain file: the highest holding a key wins it.
        Assert.Equal({"Query 12", "05 wins", "S3 wins", "From 05", "Base only", ""},
                     {"QUERY", "THREE", "ONE", "FIVE", "BASE", "NOSUCH"}.Select(Function(k) ResourceFileHanlder.GetGlobalResValue(k)).ToArray())
        ' The lookups above loaded the dictionary and set the flag. THREE is in 05 and S3, and 05
        ' wins because 5 is above 3. ONE is in S3 and 1, and S3 wins. A key found in no file gives
        ' an empty string, not an exception.
        Assert.True(clsGlobalVariables.gLoadResurceFileFlag)
        Dim loaded As Dictionary(Of String, String) = clsGlobalVariables.gResourceDictionary
        ' _Once reads another language and leaves the globals alone.
        Dim once As Dictionary(Of String, String) = clsKit.GetGlobalResourceDictionary_Once("zh")
        ' Assert.Same shows that the _Once reader builds its own dictionary and does not replace
        ' the global one.
        Assert.Same(loaded, clsGlobalVariables.gResourceDictionary)
        Assert.Equal("Query 12", loaded("QUERY"))
        Assert.Equal("查詢", clsKit.GetResValueOnce("QUERY", once))
        ' Unlike GetGlobalResValue, GetResValueOnce hands back the key itself when the dictionary
        ' lacks it.
        Assert.Equal("ONE", clsKit.GetResValueOnce("ONE", once))
        ' A language with no file in the folder gives empty dictionaries.
        Assert.Empty(clsKit.GetGlobalResourceDictionary_Once("fr"))
        Assert.Empty(ResourceFileHanlder.GetGlobalResourceDictionary("fr"))
        clsGlobalVariables.gAppPath = Nothing
        Assert.Equal(Application.StartupPath, clsKit.GetResourcePath())
    End Sub

    <Fact>
    Public Sub ReadSortMerge()
        Dim file As String = Path.Combine(Folder, "traditional.resources")
        WriteResources(file, "B", "資料", "A", "x")
        Assert.Equal("资料", ResourceFileHanlder.ReadResourceFile(file, True)("B"))
        Dim read As Dictionary(Of String, String) = ResourceFileHanlder.ReadResourceFile(file)
        Assert.Equal("資料", read("B"))
        ' The keys were written in the order B, A; sorting returns them as A, B.
        Assert.Equal({"A", "B"}, ResourceFileHanlder.SortResourceDictionary(read).Keys.ToArray())
        Dim target As New Dictionary(Of String, String) From {{"A", "kept"}}
        ' The merge reports True, keeps the value already held for A, and adds only the missing B.
        Assert.True(ResourceFileHanlder.MergeResourceDictionary(target, read))
        Assert.Equal("kept", target("A"))
        Assert.Equal("資料", target("B"))
    End Sub

    <Fact>
    Public Sub TranslateNames()
        ' The lower-case name still finds QUERY, and the text comes from the highest-ranked file,
        ' "Query 12".
        Assert.Equal("Query 12", clsKit.ChgTranslateName("query"))
        Dim names As New Dictionary(Of String, String) From {{"query", "a"}, {"nosuch", "b"}}
        Assert.True(clsKit.ChgTranslateName(names, "en", False))
        Assert.Equal({"Query 12", "b"}, names.Values.ToArray())
        Assert.True(clsKit.ChgTranslateName(names))
        Assert.Equal({"Query 12", "nosuch"}, names.Values.ToArray())

        ' funGetFunctionKey finds the row whose FunctionNo matches and appends its FunctionKey in
        ' parentheses to the text of the function number: EXP0001 gives "Example query" and
        ' "(F5)". A number with no row gives "".
        clsGlobalVariables.gSYSFunctionTable = New DataTable
        clsGlobalVariables.gSYSFunctionTable.Columns.Add("FunctionNo") : clsGlobalVariables.gSYSFunctionTable.Columns.Add("FunctionKey")
        clsGlobalVariables.gSYSFunctionTable.Rows.Add("EXP0001", "F5")
        Assert.Equal("Example query(F5)", clsKit.funGetFunctionKey("EXP0001"))
        Assert.Equal("", clsKit.funGetFunctionKey("EXP0002"))

        ' The grid reads the plain file only.
        Dim t As New DataTable
        t.Columns.Add("LotNo") : t.Columns.Add("Query") : t.Columns.Add("Qty")
        ' Binding the table creates the band's columns. LotNo matches LOTNO whatever the case,
        ' Query takes the base file's text, and Qty has no key, so it keeps its name.
        Using grid As New UltraGrid With {.DataSource = t}
            clsKit.TranslateGridColumnHeaderName(grid)
            Assert.Equal({"Lot number", "Query base", "Qty"}, grid.DisplayLayout.Bands(0).Columns.Cast(Of UltraGridColumn).Select(Function(c) c.Header.Caption).ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' Each [%key%] marker is replaced by its text, found whatever the case. An unknown key leaves
    ''' its bare name, and [%%] vanishes. In a nested marker only the inner one is replaced, and a
    ''' marker with no closing %] stays as typed.
    ''' </summary>
    <Theory>
    <InlineData("Lot [%lot%] is [%HOLD%]", "Lot Lot is on hold")>
    <InlineData("[%QUERY%], [%NOSUCH%] or [%%]", "Query 12, NOSUCH or ")>
    <InlineData("A[%X[%LOT%]Z%]", "A[%XLotZ%]")>
    <InlineData("[%LOT%] then [%HOLD", "Lot then [%HOLD")>
    <InlineData("No markers", "No markers")>
    Public Sub TranslateMessages(ByVal message As String, ByVal content As String)
        ' A code found in the message file becomes "code : text". An unknown code stands alone.
        ' Either way a CRLF separates it from the translated content.
        Assert.Equal("0000-100001 : Lot not found" & vbCrLf & content, clsKit.ChgTranslateName_Msg("0000-100001", message))
        Assert.Equal("0000-100002" & vbCrLf & content, clsKit.ChgTranslateName_Msg("0000-100002", message))
        ' The content form returns only the translated text. ChgTranslateErrorMsg, checked next,
        ' puts a bare CRLF in front of it.
        Assert.Equal(content, clsKit.ChgTranslateName_Content(message))
        ' ChgTranslateErrorMsg reads the plain file only.
        Assert.Equal(vbCrLf & content.Replace("Query 12", "Query base"), clsKit.ChgTranslateErrorMsg(message))
    End Sub

    <Fact>
    Public Sub MissingResourceFile()
        ' An empty subfolder, so no resource file can be found.
        Dim empty As String = Path.Combine(Folder, "empty")
        Directory.CreateDirectory(empty)
        clsGlobalVariables.gAppPath = empty
        Dim shown As String = Nothing
        ' Each call returns Nothing and raises a dialog naming the missing path. The Content form
        ' names the message file, the same one as the Msg form, while ChgTranslateErrorMsg names
        ' the mesresource file. All three show the same "ChgTranslateName_Msg failed" wording.
        Assert.True(WithDialog(Function() clsKit.ChgTranslateName_Msg("0000-100001", "x") Is Nothing, shown))
        Assert.Equal(empty & "\msg_name.en.resources" & vbCrLf & "is not exist,ChgTranslateName_Msg failed!!", shown)
        Assert.True(WithDialog(Function() clsKit.ChgTranslateName_Content("x") Is Nothing, shown))
        Assert.Equal(empty & "\msg_name.en.resources" & vbCrLf & "is not exist,ChgTranslateName_Msg failed!!", shown)
        Assert.True(WithDialog(Function() clsKit.ChgTranslateErrorMsg("x") Is Nothing, shown))
        Assert.Equal(empty & "\mesresource.en.resources" & vbCrLf & "is not exist,ChgTranslateName_Msg failed!!", shown)
    End Sub

End Class
