''' <summary>Finding a record in a DataView or a hierarchical grid, DataView filters, marking rows.</summary>
Public Class RecordTests

    ' Lot (LotNo, Grade, Qty) with child rows Step (LotNo, StepNo, Qty); L2's step comes first in its table.
    Private Shared Function Lots() As DataSet
        Dim ds As New DataSet
        Dim lot As DataTable = ds.Tables.Add("Lot")
        lot.Columns.Add("LotNo", GetType(String)) : lot.Columns.Add("Grade", GetType(String)) : lot.Columns.Add("Qty", GetType(Integer))
        lot.Rows.Add("L1", "A", 5) : lot.Rows.Add("L2", "B", 7)
        Dim stp As DataTable = ds.Tables.Add("Step")
        stp.Columns.Add("LotNo", GetType(String)) : stp.Columns.Add("StepNo", GetType(Integer)) : stp.Columns.Add("Qty", GetType(Integer))
        stp.Rows.Add("L2", 1, 7) : stp.Rows.Add("L1", 1, 5) : stp.Rows.Add("L1", 2, 3)
        ds.Relations.Add("LotStep", lot.Columns("LotNo"), stp.Columns("LotNo"))
        Return ds
    End Function

    Private Shared Function Grid(ByVal ds As DataSet) As iMESUltraGrid.iMESUltraGridControl
        Dim g As New iMESUltraGrid.iMESUltraGridControl
        g.iMESUltraGrid.DataSource = ds
        Return g
    End Function

    <Fact>
    Public Sub FindRecord()
        Dim ds As DataSet = Lots()
        Dim stp As DataTable = ds.Tables("Step")
        Assert.Equal(1, clsKit.FindRecordPosition(ds.Tables("Lot").DefaultView, "LotNo", "l2"))
        ' The position is in the view sorted by the key columns.
        Assert.Equal(1, clsKit.FindRecordPosition_ByMutiCol(stp.DefaultView, {stp.Columns("LotNo"), stp.Columns("StepNo")}, New Object() {"L1", 2}))
        ' L1's first step has no quantity: a null cell is passed over, not an error.
        stp.Rows(1)("Qty") = DBNull.Value
        Dim g As iMESUltraGrid.iMESUltraGridControl = Grid(ds)
        Assert.Equal(1, clsKit.FindRecordPosition(g, "Grade", "B").Index)
        Assert.Equal(3, clsKit.FindRecordPosition(g, "StepNo", "2").Cells("Qty").Value)
        Assert.Equal(2, clsKit.FindRecordPosition_ByMutiCol(g, {stp.Columns("Qty")}, New Object() {3}).Cells("StepNo").Value)
        Assert.Equal(2, clsKit.FindRecordPosition(g, "Qty", "3").Cells("StepNo").Value)
    End Sub

    <Fact>
    Public Sub MissingKeyColumn()
        Dim ds As DataSet = Lots()
        Dim g As iMESUltraGrid.iMESUltraGridControl = Grid(ds)
        ' A top row without the key column ends the search with Nothing, though L1's step 2 exists below.
        Assert.Null(clsKit.FindRecordPosition_ByMutiCol(g, {ds.Tables("Step").Columns("StepNo")}, New Object() {2}))
        ' A child band without it only skips that chain of children: L2 is still found.
        Assert.Equal("L2", clsKit.FindRecordPosition_ByMutiCol(g, {ds.Tables("Lot").Columns("Grade")}, New Object() {"B"}).Cells("LotNo").Value)
        ' A key column of another table gives -1.
        Assert.Equal(-1, clsKit.FindRecordPosition_ByMutiCol(ds.Tables("Lot").DefaultView, {ds.Tables("Step").Columns("StepNo")}, New Object() {2}))
    End Sub

    <Fact>
    Public Sub FindByDate()
        Dim t As New DataTable
        t.Columns.Add("Done", GetType(Date))
        t.Rows.Add(#3/4/2024#) : t.Rows.Add(#3/6/2024#) : t.Rows.Add(#3/8/2024#)
        ' The first row on or after the day, or -1 when there is none.
        Assert.Equal(1, clsKit.FindRecordPosition(t.DefaultView, "Done", "2024/03/05"))
        Assert.Equal(-1, clsKit.FindRecordPosition(t.DefaultView, "Done", "2024/03/09"))
    End Sub

    <Fact>
    Public Sub FilterAndMark()
        Dim t As New DataTable
        t.Columns.Add("LotNo", GetType(String)) : t.Columns.Add("Qty", GetType(Integer)) : t.Columns.Add("Done", GetType(Date))
        t.Rows.Add("O'Neil", 5, #3/5/2024 10:00:00 AM#) : t.Rows.Add("O'Neil", 5, #3/7/2024#)
        t.Rows.Add("O'Neil", 4, #3/5/2024#) : t.Rows.Add("A1", 5, #3/6/2024#)
        Dim f As String = ""
        clsKit.FilterByString(f, "LotNo", "O'Neil")
        Assert.Equal("LotNo = 'O''Neil' And Qty = 5", clsKit.FilterByInteger(f, "Qty", 5))
        t.DefaultView.RowFilter = clsKit.FilterByDate(f, "Done", #3/5/2024 6:00:00 PM#, #3/6/2024#)
        Assert.StartsWith("LotNo = 'O''Neil' And Qty = 5 And Done >= #2024/03/05 00:00:00# And Done ", f)
        Assert.Equal(#3/5/2024 10:00:00 AM#, t.DefaultView(0)("Done"))
        Assert.Equal(1, t.DefaultView.Count)
        ' Marks match exactly and case-sensitively; earlier marks stay; nothing shows as changed.
        clsKit.funCOMSearch_Multi_select("LotNo", {"A1", "o'neil"}, t)
        clsKit.funCOMSearch_Multi_select("Qty", {"4"}, t)
        Assert.Equal({False, False, True, True}, t.Rows.Cast(Of DataRow).Select(Function(r) CBool(r("Select"))).ToArray())
        Assert.Null(t.GetChanges())
    End Sub

    <Fact>
    Public Sub DateFilterTakesWholeDays()
        Dim t As New DataTable
        t.Columns.Add("Done", GetType(Date))
        For Each d As Date In {#3/4/2024 11:59:59 PM#, #3/5/2024#, #3/6/2024 11:59:59 PM#, #3/7/2024#}
            t.Rows.Add(d)
        Next
        t.DefaultView.RowFilter = clsKit.FilterByDate("", "Done", #3/5/2024 6:00:00 PM#, #3/6/2024 6:00:00 AM#)
        Assert.Equal({#3/5/2024#, #3/6/2024 11:59:59 PM#}, t.DefaultView.Cast(Of DataRowView).Select(Function(r) CDate(r("Done"))).ToArray())
    End Sub

End Class
