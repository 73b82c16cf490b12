''' <summary>
''' Runs bExportOBTS.ExportData end to end against the test database, then checks the export file,
''' the log, the charge list stored in tblOBTS and the count of runs in tblExportReport. Rows are
''' seeded with AddCase, AddCharge, Insert and Execute, and each run writes a file named from the
''' county code and the from and thru dates into the given folder. The cases are a normal load over
''' a date range, a run that skips the load and exports what tblOBTS already holds, a charge that
''' fails part way through, and an export type that has no query.
''' </summary>
Public Class ExportTests

    <Fact>
    Public Sub ExportWritesHeaderAndOneLinePerChargeInRange()
        ' Each run gets a folder of its own that ends with a separator, since the file and log
        ' names are joined to it by plain concatenation.
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Dim caseID = AddCase("CF", "2020CF000001")
        Dim party = Insert("INSERT INTO tblParty (FullName, Gender, Race, DOB, SSN) VALUES ('DOE JOHN', 'M', 'W', @p0, '123-45-6789')", New Date(1980, 2, 3))
        Execute("INSERT INTO tblCasePartyType (CourtTypeID, CasePartyType, SpecialUseCode) SELECT CourtTypeID, 'DEF', 1 FROM tblCase WHERE CaseID = @p0", caseID)
        Execute("INSERT INTO tblCaseParty (CaseID, PartyID, CasePartyType) VALUES (@p0, @p1, 'DEF')", caseID, party)
        ' Charges 1 and 2 fall in June 2020; charge 3, dated July, and the charge of the TR case
        ' must be left out, leaving two data lines after the header.
        Dim charge1 = AddCharge(caseID, 1, New Date(2020, 6, 1, 10, 0, 0), New Date(2020, 6, 1))
        Dim charge2 = AddCharge(caseID, 2, New Date(2020, 6, 2), New Date(2020, 6, 2))
        AddCharge(caseID, 3, New Date(2020, 7, 1), New Date(2020, 7, 1))
        AddCharge(AddCase("TR", "2020TR000001"), 1, New Date(2020, 6, 1), New Date(2020, 6, 1))
        Dim runs = CLng(Scalar("SELECT COUNT(*) FROM tblExportReport"))
        Dim errors As New List(Of String)
        Dim export As New bExportOBTS("OBTS.2.0", folder, New Date(2020, 6, 1), New Date(2020, 6, 30), CourtTypeCodes, "03", False, "FL0030000", True, False)
        AddHandler export.ErrorMessage, Sub(message, text) errors.Add(message)

        Assert.True(export.ExportData())

        Assert.Empty(errors)
        Dim lines = File.ReadAllLines(folder & "03_20200601_20200630.txt")
        ' The header holds the range as MMddyyyy, the county code, the contributor ORI, and the
        ' FDLE and OSCA flags as Y or N, so True and False give Y|N.
        Assert.Equal("06012020|06302020|03|FL0030000|Y|N", lines(0))
        Assert.Equal(3, lines.Length)
        Dim fields = lines(1).Split("|"c)
        Assert.Equal(84, fields.Length)
        ' Field 3 is the uniform case number, field 4 the charge's sequence number, and field 5
        ' keeps the 10:00 time of charge 1's first date.
        Assert.Equal({"A", "8888888888", "2020CF000001", "U2020CF000001", "1", "20200601100000", "C", "DOE JOHN"}, fields.Take(8))
        Assert.Equal("123456789", fields(12))
        Assert.Equal("20200601", fields(17))
        Assert.Equal("2", lines(2).Split("|"c)(4))
        ' The load stores exactly the two charges in range, in this order; the log counts 2
        ' records, not 3, so the header line is written uncounted.
        Assert.Equal({charge1, charge2}, bOBTS.LoadList().Select(Function(o) o.CaseChargeID).ToArray())
        ' Each ExportData call adds one run record, whatever the table held before.
        Assert.Equal(runs + 1, CLng(Scalar("SELECT COUNT(*) FROM tblExportReport")))
        Assert.Contains("03_20200601_20200630.txt|2 records", File.ReadAllText(folder & "OBTS.2.0.log"))
    End Sub

    <Fact>
    Public Sub SkipLoadExportsTheStoredList()
        Dim folder = Path.GetTempPath()
        ' tblOBTS is emptied first because a run that skips the load exports every row it holds,
        ' so rows left by other tests would add lines.
        Execute("DELETE FROM tblOBTS")
        Dim charge = AddCharge(AddCase("CF", "2018CF000001"), 1)
        Execute("INSERT INTO tblOBTS (CaseChargeID, RecordKey) VALUES (@p0, 'SKIP')", charge)

        ' The date range does not choose the charge here: the stored row is exported and the
        ' stored list still holds that same charge afterwards.
        Call New bExportOBTS("OBTS.2.0", folder, New Date(2018, 1, 1), New Date(2018, 1, 1), CourtTypeCodes, "03", True, "", False, False).ExportData()

        Assert.Equal(2, File.ReadAllLines(Path.Combine(folder, "03_20180101_20180101.txt")).Length)
        Assert.Equal({charge}, bOBTS.LoadList().Select(Function(o) o.CaseChargeID).ToArray())
    End Sub

    <Fact>
    Public Sub AChargeThatFailsEndsTheRunAndKeepsWhatWasWritten()
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Execute("DELETE FROM tblOBTS")
        Dim caseID = AddCase("CF", "2016CF000001")
        Execute("INSERT INTO tblOBTS (CaseChargeID, RecordKey) VALUES (@p0, '1')", AddCharge(caseID, 1))
        Dim failing = AddCharge(caseID, 2)
        Execute("INSERT INTO tblOBTS (CaseChargeID, RecordKey) VALUES (@p0, '2')", failing)
        ' a term that runs past the calendar's last year cannot be written
        Execute("UPDATE tblCaseCharge SET OBTSMinConfinementYears = 9999 WHERE CaseChargeID = @p0", failing)

        ' ExportData returns False on the second charge, yet the header and the first charge's
        ' line already written stay in the file.
        Assert.False(New bExportOBTS("OBTS.2.0", folder, New Date(2016, 1, 1), New Date(2016, 1, 1), CourtTypeCodes, "03", True, "", False, False).ExportData())

        Assert.Equal(2, File.ReadAllLines(folder & "03_20160101_20160101.txt").Length)
    End Sub

    <Fact>
    Public Sub MissingExportQueryRaisesAnError()
        Dim errors As New List(Of String)
        ' An export type that has no Export query makes ExportData return False and raise
        ' ErrorMessage with "Errors Exporting OBTS." instead of throwing.
        Dim export As New bExportOBTS("NoSuchReport", Path.GetTempPath(), Date.Today, Date.Today, CourtTypeCodes, "03", True, "", False, False)
        AddHandler export.ErrorMessage, Sub(message, text) errors.Add(message)

        Assert.False(export.ExportData())

        Assert.Contains("Errors Exporting OBTS.", errors)
    End Sub

End Class
