' Builds the tblOBTS work table, which holds one record key per case charge that was active in a
' date window, and reads it back. LoadData takes rows in the shape of tblAudit, either logged
' audit entries or rows derived from record dates, and dispatches each by its source table name to
' an AddOBTSBy method. That method finds the related case charges, filters them by the window and
' the court type list, and inserts a key for each charge not already stored. LoadList reads the
' table back in key order, and ClearOBTS empties it. GetDataTable runs a caller's query on its own
' adapter built from the stored connection string.
Imports OBTSReport.Core
Imports Database_Base_Class

''' <summary>
''' Data access class for tblOBTS; every command except those in GetDataTable comes from the base
''' class's NewSqlCommand.
''' </summary>
Public Class dOBTS
    Inherits Database.DataModuleCore


#Region " Private Constant(s) "

#Region " Query Constant "

    ''' <summary>
    ''' Kept only for GetDataTable, which opens its own SqlDataAdapter instead of using the
    ''' base-class command helpers.
    ''' </summary>
    Private _connectionString As String

    ''' <summary>
    ''' Each lookup query returns UniformCaseNumber and CaseChargeID, the two parts of a record key,
    ''' and ends in an open WHERE with a trailing space so an AND-condition constant can be appended
    ''' directly. The tblCourtType join is what defines the ct alias that the appended CourtType
    ''' filter uses. This one returns every charge of one case.
    ''' </summary>
    Private Const _queryGetCaseChargeIDByCaseID As String = _
    "SELECT c.UniformCaseNumber,cc.CaseChargeID " & _
    "FROM tblCaseCharge cc WITH (NOLOCK) " & _
    "INNER JOIN tblCase c WITH (NOLOCK) ON c.CaseID=cc.CaseID " & _
    "INNER JOIN tblCourtType ct WITH (NOLOCK) ON c.CourtTypeID=ct.CourtTypeID " & _
    "WHERE cc.CaseID=@caseID "

    ''' <summary>
    ''' Same shape as the case lookup but narrowed to a single charge, so it yields at most one row
    ''' when CaseChargeID is unique.
    ''' </summary>
    Private Const _queryGetCaseChargeIDByCaseChargeID As String = _
    "SELECT c.UniformCaseNumber,cc.CaseChargeID " & _
    "FROM tblCaseCharge cc WITH (NOLOCK) " & _
    "INNER JOIN tblCase c WITH (NOLOCK) ON c.CaseID=cc.CaseID " & _
    "INNER JOIN tblCourtType ct WITH (NOLOCK) ON c.CourtTypeID=ct.CourtTypeID " & _
    "WHERE cc.CaseChargeID=@caseChargeID "

    ''' <summary>
    ''' Returns every charge of the case that the given case party belongs to, not only charges tied
    ''' to that party. Rows are kept only when the party's type for that court has SpecialUseCode 1
    ''' and the party is active and not merged into another party.
    ''' </summary>
    Private Const _queryGetCaseChargeIDByCaseParty As String = _
    "SELECT c.UniformCaseNumber,cc.CaseChargeID " & _
    "FROM tblCaseCharge cc WITH (NOLOCK) " & _
    "INNER JOIN tblCase c WITH (NOLOCK) ON c.CaseID=cc.CaseID " & _
    "INNER JOIN tblCaseParty cp WITH (NOLOCK) ON c.CaseID=cp.CaseID " & _
    "INNER JOIN tblCasePartyType cpt WITH (NOLOCK) ON c.CourtTypeID=cpt.CourtTypeID AND cp.CasePartyType=cpt.CasePartyType " & _
    "INNER JOIN tblParty p WITH (NOLOCK) ON cp.PartyID=p.PartyID " & _
    "INNER JOIN tblCourtType ct WITH (NOLOCK) ON c.CourtTypeID=ct.CourtTypeID " & _
    "WHERE cp.CasePartyID=@casePartyID " & _
    "AND cpt.SpecialUseCode=1 " & _
    "AND p.MergedToPartyID=0 " & _
    "AND p.Active=1 "

    ''' <summary>
    ''' Same filters as the case-party lookup, keyed by party instead. One party can appear in many
    ''' cases, so this can return charges from several cases. It can also return the same charge
    ''' twice if the party has more than one qualifying row in a case; the key check before each
    ''' insert absorbs such repeats.
    ''' </summary>
    Private Const _queryGetCaseChargeIDByParty As String = _
    "SELECT c.UniformCaseNumber,cc.CaseChargeID " & _
    "FROM tblCaseCharge cc WITH (NOLOCK) " & _
    "INNER JOIN tblCase c WITH (NOLOCK) ON c.CaseID=cc.CaseID " & _
    "INNER JOIN tblCaseParty cp WITH (NOLOCK) ON c.CaseID=cp.CaseID " & _
    "INNER JOIN tblCasePartyType cpt WITH (NOLOCK) ON c.CourtTypeID=cpt.CourtTypeID AND cp.CasePartyType=cpt.CasePartyType " & _
    "INNER JOIN tblParty p WITH (NOLOCK) ON cp.PartyID=p.PartyID " & _
    "INNER JOIN tblCourtType ct WITH (NOLOCK) ON c.CourtTypeID=ct.CourtTypeID " & _
    "WHERE cp.PartyID=@partyID " & _
    "AND cpt.SpecialUseCode=1 " & _
    "AND p.MergedToPartyID=0 " & _
    "AND p.Active=1 "

    ''' <summary>
    ''' Matches charges through cc.CaseProcessActionID, so only charges that point at the given
    ''' process action are returned, not every charge of its case. The cpa alias is required by
    ''' _andConditionCaseProcessAction.
    ''' </summary>
    Private Const _queryGetCaseChargeIDByCaseProcessAction As String = _
    "SELECT c.UniformCaseNumber,cc.CaseChargeID " & _
    "FROM tblCaseCharge cc WITH (NOLOCK) " & _
    "INNER JOIN tblCase c WITH (NOLOCK) ON c.CaseID=cc.CaseID " & _
    "INNER JOIN tblCaseProcessAction cpa WITH (NOLOCK) ON cc.CaseProcessActionID=cpa.CaseProcessActionID " & _
    "INNER JOIN tblCourtType ct WITH (NOLOCK) ON c.CourtTypeID=ct.CourtTypeID " & _
    "WHERE cpa.CaseProcessActionID=@caseProcessActionID "

    ''' <summary>
    ''' Returns the charges linked to one reopen through tblCaseReopenCaseCharge, and only when the
    ''' reopen has a ReopenDate. The charge table is joined again because the appended condition
    ''' tests cc date columns, and cro must be present for _andConditionCaseReopen.
    ''' </summary>
    Private Const _queryGetCaseChargeIDByCaseReopen As String = _
    "SELECT c.UniformCaseNumber,crocc.CaseChargeID" & _
    " FROM tblCaseReopen cro WITH (NOLOCK) " & _
    " INNER JOIN tblCase c WITH (NOLOCK) ON cro.CaseID=c.CaseID " & _
    " INNER JOIN tblCaseReopenCaseCharge crocc WITH (NOLOCK) ON cro.CaseReopenID=crocc.CaseReopenID " & _
    " INNER JOIN tblCaseCharge cc WITH (NOLOCK) ON crocc.CaseChargeID=cc.CaseChargeID " & _
    " INNER JOIN tblCourtType ct WITH (NOLOCK) ON c.CourtTypeID=ct.CourtTypeID " & _
    " WHERE crocc.CaseReopenID=@caseReopenID " & _
    " AND cro.ReopenDate IS NOT NULL " & _
    " "

    ''' <summary>
    ''' Goes from a rearrest to its reopen, and then to the charges linked to that reopen. It only
    ''' matches when RearrestDate is set. The cra alias is required by _andConditionCaseRearrest.
    ''' </summary>
    Private Const _queryGetCaseChargeIDByCaseRearrest As String = _
    "SELECT c.UniformCaseNumber,crocc.CaseChargeID" & _
    " FROM tblCaseReopen cro WITH (NOLOCK) " & _
    " INNER JOIN tblCase c WITH (NOLOCK) ON cro.CaseID=c.CaseID " & _
    " INNER JOIN tblCaseRearrest cra WITH (NOLOCK) ON cro.CaseReopenID=cra.CaseReopenID " & _
    " INNER JOIN tblCaseReopenCaseCharge crocc WITH (NOLOCK) ON cro.CaseReopenID=crocc.CaseReopenID " & _
    " INNER JOIN tblCaseCharge cc WITH (NOLOCK) ON crocc.CaseChargeID=cc.CaseChargeID " & _
    " INNER JOIN tblCourtType ct WITH (NOLOCK) ON c.CourtTypeID=ct.CourtTypeID " & _
    " WHERE cra.CaseRearrestID=@caseRearrestID" & _
    " AND cra.RearrestDate IS NOT NULL "

#Region " AndCondition "

    ''' <summary>
    ''' A charge passes when at least one of the listed case or charge dates falls in the half-open
    ''' range fromDate &lt;= date &lt; thruDate. A NULL date makes its term unknown, so it never
    ''' matches on its own. The [CourtTypeCodes] token is replaced by plain text, so the caller's
    ''' string must already be a valid SQL list for IN. This constant can only follow a query that
    ''' defines the c, cc and ct aliases.
    ''' </summary>
    Private Const _andCondition As String = _
    "AND ((c.CaseOpenDate >= @fromDate AND c.CaseOpenDate < @thruDate) " & _
    "OR (c.CaseCloseDate >= @fromDate AND c.CaseCloseDate < @thruDate) " & _
    "OR (c.ReopenDate >= @fromDate AND c.ReopenDate < @thruDate) " & _
    "OR (c.ReopenCloseDate >= @fromDate AND c.ReopenCloseDate < @thruDate) " & _
    "OR (cc.OffenseDate >= @fromDate AND cc.OffenseDate < @thruDate) " & _
    "OR (cc.ArrestDate >= @fromDate AND cc.ArrestDate < @thruDate) " & _
    "OR (cc.ProsecutorFinalDecisionDate >= @fromDate AND cc.ProsecutorFinalDecisionDate < @thruDate) " & _
    "OR (cc.ProsecutorFileDate >= @fromDate AND cc.ProsecutorFileDate < @thruDate) " & _
    "OR (cc.CourtDecisionDate >= @fromDate AND cc.CourtDecisionDate < @thruDate) " & _
    "OR (cc.SentenceEffectiveDate >= @fromDate AND cc.SentenceEffectiveDate < @thruDate) " & _
    "OR (cc.SentenceImposedDate >= @fromDate AND cc.SentenceImposedDate < @thruDate) " & _
    "OR (cc.CreateDate >= @fromDate AND cc.CreateDate < @thruDate) " & _
    "OR (cc.ModifyDate >= @fromDate AND cc.ModifyDate < @thruDate)) " & _
    "AND ct.CourtType IN ([CourtTypeCodes])"

    ''' <summary>
    ''' Same date test plus the reopen's own ReopenDate and ReopenCloseDate, which reference cro, so
    ''' it pairs only with the reopen lookup.
    ''' </summary>
    Private Const _andConditionCaseReopen As String = _
    "AND ((c.CaseOpenDate >= @fromDate AND c.CaseOpenDate < @thruDate) " & _
    "OR (c.CaseCloseDate >= @fromDate AND c.CaseCloseDate < @thruDate) " & _
    "OR (c.ReopenDate >= @fromDate AND c.ReopenDate < @thruDate) " & _
    "OR (c.ReopenCloseDate >= @fromDate AND c.ReopenCloseDate < @thruDate) " & _
    "OR (cc.OffenseDate >= @fromDate AND cc.OffenseDate < @thruDate) " & _
    "OR (cc.ArrestDate >= @fromDate AND cc.ArrestDate < @thruDate) " & _
    "OR (cc.ProsecutorFinalDecisionDate >= @fromDate AND cc.ProsecutorFinalDecisionDate < @thruDate) " & _
    "OR (cc.ProsecutorFileDate >= @fromDate AND cc.ProsecutorFileDate < @thruDate) " & _
    "OR (cc.CourtDecisionDate >= @fromDate AND cc.CourtDecisionDate < @thruDate) " & _
    "OR (cc.SentenceEffectiveDate >= @fromDate AND cc.SentenceEffectiveDate < @thruDate) " & _
    "OR (cc.SentenceImposedDate >= @fromDate AND cc.SentenceImposedDate < @thruDate) " & _
    "OR (cro.ReopenDate >= @fromDate AND cro.ReopenDate < @thruDate) " & _
    "OR (cro.ReopenCloseDate >= @fromDate AND cro.ReopenCloseDate < @thruDate) " & _
    "OR (cc.CreateDate >= @fromDate AND cc.CreateDate < @thruDate) " & _
    "OR (cc.ModifyDate >= @fromDate AND cc.ModifyDate < @thruDate)) " & _
    "AND ct.CourtType IN ([CourtTypeCodes])"

    ''' <summary>
    ''' Same date test plus cra.RearrestDate, so it pairs only with the rearrest lookup, which
    ''' defines cra.
    ''' </summary>
    Private Const _andConditionCaseRearrest As String = _
    "AND ((c.CaseOpenDate >= @fromDate AND c.CaseOpenDate < @thruDate) " & _
    "OR (c.CaseCloseDate >= @fromDate AND c.CaseCloseDate < @thruDate) " & _
    "OR (c.ReopenDate >= @fromDate AND c.ReopenDate < @thruDate) " & _
    "OR (c.ReopenCloseDate >= @fromDate AND c.ReopenCloseDate < @thruDate) " & _
    "OR (cc.OffenseDate >= @fromDate AND cc.OffenseDate < @thruDate) " & _
    "OR (cc.ArrestDate >= @fromDate AND cc.ArrestDate < @thruDate) " & _
    "OR (cc.ProsecutorFinalDecisionDate >= @fromDate AND cc.ProsecutorFinalDecisionDate < @thruDate) " & _
    "OR (cc.ProsecutorFileDate >= @fromDate AND cc.ProsecutorFileDate < @thruDate) " & _
    "OR (cc.CourtDecisionDate >= @fromDate AND cc.CourtDecisionDate < @thruDate) " & _
    "OR (cc.SentenceEffectiveDate >= @fromDate AND cc.SentenceEffectiveDate < @thruDate) " & _
    "OR (cc.SentenceImposedDate >= @fromDate AND cc.SentenceImposedDate < @thruDate) " & _
    "OR (cra.RearrestDate >= @fromDate AND cra.RearrestDate < @thruDate) " & _
    "OR (cc.CreateDate >= @fromDate AND cc.CreateDate < @thruDate) " & _
    "OR (cc.ModifyDate >= @fromDate AND cc.ModifyDate < @thruDate)) " & _
    "AND ct.CourtType IN ([CourtTypeCodes])"

    ''' <summary>
    ''' Same date test plus the process action's CreateDate and ModifyDate, which reference cpa, so
    ''' it pairs only with the process action lookup.
    ''' </summary>
    Private Const _andConditionCaseProcessAction As String = _
    "AND ((c.CaseOpenDate >= @fromDate AND c.CaseOpenDate < @thruDate) " & _
    "OR (c.CaseCloseDate >= @fromDate AND c.CaseCloseDate < @thruDate) " & _
    "OR (c.ReopenDate >= @fromDate AND c.ReopenDate < @thruDate) " & _
    "OR (c.ReopenCloseDate >= @fromDate AND c.ReopenCloseDate < @thruDate) " & _
    "OR (cc.OffenseDate >= @fromDate AND cc.OffenseDate < @thruDate) " & _
    "OR (cc.ArrestDate >= @fromDate AND cc.ArrestDate < @thruDate) " & _
    "OR (cc.ProsecutorFinalDecisionDate >= @fromDate AND cc.ProsecutorFinalDecisionDate < @thruDate) " & _
    "OR (cc.ProsecutorFileDate >= @fromDate AND cc.ProsecutorFileDate < @thruDate) " & _
    "OR (cc.CourtDecisionDate >= @fromDate AND cc.CourtDecisionDate < @thruDate) " & _
    "OR (cc.SentenceEffectiveDate >= @fromDate AND cc.SentenceEffectiveDate < @thruDate) " & _
    "OR (cc.SentenceImposedDate >= @fromDate AND cc.SentenceImposedDate < @thruDate) " & _
    "OR (cc.CreateDate >= @fromDate AND cc.CreateDate < @thruDate) " & _
    "OR (cc.ModifyDate >= @fromDate AND cc.ModifyDate < @thruDate) " & _
    "OR (cpa.CreateDate >= @fromDate AND cpa.CreateDate < @thruDate) " & _
    "OR (cpa.ModifyDate >= @fromDate AND cpa.ModifyDate < @thruDate)) " & _
    "AND ct.CourtType IN ([CourtTypeCodes])"

