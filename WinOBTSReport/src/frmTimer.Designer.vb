<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTimer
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
        Me.btnStart = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.dtpExportDate = New System.Windows.Forms.DateTimePicker
        Me.dtpExportTime = New System.Windows.Forms.DateTimePicker
        Me.lblTimeLeft = New System.Windows.Forms.Label
        Me.lblEnterDateTime = New System.Windows.Forms.Label
        Me.lblTimeBegin = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(459, 8)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(83, 30)
        Me.btnStart.TabIndex = 3
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(459, 45)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(83, 30)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'dtpExportDate
        '
        Me.dtpExportDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpExportDate.Location = New System.Drawing.Point(232, 12)
        Me.dtpExportDate.Name = "dtpExportDate"
        Me.dtpExportDate.Size = New System.Drawing.Size(92, 20)
        Me.dtpExportDate.TabIndex = 1
        '
        'dtpExportTime
        '
        Me.dtpExportTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpExportTime.Location = New System.Drawing.Point(330, 12)
        Me.dtpExportTime.Name = "dtpExportTime"
        Me.dtpExportTime.ShowUpDown = True
        Me.dtpExportTime.Size = New System.Drawing.Size(100, 20)
        Me.dtpExportTime.TabIndex = 2
        Me.dtpExportTime.Value = New Date(2008, 7, 22, 11, 43, 0, 0)
        '
        'lblTimeLeft
        '
        Me.lblTimeLeft.BackColor = System.Drawing.Color.AliceBlue
        Me.lblTimeLeft.Location = New System.Drawing.Point(232, 50)
        Me.lblTimeLeft.Name = "lblTimeLeft"
        Me.lblTimeLeft.Size = New System.Drawing.Size(198, 20)
        Me.lblTimeLeft.TabIndex = 7
        Me.lblTimeLeft.Text = "Time Left till Processing"
        Me.lblTimeLeft.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEnterDateTime
        '
        Me.lblEnterDateTime.AutoSize = True
        Me.lblEnterDateTime.Location = New System.Drawing.Point(12, 17)
        Me.lblEnterDateTime.Name = "lblEnterDateTime"
        Me.lblEnterDateTime.Size = New System.Drawing.Size(215, 13)
        Me.lblEnterDateTime.TabIndex = 0
        Me.lblEnterDateTime.Text = "Enter the date/time to start the OBTS export"
        '
        'lblTimeBegin
        '
        Me.lblTimeBegin.AutoSize = True
        Me.lblTimeBegin.Location = New System.Drawing.Point(78, 54)
        Me.lblTimeBegin.Name = "lblTimeBegin"
        Me.lblTimeBegin.Size = New System.Drawing.Size(147, 13)
        Me.lblTimeBegin.TabIndex = 9
        Me.lblTimeBegin.Text = "The OBTS export will begin in"
        Me.lblTimeBegin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmTimer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.AliceBlue
        Me.ClientSize = New System.Drawing.Size(554, 84)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblTimeBegin)
        Me.Controls.Add(Me.lblEnterDateTime)
        Me.Controls.Add(Me.lblTimeLeft)
        Me.Controls.Add(Me.dtpExportTime)
        Me.Controls.Add(Me.dtpExportDate)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnStart)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTimer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export Later"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents dtpExportDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpExportTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblTimeLeft As System.Windows.Forms.Label
    Friend WithEvents lblEnterDateTime As System.Windows.Forms.Label
    Friend WithEvents lblTimeBegin As System.Windows.Forms.Label
End Class
