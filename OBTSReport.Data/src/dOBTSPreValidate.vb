' Stores pre-validation error text in tblOBTSPreValidate, one row per case and sequence number
' pair, using parameterised SQL on commands from the inherited DataModuleCore. AddOBTSPreValidate
' creates a row. UpdateOBTSPreValidate appends later errors to an existing row.
' GetOBTSPreValidateID looks up a row's key, and ClearOBTSPreValidate empties the table. Every
' method rethrows any exception unchanged, so callers see the original error.
Imports Database_Base_Class.Database
Imports OBTSReport.Core

Public Class dOBTSPreValidate : Inherits DataModuleCore

#Region "Constantes"

  ''' <summary>
  ''' NOLOCK lets the lookup read without waiting on locks held by concurrent writers, so it can
  ''' also see rows that are not yet committed.
  ''' </summary>
  Private Const _getOBTSPreValidateID As String = "SELECT OBTSPreValidateID FROM tblOBTSPreValidate WITH (NOLOCK) WHERE CaseID = @caseID AND SequenceNumber = @sequenceNumber"
  ''' <summary>
  ''' The trailing SELECT SCOPE_IDENTITY() returns the identity created by this insert in the same
  ''' batch, which AddOBTSPreValidate reads back as its result.
  ''' </summary>
  Private Const _addOBTSPreValidate As String = "INSERT INTO tblOBTSPreValidate (CaseID,SequenceNumber,OBTSErrors,CreateByUserID,CreateDate,ModifyByUserID,ModifyDate) VALUES (@caseID,@sequenceNumber,@obtsErrors,@createByUserID,@createDate,@modifyByUserID,@modifyDate);SELECT SCOPE_IDENTITY() AS OBTSPreValidateID;"
  Private Const _updateOBTSPreValidate As String = "UPDATE tblOBTSPreValidate SET OBTSErrors = OBTSErrors + @obtsErrors WHERE CaseID = @caseID AND SequenceNumber = @sequenceNumber;SELECT @@rowcount"
  Private Const _truncateOBTSPreValidate As String = "TRUNCATE TABLE tblOBTSPreValidate"

#End Region

#Region "Constructeur"

  Public Sub New(ByVal connectionString As String)
    MyBase.New(connectionString)
  End Sub

#End Region

#Region "Methods"

  Public Function AddOBTSPreValidate(ByVal caseID As Int64, ByVal sequenceNumber As Int64, ByVal obtsErrors As String, ByVal createByUserID As Int64, ByVal createDate As DateTime, ByVal modifyByUserID As Int64, ByVal modifyDate As DateTime) As Int64
    Try
      Using cmd As DataCommand = NewSqlCommand(_addOBTSPreValidate)
        cmd.NewParameter.Int64Parameter("@caseID", caseID)
        cmd.NewParameter.Int64Parameter("@sequenceNumber", sequenceNumber)
        cmd.NewParameter.StringParameter("@obtsErrors", obtsErrors)
        cmd.NewParameter.Int64Parameter("@createByUserID", createByUserID)
        cmd.NewParameter.DateTimeParameter("@createDate", createDate)
        cmd.NewParameter.Int64Parameter("@modifyByUserID", modifyByUserID)
        cmd.NewParameter.DateTimeParameter("@modifyDate", modifyDate)

        Return cmd.ExecuteScalarInt64
      End Using
    Catch ex As Exception
      Throw
    End Try
  End Function

  Public Function UpdateOBTSPreValidate(ByVal caseID As Int64, ByVal sequenceNumber As Int64, ByVal obtsErrors As String) As Boolean
    Try
      Using cmd As DataCommand = NewSqlCommand(_updateOBTSPreValidate)
        cmd.NewParameter.StringParameter("@obtsErrors", obtsErrors)
        cmd.NewParameter.Int64Parameter("@caseID", caseID)
        cmd.NewParameter.Int64Parameter("@sequenceNumber", sequenceNumber)
        ' A zero row count means no row exists for this case and sequence, so False signals that
        ' AddOBTSPreValidate is the call needed to create one.
        Return cmd.ExecuteScalarInt <> 0
      End Using
    Catch ex As Exception
      Throw
    End Try
  End Function

  Public Function GetOBTSPreValidateID(ByVal caseID As Int64, ByVal sequenceNumber As Int64) As Int64
    Try
      Using cmd As DataCommand = NewSqlCommand(_getOBTSPreValidateID)
        cmd.NewParameter.Int64Parameter("@caseID", caseID)
        cmd.NewParameter.Int64Parameter("@sequenceNumber", sequenceNumber)

        Return cmd.ExecuteScalarInt64
      End Using
    Catch ex As Exception
      Throw
    End Try
  End Function

  Public Function ClearOBTSPreValidate() As Boolean
    Try
      Using cmd As DataCommand = NewSqlCommand(_truncateOBTSPreValidate)
        ' TRUNCATE removes every row at once, and the method only reaches True when that succeeds,
        ' because failures are rethrown.
        cmd.ExecuteNonQuery()
        Return True
      End Using
    Catch ex As Exception
      Throw
    End Try
  End Function

#End Region

End Class