#End Region

    ''' <summary>
    ''' Reads audit entries flagged OBTS = 1 and created in the window, limited to seven source
    ''' tables, oldest first. tblPartyName entries are returned here but match no branch of
    ''' LoadData's Select Case, so they are read and skipped. This query has no court type token;
    ''' court filtering happens later in each AddOBTSBy query.
    ''' </summary>
    Private Const _loadAudit As String = _
    "SELECT AuditID,SourceTableName,SourceTableID,ParentTableName,ParentTableID,[Action],OldXml,NewXml,OBTS,CreateDate " & _
    "FROM tblAudit WITH (NOLOCK) " & _
    "WHERE CreateDate >= @FromDate AND CreateDate < @ThruDate " & _
    "AND SourceTableName IN ('tblCase','tblCaseCharge','tblCaseParty','tblParty','tblPartyName','tblCaseProcessAction','tblCaseReopen') " & _
    "AND OBTS = 1 " & _
    "ORDER BY CreateDate;"

    ''' <summary>
    ''' Sorting by RecordKey groups rows by the padded case number and then orders charges
    ''' numerically, thanks to the zero padding. For example, charge IDs 9 and 10 become
    ''' ...000000000000009 and ...000000000000010 and sort in that order, whereas unpadded "10"
    ''' would sort before "9".
    ''' </summary>
    Private Const _loadOBTS As String = _
    "SELECT OBTSID,CaseChargeID,RecordKey,CreateDate " & _
    "FROM tblOBTS WITH (NOLOCK) " & _
    "ORDER BY RecordKey;"

    ''' <summary>
    ''' Writes only the charge ID and the key. OBTSID and CreateDate, which LoadList reads back, are
    ''' left to the table.
    ''' </summary>
    Private Const _addOBTS As String = _
    "INSERT INTO tblOBTS (CaseChargeID,RecordKey) " & _
    "VALUES (@caseChargeID,@recordKey);"

    ''' <summary>
    ''' Removes every row. LoadData only ever adds rows, so keys from an earlier run stay until this
    ''' runs.
    ''' </summary>
    Private Const _truncateOBTS As String = _
    "TRUNCATE TABLE tblOBTS"

    ''' <summary>
    ''' Looks up by exact RecordKey. CheckIfExists treats any nonzero scalar result as "already
    ''' stored".
    ''' </summary>
    Private Const _checkIfOBTSExists As String = _
    "SELECT ISNULL(OBTSID,0) OBTSID FROM tblOBTS WITH (NOLOCK) WHERE RecordKey = @recordKey;"

    ''' <summary>
    ''' Builds rows shaped like tblAudit, with the same column names and a constant AuditID 0, empty
    ''' text columns and OBTS 1, so LoadData can pass them through the same reader loop and dispatch
    ''' as logged audit rows. Each UNION ALL branch picks records whose own dates fall in the window
    ''' and tags them with a source table name that the Select Case recognizes. UNION ALL can repeat
    ''' a record, and the key check before insert absorbs that. The charge branch tests fewer date
    ''' columns than _andCondition, but each row found here is still re-filtered by the AddOBTSBy
    ''' query it is dispatched to.
    ''' </summary>
    Private Const _loadAuditByDates As String =
    "SELECT " & vbCrLf &
    " 0 AuditID,'tblCase' SourceTableName,c.CaseID SourceTableID,'' ParentTableName,0 ParentTableID,'' [Action],'' OldXml,'' NewXml,1 OBTS,c.CreateDate  " & vbCrLf &
    "FROM " & vbCrLf &
    "  tblCase c WITH (NOLOCK)  " & vbCrLf &
    "  INNER JOIN tblCourtType ct WITH (NOLOCK) " & vbCrLf &
    "    ON c.CourtTypeID=ct.CourtTypeID " & vbCrLf &
    "WHERE  " & vbCrLf &
    "  ct.CourtType IN ([CourtTypeCodes]) AND " & vbCrLf &
    "  ((c.CaseOpenDate >= @fromDate AND c.CaseOpenDate < @thruDate) OR  " & vbCrLf &
    "  (c.CaseCloseDate >= @fromDate AND c.CaseCloseDate < @thruDate) OR " & vbCrLf &
    "  (c.ReopenDate >= @fromDate AND c.ReopenDate < @thruDate) OR " & vbCrLf &
    "  (c.ReopenCloseDate >= @fromDate AND c.ReopenCloseDate < @thruDate)) " & vbCrLf &
    " " & vbCrLf &
    "UNION ALL " & vbCrLf &
    " " & vbCrLf &
    "SELECT " & vbCrLf &
    " 0 AuditID,'tblCaseCharge' SourceTableName,CaseChargeID SourceTableID,'' ParentTableName,0 ParentTableID,'' [Action],'' OldXml,'' NewXml,1 OBTS,cc.CreateDate  " & vbCrLf &
    "FROM " & vbCrLf &
    "  tblCase c WITH (NOLOCK)  " & vbCrLf &
    "  INNER JOIN tblCaseCharge cc WITH (NOLOCK) " & vbCrLf &
    "    ON c.CaseID=cc.CaseID " & vbCrLf &
    "  INNER JOIN tblCourtType ct WITH (NOLOCK) " & vbCrLf &
    "    ON c.CourtTypeID=ct.CourtTypeID " & vbCrLf &
    "WHERE  " & vbCrLf &
    "  ct.CourtType IN ([CourtTypeCodes]) AND " & vbCrLf &
    "  ((cc.ProsecutorFinalDecisionDate >= @fromDate AND cc.ProsecutorFinalDecisionDate < @thruDate) OR " & vbCrLf &
    "  (cc.ProsecutorFileDate >= @fromDate AND cc.ProsecutorFileDate < @thruDate) OR " & vbCrLf &
    "  (cc.ArrestDate >= @fromDate AND cc.ArrestDate < @thruDate) OR " & vbCrLf &
    "  (cc.CourtDecisionDate >= @fromDate AND cc.CourtDecisionDate < @thruDate) OR " & vbCrLf &
    "  (cc.SentenceEffectiveDate >= @fromDate AND cc.SentenceEffectiveDate < @thruDate) OR " & vbCrLf &
    "  (cc.SentenceImposedDate >= @fromDate AND cc.SentenceImposedDate < @thruDate)) " & vbCrLf &
    " " & vbCrLf &
    "UNION ALL " & vbCrLf &
    " " & vbCrLf &
    "SELECT " & vbCrLf &
    " 0 AuditID,'tblCaseReopen' SourceTableName,CaseReopenID SourceTableID,'' ParentTableName,0 ParentTableID,'' [Action],'' OldXml,'' NewXml,1 OBTS,cr.CreateDate  " & vbCrLf &
    "FROM " & vbCrLf &
    "  tblCase c WITH (NOLOCK)  " & vbCrLf &
    "  INNER JOIN tblCaseReopen cr WITH (NOLOCK) " & vbCrLf &
    "    ON c.CaseID=cr.CaseID " & vbCrLf &
    "  INNER JOIN tblCourtType ct WITH (NOLOCK) " & vbCrLf &
    "    ON c.CourtTypeID=ct.CourtTypeID " & vbCrLf &
    "WHERE  " & vbCrLf &
    "  ct.CourtType IN ([CourtTypeCodes]) AND " & vbCrLf &
    "  ((cr.ReopenDate >= @fromDate AND cr.ReopenDate < @thruDate) OR " & vbCrLf &
    "  (cr.ReopenCloseDate >= @fromDate AND cr.ReopenCloseDate < @thruDate)) " & vbCrLf &
    " " & vbCrLf &
    "UNION ALL " & vbCrLf &
    " " & vbCrLf &
    "SELECT " & vbCrLf &
    " 0 AuditID,'tblCaseProcessAction' SourceTableName,CaseProcessActionID SourceTableID,'' ParentTableName,0 ParentTableID,'' [Action],'' OldXml,'' NewXml,1 OBTS,cpa.CreateDate  " & vbCrLf &
    "FROM " & vbCrLf &
    "  tblCase c WITH (NOLOCK)  " & vbCrLf &
    "  INNER JOIN tblCaseProcessAction cpa WITH (NOLOCK) " & vbCrLf &
    "    ON c.CaseID=cpa.CaseID " & vbCrLf &
    "  INNER JOIN tblCourtType ct WITH (NOLOCK) " & vbCrLf &
    "    ON c.CourtTypeID=ct.CourtTypeID " & vbCrLf &
    "WHERE  " & vbCrLf &
    "  ct.CourtType IN ([CourtTypeCodes]) AND " & vbCrLf &
    "  ((cpa.ArrestDate >= @fromDate AND cpa.ArrestDate < @thruDate))" & vbCrLf &
    "UNION ALL " & vbCrLf &
    " " & vbCrLf &
    "SELECT " & vbCrLf &
    " 0 AuditID,'tblCaseRearrest' SourceTableName,CaseRearrestID SourceTableID,'' ParentTableName,0 ParentTableID,'' [Action],'' OldXml,'' NewXml,1 OBTS,cra.CreateDate  " & vbCrLf &
    "FROM " & vbCrLf &
    "  tblCase c WITH (NOLOCK)  " & vbCrLf &
    "  INNER JOIN tblCaseRearrest cra WITH (NOLOCK) " & vbCrLf &
    "    ON c.CaseID=cra.CaseID " & vbCrLf &
    "  INNER JOIN tblCourtType ct WITH (NOLOCK) " & vbCrLf &
    "    ON c.CourtTypeID=ct.CourtTypeID " & vbCrLf &
    "WHERE  " & vbCrLf &
    "  ct.CourtType IN ([CourtTypeCodes]) AND " & vbCrLf &
    "  ((cra.RearrestDate >= @fromDate AND cra.RearrestDate < @thruDate))"

#End Region


#End Region

    ''' <summary>
    ''' The base class receives the connection string for its commands, and a copy is kept for
    ''' GetDataTable.
    ''' </summary>
    Public Sub New(ByVal connectionString As String)

        MyBase.New(connectionString)
        _connectionString = connectionString
    End Sub

    Public Function GetDataTable(ByVal queryText As String, caseChargeID As Int64) As DataTable
        Try
            Dim dt As New DataTable("OBTS")
            Dim da As New SqlClient.SqlDataAdapter(queryText, _connectionString)

            da.SelectCommand.Parameters.Add("@CaseChargeID", SqlDbType.Int).Value = caseChargeID
            da.Fill(dt)
            da.Dispose()

            Return dt
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function GetDataTable(ByVal queryText As String, caseChargeID As Int64, fromDate As Date, thruDate As Date) As DataTable
        Try
            Dim dt As New DataTable("OBTS")
            Dim da As New SqlClient.SqlDataAdapter(queryText, _connectionString)

            da.SelectCommand.Parameters.Add("@CaseChargeID", SqlDbType.Int).Value = caseChargeID
            da.SelectCommand.Parameters.Add("@FromDate", SqlDbType.DateTime).Value = fromDate.Date
            da.SelectCommand.Parameters.Add("@ThruDate", SqlDbType.DateTime).Value = thruDate.AddDays(1).Date
            da.Fill(dt)
            da.Dispose()

            Return dt
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Returns every tblOBTS row in key order. The Using blocks dispose the reader and command
    ''' after the return value has been built.
    ''' </summary>
    Public Function LoadList() As cOBTSs
        Try
            Using cmd As Database.DataCommand = NewSqlCommand(_loadOBTS)
                Using reader As Database.DataReader = cmd.ExecuteReader
                    Return DataReaderToOBTSs(reader)
                End Using
            End Using

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function LoadData(fromDate As Date, thruDate As Date, courtTypeCodes As String, loadAuditQuery As String) As Boolean
        Try
            Dim audit As cAudit

            Using cmd As Database.DataCommand = NewSqlCommand(loadAuditQuery.Replace("[CourtTypeCodes]", courtTypeCodes))
                cmd.NewParameter.DateTimeParameter("@fromDate", fromDate)
                ' Unlike GetDataTable, the bound dates are not cut to midnight, so a time on
                ' thruDate carries into the exclusive upper bound. For example, 15:30 becomes
                ' 15:30 on the next day.
                cmd.NewParameter.DateTimeParameter("@thruDate", thruDate.AddDays(1))
                Using reader As Database.DataReader = cmd.ExecuteReader()
                    ' The dispatched AddOBTSBy calls run their own commands and inserts while this
                    ' reader is still open.
                    While reader.Read()
                        ' Of the fields read into the object, only SourceTableName and
                        ' SourceTableID are used by the dispatch below.
                        audit = New cAudit
                        audit.AuditID = reader.ReadInt64("AuditID")
                        audit.SourceTableName = reader.ReadString("SourceTableName")
                        audit.ParentTableName = reader.ReadString("ParentTableName")
                        audit.SourceTableID = reader.ReadInt64("SourceTableID")
                        audit.ParentTableID = reader.ReadInt64("ParentTableID")
                        audit.Action = reader.ReadString("Action")
                        audit.OldXml = reader.ReadString("OldXml")
                        audit.NewXml = reader.ReadString("NewXml")
                        audit.Obts = reader.ReadBoolean("Obts")
                        audit.CreateDate = reader.ReadDateTime("CreateDate")

                        ' ToUpper makes the table-name match case-insensitive. A name with no Case
                        ' falls through, and that row adds nothing.
                        Select Case audit.SourceTableName.ToUpper
                            Case "TBLCASE" : AddOBTSByCaseID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASECHARGE" : AddOBTSByCaseChargeID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASEPARTY" : AddOBTSByCasePartyID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLPARTY" : AddOBTSByPartyID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASEPROCESSACTION" : AddOBTSByCaseProcessActionID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASEREOPEN" : AddOBTSByCaseReopenID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASEREARREST" : AddOBTSByCaseRearrestID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                        End Select
                    End While

                End Using
            End Using

            ' True is the only value returned; any failure reaches the caller as a rethrown
            ' exception.
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs two passes into tblOBTS: first logged audit entries, then rows derived from record
    ''' dates through _loadAuditByDates. A charge found by both passes produces the same key, and
    ''' CheckIfExists stops the second insert.
    ''' </summary>
    Public Function LoadData(fromDate As Date, thruDate As Date, courtTypeCodes As String) As Boolean
        Try
            Dim audit As cAudit

            ' The audit pass binds @fromDate and @thruDate while the query text spells them
            ' @FromDate and @ThruDate.
            Using cmd As Database.DataCommand = NewSqlCommand(_loadAudit)
                cmd.NewParameter.DateTimeParameter("@fromDate", fromDate)
                cmd.NewParameter.DateTimeParameter("@thruDate", thruDate.AddDays(1))
                Using reader As Database.DataReader = cmd.ExecuteReader()
                    While reader.Read()
                        audit = New cAudit
                        audit.AuditID = reader.ReadInt64("AuditID")
                        audit.SourceTableName = reader.ReadString("SourceTableName")
                        audit.ParentTableName = reader.ReadString("ParentTableName")
                        audit.SourceTableID = reader.ReadInt64("SourceTableID")
                        audit.ParentTableID = reader.ReadInt64("ParentTableID")
                        audit.Action = reader.ReadString("Action")
                        audit.OldXml = reader.ReadString("OldXml")
                        audit.NewXml = reader.ReadString("NewXml")
                        audit.Obts = reader.ReadBoolean("Obts")
                        audit.CreateDate = reader.ReadDateTime("CreateDate")

                        Select Case audit.SourceTableName.ToUpper
                            Case "TBLCASE" : AddOBTSByCaseID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASECHARGE" : AddOBTSByCaseChargeID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASEPARTY" : AddOBTSByCasePartyID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLPARTY" : AddOBTSByPartyID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASEPROCESSACTION" : AddOBTSByCaseProcessActionID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASEREOPEN" : AddOBTSByCaseReopenID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASEREARREST" : AddOBTSByCaseRearrestID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                        End Select
                    End While

                End Using
            End Using

            ' Second pass, using the date-derived rows. Here the court type token is filled before
            ' the query runs, as well as in each dispatched lookup.
            Using cmd As Database.DataCommand = NewSqlCommand(_loadAuditByDates.Replace("[CourtTypeCodes]", courtTypeCodes))
                cmd.NewParameter.DateTimeParameter("@fromDate", fromDate)
                ' Same exclusive upper bound as the first pass: one day past thruDate, with
                ' thruDate's time kept.
                cmd.NewParameter.DateTimeParameter("@thruDate", thruDate.AddDays(1))
                Using reader As Database.DataReader = cmd.ExecuteReader()
                    While reader.Read()
                        audit = New cAudit
                        audit.AuditID = reader.ReadInt64("AuditID")
                        audit.SourceTableName = reader.ReadString("SourceTableName")
                        audit.ParentTableName = reader.ReadString("ParentTableName")
                        audit.SourceTableID = reader.ReadInt64("SourceTableID")
                        audit.ParentTableID = reader.ReadInt64("ParentTableID")
                        audit.Action = reader.ReadString("Action")
                        audit.OldXml = reader.ReadString("OldXml")
                        audit.NewXml = reader.ReadString("NewXml")
                        audit.Obts = reader.ReadBoolean("Obts")
                        audit.CreateDate = reader.ReadDateTime("CreateDate")

                        Select Case audit.SourceTableName.ToUpper
                            Case "TBLCASE" : AddOBTSByCaseID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASECHARGE" : AddOBTSByCaseChargeID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASEPARTY" : AddOBTSByCasePartyID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLPARTY" : AddOBTSByPartyID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASEPROCESSACTION" : AddOBTSByCaseProcessActionID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASEREOPEN" : AddOBTSByCaseReopenID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                            Case "TBLCASEREARREST" : AddOBTSByCaseRearrestID(audit.SourceTableID, fromDate, thruDate, courtTypeCodes)
                        End Select
                    End While

                End Using
            End Using

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Appends the court-filled _andCondition to the case lookup, binds the case ID and the window,
    ''' and inserts a key for each returned charge that is not already stored. The same cOBTS object
    ''' is refilled for every row; AddOBTS reads its two fields at once, so each row's values are
    ''' sent before the next overwrite.
    ''' </summary>
    Private Function AddOBTSByCaseID(caseID As Int64, fromDate As Date, thruDate As Date, courtTypeCodes As String) As Boolean
        Try
            Dim obts As cOBTS

            Using cmd As Database.DataCommand = NewSqlCommand(_queryGetCaseChargeIDByCaseID & _andCondition.Replace("[CourtTypeCodes]", courtTypeCodes))
                cmd.NewParameter.Int64Parameter("@caseID", caseID)
                cmd.NewParameter.DateTimeParameter("@fromDate", fromDate)
                cmd.NewParameter.DateTimeParameter("@thruDate", thruDate.AddDays(1))
                Using reader As Database.DataReader = cmd.ExecuteReader()
                    obts = New cOBTS

                    While reader.Read()
                        obts.CaseChargeID = reader.ReadInt64("CaseChargeID")
                        ' The key is the case number padded with spaces to 20 characters, followed
                        ' by the charge ID zero-padded to 15 digits. For example, case number
                        ' ABC123 and charge 4521 give ABC123 plus 14 spaces, then 000000000004521,
                        ' 35 characters in all. Neither pad truncates, so longer values make a
                        ' longer key.
                        obts.RecordKey = reader.ReadString("UniformCaseNumber").PadRight(20) & reader.ReadInt64("CaseChargeID").ToString.PadLeft(15, "0"c)

                        ' The key is checked before every insert, so a charge returned twice,
                        ' whether in one result or across calls, is stored once, because the
                        ' earlier insert is already visible to the check.
                        If Not CheckIfExists(obts.RecordKey) Then
                            AddOBTS(obts)
                        End If
                    End While
                End Using
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Single-charge variant: the appended window and court type test decide whether that charge
    ''' gets a key, and at most one insert happens per matching row.
    ''' </summary>
    Private Function AddOBTSByCaseChargeID(caseChargeID As Int64, fromDate As Date, thruDate As Date, courtTypeCodes As String) As Boolean
        Try
            Dim obts As cOBTS

            Using cmd As Database.DataCommand = NewSqlCommand(_queryGetCaseChargeIDByCaseChargeID & _andCondition.Replace("[CourtTypeCodes]", courtTypeCodes))
                cmd.NewParameter.Int64Parameter("@caseChargeID", caseChargeID)
                cmd.NewParameter.DateTimeParameter("@fromDate", fromDate)
                cmd.NewParameter.DateTimeParameter("@thruDate", thruDate.AddDays(1))
                Using reader As Database.DataReader = cmd.ExecuteReader()
                    obts = New cOBTS

                    While reader.Read()
                        obts.CaseChargeID = reader.ReadInt64("CaseChargeID")
                        ' Same 20-character case number plus 15-digit charge ID key as in
                        ' AddOBTSByCaseID.
                        obts.RecordKey = reader.ReadString("UniformCaseNumber").PadRight(20) & reader.ReadInt64("CaseChargeID").ToString.PadLeft(15, "0"c)

                        If Not CheckIfExists(obts.RecordKey) Then
                            AddOBTS(obts)
                        End If
                    End While
                End Using

            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Adds keys for all charges of the case holding this case party, subject to the party filters
    ''' in the lookup and the shared window and court type test.
    ''' </summary>
    Private Function AddOBTSByCasePartyID(casePartyID As Int64, fromDate As Date, thruDate As Date, courtTypeCodes As String) As Boolean
        Try
            Dim obts As cOBTS

            Using cmd As Database.DataCommand = NewSqlCommand(_queryGetCaseChargeIDByCaseParty & _andCondition.Replace("[CourtTypeCodes]", courtTypeCodes))
                cmd.NewParameter.Int64Parameter("@casePartyID", casePartyID)
                cmd.NewParameter.DateTimeParameter("@fromDate", fromDate)
                cmd.NewParameter.DateTimeParameter("@thruDate", thruDate.AddDays(1))
                Using reader As Database.DataReader = cmd.ExecuteReader()
                    obts = New cOBTS

                    While reader.Read()
                        obts.CaseChargeID = reader.ReadInt64("CaseChargeID")
                        ' Same 20-character case number plus 15-digit charge ID key as in
                        ' AddOBTSByCaseID.
                        obts.RecordKey = reader.ReadString("UniformCaseNumber").PadRight(20) & reader.ReadInt64("CaseChargeID").ToString.PadLeft(15, "0"c)

                        If Not CheckIfExists(obts.RecordKey) Then
                            AddOBTS(obts)
                        End If
                    End While
                End Using

            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Adds keys for charges across every case where the party qualifies. A party in many cases can
    ''' therefore add many rows in one call.
    ''' </summary>
    Private Function AddOBTSByPartyID(partyID As Int64, fromDate As Date, thruDate As Date, courtTypeCodes As String) As Boolean
        Try
            Dim obts As cOBTS

            Using cmd As Database.DataCommand = NewSqlCommand(_queryGetCaseChargeIDByParty & _andCondition.Replace("[CourtTypeCodes]", courtTypeCodes))
                cmd.NewParameter.Int64Parameter("@partyID", partyID)
                cmd.NewParameter.DateTimeParameter("@fromDate", fromDate)
                cmd.NewParameter.DateTimeParameter("@thruDate", thruDate.AddDays(1))
                Using reader As Database.DataReader = cmd.ExecuteReader()
                    obts = New cOBTS

                    While reader.Read()
                        obts.CaseChargeID = reader.ReadInt64("CaseChargeID")
                        ' Same 20-character case number plus 15-digit charge ID key as in
                        ' AddOBTSByCaseID.
                        obts.RecordKey = reader.ReadString("UniformCaseNumber").PadRight(20) & reader.ReadInt64("CaseChargeID").ToString.PadLeft(15, "0"c)

                        If Not CheckIfExists(obts.RecordKey) Then
                            AddOBTS(obts)
                        End If
                    End While
                End Using

            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Pairs the process action lookup with the condition that also accepts the action's own create
    ''' and modify dates. A charge can therefore qualify through the action's dates even when none
    ''' of its own dates fall in the window.
    ''' </summary>
    Private Function AddOBTSByCaseProcessActionID(caseProcessActionID As Int64, fromDate As Date, thruDate As Date, courtTypeCodes As String) As Boolean
        Try
            Dim obts As cOBTS

            Using cmd As Database.DataCommand = NewSqlCommand(_queryGetCaseChargeIDByCaseProcessAction & _andConditionCaseProcessAction.Replace("[CourtTypeCodes]", courtTypeCodes))
                cmd.NewParameter.Int64Parameter("@caseProcessActionID", caseProcessActionID)
                cmd.NewParameter.DateTimeParameter("@fromDate", fromDate)
                cmd.NewParameter.DateTimeParameter("@thruDate", thruDate.AddDays(1))
                Using reader As Database.DataReader = cmd.ExecuteReader()
                    obts = New cOBTS

                    While reader.Read()
                        obts.CaseChargeID = reader.ReadInt64("CaseChargeID")
                        ' Same 20-character case number plus 15-digit charge ID key as in
                        ' AddOBTSByCaseID.
                        obts.RecordKey = reader.ReadString("UniformCaseNumber").PadRight(20) & reader.ReadInt64("CaseChargeID").ToString.PadLeft(15, "0"c)

                        If Not CheckIfExists(obts.RecordKey) Then
                            AddOBTS(obts)
                        End If
                    End While
                End Using

            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Pairs the reopen lookup with the condition that adds the reopen's dates, so a charge linked
    ''' to a reopen inside the window qualifies even if the charge's own dates fall outside it.
    ''' </summary>
    Private Function AddOBTSByCaseReopenID(caseReopenID As Int64, fromDate As Date, thruDate As Date, courtTypeCodes As String) As Boolean
        Try
            Dim obts As cOBTS

            Using cmd As Database.DataCommand = NewSqlCommand(_queryGetCaseChargeIDByCaseReopen & _andConditionCaseReopen.Replace("[CourtTypeCodes]", courtTypeCodes))
                cmd.NewParameter.Int64Parameter("@caseReopenID", caseReopenID)
                cmd.NewParameter.DateTimeParameter("@fromDate", fromDate)
                cmd.NewParameter.DateTimeParameter("@thruDate", thruDate.AddDays(1))
                Using reader As Database.DataReader = cmd.ExecuteReader()
                    obts = New cOBTS

                    While reader.Read()
                        obts.CaseChargeID = reader.ReadInt64("CaseChargeID")
                        ' Same 20-character case number plus 15-digit charge ID key as in
                        ' AddOBTSByCaseID.
                        obts.RecordKey = reader.ReadString("UniformCaseNumber").PadRight(20) & reader.ReadInt64("CaseChargeID").ToString.PadLeft(15, "0"c)

                        If Not CheckIfExists(obts.RecordKey) Then
                            AddOBTS(obts)
                        End If
                    End While
                End Using

            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Pairs the rearrest lookup with the condition that adds RearrestDate. Only charges linked,
    ''' through the rearrest's reopen, to a rearrest with a date are considered.
    ''' </summary>
    Private Function AddOBTSByCaseRearrestID(caseRearrestID As Int64, fromDate As Date, thruDate As Date, courtTypeCodes As String) As Boolean
        Try
            Dim obts As cOBTS

            Using cmd As Database.DataCommand = NewSqlCommand(_queryGetCaseChargeIDByCaseRearrest & _andConditionCaseRearrest.Replace("[CourtTypeCodes]", courtTypeCodes))
                cmd.NewParameter.Int64Parameter("@caseRearrestID", caseRearrestID)
                cmd.NewParameter.DateTimeParameter("@fromDate", fromDate)
                cmd.NewParameter.DateTimeParameter("@thruDate", thruDate.AddDays(1))
                Using reader As Database.DataReader = cmd.ExecuteReader()
                    obts = New cOBTS

                    While reader.Read()
                        obts.CaseChargeID = reader.ReadInt64("CaseChargeID")
                        ' Same 20-character case number plus 15-digit charge ID key as in
                        ' AddOBTSByCaseID.
                        obts.RecordKey = reader.ReadString("UniformCaseNumber").PadRight(20) & reader.ReadInt64("CaseChargeID").ToString.PadLeft(15, "0"c)

                        If Not CheckIfExists(obts.RecordKey) Then
                            AddOBTS(obts)
                        End If
                    End While
                End Using

            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row from the object's CaseChargeID and RecordKey and returns whatever
    ''' ExecuteScalarInt64 yields for this statement. It does no duplicate check itself; the
    ''' AddOBTSBy methods call CheckIfExists first.
    ''' </summary>
    Public Function AddOBTS(tobts As cOBTS) As Int64
        Try
            Using cmd As Database.DataCommand = NewSqlCommand(_addOBTS)
                cmd.NewParameter.Int64Parameter("@caseChargeID", tobts.CaseChargeID)
                cmd.NewParameter.StringParameter("@recordKey", tobts.RecordKey)

                Return cmd.ExecuteScalarInt64
            End Using

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same insert from raw values. Callers must build recordKey in the same padded format, or
    ''' CheckIfExists and the sort order in LoadList will not line up with keys made inside this
    ''' class.
    ''' </summary>
    Public Function AddOBTS(caseChargeID As Int64, recordKey As String) As Int64
        Try
            Using cmd As Database.DataCommand = NewSqlCommand(_addOBTS)
                cmd.NewParameter.Int64Parameter("@caseChargeID", caseChargeID)
                cmd.NewParameter.StringParameter("@recordKey", recordKey)

                Return cmd.ExecuteScalarInt64
            End Using

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Consumes every remaining row but keeps only the last one read. It returns Nothing when the
    ''' reader has no rows.
    ''' </summary>
    Private Function DataReaderToOBTS(reader As Database.DataReader) As cOBTS
        Try
            Dim tobts As cOBTS = Nothing

            While reader.Read()
                tobts = New cOBTS
                tobts.OBTSID = reader.ReadInt64("OBTSID")
                tobts.CaseChargeID = reader.ReadInt64("CaseChargeID")
                tobts.RecordKey = reader.ReadString("RecordKey")
                tobts.CreateDate = reader.ReadDateTime("CreateDate")
            End While

            Return tobts
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds one new cOBTS per row and keeps reader order, so LoadList's list stays sorted by
    ''' RecordKey. An empty reader gives an empty list, not Nothing.
    ''' </summary>
    Private Function DataReaderToOBTSs(reader As Database.DataReader) As cOBTSs
        Dim list As cOBTSs = New cOBTSs
        Dim item As cOBTS = Nothing

        Try
            While reader.Read()
                item = New cOBTS
                item.OBTSID = reader.ReadInt64("OBTSID")
                item.CaseChargeID = reader.ReadInt64("CaseChargeID")
                item.RecordKey = reader.ReadString("RecordKey")
                item.CreateDate = reader.ReadDateTime("CreateDate")
                list.Add(item)
            End While

            Return list
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Used before every insert made by the AddOBTSBy methods. Each call is a separate round trip
    ''' comparing the exact key string.
    ''' </summary>
    Public Function CheckIfExists(recordKey As String) As Boolean
        Try
            Using cmd = NewSqlCommand(_checkIfOBTSExists)
                cmd.NewParameter.StringParameter("@recordKey", recordKey)
                Return (cmd.ExecuteScalarInt64() <> 0)
            End Using

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Empties tblOBTS and returns True; any failure is rethrown instead of returning False.
    ''' </summary>
    Public Function ClearOBTS() As Boolean
        Try
            Using cmd As Database.DataCommand = NewSqlCommand(_truncateOBTS)
                cmd.ExecuteNonQuery()

                Return True
            End Using

        Catch ex As Exception
            Throw
        End Try
    End Function


End Class
