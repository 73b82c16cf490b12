Imports System.Data.SqlClient

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Direct access to the test database that test.sh starts, for arranging rows and reading them back.
''' </summary>
Public Module TestDb
    Public Function Scalar(sql As String, ParamArray values() As Object) As Object
        Using cn As New SqlConnection(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
                Next
                ' Returns the first column of the first row; a statement that returns no rows
                ' gives Nothing, which AddCase uses to detect a missing court type.
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Execute(sql As String, ParamArray values() As Object)
        ' Any result is discarded.
        Scalar(sql, values)
    End Sub

    ''' <summary>
    ''' Runs an INSERT and returns the new row's ID.
    ''' </summary>
    Public Function Insert(sql As String, ParamArray values() As Object) As Long
        ' The appended SELECT runs in the same batch and scope, so SCOPE_IDENTITY gives the ID of
        ' the row just inserted; CLng converts its numeric value to Long.
        Return CLng(Scalar(sql & ";SELECT SCOPE_IDENTITY()", values))
    End Function

    Public Function AddCase(courtType As String, caseNumber As String, Optional caseOpenDate As Object = Nothing) As Long
        ' Reuses an existing court type row when one matches, so repeated calls with the same
        ' courtType share one row.
        Dim courtTypeID = Scalar("SELECT CourtTypeID FROM tblCourtType WHERE CourtType = @p0", courtType)
        If courtTypeID Is Nothing Then courtTypeID = Insert("INSERT INTO tblCourtType (CourtType, CourtDesignator) VALUES (@p0, 'C')", courtType)
        ' UniformCaseNumber is derived by prefixing "U", so case "123" gets "U123"; an omitted
        ' caseOpenDate is stored as NULL.
        Return Insert("INSERT INTO tblCase (CaseNumber, UniformCaseNumber, CourtTypeID, CaseOpenDate) VALUES (@p0, @p1, @p2, @p3)",
                      caseNumber, "U" & caseNumber, courtTypeID, caseOpenDate)
    End Function

    Public Function AddCharge(caseID As Long, sequenceNumber As Integer, Optional modifyDate As Object = Nothing, Optional arrestDate As Object = Nothing) As Long
        Return Insert("INSERT INTO tblCaseCharge (CaseID, SequenceNumber, ModifyDate, ArrestDate) VALUES (@p0, @p1, @p2, @p3)",
                      caseID, sequenceNumber, modifyDate, arrestDate)
    End Function

    Public Sub AddAudit(sourceTableName As String, sourceTableID As Long, createDate As Date, Optional obts As Boolean = True)
        Execute("INSERT INTO tblAudit (SourceTableName, SourceTableID, OBTS, CreateDate) VALUES (@p0, @p1, @p2, @p3)", sourceTableName, sourceTableID, obts, createDate)
    End Sub

    ''' <summary>
    ''' Passed as one quoted, comma-separated string to bOBTS.LoadData.
    ''' </summary>
    Public Const CourtTypeCodes As String = "'CF','MO','MM','CJ'"

    ''' <summary>
    ''' The charges that bOBTS.LoadData stores for the range, in key order.
    ''' </summary>
    Public Function LoadedCharges(fromDate As Date, thruDate As Date) As Long()
        bOBTS.LoadData(fromDate, thruDate, CourtTypeCodes)
        ' Reads the list only after LoadData has run for the same range.
        Return bOBTS.LoadList().Select(Function(o) o.CaseChargeID).ToArray()
    End Function
End Module
