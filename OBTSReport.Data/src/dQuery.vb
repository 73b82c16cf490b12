' Reads stored query definitions from tblQuery through the inherited DataModuleCore command
' helpers. GetQuery fetches full definitions that match a type and key, and maps each row into a
' cQuery inside a cQuerys list. GetQueryKeys returns only the key strings of export queries whose
' key matches a LIKE pattern. Each public method owns its command and reader in Using blocks,
' hands the open reader to a private mapper, and rethrows any exception unchanged.
Imports Database_Base_Class.Database
Imports OBTSReport.Core

Public Class dQuery : Inherits DataModuleCore

#Region "Constantes"

  Private Const _getQueryByQueryKey As String = "SELECT QueryID,QueryKey,Description,LongDescription,QueryType,QueryText FROM tblQuery WHERE QueryType=@queryType AND QueryKey=@queryKey"
  ''' <summary>
  ''' The type is the literal Export in the SQL text, and the key is compared with LIKE, so a caller
  ''' may pass % or _ wildcards; for example 'Monthly%' returns every export key that starts with
  ''' Monthly.
  ''' </summary>
  Private Const _getExportReports As String = "SELECT QueryKey FROM tblQuery WHERE QueryType='Export' AND QueryKey LIKE @queryKey;"


#End Region

#Region "Constructeur"

  Public Sub New(ByVal connectionString As String)
    MyBase.New(connectionString)
  End Sub

#End Region

#Region "Methods"

  Public Function GetQuery(ByVal queryType As String, ByVal queryKey As String) As cQuerys
    Try
      Using cmd As DataCommand = NewSqlCommand(_getQueryByQueryKey)
        cmd.NewParameter.StringParameter("@queryType", queryType)
        cmd.NewParameter.StringParameter("@queryKey", queryKey)

        Using reader As DataReader = cmd.ExecuteReader()
          Return DataReaderToQuerys(reader)
        End Using
      End Using
    Catch ex As Exception
      Throw
    End Try
  End Function

  Public Function GetQueryKeys(ByVal queryType As String, ByVal queryKey As String) As cQueryKeys
    Try
      Using cmd As DataCommand = NewSqlCommand(_getExportReports)
        cmd.NewParameter.StringParameter("@queryType", queryType)
        cmd.NewParameter.StringParameter("@queryKey", queryKey)

        Using reader As DataReader = cmd.ExecuteReader()
          Return DataReaderToQueryKeys(reader)
        End Using
      End Using
    Catch ex As Exception
      Throw
    End Try
  End Function

  Private Function DataReaderToQuerys(ByVal reader As DataReader) As cQuerys
    Dim list As New cQuerys
    Try
      ' Each row read becomes a new cQuery, so no matching rows yields an empty cQuerys, and
      ' duplicate rows are kept as separate entries.
      Do While reader.Read()
        Dim query As New cQuery

        query.QueryID = reader.ReadInt32("QueryID")
        query.QueryKey = reader.ReadString("QueryKey")
        query.Description = reader.ReadString("Description")
        query.LongDescription = reader.ReadString("LongDescription")
        query.QueryType = reader.ReadString("QueryType")
        query.QueryText = reader.ReadString("QueryText")

        list.Add(query)
      Loop

      Return list
    Catch ex As Exception
      Throw
    End Try
  End Function

  Private Function DataReaderToQueryKeys(ByVal reader As DataReader) As cQueryKeys
    Dim list As New cQueryKeys
    Try
      ' Only the QueryKey column is read, so the result holds plain strings in the order the
      ' reader returns them.
      Do While reader.Read()
        Dim val As String = reader.ReadString("QueryKey")
        list.Add(val)
      Loop

      Return list
    Catch ex As Exception
      Throw
    End Try
  End Function


#End Region

End Class
