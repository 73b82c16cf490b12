Imports Database_Base_Class.Database

Public Class dCaseCharge : Inherits DataModuleCore

#Region "Constantes"

  ''' <summary>
  ''' A charge is found by its case together with its SequenceNumber within that case, for example
  ''' case 7, sequence 2; NOLOCK lets the read skip other transactions' locks, so an uncommitted
  ''' charge can be seen.
  ''' </summary>
  Private Const _getCaseChargeID As String = "SELECT CaseChargeID FROM tblCaseCharge WITH (NOLOCK) WHERE CaseID = @caseID AND SequenceNumber = @sequenceNumber"

#End Region

#Region "Constructeur"

  Public Sub New(ByVal connectionString As String)
    MyBase.New(connectionString)
  End Sub

#End Region

#Region "Methods"

  ''' <summary>
  ''' The charge's ID by its case and sequence number; 0 when there is none.
  ''' </summary>
  Public Function GetCaseChargeID(ByVal caseID As Int64, ByVal sequenceNumber As Int64) As Int64
    ' Both values are bound as 64-bit parameters under the names the SQL uses, and the command is
    ' disposed after the scalar is read.
    Using cmd As DataCommand = NewSqlCommand(_getCaseChargeID)
      cmd.NewParameter.Int64Parameter("@caseID", caseID)
      cmd.NewParameter.Int64Parameter("@sequenceNumber", sequenceNumber)
      Return cmd.ExecuteScalarInt64
    End Using
  End Function

#End Region

End Class
