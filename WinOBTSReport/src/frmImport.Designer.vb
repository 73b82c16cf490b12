<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImport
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
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.dgvFileErrors = New System.Windows.Forms.DataGridView()
        Me.btnPreview = New System.Windows.Forms.Button()
        Me.grbOptions = New System.Windows.Forms.GroupBox()
        Me.lblPreview = New System.Windows.Forms.Label()
        Me.cboPreview = New System.Windows.Forms.ComboBox()
        Me.chkSkipLastRecord = New System.Windows.Forms.CheckBox()
        Me.chkSkipFirstRecord = New System.Windows.Forms.CheckBox()
        Me.sstImport = New System.Windows.Forms.StatusStrip()
        Me.pbrImport = New System.Windows.Forms.ToolStripProgressBar()
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        CType(Me.dgvFileErrors, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grbOptions.SuspendLayout()
        Me.sstImport.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOpen
        '
        Me.btnOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOpen.Location = New System.Drawing.Point(401, 42)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(75, 23)
        Me.btnOpen.TabIndex = 0
        Me.btnOpen.Text = "&Open"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'btnImport
        '
        Me.btnImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImport.Location = New System.Drawing.Point(401, 153)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(75, 23)
        Me.btnImport.TabIndex = 2
        Me.btnImport.Text = "&Import"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "File Name:"
        '
        'txtFileName
        '
        Me.txtFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFileName.Location = New System.Drawing.Point(77, 45)
        Me.txtFileName.MaxLength = 255
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(299, 20)
        Me.txtFileName.TabIndex = 7
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.FileName = "OpenFileDialog"
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.Location = New System.Drawing.Point(401, 346)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(75, 22)
        Me.btnExit.TabIndex = 3
        Me.btnExit.Text = "E&xit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'dgvFileErrors
        '
        Me.dgvFileErrors.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvFileErrors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFileErrors.Location = New System.Drawing.Point(77, 153)
        Me.dgvFileErrors.Name = "dgvFileErrors"
        Me.dgvFileErrors.Size = New System.Drawing.Size(299, 214)
        Me.dgvFileErrors.TabIndex = 5
        '
        'btnPreview
        '
        Me.btnPreview.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPreview.Location = New System.Drawing.Point(401, 113)
        Me.btnPreview.Name = "btnPreview"
        Me.btnPreview.Size = New System.Drawing.Size(75, 23)
        Me.btnPreview.TabIndex = 1
        Me.btnPreview.Text = "Preview"
        Me.btnPreview.UseVisualStyleBackColor = True
        '
        'grbOptions
        '
        Me.grbOptions.Controls.Add(Me.lblPreview)
        Me.grbOptions.Controls.Add(Me.cboPreview)
        Me.grbOptions.Controls.Add(Me.chkSkipLastRecord)
        Me.grbOptions.Controls.Add(Me.chkSkipFirstRecord)
        Me.grbOptions.ForeColor = System.Drawing.Color.Black
        Me.grbOptions.Location = New System.Drawing.Point(77, 71)
        Me.grbOptions.Name = "grbOptions"
        Me.grbOptions.Size = New System.Drawing.Size(299, 76)
        Me.grbOptions.TabIndex = 4
        Me.grbOptions.TabStop = False
        Me.grbOptions.Text = "Options"
        '
        'lblPreview
        '
        Me.lblPreview.AutoSize = True
        Me.lblPreview.Location = New System.Drawing.Point(149, 26)
        Me.lblPreview.Name = "lblPreview"
        Me.lblPreview.Size = New System.Drawing.Size(45, 13)
        Me.lblPreview.TabIndex = 2
        Me.lblPreview.Text = "Preview"
        '
        'cboPreview
        '
        Me.cboPreview.FormattingEnabled = True
        Me.cboPreview.Items.AddRange(New Object() {"First 10 Records", "All Records"})
        Me.cboPreview.Location = New System.Drawing.Point(152, 44)
        Me.cboPreview.Name = "cboPreview"
        Me.cboPreview.Size = New System.Drawing.Size(130, 21)
        Me.cboPreview.TabIndex = 3
        '
        'chkSkipLastRecord
        '
        Me.chkSkipLastRecord.AutoSize = True
        Me.chkSkipLastRecord.Location = New System.Drawing.Point(18, 48)
        Me.chkSkipLastRecord.Name = "chkSkipLastRecord"
        Me.chkSkipLastRecord.Size = New System.Drawing.Size(108, 17)
        Me.chkSkipLastRecord.TabIndex = 1
        Me.chkSkipLastRecord.Text = "Skip Last Record"
        Me.chkSkipLastRecord.UseVisualStyleBackColor = True
        '
        'chkSkipFirstRecord
        '
        Me.chkSkipFirstRecord.AutoSize = True
        Me.chkSkipFirstRecord.Location = New System.Drawing.Point(18, 25)
        Me.chkSkipFirstRecord.Name = "chkSkipFirstRecord"
        Me.chkSkipFirstRecord.Size = New System.Drawing.Size(107, 17)
        Me.chkSkipFirstRecord.TabIndex = 0
        Me.chkSkipFirstRecord.Text = "Skip First Record"
        Me.chkSkipFirstRecord.UseVisualStyleBackColor = True
        '
        'sstImport
        '
        Me.sstImport.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.pbrImport, Me.lblStatus})
        Me.sstImport.Location = New System.Drawing.Point(0, 416)
        Me.sstImport.Name = "sstImport"
        Me.sstImport.Size = New System.Drawing.Size(491, 22)
        Me.sstImport.TabIndex = 8
        '
        'pbrImport
        '
        Me.pbrImport.Name = "pbrImport"
        Me.pbrImport.Size = New System.Drawing.Size(200, 16)
        '
        'lblStatus
        '
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(70, 17)
        Me.lblStatus.Text = "Processing..."
        '
        'frmImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.AliceBlue
        Me.ClientSize = New System.Drawing.Size(491, 438)
        Me.Controls.Add(Me.sstImport)
        Me.Controls.Add(Me.grbOptions)
        Me.Controls.Add(Me.btnPreview)
        Me.Controls.Add(Me.dgvFileErrors)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnImport)
        Me.Controls.Add(Me.btnOpen)
        Me.Name = "frmImport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Import OBTS Errors"
        CType(Me.dgvFileErrors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grbOptions.ResumeLayout(False)
        Me.grbOptions.PerformLayout()
        Me.sstImport.ResumeLayout(False)
        Me.sstImport.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents dgvFileErrors As System.Windows.Forms.DataGridView
    Friend WithEvents btnPreview As System.Windows.Forms.Button
    Friend WithEvents grbOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkSkipFirstRecord As System.Windows.Forms.CheckBox
    Friend WithEvents chkSkipLastRecord As System.Windows.Forms.CheckBox
    Friend WithEvents lblPreview As System.Windows.Forms.Label
    Friend WithEvents cboPreview As System.Windows.Forms.ComboBox
    Friend WithEvents sstImport As System.Windows.Forms.StatusStrip
    Friend WithEvents pbrImport As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents lblStatus As System.Windows.Forms.ToolStripStatusLabel
End Class
