Public Class bCase
    ''' <summary>
    ''' The case's ID by its case number; 0 when there is none.
    ''' </summary>
    Public Shared Function GetCaseID(caseNumber As String) As Long
        Using context As New Data.dCase(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
            Return context.GetCaseID(caseNumber)
        End Using
    End Function
End Class
