''' <summary>
''' About box: the program's title and version.
''' </summary>
Public Class frmAbout

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Title and version come from the assembly's metadata; a failure here goes to
            ' ShowError, so the form still opens with the labels as designed.
            lblTitle.Text = My.Application.Info.Title
            lblVersion.Text = "Version " & My.Application.Info.Version.ToString
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

End Class
