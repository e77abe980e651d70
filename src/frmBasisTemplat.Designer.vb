<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBasisTemplat
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlQuery = New Infragistics.Win.Misc.UltraPanel()
        Me.cboSearchFieldValue = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.txtSearchFieldValue = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.cboSearchFieldName = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.btnQuery = New Infragistics.Win.Misc.UltraButton()
        Me.lblLIKE1 = New Infragistics.Win.Misc.UltraLabel()
        Me.pnlIssueState = New Infragistics.Win.Misc.UltraPanel()
        Me.rdoUnused = New Infragistics.Win.UltraWinEditors.UltraRadioButton()
        Me.rdoUnfrozen = New Infragistics.Win.UltraWinEditors.UltraRadioButton()
        Me.rdoPending = New Infragistics.Win.UltraWinEditors.UltraRadioButton()
        Me.rdoActive = New Infragistics.Win.UltraWinEditors.UltraRadioButton()
        Me.TableLayoutPanel1.SuspendLayout
        Me.pnlQuery.ClientArea.SuspendLayout
        Me.pnlQuery.SuspendLayout
        CType(Me.cboSearchFieldValue,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSearchFieldValue,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.cboSearchFieldName,System.ComponentModel.ISupportInitialize).BeginInit
        Me.pnlIssueState.ClientArea.SuspendLayout
        Me.pnlIssueState.SuspendLayout
        CType(Me.rdoUnused,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.rdoUnfrozen,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.rdoPending,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.rdoActive,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.pnlQuery, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.pnlIssueState, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(12, 9)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(926, 38)
        Me.TableLayoutPanel1.TabIndex = 40
        '
        'pnlQuery
        '
        '
        'pnlQuery.ClientArea
        '
        Me.pnlQuery.ClientArea.Controls.Add(Me.cboSearchFieldValue)
        Me.pnlQuery.ClientArea.Controls.Add(Me.txtSearchFieldValue)
        Me.pnlQuery.ClientArea.Controls.Add(Me.cboSearchFieldName)
        Me.pnlQuery.ClientArea.Controls.Add(Me.btnQuery)
        Me.pnlQuery.ClientArea.Controls.Add(Me.lblLIKE1)
        Me.pnlQuery.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlQuery.Location = New System.Drawing.Point(451, 0)
        Me.pnlQuery.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlQuery.Name = "pnlQuery"
        Me.pnlQuery.Size = New System.Drawing.Size(550, 38)
        Me.pnlQuery.TabIndex = 38
        '
        'cboSearchFieldValue
        '
        Me.cboSearchFieldValue.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.cboSearchFieldValue.Location = New System.Drawing.Point(179, 8)
        Me.cboSearchFieldValue.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.cboSearchFieldValue.Name = "cboSearchFieldValue"
        Me.cboSearchFieldValue.Size = New System.Drawing.Size(170, 22)
        Me.cboSearchFieldValue.TabIndex = 38
        '
        'txtSearchFieldValue
        '
        Me.txtSearchFieldValue.Location = New System.Drawing.Point(179, 8)
        Me.txtSearchFieldValue.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.txtSearchFieldValue.Name = "txtSearchFieldValue"
        Me.txtSearchFieldValue.Size = New System.Drawing.Size(170, 22)
        Me.txtSearchFieldValue.TabIndex = 33
        '
        'cboSearchFieldName
        '
        Me.cboSearchFieldName.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.cboSearchFieldName.Location = New System.Drawing.Point(3, 8)
        Me.cboSearchFieldName.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.cboSearchFieldName.Name = "cboSearchFieldName"
        Me.cboSearchFieldName.Size = New System.Drawing.Size(170, 22)
        Me.cboSearchFieldName.TabIndex = 37
        '
        'btnQuery
        '
        Me.btnQuery.Location = New System.Drawing.Point(364, 3)
        Me.btnQuery.Margin = New System.Windows.Forms.Padding(0)
        Me.btnQuery.Name = "btnQuery"
        Me.btnQuery.Size = New System.Drawing.Size(88, 32)
        Me.btnQuery.TabIndex = 34
        Me.btnQuery.Text = "Query"
        '
        'lblLIKE1
        '
        Appearance12.TextHAlignAsString = "Right"
        Appearance12.TextVAlignAsString = "Middle"
        Me.lblLIKE1.Appearance = Appearance12
        Me.lblLIKE1.Location = New System.Drawing.Point(349, 8)
        Me.lblLIKE1.Margin = New System.Windows.Forms.Padding(0)
        Me.lblLIKE1.Name = "lblLIKE1"
        Me.lblLIKE1.Size = New System.Drawing.Size(15, 22)
        Me.lblLIKE1.TabIndex = 35
        Me.lblLIKE1.Text = "%"
        '
        'pnlIssueState
        '
        '
        'pnlIssueState.ClientArea
        '
        Me.pnlIssueState.ClientArea.Controls.Add(Me.rdoUnused)
        Me.pnlIssueState.ClientArea.Controls.Add(Me.rdoUnfrozen)
        Me.pnlIssueState.ClientArea.Controls.Add(Me.rdoPending)
        Me.pnlIssueState.ClientArea.Controls.Add(Me.rdoActive)
        Me.pnlIssueState.Location = New System.Drawing.Point(0, 0)
        Me.pnlIssueState.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlIssueState.Name = "pnlIssueState"
        Me.pnlIssueState.Size = New System.Drawing.Size(451, 38)
        Me.pnlIssueState.TabIndex = 39
        '
        'rdoUnused
        '
        Me.rdoUnused.Location = New System.Drawing.Point(336, 9)
        Me.rdoUnused.Margin = New System.Windows.Forms.Padding(0)
        Me.rdoUnused.Name = "rdoUnused"
        Me.rdoUnused.Size = New System.Drawing.Size(106, 22)
        Me.rdoUnused.TabIndex = 3
        Me.rdoUnused.TabStop = false
        Me.rdoUnused.Text = "UNUSED"
        '
        'rdoUnfrozen
        '
        Me.rdoUnfrozen.Checked = true
        Me.rdoUnfrozen.Location = New System.Drawing.Point(0, 9)
        Me.rdoUnfrozen.Margin = New System.Windows.Forms.Padding(0)
        Me.rdoUnfrozen.Name = "rdoUnfrozen"
        Me.rdoUnfrozen.Size = New System.Drawing.Size(106, 22)
        Me.rdoUnfrozen.TabIndex = 0
        Me.rdoUnfrozen.Text = "UNFROZEN"
        '
        'rdoPending
        '
        Me.rdoPending.Location = New System.Drawing.Point(112, 9)
        Me.rdoPending.Margin = New System.Windows.Forms.Padding(0)
        Me.rdoPending.Name = "rdoPending"
        Me.rdoPending.Size = New System.Drawing.Size(106, 22)
        Me.rdoPending.TabIndex = 1
        Me.rdoPending.TabStop = false
        Me.rdoPending.Text = "PENDING"
        '
        'rdoActive
        '
        Me.rdoActive.Location = New System.Drawing.Point(224, 9)
        Me.rdoActive.Margin = New System.Windows.Forms.Padding(0)
        Me.rdoActive.Name = "rdoActive"
        Me.rdoActive.Size = New System.Drawing.Size(106, 22)
        Me.rdoActive.TabIndex = 2
        Me.rdoActive.TabStop = false
        Me.rdoActive.Text = "ACTIVE"
        '
        'frmBasisTemplat
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(1008, 591)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Times New Roman", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136,Byte))
        Me.Name = "frmBasisTemplat"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TableLayoutPanel1.ResumeLayout(false)
        Me.pnlQuery.ClientArea.ResumeLayout(false)
        Me.pnlQuery.ClientArea.PerformLayout
        Me.pnlQuery.ResumeLayout(false)
        CType(Me.cboSearchFieldValue,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSearchFieldValue,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.cboSearchFieldName,System.ComponentModel.ISupportInitialize).EndInit
        Me.pnlIssueState.ClientArea.ResumeLayout(false)
        Me.pnlIssueState.ResumeLayout(false)
        CType(Me.rdoUnused,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.rdoUnfrozen,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.rdoPending,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.rdoActive,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)

End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents pnlQuery As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents txtSearchFieldValue As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents cboSearchFieldName As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents btnQuery As Infragistics.Win.Misc.UltraButton
    Friend WithEvents lblLIKE1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents pnlIssueState As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents rdoUnused As Infragistics.Win.UltraWinEditors.UltraRadioButton
    Friend WithEvents rdoActive As Infragistics.Win.UltraWinEditors.UltraRadioButton
    Friend WithEvents rdoPending As Infragistics.Win.UltraWinEditors.UltraRadioButton
    Friend WithEvents rdoUnfrozen As Infragistics.Win.UltraWinEditors.UltraRadioButton
    Friend WithEvents cboSearchFieldValue As Infragistics.Win.UltraWinEditors.UltraComboEditor
End Class
