''' <summary>
''' Base of the exporters: keeps the export's options and handles the report keys, the query, the
''' export file, the log and the export run record.
''' </summary>
Public Class bExport
    Protected msExportType As String
    Protected msFilePath As String
    Protected mdExportFromDate As DateTime
    Protected mdExportThruDate As DateTime
    Protected msCourtTypeCodes As String
    Protected msCountyCode As String
    Protected mbSkipLoad As Boolean
    Protected contributorORI As String
    Protected sendToFDLE As Boolean
    Protected sendToOSCA As Boolean

    Protected msFileName As String = String.Empty
    Protected msFileNameFullPath As String = String.Empty
    Protected msRecord As String = String.Empty
    Protected sw As StreamWriter
    Protected iReadTotal As Integer
    Protected tQuery As Core.cQuery
    Protected sQueryDescription As String = String.Empty

    Private miRecordsWritten As Integer
    Private logWriter As StreamWriter

    Public Sub New(ByVal psExportType As String,
                   ByVal psFilePath As String,
                   ByVal pdExportFromDate As DateTime,
                   ByVal pdExportThruDate As DateTime,
                   ByVal psCourtTypeCodes As String,
                   ByVal psCountyCode As String,
                   ByVal pbSkipLoad As Boolean,
                   ByVal contributorORI As String,
                   ByVal sendToFDLE As Boolean,
                   ByVal sendToOSCA As Boolean)
        msExportType = psExportType
        msFilePath = psFilePath
        mdExportFromDate = pdExportFromDate
        mdExportThruDate = pdExportThruDate
        msCourtTypeCodes = psCourtTypeCodes
        msCountyCode = psCountyCode
        mbSkipLoad = pbSkipLoad
        Me.contributorORI = contributorORI
        Me.sendToFDLE = sendToFDLE
        Me.sendToOSCA = sendToOSCA
    End Sub

    ''' <summary>
    ''' Adds the keys of the Export queries that begin with the export type.
    ''' </summary>
    Protected Function GetExportReports(ByVal exportReports As ArrayList) As Boolean
        exportReports.AddRange(bQuery.GetQueryKeys("Export", msExportType))
        Return True
    End Function

    ''' <summary>
    ''' Records this export run in tblExportReport.
    ''' </summary>
    Protected Function AddExportReport() As Boolean
        Return bExportReport.AddExportReport(Now, msExportType, mdExportFromDate, mdExportThruDate, -1, Now) > 0
    End Function

    ''' <summary>
    ''' Reads the Export query of that key into tQuery; False when there is none.
    ''' </summary>
    Protected Function GetQuery(ByVal queryKey As String) As Boolean
        Dim queries As Core.cQuerys = bQuery.GetQuery("Export", queryKey)
        If queries.Count = 0 Then Return False
        tQuery = queries(0)
        sQueryDescription = tQuery.Description
        Return True
    End Function

    Protected Sub OpenFile()
        miRecordsWritten = 0
        sw = New StreamWriter(msFileNameFullPath, False)
    End Sub

    ''' <summary>
    ''' Writes msRecord as it stands; a counted record goes into the log's total.
    ''' </summary>
    Protected Sub WriteRecord(ByVal pbCountRecord As Boolean)
        sw.Write(msRecord)
        If pbCountRecord Then miRecordsWritten += 1
    End Sub

    Protected Sub CloseFile()
        sw?.Close()
    End Sub

    Protected Sub OpenLogFile()
        logWriter = New StreamWriter(msFilePath & msExportType & ".log", True)
    End Sub

    Protected Sub WriteLogRecord()
        logWriter.WriteLine(String.Format("{0:yyyy-MM-dd HH:mm:ss}|{1}|{2} records", Now, msFileNameFullPath, miRecordsWritten))
    End Sub

    Protected Sub CloseLogFile()
        logWriter?.Close()
    End Sub
End Class
