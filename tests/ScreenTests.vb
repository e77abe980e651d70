Imports COM_Kit.TagInformation
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors
Imports iMESMainMenu

''' <summary>Screens translated and styled, the style helpers, and the query
''' and definition template screens.</summary>
Public Class ScreenTests
    Implements IDisposable

    ''' <summary>
    ''' Globals that the tests overwrite, captured before New runs and written back in this index
    ''' order by Dispose.
    ''' </summary>
    Private ReadOnly mSaved As Object() = {clsGlobalVariables.gLoadResurceFileFlag, clsGlobalVariables.gResourceDictionary, clsGlobalVariables.gEnableStyle,
        clsGlobalVariables.gSYSFunctionTable, clsGlobalVariables.gMESWebServiceHost, clsGlobalVariables.gUserNo}

    ''' <summary>
    ''' Marking the dictionary as loaded makes every lookup use this small in-memory dictionary
    ''' rather than reading files.
    ''' </summary>
    Public Sub New()
        clsGlobalVariables.gLoadResurceFileFlag = True
        clsGlobalVariables.gResourceDictionary = New Dictionary(Of String, String) From {
            {"QUERY", "Search"}, {"PART_NO", "Part No."}, {"STATUS", "Status"}, {"SCREENS", "Screens"}, {"PARTQUERY", "Part query"}, {"PARTS", "Parts"}}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        clsGlobalVariables.gLoadResurceFileFlag = mSaved(0)
        clsGlobalVariables.gResourceDictionary = mSaved(1)
        clsGlobalVariables.gEnableStyle = mSaved(2)
        clsGlobalVariables.gSYSFunctionTable = mSaved(3)
        clsGlobalVariables.gMESWebServiceHost = mSaved(4)
        clsGlobalVariables.gUserNo = mSaved(5)
    End Sub

    ''' <summary>
    ''' Searches the whole control tree and takes the first match. Indexing an empty result throws,
    ''' so a misspelt name fails the test.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' The XML of one String parameter that the query template produces. For example,
    ''' Param("SearchFieldName", "PART_NO") gives a searchfieldname element holding name, type,
    ''' value and an empty desc.
    ''' </summary>
    Private Shared Function Param(ByVal name As String, ByVal value As String) As String
        Return "<" & name.ToLower & "><name>" & name & "</name><type>String</type><value>" & value & "</value><desc></desc></" & name.ToLower & ">"
    End Function

    ' Screens of this assembly, the second with the function number of the server's EXP0001 row.
    Private Class PlainScreen
        Inherits Form
    End Class

    Private Class StyledScreen
        Inherits PlainScreen
        ''' <summary>
        ''' The function number the title lookup reads from the form; TitleByExecutionFile shows
        ''' what happens when it is missing or "Null".
        ''' </summary>
        Public PrivFunNo As String = "EXP0001"
    End Class

    Private Class QueryScreen
        Inherits frmBasisTemplat
        Public Sub New()
            ' Hands the template its search field keys. Attaching a value list to STATUS makes
            ' choosing that field show a combo box instead of the text box.
            MyBase.New(New String() {"PART_NO", "STATUS"}, True)
            Dim vl As New ValueList
            vl.ValueListItems.Add("A", "Active")
            vl.ValueListItems.Add("H", "Hold")
            SetSearchFieldValueList("STATUS", vl)
        End Sub
        Public Property State As Integer
            Get
                Return IssueState
            End Get
            Set(ByVal value As Integer)
                IssueState = value
            End Set
        End Property
        Public Sub Fields(ByVal ParamArray names() As String)
            SetSearchFieldName(names)
        End Sub
        ''' <summary>
        ''' Sets the typed value first, because the XML is built from it. Passing a table name
        ''' prefixes the field, as in WO.PART_NO.
        ''' </summary>
        Public Function Condition(ByVal value As String, Optional ByVal table As String = Nothing) As String
            SearchFieldValue = value
            Return If(table Is Nothing, CombineXMLQueryCondition(), CombineXMLQueryCondition_TableName(table))
        End Function
    End Class

    Private Class DefScreen
        Inherits frmDefTemplat
        Public Sub New()
            ' Creator, create time, reviser and revise time, read back by Fields.
            MyBase.New("ADMIN", #2024-03-05 14:07:09#, "QC01", #2024-04-06 08:09:10#)
        End Sub
        Public Property ApplyVisible As Boolean
            Get
                Return btnApplyVisible
            End Get
            Set(ByVal value As Boolean)
                btnApplyVisible = value
            End Set
        End Property
        Public Function Fields() As String
            Return String.Join("|", GetCreator(), GetCreateDate(), GetReviser(), GetReviseDate())
        End Function
        Public Sub ClearDate()
            ClearReviseDate()
        End Sub
    End Class

    <Fact>
    Public Sub TranslateScreens()
        ' Translation keys come from names with their prefix dropped. frmParts gives PARTS, so the
        ' title becomes "Parts". mnuPartQuery gives PARTQUERY, btnQuery gives QUERY ("Search"),
        ' and the grid column's MappingName PART_NO gives "Part No.". Text boxes keep their typed
        ' text, and lblOther keeps "kept" because OTHER has no entry.
        Dim mdi As New Form With {.Name = "frmParts", .IsMdiContainer = True}
        Dim mnuScreens As New iMESMenuItem("mnuScreens", "x"), mnuQuery As New iMESMenuItem("mnuPartQuery", "x")
        mnuQuery.MenuItems.Add(New iMESMenuItem("mnuParts", "x"))
        mnuScreens.MenuItems.Add(mnuQuery)
        mnuScreens.MenuItems.Add(New iMESMenuItem With {.Text = "-"}) ' an unnamed separator keeps its text
        mdi.Menu = New MainMenu(New MenuItem() {mnuScreens})
        Dim pnl As New Panel, grid As New DataGrid With {.Name = "dgParts"}
        Dim style As New DataGridTableStyle
        style.GridColumnStyles.Add(New DataGridTextBoxColumn With {.MappingName = "PART_NO", .HeaderText = "x"})
        grid.TableStyles.Add(style)
        pnl.Controls.AddRange(New Control() {New Button With {.Name = "btnQuery"}, New TextBox With {.Name = "txtPART_NO", .Text = "P-1"}, New UltraTextEditor With {.Name = "uteStatus", .Text = "A"}})
        mdi.Controls.AddRange(New Control() {pnl, grid, New Label With {.Name = "lblOther", .Text = "kept"}})
        clsKit.ExeChangeResource(mdi, "en")
        Assert.Equal("Parts|Screens|Part query|Parts|Search|P-1|A|kept|Part No.", String.Join("|", mdi.Text, mnuScreens.Text, mnuQuery.Text, mnuQuery.MenuItems(0).Text,
            Find(Of Button)(mdi, "btnQuery").Text, Find(Of TextBox)(mdi, "txtPART_NO").Text, Find(Of UltraTextEditor)(mdi, "uteStatus").Text, Find(Of Label)(mdi, "lblOther").Text, style.GridColumnStyles(0).HeaderText))
        ' A user control's own controls are translated the same way.
        Dim uct As New UserControl
        ' The same name rule applies here: gbxParts becomes "Parts" and lblSTATUS becomes
        ' "Status".
        Dim gbx As New GroupBox With {.Name = "gbxParts"}
        gbx.Controls.Add(New Label With {.Name = "lblSTATUS"})
        uct.Controls.Add(gbx)
        clsKit.ExeChangeUCTResource(uct, "en")
        Assert.Equal("Parts|Status", gbx.Text & "|" & gbx.Controls(0).Text)
    End Sub

    <Fact>
    Public Sub StyleScreen()
        ' Turns styling on and leaves no cached function table, so the title key has to come from
        ' the server configured in the host setting.
        clsGlobalVariables.gEnableStyle = True
        clsGlobalVariables.gSYSFunctionTable = Nothing
        clsGlobalVariables.gMESWebServiceHost = "127.0.0.1:18080/MES"
        clsGlobalVariables.gUserNo = "ADMIN"
        Dim frm As New StyledScreen With {.Name = "frmParts", .Text = "x"}
        Dim tagged As New UltraButton With {.Name = "btnGetTagged", .Tag = New clsControlTag With {.StyleSetName = "Special"}}
        Dim grid As New Infragistics.Win.UltraWinGrid.UltraGrid With {.Name = "ugrParts", .UseAppStyling = False}
        Dim tbl As New DataTable
        tbl.Columns.Add("PART_NO")
        grid.DataSource = tbl
        grid.DisplayLayout.Bands(0).Columns(0).Header.Appearance.BackColor = Color.Yellow
        ' The controls are picked to hit separate style rules. OK and Cancel buttons get different
        ' colours, and a text box with this light yellow gets another yellow and a single border.
        ' btnConfirm gets a style set of its own name, btnGetParts gets "btnGet" from its prefix,
        ' and a tagged button keeps its tag's "Special".
        frm.Controls.AddRange(New Control() {New Button With {.Name = "btnOK"}, New Button With {.Name = "btnCancel"}, New Label With {.Name = "lblNote"},
            New TextBox With {.Name = "txtNote", .BackColor = Color.FromArgb(255, 255, 192)}, New UltraButton With {.Name = "btnConfirm"},
            New UltraButton With {.Name = "btnGetParts"}, tagged, grid})
        Dim shown As String = Nothing
        WithDialog(Function()
                       clsKit.ExeChangeResource(frm, "en")
                       Return True
                   End Function, shown)
        ' No dialog was raised while the form was translated and styled.
        Assert.Null(shown)
        ' The title gains the function key of the server's EXP0001 row and the version of the form's assembly.
        Assert.Equal("Parts (EXQ-01) 1.0.0.0", frm.Text)
        Assert.Equal(Color.White, frm.BackColor)
        Assert.Equal(Color.FromArgb(75, 141, 248), Find(Of Button)(frm, "btnOK").BackColor)
        Assert.Equal(Color.FromArgb(249, 249, 249), Find(Of Button)(frm, "btnCancel").BackColor)
        Assert.Equal(Color.FromArgb(40, 40, 40), Find(Of Label)(frm, "lblNote").ForeColor)
        Dim txt As TextBox = Find(Of TextBox)(frm, "txtNote")
        Assert.Equal(BorderStyle.FixedSingle, txt.BorderStyle)
        Assert.Equal(Color.FromArgb(255, 238, 168), txt.BackColor)
        Assert.Equal("btnConfirm|btnGet|Special", String.Join("|", Find(Of UltraButton)(frm, "btnConfirm").StyleSetName, Find(Of UltraButton)(frm, "btnGetParts").StyleSetName, tagged.StyleSetName))
        Assert.Equal(Color.FromArgb(219, 112, 219), grid.DisplayLayout.Bands(0).Columns(0).Header.Appearance.BackColor)
        Assert.Equal(Color.FromArgb(97, 153, 223), grid.DisplayLayout.Override.HeaderAppearance.BackColor)
    End Sub

    <Fact>
    Public Sub TitleByExecutionFile()
        clsGlobalVariables.gEnableStyle = True
        Dim tbl As New DataTable
        tbl.Columns.Add("FunctionNo") : tbl.Columns.Add("FunctionKey") : tbl.Columns.Add("ExecutionFile")
        tbl.Rows.Add("EXP0001", "EXQ-01", "MESSeries.exe")
        tbl.Rows.Add("T0001", "T-01", "COMKit.Tests.dll")
        clsGlobalVariables.gSYSFunctionTable = tbl
        ' Without a PrivFunNo field the row of the form's own module file is used.
        Dim frm As New PlainScreen With {.Name = "frmScreen", .Text = "Screen"}
        clsKit.ExeChangeResource(frm, "en")
        Assert.Equal("Screen (T-01) 1.0.0.0", frm.Text)
        ' PrivFunNo "Null" also means no function number.
        Dim styled As New StyledScreen With {.PrivFunNo = "Null", .Text = "Styled"}
        clsKit.ExeChangeResource(styled, "en")
        Assert.Equal("Styled (T-01) 1.0.0.0", styled.Text)
    End Sub

    <Fact>
    Public Sub StyleHelpers()
        ' OwnerDrawFixed is the mode in which a tab control relies on a draw handler. The handler
        ' is called here by hand for each tab, onto a bitmap cleared to blue, so any pixel it does
        ' not paint stays blue.
        Dim tab As New TabControl With {.DrawMode = TabDrawMode.OwnerDrawFixed, .Size = New Size(300, 100)}
        tab.TabPages.Add(New TabPage("One") With {.BackColor = Color.Red})
        tab.TabPages.Add(New TabPage("Two") With {.BackColor = Color.Red})
        tab.SelectedIndex = 0
        tab.CreateControl() ' Mono measures the tabs once the control exists.
        Using bmp As New Bitmap(300, 100), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.Blue)
            For i As Integer = 0 To 1
                clsKit.ChangeTabControlBackColor(tab, New DrawItemEventArgs(g, tab.Font, tab.GetTabRect(i), i, DrawItemState.None))
            Next
            ' Three sample points: just inside tab 0, just inside the right edge of tab 1, and 5
            ' pixels past the last tab.
            Dim r0 As Rectangle = tab.GetTabRect(0), r1 As Rectangle = tab.GetTabRect(1)
            ' The selected tab takes its page's colour, the other stays unfilled, the strip beside the tabs turns white.
            Assert.Equal(Color.Red.ToArgb, bmp.GetPixel(r0.X + 1, r0.Y + 1).ToArgb)
            Assert.Equal(Color.Blue.ToArgb, bmp.GetPixel(r1.Right - 2, r1.Y + 1).ToArgb)
            Assert.Equal(Color.White.ToArgb, bmp.GetPixel(r1.Right + 5, r1.Y + 1).ToArgb)
        End Using

        Dim bar As New UltraWinExplorerBar.UltraExplorerBar
        bar.Groups.Add(New UltraWinExplorerBar.UltraExplorerBarGroup)
        bar.Groups.Add(New UltraWinExplorerBar.UltraExplorerBarGroup)
        ' Expands every group, turns off group and item dragging, allows two lines per item and
        ' hides the default context menu.
        clsKit.setUtrExplorerBar(bar)
        Assert.True(bar.Groups(0).Expanded And bar.Groups(1).Expanded)
        Assert.Equal(DefaultableBoolean.False, bar.GroupSettings.AllowDrag)
        Assert.Equal(UltraWinExplorerBar.ItemDragStyle.Disabled, bar.ItemSettings.AllowDragMove)
        Assert.Equal(2, bar.ItemSettings.MaxLines)
        Assert.False(bar.ShowDefaultContextMenu)

        Dim mdi As New Form With {.IsMdiContainer = True}
        ' An MDI container holds one MdiClient, and the helper colours that client rather than the
        ' form.
        clsKit.setMDIBackColor(mdi)
        Assert.Equal(Color.LightSteelBlue, mdi.Controls.OfType(Of MdiClient).Single.BackColor)
    End Sub

    <Fact>
    Public Sub QueryTemplateScreen()
        Using frm As New QueryScreen
            frm.Show()
            Dim cboName As UltraComboEditor = Find(Of UltraComboEditor)(frm, "cboSearchFieldName")
            ' Field keys are shown through the dictionary, and the first field starts selected.
            Assert.Equal("Part No.|Status", String.Join("|", cboName.Items.Select(Function(i) i.DisplayText)))
            Assert.Equal(0, cboName.SelectedIndex)
            ' The ampersand of the typed value is escaped as &amp; in the XML.
            Assert.Equal(Param("SearchFieldName", "PART_NO") & Param("SearchFieldValue", "P-1&amp;2"), frm.Condition("P-1&2"))
            Assert.Equal(Param("SearchFieldName", "WO.PART_NO") & Param("SearchFieldValue", "P-1"), frm.Condition("P-1", "WO"))
            ' A field with a value list shows the list, first value selected, instead of the text box.
            cboName.SelectedIndex = 1
            Assert.False(Find(Of UltraTextEditor)(frm, "txtSearchFieldValue").Visible)
            Assert.True(Find(Of UltraComboEditor)(frm, "cboSearchFieldValue").Visible)
            ' While the list is shown, the typed "" is ignored and the list's selected first value
            ' "A" is sent.
            Assert.Equal(Param("SearchFieldName", "WO.STATUS") & Param("SearchFieldValue", "A"), frm.Condition("", "WO"))
            ' With no value chosen, the value goes empty.
            Find(Of UltraComboEditor)(frm, "cboSearchFieldValue").SelectedIndex = -1
            Assert.Equal(Param("SearchFieldName", "STATUS") & Param("SearchFieldValue", ""), frm.Condition(""))
            ' Back on a field without a list, the text box returns.
            cboName.SelectedIndex = 0
            Assert.True(Find(Of UltraTextEditor)(frm, "txtSearchFieldValue").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyConditionAndIssueState()
        Using frm As New QueryScreen
            frm.Show()
            ' An empty typed value, or no search field at all, gives no condition.
            Assert.Equal("", frm.Condition(""))
            ' Calling with no names leaves no search field, so even a typed value gives "".
            frm.Fields()
            Assert.Equal("", frm.Condition("P-1"))
            ' Unfrozen 0, Pending 1, Active 2, Unused -1; -999 when no button is checked.
            Assert.Equal(0, frm.State)
            frm.State = 2
            Assert.Equal(2, frm.State)
            ' Unchecking the checked button leaves none checked, which reads as -999.
            Find(Of UltraRadioButton)(frm, "rdoActive").Checked = False
            Assert.Equal(-999, frm.State)
        End Using
    End Sub

    <Fact>
    Public Sub DefinitionScreen()
        Dim frm As New DefScreen
        ' Finally disposes the form even when an assertion fails; disposing it again after Close
        ' has disposed it has no effect.
        Try
            frm.Show()
            ' Clearing the revise date empties the fourth field, while the create date keeps the
            ' yyyy/MM/dd HH:mm:ss form.
            frm.ClearDate()
            Assert.Equal("ADMIN|2024/03/05 14:07:09|QC01|", frm.Fields())
            ' Without Apply, Confirm and Close move right by 94 into its place; shown again, they move back.
            frm.ApplyVisible = False
            Assert.Equal("814|908", Find(Of UltraButton)(frm, "btnConfirm").Left & "|" & Find(Of UltraButton)(frm, "btnClose").Left)
            frm.ApplyVisible = True
            Assert.Equal("720|814", Find(Of UltraButton)(frm, "btnConfirm").Left & "|" & Find(Of UltraButton)(frm, "btnClose").Left)
            ' The Close button disposes the form, not just hides it.
            Find(Of UltraButton)(frm, "btnClose").PerformClick()
            Assert.True(frm.IsDisposed)
            ' Apply shown while the form is hidden leaves the buttons in place.
            Using hidden As New DefScreen
                hidden.Show()
                hidden.Hide()
                ' Changes made while the form is hidden do not move the buttons, so they stay at
                ' 720 and 814.
                hidden.ApplyVisible = True
                Assert.Equal("720|814", Find(Of UltraButton)(hidden, "btnConfirm").Left & "|" & Find(Of UltraButton)(hidden, "btnClose").Left)
            End Using
        Finally
            frm.Dispose()
        End Try
    End Sub

End Class
