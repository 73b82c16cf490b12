''' <summary>
''' Checks how bOBTSFileErrors.LoadExcelFile reads a tab-separated errors file into OBTSErrors: rows
''' of 14 fields are kept and shorter ones are dropped, the first and last lines are skipped on
''' request, and a line limit stops the reading early.
''' </summary>
Public Class FileErrorsTests

    ''' <summary>
    ''' One 14-field line for each case number, and a line of two fields for "short".
    ''' </summary>
    Private Shared Function WriteErrorsFile(ParamArray caseNumbers() As String) As String
        Dim path = IO.Path.GetTempFileName()
        ' Field 0 is the row's index and field 1 its case number, which the tests read back; the
        ' "short" line has two fields, so it must be dropped.
        File.WriteAllLines(path, caseNumbers.Select(Function(c, i) If(c = "short", "too" & vbTab & "few",
            String.Join(vbTab, {CStr(i), c, "1", "10", "5", "Name", "Value", "Description", "", "", "", "", "", ""}))))
        Return path
    End Function

    <Fact>
    Public Sub LoadKeepsFourteenFieldRowsAndSkipsFirstAndLast()
        Dim path = WriteErrorsFile("HEADER", "CASE1", "short", "CASE2", "TRAILER")
        Dim errors As New bOBTSFileErrors

        Assert.True(errors.LoadExcelFile(path, True, True))

        Assert.Equal({"CASE1", "CASE2"}, errors.OBTSErrors.Select(Function(e) e.CaseNumber))
        Assert.Equal("Description", errors.OBTSErrors(0).ErrorDescription)
    End Sub

    <Fact>
    Public Sub WithoutSkippingFirstAndLastAreKept()
        Dim errors As New bOBTSFileErrors

        errors.LoadExcelFile(WriteErrorsFile("HEADER", "CASE1", "TRAILER"), False, False)

        Assert.Equal({"HEADER", "CASE1", "TRAILER"}, errors.OBTSErrors.Select(Function(e) e.CaseNumber))
    End Sub

    <Fact>
    Public Sub BreakCountStopsAfterThatManyLines()
        Dim errors As New bOBTSFileErrors

        ' With a limit of 3, CASE3 on the fourth line is never read, and HEADER goes because the
        ' first line is skipped, which leaves CASE1 and CASE2.
        errors.LoadExcelFile(WriteErrorsFile("HEADER", "CASE1", "CASE2", "CASE3"), 3, True, False)

        Assert.Equal({"CASE1", "CASE2"}, errors.OBTSErrors.Select(Function(e) e.CaseNumber))
    End Sub

End Class
