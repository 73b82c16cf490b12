' Windows form that collects a date range and an output path, then runs the OBTS export through a
' bExportOBTS object while showing its progress. On load, InitializeSettings reads the county,
' contributor ORI and export path settings, plus the court type codes and skip-load flag from the
' executable's config, writing defaults back when they are empty. Export Now asks for confirmation
' and Export Later goes through frmTimer; both validate the range, call ExportOBTS and keep the
' three buttons disabled until it returns. The export object's error and progress events are
' handled here to update the bar and two labels, and each handler routes exceptions to ShowError.
Imports System.IO
Imports OBTSReport.Business
Imports OBTSReport.Core

Public Class frmExport
    ''' <summary>
    ''' Close asks for confirmation only while mbIsDirty is True; mbSkipLoad follows chkSkipLoad and
    ''' is passed to the export with the other protected values.
    ''' </summary>
    Protected mbIsDirty As Boolean = False
    Protected mbSkipLoad As Boolean = False
    Protected msCountyCode As String = String.Empty
    Protected msContributorORI As String = String.Empty
    Protected msDefaultReportPath As String = String.Empty
    Protected msCourtTypeCodes As String = String.Empty
    Private mCountyCode As cSetting
    Private mContributorORI As cSetting
    Private mDefaultExportPath As cSetting
    Private mDefaultExportPathOBTS As cSetting  'default export path for OBTS
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to whichever instance is currently
    ''' assigned here.
    ''' </summary>
    Private WithEvents tExportOBTS As bExportOBTS

    ''' <summary>
    ''' Shows the exporter's error text in a box and puts the accompanying status text on the
    ''' processing label.
    ''' </summary>
    Private Sub ErrorMessageBox(ByVal errorMessage As String, ByVal textMessage As String) Handles tExportOBTS.ErrorMessage
        Try
            MessageBox.Show(errorMessage, "Court", MessageBoxButtons.OK, MessageBoxIcon.Error)
            lblProcessing.Text = textMessage
            Application.DoEvents()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Value is set before Minimum and Maximum, so it must already fit the bar's current range or
    ''' the assignment throws and ShowError reports it.
    ''' </summary>
    Private Sub ProgressInit(ByVal value As Integer, ByVal minValue As Integer, ByVal maxValue As Integer) Handles tExportOBTS.ProgressInit
        Try
            prgExportData.Value = value
            prgExportData.Minimum = minValue
            prgExportData.Maximum = maxValue
            If Not prgExportData.Visible Then prgExportData.Visible = True
            prgExportData.Refresh()

            ' Pumps pending window messages so the bar and labels repaint while the export still
            ' holds control.
            Application.DoEvents()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The bar and labels stay hidden from Load until the first progress event makes them visible.
    ''' </summary>
    Private Sub ProgressMessage(ByVal processing As String, ByVal processed As String) Handles tExportOBTS.ProgressMessage
        'displays two messages
        Try
            lblProcessing.Text = processing
            lblRecordsProcessed.Text = processed
            If Not lblProcessing.Visible Then lblProcessing.Visible = True
            If Not lblRecordsProcessed.Visible Then lblRecordsProcessed.Visible = True
            lblProcessing.Refresh()
            lblRecordsProcessed.Refresh()

            Application.DoEvents()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Derives both labels from the count and record type; for example, 12345 and "Case" give
    ''' "Exporting Case Records..." and "12,345 Records Processed", while a count of 0 or an empty
    ''' type blanks the matching label.
    ''' </summary>
    Private Sub ProgressTotalMessage(ByVal progressCount As Integer, ByVal processing As String) Handles tExportOBTS.ProgressTotalMessage
        Try

            prgExportData.Value = progressCount
            If processing.Length = 0 Then
                lblProcessing.Text = ""
            Else
                lblProcessing.Text = "Exporting " & processing & " Records..."
            End If
            If progressCount = 0 Then
                lblRecordsProcessed.Text = ""
            Else
                lblRecordsProcessed.Text = progressCount.ToString("###,###,##0") & " Records Processed"
            End If
            If Not lblProcessing.Visible Then lblProcessing.Visible = True
            If Not lblRecordsProcessed.Visible Then lblRecordsProcessed.Visible = True
            prgExportData.Refresh()
            lblProcessing.Refresh()
            lblRecordsProcessed.Refresh()

            Application.DoEvents()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    Private Sub frmExport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Must run first, because the lines below and FormatFilePath read the cSetting fields
            ' it fills.
            InitializeSettings()

            ' Setting the From date raises ValueChanged, which copies it into the Thru date as
            ' well.
            ptdFromDateRange.Value = Date.Today
            ptdThruDateRange.Value = Date.Today
            msCountyCode = mCountyCode.SettingValue
            msContributorORI = mContributorORI.SettingValue
            FormatFilePath()
            lblProcessing.Visible = False
            prgExportData.Visible = False
            lblRecordsProcessed.Visible = False
            Application.UseWaitCursor = False
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    Private Sub btnExportLater_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportLater.Click
        Try

            ' The export runs only when the range is valid and the timer dialog returns OK, using
            ' the range passed in here. As in Export Now, the buttons stay disabled until it ends.
            btnExportLater.Enabled = False
            btnExportNow.Enabled = False
            btnClose.Enabled = False
            ' Exit Sub inside Try still runs Finally, so the buttons are re-enabled when
            ' validation fails.
            If Not ValidFormInput() Then Exit Sub
            Using ofrmTimer As New frmTimer
                ofrmTimer.FromDateRange = ptdFromDateRange.Value
                ofrmTimer.ThruDateRange = ptdThruDateRange.Value
                If ofrmTimer.ShowDialog = DialogResult.OK Then
                    Application.UseWaitCursor = True
                    ExportOBTS()
                    Application.UseWaitCursor = False
                End If
            End Using

        Catch ex As Exception
            ShowError(ex)
        Finally
            btnExportLater.Enabled = True
            btnExportNow.Enabled = True
            btnClose.Enabled = True
        End Try
    End Sub
    Private Sub btnExportNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportNow.Click
        Try

            btnExportLater.Enabled = False
            btnExportNow.Enabled = False
            btnClose.Enabled = False
            ' Repaints now so the disabled buttons show before the validation message or
            ' confirmation box appears.
            Refresh()
            If ValidFormInput() Then
                If MessageBox.Show("Preparing to run the OBTS export report for date range " &
                    ptdFromDateRange.Value.ToShortDateString & " to " &
                    ptdThruDateRange.Value.ToShortDateString &
                    vbNewLine & "Ok to Continue?",
                    "Court", MessageBoxButtons.OKCancel,
                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.OK Then
                    Application.UseWaitCursor = True
                    ExportOBTS()
                    Application.UseWaitCursor = False
                End If
            End If

        Catch ex As Exception
            ShowError(ex)
        Finally
            btnExportLater.Enabled = True
            btnExportNow.Enabled = True
            btnClose.Enabled = True
        End Try
    End Sub
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try
            ' Choosing Cancel in the prompt leaves the form open.
            If mbIsDirty Then
                If MessageBox.Show("Are you sure you want to cancel the export?", "Court",
                        MessageBoxButtons.OKCancel,
                        MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Cancel Then Exit Sub
            End If
            Close()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    Private Sub FormatFilePath()
        Try
            ' The text box starts from the OBTS export path setting and may be edited before
            ' exporting; ExportOBTS reads the box, not the setting.
            msDefaultReportPath = mDefaultExportPathOBTS.SettingValue    'Export OBTS
            txtFilePath.Text = msDefaultReportPath
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when From is not after Thru; otherwise it lists the problems in a message
    ''' box and returns False, which is also the result if an exception is caught.
    ''' </summary>
    Private Function ValidFormInput() As Boolean
        Dim sMessage As String = String.Empty
        Try

            If ptdFromDateRange.Value > ptdThruDateRange.Value Then
                sMessage &= vbNewLine & "Invalid Date Range"
            End If
            If sMessage = String.Empty Then
                ValidFormInput = True
                Exit Function
            Else
                MessageBox.Show("Invalid Export Fields:" & vbNewLine & sMessage, "Court",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                ValidFormInput = False
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Function
    Private Function ExportOBTS() As Boolean
        Try
            ' A new exporter is built for every run, and assigning it to the WithEvents field
            ' moves the progress handlers onto it before ExportData starts.
            tExportOBTS = New bExportOBTS("OBTS.2.0", txtFilePath.Text, ptdFromDateRange.Value, ptdThruDateRange.Value, msCourtTypeCodes, msCountyCode, mbSkipLoad, msContributorORI, chkSendToFDLE.Checked, chkSendToOSCA.Checked)
            tExportOBTS.ExportData()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Function
    Private Sub InitializeSettings()
        Dim sConfigValue As String = String.Empty
        Try
            mCountyCode = bSetting.GetSetting("CountyCode")
            mContributorORI = bSetting.GetSetting("ContributorORI")
            mDefaultExportPath = bSetting.GetSetting("DefaultExportPath")
            mDefaultExportPathOBTS = bSetting.GetSetting("DefaultExportPathOBTS")
            ' Config values are keyed by the executable path; an empty court type list is replaced
            ' with four quoted codes and saved, so the next load finds it.
            sConfigValue = bConfig.GetValue(Windows.Forms.Application.ExecutablePath, "CourtTypeCodes")
            If sConfigValue.Equals(String.Empty) Then
                sConfigValue = "'CF','MO','MM','CJ'"
                bConfig.SetValue(System.Windows.Forms.Application.ExecutablePath, "CourtTypeCodes", sConfigValue)
            End If
            msCourtTypeCodes = sConfigValue
            sConfigValue = bConfig.GetValue(Application.ExecutablePath, "chkSkipLoad")
            If sConfigValue.Equals(String.Empty) Then
                sConfigValue = "False"
                bConfig.SetValue(Application.ExecutablePath, "chkSkipLoad", sConfigValue)
            End If
            ' Any value that is not a Boolean string, such as "yes", is treated as False.
            If Boolean.TryParse(sConfigValue, mbSkipLoad) = False Then
                mbSkipLoad = False
            End If
            ' The config flag only decides whether the checkbox is shown; for example, "True"
            ' shows it, but skip load still starts off until the user checks it.
            chkSkipLoad.Visible = mbSkipLoad
            mbSkipLoad = False      'skip load is off by default
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    Private Sub cboExportType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Reloads the path from the OBTS export setting, discarding any edit made in the text box.
        FormatFilePath()
    End Sub
    Private Sub ptdFromDateRange_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptdFromDateRange.ValueChanged
        Try
            ' Each change to From overwrites Thru, so From has to be set before Thru.
            ptdThruDateRange.Value = ptdFromDateRange.Value
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Shows message, stack trace and source; a failure while showing it is swallowed so the
    ''' callers' Catch blocks end there.
    ''' </summary>
    Private Sub ShowError(ByVal pex As Exception)
        Try
            MessageBox.Show("Error:" & pex.Message & vbNewLine & pex.StackTrace & vbNewLine & pex.Source)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub chkSkipLoad_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSkipLoad.CheckedChanged
        Try
            ' Skip load disables both date pickers, although the date values are still passed to
            ' the exporter.
            If chkSkipLoad.Checked Then
                ptdFromDateRange.Enabled = False
                ptdThruDateRange.Enabled = False
            Else
                ptdFromDateRange.Enabled = True
                ptdThruDateRange.Enabled = True
            End If
            mbSkipLoad = chkSkipLoad.Checked
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

End Class
