<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExport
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
        Me.btnExportNow = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.pnlExport = New System.Windows.Forms.Panel()
        Me.chkSkipLoad = New System.Windows.Forms.CheckBox()
        Me.ptdThruDateRange = New System.Windows.Forms.DateTimePicker()
        Me.ptdFromDateRange = New System.Windows.Forms.DateTimePicker()
        Me.lblRecordsProcessed = New System.Windows.Forms.Label()
        Me.lblProcessing = New System.Windows.Forms.Label()
        Me.txtFilePath = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblDateRangeTo = New System.Windows.Forms.Label()
        Me.lblDateRange = New System.Windows.Forms.Label()
        Me.prgExportData = New System.Windows.Forms.ProgressBar()
        Me.btnExportLater = New System.Windows.Forms.Button()
        Me.chkSendToFDLE = New System.Windows.Forms.CheckBox()
        Me.chkSendToOSCA = New System.Windows.Forms.CheckBox()
        Me.pnlExport.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnExportNow
        '
        Me.btnExportNow.Location = New System.Drawing.Point(279, 216)
        Me.btnExportNow.Name = "btnExportNow"
        Me.btnExportNow.Size = New System.Drawing.Size(95, 23)
        Me.btnExportNow.TabIndex = 1
        Me.btnExportNow.Text = "Export &Now"
        Me.btnExportNow.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(391, 216)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'pnlExport
        '
        Me.pnlExport.BackColor = System.Drawing.Color.AliceBlue
        Me.pnlExport.Controls.Add(Me.chkSendToOSCA)
        Me.pnlExport.Controls.Add(Me.chkSendToFDLE)
        Me.pnlExport.Controls.Add(Me.chkSkipLoad)
        Me.pnlExport.Controls.Add(Me.ptdThruDateRange)
        Me.pnlExport.Controls.Add(Me.ptdFromDateRange)
        Me.pnlExport.Controls.Add(Me.lblRecordsProcessed)
        Me.pnlExport.Controls.Add(Me.lblProcessing)
        Me.pnlExport.Controls.Add(Me.txtFilePath)
        Me.pnlExport.Controls.Add(Me.Label1)
        Me.pnlExport.Controls.Add(Me.lblDateRangeTo)
        Me.pnlExport.Controls.Add(Me.lblDateRange)
        Me.pnlExport.Controls.Add(Me.prgExportData)
        Me.pnlExport.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlExport.Location = New System.Drawing.Point(0, 0)
        Me.pnlExport.Name = "pnlExport"
        Me.pnlExport.Size = New System.Drawing.Size(494, 205)
        Me.pnlExport.TabIndex = 2
        '
        'chkSkipLoad
        '
        Me.chkSkipLoad.AutoSize = True
        Me.chkSkipLoad.Location = New System.Drawing.Point(346, 29)
        Me.chkSkipLoad.Name = "chkSkipLoad"
        Me.chkSkipLoad.Size = New System.Drawing.Size(120, 17)
        Me.chkSkipLoad.TabIndex = 9
        Me.chkSkipLoad.Text = "Skip load from Audit"
        Me.chkSkipLoad.UseVisualStyleBackColor = True
        '
        'ptdThruDateRange
        '
        Me.ptdThruDateRange.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.ptdThruDateRange.Location = New System.Drawing.Point(217, 29)
        Me.ptdThruDateRange.Name = "ptdThruDateRange"
        Me.ptdThruDateRange.Size = New System.Drawing.Size(103, 20)
        Me.ptdThruDateRange.TabIndex = 3
        '
        'ptdFromDateRange
        '
        Me.ptdFromDateRange.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.ptdFromDateRange.Location = New System.Drawing.Point(86, 29)
        Me.ptdFromDateRange.Name = "ptdFromDateRange"
        Me.ptdFromDateRange.Size = New System.Drawing.Size(103, 20)
        Me.ptdFromDateRange.TabIndex = 1
        '
        'lblRecordsProcessed
        '
        Me.lblRecordsProcessed.Location = New System.Drawing.Point(86, 172)
        Me.lblRecordsProcessed.Name = "lblRecordsProcessed"
        Me.lblRecordsProcessed.Size = New System.Drawing.Size(380, 15)
        Me.lblRecordsProcessed.TabIndex = 8
        Me.lblRecordsProcessed.Text = "Records Processed"
        Me.lblRecordsProcessed.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblProcessing
        '
        Me.lblProcessing.AutoSize = True
        Me.lblProcessing.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProcessing.Location = New System.Drawing.Point(83, 124)
        Me.lblProcessing.Name = "lblProcessing"
        Me.lblProcessing.Size = New System.Drawing.Size(95, 18)
        Me.lblProcessing.TabIndex = 6
        Me.lblProcessing.Text = "Processing..."
        '
        'txtFilePath
        '
        Me.txtFilePath.BackColor = System.Drawing.Color.White
        Me.txtFilePath.Location = New System.Drawing.Point(86, 89)
        Me.txtFilePath.Name = "txtFilePath"
        Me.txtFilePath.ReadOnly = True
        Me.txtFilePath.Size = New System.Drawing.Size(380, 20)
        Me.txtFilePath.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 92)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "File Path"
        '
        'lblDateRangeTo
        '
        Me.lblDateRangeTo.AutoSize = True
        Me.lblDateRangeTo.Location = New System.Drawing.Point(195, 36)
        Me.lblDateRangeTo.Name = "lblDateRangeTo"
        Me.lblDateRangeTo.Size = New System.Drawing.Size(16, 13)
        Me.lblDateRangeTo.TabIndex = 2
        Me.lblDateRangeTo.Text = "to"
        '
        'lblDateRange
        '
        Me.lblDateRange.AutoSize = True
        Me.lblDateRange.Location = New System.Drawing.Point(15, 33)
        Me.lblDateRange.Name = "lblDateRange"
        Me.lblDateRange.Size = New System.Drawing.Size(65, 13)
        Me.lblDateRange.TabIndex = 0
        Me.lblDateRange.Text = "Date Range"
        '
        'prgExportData
        '
        Me.prgExportData.Location = New System.Drawing.Point(86, 145)
        Me.prgExportData.Name = "prgExportData"
        Me.prgExportData.Size = New System.Drawing.Size(380, 24)
        Me.prgExportData.TabIndex = 7
        '
        'btnExportLater
        '
        Me.btnExportLater.Location = New System.Drawing.Point(168, 216)
        Me.btnExportLater.Name = "btnExportLater"
        Me.btnExportLater.Size = New System.Drawing.Size(95, 23)
        Me.btnExportLater.TabIndex = 0
        Me.btnExportLater.Text = "Export &Later"
        Me.btnExportLater.UseVisualStyleBackColor = True
        '
        'chkSendToFDLE
        '
        Me.chkSendToFDLE.AutoSize = True
        Me.chkSendToFDLE.Location = New System.Drawing.Point(86, 63)
        Me.chkSendToFDLE.Name = "chkSendToFDLE"
        Me.chkSendToFDLE.Size = New System.Drawing.Size(93, 17)
        Me.chkSendToFDLE.TabIndex = 12
        Me.chkSendToFDLE.Text = "Send to FDLE"
        Me.chkSendToFDLE.UseVisualStyleBackColor = True
        '
        'chkSendToOSCA
        '
        Me.chkSendToOSCA.AutoSize = True
        Me.chkSendToOSCA.Location = New System.Drawing.Point(217, 63)
        Me.chkSendToOSCA.Name = "chkSendToOSCA"
        Me.chkSendToOSCA.Size = New System.Drawing.Size(95, 17)
        Me.chkSendToOSCA.TabIndex = 13
        Me.chkSendToOSCA.Text = "Send to OSCA"
        Me.chkSendToOSCA.UseVisualStyleBackColor = True
        '
        'frmExport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.AliceBlue
        Me.ClientSize = New System.Drawing.Size(494, 248)
        Me.Controls.Add(Me.btnExportLater)
        Me.Controls.Add(Me.pnlExport)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnExportNow)
        Me.Name = "frmExport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export OBTS"
        Me.pnlExport.ResumeLayout(False)
        Me.pnlExport.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnExportNow As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents pnlExport As Panel
    Friend WithEvents prgExportData As ProgressBar
    Friend WithEvents lblDateRange As Label
    Friend WithEvents lblDateRangeTo As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents txtFilePath As TextBox
    Friend WithEvents lblProcessing As Label
    Friend WithEvents lblRecordsProcessed As Label
    Friend WithEvents ptdFromDateRange As DateTimePicker
    Friend WithEvents ptdThruDateRange As DateTimePicker
    Friend WithEvents btnExportLater As Button
    Friend WithEvents chkSkipLoad As CheckBox
    Friend WithEvents chkSendToOSCA As CheckBox
    Friend WithEvents chkSendToFDLE As CheckBox
End Class
