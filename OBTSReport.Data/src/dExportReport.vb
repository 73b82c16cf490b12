Imports Database_Base_Class.Database

Public Class dExportReport : Inherits DataModuleCore

#Region "Constantes"

  ''' <summary>
  ''' The INSERT and SELECT SCOPE_IDENTITY() run as one batch on one command, so the ID returned is
  ''' the one this insert made, not one made by a trigger or another session; the INSERT yields no
  ''' result set, so the SELECT supplies the scalar.
  ''' </summary>
  Private Const _addExportReport As String = "INSERT INTO tblExportReport (ExportRunDate,ExportType,ExportFromDate,ExportThruDate,CreateByUserID,CreateDate) VALUES (@exportRunDate,@exportType,@exportFromDate,@exportThruDate,@createByUserID,@createDate);SELECT SCOPE_IDENTITY() AS ExportReportID;"

#End Region

#Region "Constructeur"

  Public Sub New(ByVal connectionString As String)
    MyBase.New(connectionString)
  End Sub

#End Region

#Region "Methods"

  ''' <summary>
  ''' Inserts one export run and returns its new ExportReportID.
  ''' </summary>
  Public Function AddExportReport(ByVal exportRunDate As DateTime, ByVal exportType As String, ByVal exportFromDate As DateTime, ByVal exportThruDate As DateTime, ByVal createByUserID As Int64, ByVal createDate As DateTime) As Int64
    ' bExport calls this with -1 for the user ID and Now for both the run date and the create
    ' date; it counts the run as recorded only when the returned ID is above 0.
    Using cmd As DataCommand = NewSqlCommand(_addExportReport)
      cmd.NewParameter.DateTimeParameter("@exportRunDate", exportRunDate)
      cmd.NewParameter.StringParameter("@exportType", exportType)
      cmd.NewParameter.DateTimeParameter("@exportFromDate", exportFromDate)
      cmd.NewParameter.DateTimeParameter("@exportThruDate", exportThruDate)
      cmd.NewParameter.Int64Parameter("@createByUserID", createByUserID)
      cmd.NewParameter.DateTimeParameter("@createDate", createDate)

      Return cmd.ExecuteScalarInt64
    End Using
  End Function

#End Region

End Class
