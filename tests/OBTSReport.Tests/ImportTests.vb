''' <summary>
''' Feeds error rows read from a file through bOBTSPreValidate.AddOBTSPreValidate and checks the
''' notes stored in tblOBTSPreValidate, then checks that bConfig keeps values for each program.
''' Errors for the same case and sequence are merged into one note row, a sequence of N/A is stored
''' as sequence 0, and a case number that is not found stores nothing.
''' </summary>
Public Class ImportTests

    Private Shared Function ErrorLine(caseNumber As String, sequenceNumber As String, elementName As String, description As String) As String
        ' Builds a 14-field tab-separated line with the case number, sequence number, element name
        ' and description in fields 1, 2, 5 and 7.
        Return String.Join(vbTab, {"1", caseNumber, sequenceNumber, "10", "5", elementName, "X", description, "", "", "", "", "", ""})
    End Function

    Private Shared Function Notes(caseID As Long, sequenceNumber As Integer) As Object
        Return Scalar("SELECT OBTSErrors FROM tblOBTSPreValidate WHERE CaseID = @p0 AND SequenceNumber = @p1", caseID, sequenceNumber)
    End Function

    <Fact>
    Public Sub ImportStoresOneNoteRowPerCaseAndSequence()
        Dim caseID = AddCase("CF", "2017IMPORT")
        Dim chargeID = AddCharge(caseID, 1)
        Dim path = IO.Path.GetTempFileName()
        File.WriteAllLines(path, {"header",
            ErrorLine("2017IMPORT", "1", "Race", "Invalid race"),
            ErrorLine("2017IMPORT", "1", "DOB", "Missing date of birth"),
            ErrorLine("2017IMPORT", "N/A", "Court Designator", "Invalid designator"),
            ErrorLine("NOSUCHCASE", "1", "Race", "Invalid race"),
            "trailer"})
        Dim fileErrors As New bOBTSFileErrors
        bOBTSPreValidate.ClearOBTSPreValidate()

        fileErrors.LoadExcelFile(path, True, True)
        For Each obtsError As cOBTSError In fileErrors.OBTSErrors
            bOBTSPreValidate.AddOBTSPreValidate(obtsError)
        Next

        ' Four error lines give two rows: the two on sequence 1 share one row, the N/A line gets a
        ' row of its own, and NOSUCHCASE adds none.
        Assert.Equal(2L, CLng(Scalar("SELECT COUNT(*) FROM tblOBTSPreValidate")))
        Dim reference = String.Format("~frmCaseInformation({0}).ucCharges({1}).initial", caseID, chargeID)
        ' Each note reads "element: description" followed by a ~ reference built from the case ID
        ' and the charge ID; a later note for the same row follows a vbCrLf.
        Assert.Equal("Race: Invalid race" & reference & vbCrLf & "DOB: Missing date of birth" & reference, Notes(caseID, 1))
        ' The N/A line is stored under sequence 0 and points to the case's General view, not to a
        ' charge.
        Assert.Equal(String.Format("Court Designator: Invalid designator~frmCaseInformation({0}).General", caseID), Notes(caseID, 0))
    End Sub

    <Fact>
    Public Sub ConfigValuesAreReadBackPerProgram()
        Dim program = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".exe")
        ' An empty file is enough, since OpenExeConfiguration needs the program file to exist and
        ' keeps the values in its own .config file.
        File.WriteAllText(program, "")

        Assert.Equal(String.Empty, bConfig.GetValue(program, "cboPreview"))
        bConfig.SetValue(program, "cboPreview", "1")
        bConfig.SetValue(program, "chkSkipFirstRecord", "False")
        ' Setting cboPreview a second time replaces its value rather than adding a second entry,
        ' because SetValue removes the key before adding it.
        bConfig.SetValue(program, "cboPreview", "0")

        Assert.Equal("0", bConfig.GetValue(program, "cboPreview"))
        Assert.Equal("False", bConfig.GetValue(program, "chkSkipFirstRecord"))
    End Sub

End Class
