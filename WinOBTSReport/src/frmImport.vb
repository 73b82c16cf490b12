' Windows form for picking an OBTS error file, previewing its records in a grid and importing them
' into the pre-validation store. Both Preview and Import check that the file exists and then load
' it through bOBTSFileErrors.LoadExcelFile; Import then hands each loaded cOBTSError to
' bOBTSPreValidate. SetFormControls disables the inputs for the length of each run and re-enables
' them in Finally. The preview size and the two skip-record options are read from bConfig in the
' constructor and written back when the form closes.
Imports OBTSReport.Business
Imports OBTSReport.Core

Public Class frmImport
    Private Const messageBoxCaption As String = "Import FDLE/OSCA OBTS Errors"

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        Try
            ' The Using block disposes the dialog. The ShowDialog result is not checked: a
            ' cancelled dialog leaves FileName empty, so the text box keeps its old value.
            Using dlg As New OpenFileDialog
                dlg.Title = messageBoxCaption
                dlg.InitialDirectory = "C:\OBTS\"
                dlg.Multiselect = False
                dlg.Filter = "Text files (*.txt)|*.txt|All files|*.*"
                dlg.FilterIndex = 0
                dlg.ShowDialog()
                ' Setting the text raises txtFileName_TextChanged, which enables Preview and
                ' Import.
                If dlg.FileName.Length <> 0 Then txtFileName.Text = dlg.FileName
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click
        Dim previewRecords As Integer = 0
        Dim fileErrors As New bOBTSFileErrors
        Try
            SetFormControls(False)
            If Not System.IO.File.Exists(txtFileName.Text) Then
                MessageBox.Show("The file " & txtFileName.Text & " does not exists!", messageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                SetFormControls(True)
                Exit Sub
            End If
            ' The first combo item limits the preview to 10 records. Any other selection passes
            ' -1.
            previewRecords = -1
            If cboPreview.SelectedIndex = 0 Then
                previewRecords = 10
            End If
            ' The grid is unbound before loading, so a load that returns False leaves it empty
            ' rather than showing the previous file.
            If dgvFileErrors.DataSource IsNot Nothing Then dgvFileErrors.DataSource = Nothing
            If fileErrors.LoadExcelFile(txtFileName.Text, previewRecords, chkSkipFirstRecord.Checked, chkSkipLastRecord.Checked) Then
                dgvFileErrors.DataSource = fileErrors.OBTSErrors
            End If
        Catch ex As Exception
            ShowError(ex)
        Finally
            SetFormControls(True)
        End Try
    End Sub

    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Dim fileErrors As New bOBTSFileErrors
        Try
            SetFormControls(False)
            If Not System.IO.File.Exists(txtFileName.Text) Then
                MessageBox.Show("The file " & txtFileName.Text & " does not exists!", messageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                SetFormControls(True)
                Exit Sub
            End If

            ' The store is cleared before the file is loaded, so it stays cleared even if
            ' LoadExcelFile returns False.
            bOBTSPreValidate.ClearOBTSPreValidate()
            lblStatus.Text = "Processing..."
            lblStatus.Visible = True
            ' The loop below runs on the UI thread without yielding, so the status strip is
            ' repainted explicitly.
            sstImport.Refresh()
            If fileErrors.LoadExcelFile(txtFileName.Text, chkSkipFirstRecord.Checked, chkSkipLastRecord.Checked) Then
                pbrImport.Visible = True
                lblStatus.Visible = True
                pbrImport.Minimum = 0
                pbrImport.Value = 0
                ' Each record adds one, so the bar reaches Maximum on the last record. For 25
                ' records the value ends at 25.
                pbrImport.Maximum = fileErrors.OBTSErrors.Count
                sstImport.Refresh()
                For Each obtsError As cOBTSError In fileErrors.OBTSErrors
                    pbrImport.Value += 1
                    bOBTSPreValidate.AddOBTSPreValidate(obtsError)
                    ' Repainting on every tenth record keeps the cost down. With 25 records this
                    ' happens at 10 and 20.
                    If pbrImport.Value Mod 10 = 0 Then sstImport.Refresh()
                Next
                lblStatus.Text = "Finished!"
            End If
        Catch ex As Exception
            ShowError(ex)
        Finally
            SetFormControls(True)
        End Try
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Try
            Me.Close()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the progress from the last run. The buttons only need non-empty text here, because
    ''' existence is checked when they are clicked.
    ''' </summary>
    Private Sub txtFileName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFileName.TextChanged
        pbrImport.Visible = False
        lblStatus.Visible = False
        If txtFileName.Text.Length <> 0 Then
            btnPreview.Enabled = True
            btnImport.Enabled = True
        Else
            btnPreview.Enabled = False
            btnImport.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Preview and Import start disabled until a file name is entered.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        btnPreview.Enabled = False
        btnImport.Enabled = False
        pbrImport.Visible = False
        lblStatus.Visible = False

        Dim val As String
        ' Settings are keyed by executable path and control name. An empty value means nothing is
        ' stored yet, so the default is written back at once.
        val = bConfig.GetValue(System.Windows.Forms.Application.ExecutablePath, cboPreview.Name)
        If (val.Equals(String.Empty)) Then
            val = "0"
            bConfig.SetValue(System.Windows.Forms.Application.ExecutablePath, cboPreview.Name, val)
        End If
        ' Guards against a stored index past the end of the list. For example, a stored "3" with
        ' two items gives 3 > 1, so the index falls back to 0.
        If Convert.ToInt16(val) > cboPreview.Items.Count - 1 Then
            val = "0"
        End If
        cboPreview.SelectedIndex = Convert.ToInt16(val)

        ' Both skip options default to checked when no value is stored.
        val = bConfig.GetValue(System.Windows.Forms.Application.ExecutablePath, chkSkipFirstRecord.Name)
        If (val.Equals(String.Empty)) Then
            val = "True"
            bConfig.SetValue(System.Windows.Forms.Application.ExecutablePath, chkSkipFirstRecord.Name, val)
        End If
        chkSkipFirstRecord.Checked = Convert.ToBoolean(val)

        val = bConfig.GetValue(System.Windows.Forms.Application.ExecutablePath, chkSkipLastRecord.Name)
        If (val.Equals(String.Empty)) Then
            val = "True"
            bConfig.SetValue(System.Windows.Forms.Application.ExecutablePath, chkSkipLastRecord.Name, val)
        End If
        chkSkipLastRecord.Checked = Convert.ToBoolean(val)
    End Sub

    ''' <summary>
    ''' Saves the current choices so the constructor can restore them next time.
    ''' </summary>
    Private Sub frmImport_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            bConfig.SetValue(System.Windows.Forms.Application.ExecutablePath, cboPreview.Name, cboPreview.SelectedIndex.ToString)
            bConfig.SetValue(System.Windows.Forms.Application.ExecutablePath, chkSkipFirstRecord.Name, chkSkipFirstRecord.Checked.ToString)
            bConfig.SetValue(System.Windows.Forms.Application.ExecutablePath, chkSkipLastRecord.Name, chkSkipLastRecord.Checked.ToString)
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Disabling the inputs keeps a second run from starting while one is in progress. Callers
    ''' re-enable them in their Finally blocks.
    ''' </summary>
    Private Sub SetFormControls(ByVal enabled As Boolean)
        Try
            btnOpen.Enabled = enabled
            btnPreview.Enabled = enabled
            btnImport.Enabled = enabled
            btnExit.Enabled = enabled
            chkSkipFirstRecord.Enabled = enabled
            chkSkipLastRecord.Enabled = enabled
            cboPreview.Enabled = enabled
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
End Class
