''' <summary>
''' Wraps the OBTS data context; each call opens a fresh context on the ConnectionString app
''' setting, disposes it before returning and rethrows any exception unchanged. LoadData first
''' fetches query text under type Export and key LoadOBTSAudit, then clears the OBTS table. Only
''' after a successful clear does it load the date range and court type codes, passing the first
''' fetched query text when any was found and using the plain overload otherwise. A failed clear
''' raises an exception instead of loading. LoadList and both GetDataTable overloads pass straight
''' through, one overload also sending from and thru dates.
''' </summary>
Public Class bOBTS
    Public Shared Function LoadData(fromDate As Date, thruDate As Date, courtTypeCodes As String) As Boolean
        Try
            Dim OBTSAuditQueries As Core.cQuerys
            Using context As New Data.dQuery(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
                OBTSAuditQueries = context.GetQuery("Export", "LoadOBTSAudit")
            End Using

            Using context As New Data.dOBTS(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
                If context.ClearOBTS() Then
                    If OBTSAuditQueries.Count = 0 Then
                        Return context.LoadData(fromDate, thruDate, courtTypeCodes)
                    Else
                        Return context.LoadData(fromDate, thruDate, courtTypeCodes, OBTSAuditQueries(0).QueryText)
                    End If
                Else
                    Throw New Exception("Unable to Clear OBTS Table")
                End If
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Shared Function LoadList() As Core.cOBTSs
        Try
            Using context As New Data.dOBTS(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
                Return context.LoadList()
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Shared Function GetDataTable(queryText As String, exportKeyID As Long) As DataTable
        Try
            Using context As New Data.dOBTS(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
                Return context.GetDataTable(queryText, exportKeyID)
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Shared Function GetDataTable(queryText As String, exportKeyID As Long, fromDate As Date, thruDate As Date) As System.Data.DataTable
        Try
            Using context As New Data.dOBTS(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
                Return context.GetDataTable(queryText, exportKeyID, fromDate, thruDate)
            End Using
        Catch ex As Exception
            Throw
        End Try

    End Function
   
End Class
