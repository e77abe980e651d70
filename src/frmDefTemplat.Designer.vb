<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDefTemplat
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.gbxBasisData = New Infragistics.Win.Misc.UltraGroupBox()
        Me.txtReviseDate = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.txtReviser = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.lblReviseDate = New Infragistics.Win.Misc.UltraLabel()
        Me.lblReviser = New Infragistics.Win.Misc.UltraLabel()
        Me.txtCreateDate = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.txtCreator = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.lblCreateDate = New Infragistics.Win.Misc.UltraLabel()
        Me.lblCreator = New Infragistics.Win.Misc.UltraLabel()
        Me.btnApply = New Infragistics.Win.Misc.UltraButton()
        Me.btnConfirm = New Infragistics.Win.Misc.UltraButton()
        Me.btnClose = New Infragistics.Win.Misc.UltraButton()
        CType(Me.gbxBasisData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxBasisData.SuspendLayout()
        CType(Me.txtReviseDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtReviser, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCreateDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCreator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbxBasisData
        '
        Me.gbxBasisData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxBasisData.Controls.Add(Me.txtReviseDate)
        Me.gbxBasisData.Controls.Add(Me.txtReviser)
        Me.gbxBasisData.Controls.Add(Me.lblReviseDate)
        Me.gbxBasisData.Controls.Add(Me.lblReviser)
        Me.gbxBasisData.Controls.Add(Me.txtCreateDate)
        Me.gbxBasisData.Controls.Add(Me.txtCreator)
        Me.gbxBasisData.Controls.Add(Me.lblCreateDate)
        Me.gbxBasisData.Controls.Add(Me.lblCreator)
        Me.gbxBasisData.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxBasisData.Location = New System.Drawing.Point(12, 467)
        Me.gbxBasisData.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.gbxBasisData.Name = "gbxBasisData"
        Me.gbxBasisData.Size = New System.Drawing.Size(984, 70)
        Me.gbxBasisData.TabIndex = 32
        Me.gbxBasisData.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2007
        '
        'txtReviseDate
        '
        Me.txtReviseDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtReviseDate.Location = New System.Drawing.Point(839, 39)
        Me.txtReviseDate.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.txtReviseDate.Name = "txtReviseDate"
        Me.txtReviseDate.ReadOnly = True
        Me.txtReviseDate.Size = New System.Drawing.Size(140, 22)
        Me.txtReviseDate.TabIndex = 31
        '
        'txtReviser
        '
        Me.txtReviser.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtReviser.Location = New System.Drawing.Point(612, 39)
        Me.txtReviser.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.txtReviser.Name = "txtReviser"
        Me.txtReviser.ReadOnly = True
        Me.txtReviser.Size = New System.Drawing.Size(140, 22)
        Me.txtReviser.TabIndex = 29
        '
        'lblReviseDate
        '
        Me.lblReviseDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance2.TextHAlignAsString = "Right"
        Appearance2.TextVAlignAsString = "Middle"
        Me.lblReviseDate.Appearance = Appearance2
        Me.lblReviseDate.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReviseDate.Location = New System.Drawing.Point(758, 40)
        Me.lblReviseDate.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.lblReviseDate.Name = "lblReviseDate"
        Me.lblReviseDate.Size = New System.Drawing.Size(75, 22)
        Me.lblReviseDate.TabIndex = 30
        Me.lblReviseDate.Text = "Revise Date"
        '
        'lblReviser
        '
        Me.lblReviser.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance3.TextHAlignAsString = "Right"
        Appearance3.TextVAlignAsString = "Middle"
        Me.lblReviser.Appearance = Appearance3
        Me.lblReviser.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReviser.Location = New System.Drawing.Point(531, 40)
        Me.lblReviser.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.lblReviser.Name = "lblReviser"
        Me.lblReviser.Size = New System.Drawing.Size(75, 22)
        Me.lblReviser.TabIndex = 28
        Me.lblReviser.Text = "Reviser"
        '
        'txtCreateDate
        '
        Me.txtCreateDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCreateDate.Location = New System.Drawing.Point(839, 7)
        Me.txtCreateDate.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.txtCreateDate.Name = "txtCreateDate"
        Me.txtCreateDate.ReadOnly = True
        Me.txtCreateDate.Size = New System.Drawing.Size(140, 22)
        Me.txtCreateDate.TabIndex = 27
        '
        'txtCreator
        '
        Me.txtCreator.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCreator.Location = New System.Drawing.Point(612, 7)
        Me.txtCreator.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.txtCreator.Name = "txtCreator"
        Me.txtCreator.ReadOnly = True
        Me.txtCreator.Size = New System.Drawing.Size(140, 22)
        Me.txtCreator.TabIndex = 25
        '
        'lblCreateDate
        '
        Me.lblCreateDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance1.TextHAlignAsString = "Right"
        Appearance1.TextVAlignAsString = "Middle"
        Me.lblCreateDate.Appearance = Appearance1
        Me.lblCreateDate.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCreateDate.Location = New System.Drawing.Point(758, 8)
        Me.lblCreateDate.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.lblCreateDate.Name = "lblCreateDate"
        Me.lblCreateDate.Size = New System.Drawing.Size(75, 22)
        Me.lblCreateDate.TabIndex = 26
        Me.lblCreateDate.Text = "Create Date"
        '
        'lblCreator
        '
        Me.lblCreator.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance4.TextHAlignAsString = "Right"
        Appearance4.TextVAlignAsString = "Middle"
        Me.lblCreator.Appearance = Appearance4
        Me.lblCreator.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCreator.Location = New System.Drawing.Point(531, 8)
        Me.lblCreator.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.lblCreator.Name = "lblCreator"
        Me.lblCreator.Size = New System.Drawing.Size(75, 22)
        Me.lblCreator.TabIndex = 24
        Me.lblCreator.Text = "Creator"
        '
        'btnApply
        '
        Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApply.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnApply.Location = New System.Drawing.Point(908, 546)
        Me.btnApply.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(88, 32)
        Me.btnApply.TabIndex = 31
        Me.btnApply.Text = "Apply"
        '
        'btnConfirm
        '
        Me.btnConfirm.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfirm.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConfirm.Location = New System.Drawing.Point(720, 546)
        Me.btnConfirm.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnConfirm.Name = "btnConfirm"
        Me.btnConfirm.Size = New System.Drawing.Size(88, 32)
        Me.btnConfirm.TabIndex = 29
        Me.btnConfirm.Text = "Confirm"
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Location = New System.Drawing.Point(814, 546)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(88, 32)
        Me.btnClose.TabIndex = 30
        Me.btnClose.Text = "Close"
        '
        'frmDefTemplat
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(1008, 591)
        Me.Controls.Add(Me.gbxBasisData)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnConfirm)
        Me.Controls.Add(Me.btnClose)
        Me.Font = New System.Drawing.Font("Times New Roman", 9.0!)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmDefTemplat"
        CType(Me.gbxBasisData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxBasisData.ResumeLayout(False)
        Me.gbxBasisData.PerformLayout()
        CType(Me.txtReviseDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtReviser, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCreateDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCreator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents gbxBasisData As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents txtReviseDate As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtReviser As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents lblReviseDate As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblReviser As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents txtCreateDate As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtCreator As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents lblCreateDate As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblCreator As Infragistics.Win.Misc.UltraLabel
    Protected Friend WithEvents btnApply As Infragistics.Win.Misc.UltraButton
    Protected Friend WithEvents btnConfirm As Infragistics.Win.Misc.UltraButton
    Protected Friend WithEvents btnClose As Infragistics.Win.Misc.UltraButton
End Class
