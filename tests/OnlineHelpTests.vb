Imports COM_Kit.TagInformation
Imports Infragistics.Win.UltraWinGrid
Imports iMESUltraGrid

''' <summary>F1 on a screen, through the keyboard stand-in (stubs/user32) and the hook that
''' clsOnlineHelp.AddEventToForm installs, opens frmCOMOnlineHelp with the stand-in server's table
''' map, form and table descriptions of the screen frmExampleQuery.</summary>
Public Class OnlineHelpTests
    Implements IDisposable

    ' The test plays the keyboard through the stand-in: Mono finds libuser32.so beside the tests for user32.dll.
    Private Declare Sub keybd_event Lib "user32.dll" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As IntPtr)
    Private Declare Function SetActiveWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr

    Private ReadOnly saved As Object() = {clsGlobalVariables.gMESWebServiceHost, clsGlobalVariables.gUserNo, clsGlobalVariables.gComputerName, clsGlobalVariables.gLanguageMode, clsGlobalVariables.gLoadResurceFileFlag, clsGlobalVariables.gResourceDictionary}
    Private ReadOnly screen As New Form With {.Name = "frmExampleQuery", .ClientSize = New Size(600, 400)}
    Private hooked As Boolean

    Public Sub New()
        clsGlobalVariables.gMESWebServiceHost = "127.0.0.1:18080/MES"
        clsGlobalVariables.gUserNo = "ADMIN"
        clsGlobalVariables.gComputerName = "PC1"
        clsGlobalVariables.gLanguageMode = "en"
        ' The help window translates its texts: a loaded dictionary, so no resource file is read.
        clsGlobalVariables.gLoadResurceFileFlag = True
        clsGlobalVariables.gResourceDictionary = New Dictionary(Of String, String) From {{"PART_NO", "Part No."}}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each help As Form In Application.OpenForms.OfType(Of frmCOMOnlineHelp).ToList()
            help.Close()
        Next
        screen.Close() ' unhooks the keyboard
        screen.Dispose()
        SetActiveWindow(IntPtr.Zero)
        clsGlobalVariables.gMESWebServiceHost = saved(0)
        clsGlobalVariables.gUserNo = saved(1)
        clsGlobalVariables.gComputerName = saved(2)
        clsGlobalVariables.gLanguageMode = saved(3)
        clsGlobalVariables.gLoadResurceFileFlag = saved(4)
        clsGlobalVariables.gResourceDictionary = saved(5)
    End Sub

    Private Function Add(Of T As Control)(ByVal parent As Control, ByVal ctl As T, ByVal name As String, ByVal tabIndex As Integer) As T
        ctl.Name = name
        ctl.TabIndex = tabIndex
        parent.Controls.Add(ctl)
        Return ctl
    End Function

    Private Function AddLabel(ByVal parent As Control, ByVal name As String, ByVal tabIndex As Integer) As Label
        Return Add(parent, New Label With {.Text = name.Substring(3)}, name, tabIndex)
    End Function

    ''' <summary>The grid iugParts over a table Part (PART_NO, STATUS) with two rows.</summary>
    Private Function AddParts(ByVal parent As Control, ByVal tabIndex As Integer) As iMESUltraGridControl
        Dim grid As iMESUltraGridControl = Add(parent, New iMESUltraGridControl With {.Top = 100, .Size = New Size(400, 120)}, "iugParts", tabIndex)
        Dim parts As New DataTable("Part")
        parts.Columns.Add("PART_NO")
        parts.Columns.Add("STATUS")
        parts.Rows.Add("P-100", "A")
        parts.Rows.Add("P-200", "H")
        grid.iMESUltraGrid.DataSource = parts
        Return grid
    End Function

    ''' <summary>A tab control holding the tab page tbpPart.</summary>
    Private Function AddTabPage(ByVal tabIndex As Integer) As TabPage
        Dim tabs As TabControl = Add(screen, New TabControl With {.Top = 230, .Size = New Size(400, 150)}, "tabMain", tabIndex)
        Return Add(tabs, New TabPage, "tbpPart", 0)
    End Function

    ''' <summary>Shows the screen hooked as a program does, presses and releases F1 through the
    ''' keyboard stand-in and returns the help window; fails on any error dialog.</summary>
    Private Function PressF1(Optional ByVal focus As Control = Nothing) As frmCOMOnlineHelp
        If Not hooked Then
            screen.Show()
            Call New clsKit.clsOnlineHelp().AddEventToForm(screen)
            hooked = True
        End If
        If focus IsNot Nothing Then focus.Focus()
        SetActiveWindow(screen.Handle)
        Dim shown As String = Nothing
        WithDialog(Function()
                       keybd_event(Keys.F1, 0, 0, IntPtr.Zero)
                       keybd_event(Keys.F1, 0, 2, IntPtr.Zero) ' KEYEVENTF_KEYUP
                       Application.DoEvents()
                       Return True
                   End Function, shown)
        Assert.Null(shown)
        Return Application.OpenForms.OfType(Of frmCOMOnlineHelp).Single()
    End Function

    ''' <summary>The help window's grids, each as "name: cell;cell…" of one column, a highlighted
    ''' row's cell marked with *.</summary>
    Private Shared Function Shown(ByVal help As Form, Optional ByVal key As String = "ColumnName") As String()
        Dim grids As New List(Of iMESUltraGridControl)
        Dim walk As Action(Of Control) = Sub(c)
                                             If TypeOf c Is iMESUltraGridControl AndAlso CType(c, iMESUltraGridControl).iMESUltraGrid.DataSource IsNot Nothing Then grids.Add(CType(c, iMESUltraGridControl))
                                             For Each child As Control In c.Controls
                                                 walk(child)
                                             Next
                                         End Sub
        walk(help)
        Return grids.OrderBy(Function(g) g.Top).Select(Function(g) g.Name & ": " & String.Join(";", g.iMESUltraGrid.Rows.Select(
            Function(r) r.Cells(key).Text & If(r.Appearance.BackColor = Color.LightBlue, "*", "")))).ToArray()
    End Function

    <Fact>
    Public Sub F1ShowsTheScreensDescriptionAndFieldsWithTheFocusedOneHighlighted()
        AddLabel(screen, "lblLIKE1", 0)
        Dim grid As iMESUltraGridControl = AddParts(screen, 1)
        grid.Tag = "PART_NO" ' the grid's values get a table of their own
        AddLabel(AddTabPage(2), "lblSTATUS", 0)
        grid.iMESUltraGrid.ActiveCell = grid.iMESUltraGrid.Rows(0).Cells("PART_NO")

        Dim help As frmCOMOnlineHelp = PressF1(grid.iMESUltraGrid)

        Assert.Equal({"", "frmExampleQuery", "iugParts", "PART_NO", "0"}, help.strModuleFormName)
        Assert.Contains("Example query screen", help.Controls.Find("pnlOnlineHelp", False)(0).Controls.OfType(Of RichTextBox).Single().Text)
        Assert.Equal({"frmExampleQuery: LIKE1", "iugParts_V: P-100;P-200", "iugParts: PART_NO*;STATUS", "tbpPart: STATUS"}, Shown(help))
        Assert.Equal({"frmExampleQuery: Matches values that contain the text", "iugParts_V: ;", "iugParts: Part number*;Status: A active, H on hold", "tbpPart: Status: A active, H on hold"}, Shown(help, "Description_EN"))
    End Sub

    <Fact>
    Public Sub TwoGridsEachGetTheirOwnValues()
        AddParts(screen, 0).Tag = "PART_NO"
        Dim more As iMESUltraGridControl = AddParts(screen, 1)
        more.Name = "iugMore"
        more.Top = 230
        more.Tag = "STATUS"

        ' iugMore has no row in the server's table map: its values alone are listed.
        Assert.Equal({"iugParts_V: P-100;P-200", "iugParts: PART_NO;STATUS", "iugMore_V: A;H"}, Shown(PressF1()))
    End Sub

    <Fact>
    Public Sub AControlTaggedNotForOnlineHelpIsLeftOut()
        AddLabel(screen, "lblLIKE1", 0).Tag = New clsControlTag With {.UseOnlineHelp = False}
        AddLabel(screen, "lblSTATUS", 1)
        AddParts(screen, 2).Tag = New clsControlTag With {.UseOnlineHelp = False}

        Assert.Equal({"frmExampleQuery: STATUS"}, Shown(PressF1()))
    End Sub

    <Fact>
    Public Sub AGridColumnsTagOverridesItsHiddenState()
        Dim grid As UltraGrid = AddParts(screen, 0).iMESUltraGrid
        CType(grid.DataSource, DataTable).Columns.Add("CREATOR")
        CType(grid.DataSource, DataTable).Columns.Add("REVISER")
        Dim columns As ColumnsCollection = grid.DisplayLayout.Bands(0).Columns
        columns("STATUS").Hidden = True
        columns("STATUS").Tag = New clsGridColumnTag
        columns("CREATOR").Hidden = True
        columns("REVISER").Tag = New clsGridColumnTag With {.UseOnlineHelp = False}

        Assert.Equal({"iugParts: PART_NO;STATUS"}, Shown(PressF1()))
    End Sub

    ''' <summary>A child band is listed only when some row has child rows and some of its columns are
    ''' for online help, after a DIVIDING row, or after its own first column when that is keyed EMPTY.</summary>
    <Theory>
    <InlineData("LOT_NO", True, "iugParts: PART_NO;STATUS;DIVIDING1;LOT_NO;PART_NO")>
    <InlineData("EMPTY", True, "iugParts: PART_NO;STATUS;DIVIDING;PART_NO")>
    <InlineData("LOT_NO", False, "iugParts: PART_NO;STATUS")>
    <InlineData("LOT_NO", True, "iugParts: PART_NO;STATUS", False)>
    Public Sub AChildBandFollowsADividingRow(ByVal firstLotColumn As String, ByVal withLot As Boolean, ByVal expected As String, Optional ByVal lotHelp As Boolean = True)
        Dim grid As UltraGrid = AddParts(screen, 0).iMESUltraGrid
        Dim data As New DataSet
        data.Tables.Add(CType(grid.DataSource, DataTable))
        Dim lots As DataTable = data.Tables.Add("Lot")
        lots.Columns.Add(firstLotColumn)
        lots.Columns.Add("PART_NO")
        data.Relations.Add("PartLot", data.Tables("Part").Columns("PART_NO"), lots.Columns("PART_NO"))
        If withLot Then lots.Rows.Add("L-1", "P-100")
        grid.DataSource = data
        For Each column As UltraGridColumn In grid.DisplayLayout.Bands(1).Columns
            If Not lotHelp Then column.Tag = New clsGridColumnTag With {.UseOnlineHelp = False}
        Next

        Assert.Equal({expected}, Shown(PressF1()))
    End Sub

    <Fact>
    Public Sub FieldsAreListedInTabOrderLevelByLevel()
        AddLabel(screen, "lblREVISEDATE", 2)
        AddLabel(screen, "lblCREATEDATE", 1)
        Dim page As TabPage = AddTabPage(0)
        AddLabel(page, "lblSTATUS", 10)
        AddLabel(page, "lblCREATOR", 9)
        AddLabel(Add(page, New Panel With {.Top = 40}, "pnlRevision", 2), "lblREVISER", 50)

        Assert.Equal({"frmExampleQuery: CREATEDATE;REVISEDATE", "tbpPart: REVISER;CREATOR;STATUS"}, Shown(PressF1()))
    End Sub

    <Fact>
    Public Sub ASecondF1ClosesTheEarlierHelpWindow()
        AddLabel(screen, "lblSTATUS", 0)
        Dim first As Form = PressF1()

        Dim second As Form = PressF1() ' fails unless it is the only help window open
        Assert.True(first.IsDisposed)
        Assert.NotSame(first, second)
    End Sub

End Class
