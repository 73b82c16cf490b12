''' <summary>
''' Looks up stored query definitions through the data layer, one connection per call. GetQuery
''' sends type and key as given. GetQueryKeys trims the key and appends a % wildcard, so " Load " is
''' sent as "Load%".
''' </summary>
Public Class bQuery
    Public Shared Function GetQuery(queryType As String, queryKey As String) As Core.cQuerys
        Try
            Using context As New Data.dQuery(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
                Return context.GetQuery(queryType, queryKey)
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Shared Function GetQueryKeys(queryType As String, queryKey As String) As Core.cQueryKeys
        Try
            Using context As New Data.dQuery(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
                Return context.GetQueryKeys(queryType, queryKey.Trim & "%")
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
