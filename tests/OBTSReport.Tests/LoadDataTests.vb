''' <summary>
''' bOBTS.LoadData's rules. Each test works in a year of its own, so the others' rows stay out of its range.
''' </summary>
Public Class LoadDataTests

    ''' <summary>
    ''' Adds a party type for the case's court type, then a party and its tblCaseParty link, and
    ''' returns the party ID followed by the case-party ID for the caller to audit as tblParty or
    ''' tblCaseParty.
    ''' </summary>
    Private Shared Function AddParty(caseID As Long, partyType As String, specialUseCode As Integer, Optional mergedToPartyID As Long = 0, Optional active As Boolean = True) As Long()
        Execute("INSERT INTO tblCasePartyType (CourtTypeID, CasePartyType, SpecialUseCode) SELECT CourtTypeID, @p1, @p2 FROM tblCase WHERE CaseID = @p0", caseID, partyType, specialUseCode)
        Dim partyID = Insert("INSERT INTO tblParty (FullName, MergedToPartyID, Active) VALUES ('PARTY', @p0, @p1)", mergedToPartyID, active)
        Return {partyID, Insert("INSERT INTO tblCaseParty (CaseID, PartyID, CasePartyType) VALUES (@p0, @p1, @p2)", caseID, partyID, partyType)}
    End Function

    <Fact>
    Public Sub EachAuditedSourceTableLeadsToItsCharges()
        Dim inRange As New Date(2021, 5, 10)
        Dim caseA = AddCase("CF", "2021A")
        Dim chargeA = AddCharge(caseA, 1, inRange)
        ' Cases A to F each reach their charge through an audit row on a different table: the
        ' case, the charge, the case party, the party, the process action that the charge points
        ' to, and the reopen.
        AddAudit("tblCase", caseA, inRange)
        Dim chargeB = AddCharge(AddCase("CF", "2021B"), 1, inRange)
        AddAudit("tblCaseCharge", chargeB, inRange)
        Dim caseC = AddCase("CF", "2021C")
        Dim chargeC = AddCharge(caseC, 1, inRange)
        AddAudit("tblCaseParty", AddParty(caseC, "DEF21", 1)(1), inRange)
        Dim caseD = AddCase("CF", "2021D")
        Dim chargeD = AddCharge(caseD, 1, inRange)
        AddAudit("tblParty", AddParty(caseD, "DEF21", 1)(0), inRange)
        Dim caseE = AddCase("CF", "2021E")
        Dim actionE = Insert("INSERT INTO tblCaseProcessAction (CaseID) VALUES (@p0)", caseE)
        Dim chargeE = Insert("INSERT INTO tblCaseCharge (CaseID, SequenceNumber, CaseProcessActionID, ModifyDate) VALUES (@p0, 1, @p1, @p2)", caseE, actionE, inRange)
        AddAudit("tblCaseProcessAction", actionE, inRange)
        Dim caseF = AddCase("CF", "2021F")
        Dim chargeF = AddCharge(caseF, 1, inRange)
        AddCharge(caseF, 2, inRange)
        ' The reopen's own date is before the range; its audit row is in range and leads only to
        ' the charge linked in tblCaseReopenCaseCharge, not to charge 2.
        Dim reopenF = Insert("INSERT INTO tblCaseReopen (CaseID, ReopenDate) VALUES (@p0, @p1)", caseF, New Date(2020, 1, 1))
        Execute("INSERT INTO tblCaseReopenCaseCharge (CaseReopenID, CaseChargeID) VALUES (@p0, @p1)", reopenF, chargeF)
        AddAudit("tblCaseReopen", reopenF, inRange)
        ' Three audits must not count: one with OBTS set False, one on tblPartyName, which the
        ' load does not follow, and one dated 1 June, past the 31 May thru date.
        AddAudit("tblCaseCharge", AddCharge(AddCase("CF", "2021G"), 1, inRange), inRange, obts:=False)
        AddAudit("tblPartyName", AddCharge(AddCase("CF", "2021H"), 1, inRange), inRange)
        AddAudit("tblCaseCharge", AddCharge(AddCase("CF", "2021I"), 1, inRange), New Date(2021, 6, 1))

        Dim loaded = LoadedCharges(New Date(2021, 5, 1), New Date(2021, 5, 31))

        Assert.Equal({chargeA, chargeB, chargeC, chargeD, chargeE, chargeF}, loaded)
    End Sub

    <Fact>
    Public Sub OnlyActiveUnmergedPartiesOfASpecialUseTypeCount()
        Dim inRange As New Date(2022, 5, 10)
        Dim expected As Long = 0
        ' Each case gets one party: a WIT22 party with special use 0, a DEF22 party merged into
        ' party 5, an inactive DEF22 party and an active unmerged one; expected ends up holding
        ' the last case's charge, the only one loaded.
        For Each party In {("WIT22", 0, 0L, True), ("DEF22", 1, 5L, True), ("DEF22", 1, 0L, False), ("DEF22", 1, 0L, True)}
            Dim caseID = AddCase("CF", "2022" & party.Item1 & party.Item3 & party.Item4)
            expected = AddCharge(caseID, 1, inRange)
            AddAudit("tblCaseParty", AddParty(caseID, party.Item1, party.Item2, party.Item3, party.Item4)(1), inRange)
        Next

        Assert.Equal({expected}, LoadedCharges(New Date(2022, 5, 1), New Date(2022, 5, 31)))
    End Sub

    <Fact>
    Public Sub ReopenNeedsItsDateAndRearrestReachesTheReopenedCharges()
        Dim inRange As New Date(2023, 5, 10)
        Dim caseR = AddCase("CF", "2023R")
        ' A reopen without a ReopenDate is audited in range, yet its charge is not loaded.
        Dim reopenWithoutDate = Insert("INSERT INTO tblCaseReopen (CaseID) VALUES (@p0)", caseR)
        Execute("INSERT INTO tblCaseReopenCaseCharge (CaseReopenID, CaseChargeID) VALUES (@p0, @p1)", reopenWithoutDate, AddCharge(caseR, 1, inRange))
        AddAudit("tblCaseReopen", reopenWithoutDate, inRange)
        Dim caseS = AddCase("CF", "2023S")
        Dim reopened = AddCharge(caseS, 1)
        AddCharge(caseS, 2)
        Dim reopen = Insert("INSERT INTO tblCaseReopen (CaseID, ReopenDate) VALUES (@p0, @p1)", caseS, New Date(2022, 1, 1))
        Execute("INSERT INTO tblCaseReopenCaseCharge (CaseReopenID, CaseChargeID) VALUES (@p0, @p1)", reopen, reopened)
        ' Only the rearrest date is in range; through its CaseReopenID it brings in just the
        ' charge linked to that reopen, not charge 2 of the same case.
        Execute("INSERT INTO tblCaseRearrest (CaseID, CaseReopenID, RearrestDate) VALUES (@p0, @p1, @p2)", caseS, reopen, inRange)

        Assert.Equal({reopened}, LoadedCharges(New Date(2023, 5, 1), New Date(2023, 5, 31)))
    End Sub

    <Fact>
    Public Sub OtherCourtTypesStayOutAndAChargeReachedTwiceIsStoredOnce()
        ' 23:00 on the thru date is still in range, so the thru date covers its whole day; the TR
        ' case's charge stays out by court type.
        Dim inRange As New Date(2024, 5, 31, 23, 0, 0)
        AddCharge(AddCase("TR", "2024TR"), 1, inRange, inRange)
        Dim caseID = AddCase("CF", "2024CF")
        Dim charge = AddCharge(caseID, 1, inRange, inRange)
        ' Audits on both the charge and its case reach the same charge, which is stored only once.
        AddAudit("tblCaseCharge", charge, inRange)
        AddAudit("tblCase", caseID, inRange)

        Assert.Equal({charge}, LoadedCharges(New Date(2024, 5, 1), New Date(2024, 5, 31)))
    End Sub

    <Fact>
    Public Sub AStoredLoadOBTSAuditQueryReplacesTheBuiltInOnes()
        Dim inRange As New Date(2019, 5, 10)
        Dim modified = AddCharge(AddCase("CF", "2019M"), 1, inRange)
        AddCharge(AddCase("CF", "2019A"), 1, Nothing, inRange)
        ' The stored query has to return the audit columns by name, from AuditID to CreateDate,
        ' use @fromDate and @thruDate, and hold a [CourtTypeCodes] placeholder that the load must
        ' fill in before the SQL can run.
        Dim queryID = Insert("INSERT INTO tblQuery (QueryKey, QueryType, QueryText) VALUES ('LoadOBTSAudit', 'Export', @p0)",
            "SELECT 0 AuditID, 'tblCaseCharge' SourceTableName, cc.CaseChargeID SourceTableID, '' ParentTableName, 0 ParentTableID, '' [Action], '' OldXml, '' NewXml, 1 OBTS, cc.ModifyDate CreateDate " &
            "FROM tblCaseCharge cc INNER JOIN tblCase c ON c.CaseID = cc.CaseID INNER JOIN tblCourtType ct ON ct.CourtTypeID = c.CourtTypeID " &
            "WHERE cc.ModifyDate >= @fromDate AND cc.ModifyDate < @thruDate AND ct.CourtType IN ([CourtTypeCodes])")
        Try
            ' Getting only the first charge back shows that the stored query ran in place of the
            ' built-in audit queries.
            Assert.Equal({modified}, LoadedCharges(New Date(2019, 5, 1), New Date(2019, 5, 31)))
        Finally
            ' The query row is deleted in Finally so that it cannot change other tests' loads,
            ' even when the assertion fails.
            Execute("DELETE FROM tblQuery WHERE QueryID = @p0", queryID)
        End Try
    End Sub

End Class
