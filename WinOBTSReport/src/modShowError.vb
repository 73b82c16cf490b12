' Displays an exception's message and stack trace in a message box, swallowing any failure while
' showing it.
Imports System.Windows.Forms
Module modShowError

    Sub ShowError(ByVal vex As Exception)
        Try
            MessageBox.Show("Errors:" & vex.Message & vbCrLf & vbCrLf & vex.StackTrace)
        Catch ex As Exception

        End Try
    End Sub
End Module
