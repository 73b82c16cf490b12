Public Class bCaseCharge
    ''' <summary>
    ''' The charge's ID by its case and sequence number; 0 when there is none.
    ''' </summary>
    Public Shared Function GetCaseChargeID(caseID As Long, sequenceNumber As Long) As Long
        Using context As New Data.dCaseCharge(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
            Return context.GetCaseChargeID(caseID, sequenceNumber)
        End Using
    End Function
End Class
