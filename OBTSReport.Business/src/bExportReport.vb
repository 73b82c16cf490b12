''' <summary>
''' Records one export run through the data layer and returns the Long it produces. A context is
''' opened on the ConnectionString app setting and disposed within the call. Any exception is
''' rethrown unchanged.
''' </summary>
Public Class bExportReport

    'Export Report Functions
    Public Shared Function AddExportReport(exportRunDate As Date, exportType As String, exportFromDate As Date, exportThruDate As Date, createByUserID As Long, createDate As Date) As Long
        Try
            Using context As New Data.dExportReport(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
                Return context.AddExportReport(exportRunDate, exportType, exportFromDate, exportThruDate, createByUserID, createDate)
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
