''' <summary>
''' Lets the user pick a start date and time, then counts down to it and sets DialogResult to OK
''' once that moment arrives, so the caller can go ahead with the export. Start checks the date,
''' builds the start time from the two pickers, asks for confirmation and then starts a five-second
''' timer. Each tick refreshes the countdown label until the start time is reached. Cancel stops a
''' running countdown after asking and returns DialogResult.Cancel. The timer and start time are
''' Shared, so every instance of this form uses the same ones, which is why handlers are detached
''' before attaching and on close.
''' </summary>
Public Class frmTimer

#Region "Member Variables"
    ''' <summary>
    ''' One timer for all instances of the form; any instance that leaves its Tick handler attached
    ''' would also get ticks.
    ''' </summary>
    Private Shared exportTimer As New Timer()
    Private Shared startDateTime As DateTime
    Private _fromDateRange As DateTime
    Private _thruDateRange As DateTime
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Write-only; the range is used only in the confirmation text that Start shows.
    ''' </summary>
    Public WriteOnly Property FromDateRange() As DateTime
        Set(ByVal value As DateTime)
            _fromDateRange = value
        End Set
    End Property
    Public WriteOnly Property ThruDateRange() As DateTime
        Set(ByVal value As DateTime)
            _thruDateRange = value
        End Set
    End Property
#End Region

#Region "Private Methods"
    Private Sub ShowTimeLabel()
        Try
            'Determine time left until OBTS process starts running
            lblTimeLeft.Text = FormatTimeLeft(startDateTime)
            lblTimeLeft.Refresh()

        Catch ex As Exception
            'Respond to errors that occur
            ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the text from the largest units down and skips any unit that is zero. For example, 1
    ''' day 2 hours 0 minutes 30 seconds gives "1 day 2 hours "; seconds appear only when less than
    ''' a minute is left, such as "45 seconds". Returns an empty string once now has reached the
    ''' start time.
    ''' </summary>
    Private Function FormatTimeLeft(ByVal startDateTime As DateTime) As String

        'Determine time left until OBTS process starts running

        Dim sTimeLeft As String = String.Empty
        Dim timeleft As TimeSpan
        Dim nowDateTime As DateTime
        Try
            nowDateTime = DateAndTime.Now
            If nowDateTime < startDateTime Then
                timeleft = startDateTime.Subtract(nowDateTime)
                If timeleft.Days > 0 Then
                    sTimeLeft &= timeleft.Days.ToString("##") & " day"
                    If timeleft.Days > 1 Then sTimeLeft &= "s"
                    sTimeLeft &= " "
                End If
                If timeleft.Hours > 0 Then
                    sTimeLeft &= timeleft.Hours.ToString("##") & " hour"
                    If timeleft.Hours > 1 Then sTimeLeft &= "s"
                    sTimeLeft &= " "
                End If
                If timeleft.Minutes > 0 Then
                    sTimeLeft &= timeleft.Minutes.ToString("##") & " minute"
                    If timeleft.Minutes > 1 Then sTimeLeft &= "s"
                    sTimeLeft &= " "
                End If
                ' Seconds are shown only when no day, hour or minute part would be shown.
                If timeleft.Days = 0 And timeleft.Hours = 0 And timeleft.Minutes = 0 Then
                    sTimeLeft &= timeleft.Seconds.ToString("##") & " second"
                    If timeleft.Seconds > 1 Then sTimeLeft &= "s"
                End If
            Else
                sTimeLeft = ""
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
        Return sTimeLeft
    End Function
    ''' <summary>
    ''' Stops the timer first so no other tick can run while the label updates or an error dialog is
    ''' shown. It restarts the timer only if the start time is still in the future.
    ''' </summary>
    Private Sub TimerEventProcessor(ByVal myObject As Object, ByVal myEventArgs As EventArgs)

        Try
            'Disable the exportTimer until the task running ends
            exportTimer.Stop()
            If DateTime.Now >= startDateTime Then
                ShowTimeLabel()
                exportTimer.Stop()
                ' Setting DialogResult is the signal that the countdown has finished; the timer
                ' stays stopped.
                Me.DialogResult = DialogResult.OK
            Else
                exportTimer.Enabled = True
                ShowTimeLabel()
            End If

        Catch ex As Exception
            'Respond to errors that occur
            ShowError(ex)
        End Try

    End Sub
#End Region

#Region "Form Event Handlers"
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Dim sTimerMsg As String = "Preparing to run the OBTS export report for date range " & _fromDateRange.ToShortDateString & " to " & _thruDateRange.ToShortDateString
        Try
            ' Only the date is checked, so a time earlier today is accepted; the first tick, up to
            ' five seconds later, finds it past and returns OK.
            If dtpExportDate.Value < DateTime.Now.Date Then
                MessageBox.Show("You cannot start the export prior to today!", "Export Later", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            'Get user-specified time to start task
            startDateTime = Convert.ToDateTime(dtpExportDate.Value.ToShortDateString & " " & dtpExportTime.Value.ToShortTimeString)
            'Prompt user to start the task
            sTimerMsg &= " to start on " & startDateTime.ToString("MM/dd/yyyy") & " at " & startDateTime.ToString("hh:mm tt") & "."
            sTimerMsg &= vbNewLine & "Ok to Continue?"
            If MessageBox.Show(sTimerMsg, "Export Later", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            ' Determine time left until OBTS process starts running
            ShowTimeLabel()
            lblTimeBegin.Visible = True
            lblTimeLeft.Visible = True
            ' Removing first guarantees exactly one subscription on the shared timer; removing a
            ' handler that is not attached does nothing.
            RemoveHandler exportTimer.Tick, AddressOf TimerEventProcessor
            AddHandler exportTimer.Tick, AddressOf TimerEventProcessor
            ' Checking every five seconds means the OK result comes up to five seconds after the
            ' chosen time.
            exportTimer.Interval = 5000 'milliseconds
            exportTimer.Start()
            dtpExportDate.Enabled = False
            dtpExportTime.Enabled = False
            btnStart.Enabled = False
        Catch ex As Exception
            MessageBox.Show(ex.Message())
        End Try
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            ' Confirmation is asked only while a countdown is running; otherwise the form just
            ' closes as cancelled.
            If exportTimer.Enabled Then
                If MessageBox.Show("Are you sure you want to cancel the OBTS export?", "ExportLater", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                'Cancel the export task
                exportTimer.Stop()
                MessageBox.Show("The OBTS Export has been Cancelled!", "ExportLater", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message())
        End Try
    End Sub
    Private Sub frmTimer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblTimeBegin.Visible = False
        lblTimeLeft.Visible = False
        ' Both pickers start at the current moment, so an unchanged start time is already due by
        ' the first tick.
        dtpExportDate.Value = DateAndTime.Now
        dtpExportTime.Value = DateAndTime.Now
    End Sub
    Private Sub frmTimer_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' The timer is shared, so a closed dialog stops it and takes its Tick handler off, however
        ' it was closed.
        exportTimer.Stop()
        RemoveHandler exportTimer.Tick, AddressOf TimerEventProcessor
    End Sub
#End Region

End Class
