''' <summary>
''' A query screen on the template: two search fields, a value list for STATUS and a grid of parts.
''' </summary>
Public Class frmExampleQuery
    Inherits frmBasisTemplat

    Public PrivFunNo As String = "EXP0001"
    Private ReadOnly iugParts As New iMESUltraGrid.iMESUltraGridControl

    Public Sub New()
        MyBase.New(New String() {"PART_NO", "STATUS"}, True)
        Name = "frmExampleQuery"
        Text = "Part query"

        Dim vlStatus As New Infragistics.Win.ValueList
        vlStatus.ValueListItems.Add("A", "Active")
        vlStatus.ValueListItems.Add("H", "Hold")
        SetSearchFieldValueList("STATUS", vlStatus)

        Dim tblParts As New DataTable("Part")
        tblParts.Columns.Add("PART_NO")
        tblParts.Columns.Add("STATUS")
        tblParts.Rows.Add("P-100", "A")
        tblParts.Rows.Add("P-200", "H")
        iugParts.Name = "iugParts"
        iugParts.SetBounds(12, 56, 926, 200)
        Controls.Add(iugParts)
        iugParts.iMESUltraGrid.DataSource = tblParts
    End Sub

    ' The screen opens with the rights that the server gives it: the function's controls, then
    ' the issue control of this form.
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        clsKit.ExeGroupControlPriv(Me, PrivFunNo)
        clsKit.ExeIssueControl(2, Me)
    End Sub

    Protected Overrides Sub btnQuery_Click(ByVal sender As Object, ByVal e As EventArgs)
        MsgBox(CombineXMLQueryCondition(), MsgBoxStyle.Information)
    End Sub

End Class
