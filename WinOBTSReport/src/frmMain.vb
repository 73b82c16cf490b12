''' <summary>
''' Main window that sends menu and toolbar button clicks to a few actions: opening the export
''' dialog, opening the import dialog, showing the about box, and closing itself. Menu items and
''' buttons with the same purpose call the same helper. Every handler and helper wraps its work in
''' Try and passes any exception to ShowError instead of letting it propagate.
''' </summary>
Public Class frmMain

    Private Sub mnuFileExportOBTSReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileExportOBTSReport.Click
        Try
            ShowExportForm()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub mnuFileImportOBTSErrors_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileImportOBTSErrors.Click
        Try
            ShowImportForm()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Try
            ExitForm()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub mnuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
        Try
            ExitForm()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub btnExportOBTSReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportOBTSReport.Click
        Try
            ShowExportForm()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub btnImportOBTSErrors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportOBTSErrors.Click
        Try
            ShowImportForm()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub ShowExportForm()
        Try
            ' Using disposes the dialog once ShowDialog returns, so each click builds a fresh
            ' modal form and keeps nothing from the previous run.
            Using f As New frmExport
                f.ShowDialog()
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub ShowImportForm()
        Try
            Using f As New frmImport
                f.ShowDialog()
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub ExitForm()
        Try
            ' Closing is routed through one helper so the Exit button and the File Exit menu item
            ' behave identically.
            Me.Close()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
        Try
            ' The about box is created inline rather than through a helper, but follows the same
            ' show-then-dispose modal pattern.
            Using f As New frmAbout
                f.ShowDialog()
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

End Class
