Imports Database_Base_Class.Database

Public Class dCase : Inherits DataModuleCore

#Region "Constantes"

  ''' <summary>
  ''' NOLOCK reads without waiting for other transactions' locks, so an uncommitted case can be
  ''' seen; if several cases share a number, only the first row's CaseID comes back.
  ''' </summary>
  Private Const _getCaseID As String = "SELECT CaseID FROM tblCase WITH (NOLOCK) WHERE CaseNumber = @caseNumber"

#End Region

#Region "Constructeur"

  Public Sub New(ByVal connectionString As String)
    MyBase.New(connectionString)
  End Sub

#End Region

#Region "Methods"

  ''' <summary>
  ''' The case's ID by its case number; 0 when there is none.
  ''' </summary>
  Public Function GetCaseID(ByVal caseNumber As String) As Int64
    ' The case number is bound as a parameter, not joined into the SQL text, and the command is
    ' disposed once the value has been read.
    Using cmd As DataCommand = NewSqlCommand(_getCaseID)
      cmd.NewParameter.StringParameter("@caseNumber", caseNumber)
      Return cmd.ExecuteScalarInt64
    End Using
  End Function

#End Region

End Class
