<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCOMOnlineHelp
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnClose = New Infragistics.Win.Misc.UltraButton
        Me.iugResult = New iMESUltraGrid.iMESUltraGridControl
        Me.pnlOnlineHelp = New System.Windows.Forms.Panel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.pnlOnlineHelp.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(708, 556)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(80, 32)
        Me.btnClose.TabIndex = 25
        Me.btnClose.Text = "Close"
        '
        'iugResult
        '
        Me.iugResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.iugResult.BRFormNotShowStatusBar = True
        Me.iugResult.EnterDirection = iMESUltraGrid.iMESUltraGridControl.EnterDirectionEnum.Right
        Me.iugResult.GroupBoxPromptText = "Drag a column header here to group by that column."
        Me.iugResult.GroupBoxTextForeColor = System.Drawing.Color.Red
        Me.iugResult.Identity = "IMes"
        Me.iugResult.IdentityForm = ""
        Me.iugResult.LayOutFilePath = ""
        Me.iugResult.Location = New System.Drawing.Point(3, 8)
        Me.iugResult.Name = "iugResult"
        Me.iugResult.PrintFitWidthToPages = 0
        Me.iugResult.PrintLandscape = True
        Me.iugResult.PrintPageFooter = ""
        Me.iugResult.PrintPageFooterHAlign = Infragistics.Win.HAlign.Default
        Me.iugResult.PrintPageFooterHeight = 20
        Me.iugResult.PrintPageHeader = ""
        Me.iugResult.PrintPageHeaderHAlign = Infragistics.Win.HAlign.Default
        Me.iugResult.PrintPageHeaderHeight = 20
        Me.iugResult.PrintZoom = 1
        Me.iugResult.ShowStatusBar = False
        Me.iugResult.Size = New System.Drawing.Size(770, 505)
        Me.iugResult.TabIndex = 24
        Me.iugResult.UserNo = "IMes"
        '
        'pnlOnlineHelp
        '
        Me.pnlOnlineHelp.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlOnlineHelp.Controls.Add(Me.iugResult)
        Me.pnlOnlineHelp.Location = New System.Drawing.Point(12, 36)
        Me.pnlOnlineHelp.Name = "pnlOnlineHelp"
        Me.pnlOnlineHelp.Size = New System.Drawing.Size(776, 514)
        Me.pnlOnlineHelp.TabIndex = 27
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Location = New System.Drawing.Point(737, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(60, 35)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 125
        Me.PictureBox1.TabStop = False
        '
        'frmCOMOnlineHelp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.pnlOnlineHelp)
        Me.Controls.Add(Me.btnClose)
        Me.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.Name = "frmCOMOnlineHelp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Online Help"
        Me.pnlOnlineHelp.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnClose As Infragistics.Win.Misc.UltraButton
    Friend WithEvents iugResult As iMESUltraGrid.iMESUltraGridControl
    Friend WithEvents pnlOnlineHelp As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
