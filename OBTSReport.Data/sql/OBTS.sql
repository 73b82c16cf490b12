-- OBTS report database: the tables and columns that the SQL of the program names, and the rows it needs to run.
CREATE TABLE tblSetting (
  SettingID BIGINT IDENTITY(1,1) PRIMARY KEY,
  SettingGroup NVARCHAR(50) NOT NULL,
  SettingKey NVARCHAR(50) NOT NULL,
  SettingValue NVARCHAR(255) NULL
);
CREATE TABLE tblQuery (
  QueryID INT IDENTITY(1,1) PRIMARY KEY,
  QueryKey NVARCHAR(50) NOT NULL,
  Description NVARCHAR(100) NULL,
  LongDescription NVARCHAR(255) NULL,
  QueryType NVARCHAR(20) NOT NULL,
  QueryText NVARCHAR(MAX) NULL
);
CREATE TABLE tblAudit (
  AuditID BIGINT IDENTITY(1,1) PRIMARY KEY,
  SourceTableName NVARCHAR(50) NOT NULL,
  SourceTableID BIGINT NOT NULL,
  ParentTableName NVARCHAR(50) NULL,
  ParentTableID BIGINT NOT NULL DEFAULT 0,
  [Action] NVARCHAR(10) NULL,
  OldXml NVARCHAR(MAX) NULL,
  NewXml NVARCHAR(MAX) NULL,
  OBTS BIT NOT NULL DEFAULT 0,
  CreateDate DATETIME NOT NULL DEFAULT GETDATE()
);
CREATE TABLE tblOBTS (
  OBTSID BIGINT IDENTITY(1,1) PRIMARY KEY,
  CaseChargeID BIGINT NOT NULL,
  RecordKey NVARCHAR(50) NOT NULL,
  CreateDate DATETIME NOT NULL DEFAULT GETDATE()
);
CREATE TABLE tblOBTSPreValidate (
  OBTSPreValidateID BIGINT IDENTITY(1,1) PRIMARY KEY,
  CaseID BIGINT NOT NULL,
  SequenceNumber INT NOT NULL,
  OBTSErrors NVARCHAR(MAX) NULL,
  OBTSHasErrors BIT NOT NULL DEFAULT 1,
  CreateByUserID BIGINT NOT NULL,
  CreateDate DATETIME NOT NULL,
  ModifyByUserID BIGINT NOT NULL,
  ModifyDate DATETIME NOT NULL
);
CREATE TABLE tblExportReport (
  ExportReportID BIGINT IDENTITY(1,1) PRIMARY KEY,
  ExportRunDate DATETIME NOT NULL,
  ExportType NVARCHAR(50) NOT NULL,
  ExportFromDate DATETIME NOT NULL,
  ExportThruDate DATETIME NOT NULL,
  CreateByUserID BIGINT NOT NULL,
  CreateDate DATETIME NOT NULL
);
CREATE TABLE tblCourtType (
  CourtTypeID BIGINT IDENTITY(1,1) PRIMARY KEY,
  CourtType NVARCHAR(10) NOT NULL,
  CourtDesignator NVARCHAR(1) NULL
);
CREATE TABLE tblCase (
  CaseID BIGINT IDENTITY(1,1) PRIMARY KEY,
  CaseNumber NVARCHAR(30) NOT NULL,
  UniformCaseNumber NVARCHAR(30) NOT NULL,
  CourtTypeID BIGINT NOT NULL,
  CaseOpenDate DATETIME NULL,
  CaseCloseDate DATETIME NULL,
  ReopenDate DATETIME NULL,
  ReopenCloseDate DATETIME NULL,
  JudgeName NVARCHAR(50) NULL,
  DefendantAttorneyName NVARCHAR(50) NULL,
  PlaintiffAttorneyName NVARCHAR(50) NULL,
  AppealDate DATETIME NULL,
  CreateDate DATETIME NOT NULL DEFAULT GETDATE(),
  ModifyDate DATETIME NULL
);
CREATE TABLE tblParty (
  PartyID BIGINT IDENTITY(1,1) PRIMARY KEY,
  FullName NVARCHAR(60) NULL,
  Gender NVARCHAR(1) NULL,
  Race NVARCHAR(1) NULL,
  DOB DATETIME NULL,
  SSN NVARCHAR(11) NULL,
  StateIDNumber NVARCHAR(10) NULL,
  FBINumber NVARCHAR(10) NULL,
  MergedToPartyID BIGINT NOT NULL DEFAULT 0,
  Active BIT NOT NULL DEFAULT 1,
  CreateDate DATETIME NOT NULL DEFAULT GETDATE()
);
CREATE TABLE tblCasePartyType (
  CasePartyTypeID BIGINT IDENTITY(1,1) PRIMARY KEY,
  CourtTypeID BIGINT NOT NULL,
  CasePartyType NVARCHAR(10) NOT NULL,
  SpecialUseCode INT NOT NULL DEFAULT 0
);
CREATE TABLE tblCaseParty (
  CasePartyID BIGINT IDENTITY(1,1) PRIMARY KEY,
  CaseID BIGINT NOT NULL,
  PartyID BIGINT NOT NULL,
  CasePartyType NVARCHAR(10) NOT NULL,
  CreateDate DATETIME NOT NULL DEFAULT GETDATE()
);
CREATE TABLE tblCaseProcessAction (
  CaseProcessActionID BIGINT IDENTITY(1,1) PRIMARY KEY,
  CaseID BIGINT NOT NULL,
  OBTSNumber NVARCHAR(10) NULL,
  ArrestName NVARCHAR(60) NULL,
  ArrestingCaseNumber NVARCHAR(20) NULL,
  ORINumber NVARCHAR(9) NULL,
  ArrestDate DATETIME NULL,
  CreateDate DATETIME NOT NULL DEFAULT GETDATE(),
  ModifyDate DATETIME NULL
);
CREATE TABLE tblCaseCharge (
  CaseChargeID BIGINT IDENTITY(1,1) PRIMARY KEY,
  CaseID BIGINT NOT NULL,
  CaseProcessActionID BIGINT NULL,
  SequenceNumber INT NOT NULL,
  OffenseDate DATETIME NULL,
  ArrestDate DATETIME NULL,
  ClerkClockInDate DATETIME NULL,
  CapiasDate DATETIME NULL,
  BondHearingDate DATETIME NULL,
  AdversaryPrelimHearingDate DATETIME NULL,
  InitialChargeStatus NVARCHAR(1) NULL,
  InitialChargeLevel NVARCHAR(1) NULL,
  InitialChargeDegree NVARCHAR(1) NULL,
  InitialGeneralOffenseCharacter NVARCHAR(1) NULL,
  InitialStatuteChapter NVARCHAR(10) NULL,
  InitialStatuteSection NVARCHAR(10) NULL,
  InitialStatuteSubSection NVARCHAR(10) NULL,
  InitialOffenseActivity NVARCHAR(1) NULL,
  InitialChargeCode NVARCHAR(4) NULL,
  InitialStatuteDescription NVARCHAR(100) NULL,
  ProsecutorChargeStatus NVARCHAR(1) NULL,
  ProsecutorChargeLevel NVARCHAR(1) NULL,
  ProsecutorChargeDegree NVARCHAR(1) NULL,
  ProsecutorGeneralOffenseCharacter NVARCHAR(1) NULL,
  ProsecutorStatuteChapter NVARCHAR(10) NULL,
  ProsecutorStatuteSection NVARCHAR(10) NULL,
  ProsecutorStatuteSubSection NVARCHAR(10) NULL,
  ProsecutorOffenseActivity NVARCHAR(1) NULL,
  ProsecutorChargeCode NVARCHAR(4) NULL,
  ProsecutorStatuteDescription NVARCHAR(100) NULL,
  ProsecutorFileDate DATETIME NULL,
  ProsecutorFinalDecisionDate DATETIME NULL,
  ProsecutorFinalAction NVARCHAR(1) NULL,
  TypeOfCounsel NVARCHAR(1) NULL,
  CourtChargeStatus NVARCHAR(1) NULL,
  CourtChargeLevel NVARCHAR(1) NULL,
  CourtChargeDegree NVARCHAR(1) NULL,
  CourtGeneralOffenseCharacter NVARCHAR(1) NULL,
  CourtStatuteChapter NVARCHAR(10) NULL,
  CourtStatuteSection NVARCHAR(10) NULL,
  CourtStatuteSubSection NVARCHAR(10) NULL,
  CourtOffenseActivity NVARCHAR(1) NULL,
  CourtChargeCode NVARCHAR(4) NULL,
  CourtStatuteDescription NVARCHAR(100) NULL,
  CourtDecisionDate DATETIME NULL,
  CourtActionTaken NVARCHAR(1) NULL,
  TrialType NVARCHAR(1) NULL,
  CourtFinalPlea NVARCHAR(1) NULL,
  SentenceImposedDate DATETIME NULL,
  SentenceEffectiveDate DATETIME NULL,
  SentenceStatus NVARCHAR(1) NULL,
  OBTSMinConfinementYears DECIMAL(9,2) NOT NULL DEFAULT 0,
  OBTSMinConfinementMonths DECIMAL(9,2) NOT NULL DEFAULT 0,
  OBTSMinConfinementDays DECIMAL(9,2) NOT NULL DEFAULT 0,
  OBTSMaxConfinementLengthCode NVARCHAR(15) NULL,
  OBTSMaxConfinementYears DECIMAL(9,2) NOT NULL DEFAULT 0,
  OBTSMaxConfinementMonths DECIMAL(9,2) NOT NULL DEFAULT 0,
  OBTSMaxConfinementDays DECIMAL(9,2) NOT NULL DEFAULT 0,
  ConfinementTypeCode NVARCHAR(1) NULL,
  OBTSSuspendConfinementYears DECIMAL(9,2) NOT NULL DEFAULT 0,
  OBTSSuspendConfinementMonths DECIMAL(9,2) NOT NULL DEFAULT 0,
  OBTSSuspendConfinementDays DECIMAL(9,2) NOT NULL DEFAULT 0,
  OBTSCreditTimeServedHours DECIMAL(9,2) NOT NULL DEFAULT 0,
  OBTSProbLengthCode NVARCHAR(15) NULL,
  OBTSProbationLengthYears DECIMAL(9,2) NOT NULL DEFAULT 0,
  OBTSProbationLengthMonths DECIMAL(9,2) NOT NULL DEFAULT 0,
  OBTSProbationLengthDays DECIMAL(9,2) NOT NULL DEFAULT 0,
  OBTSCommCtrlLengthCode NVARCHAR(15) NULL,
  OBTSCommunityControlYears DECIMAL(9,2) NOT NULL DEFAULT 0,
  OBTSCommunityControlMonths DECIMAL(9,2) NOT NULL DEFAULT 0,
  OBTSCommunityControlDays DECIMAL(9,2) NOT NULL DEFAULT 0,
  DateSupervisionCompleted DATETIME NULL,
  FineAmount DECIMAL(12,2) NOT NULL DEFAULT 0,
  CourtCostAmount DECIMAL(12,2) NOT NULL DEFAULT 0,
  RestitutionAmount DECIMAL(12,2) NOT NULL DEFAULT 0,
  SentenceProvision1 NVARCHAR(1) NULL,
  SentenceProvision2 NVARCHAR(1) NULL,
  SentenceProvision3 NVARCHAR(1) NULL,
  SentenceProvision4 NVARCHAR(1) NULL,
  SentenceProvision5 NVARCHAR(1) NULL,
  SpecialSentenceProvision1 NVARCHAR(1) NULL,
  SpecialSentenceProvision2 NVARCHAR(1) NULL,
  SpecialSentenceProvision3 NVARCHAR(1) NULL,
  SpecialSentenceProvision4 NVARCHAR(1) NULL,
  SpecialSentenceProvision5 NVARCHAR(1) NULL,
  SpecialSentenceProvision6 NVARCHAR(1) NULL,
  SpecialSentenceProvision7 NVARCHAR(1) NULL,
  CreateDate DATETIME NOT NULL DEFAULT GETDATE(),
  ModifyDate DATETIME NULL
);
CREATE TABLE tblCaseReopen (
  CaseReopenID BIGINT IDENTITY(1,1) PRIMARY KEY,
  CaseID BIGINT NOT NULL,
  ReopenDate DATETIME NULL,
  ReopenCloseDate DATETIME NULL,
  ReopenReason NVARCHAR(1) NULL,
  CreateDate DATETIME NOT NULL DEFAULT GETDATE()
);
CREATE TABLE tblCaseReopenCaseCharge (
  CaseReopenCaseChargeID BIGINT IDENTITY(1,1) PRIMARY KEY,
  CaseReopenID BIGINT NOT NULL,
  CaseChargeID BIGINT NOT NULL
);
CREATE TABLE tblCaseRearrest (
  CaseRearrestID BIGINT IDENTITY(1,1) PRIMARY KEY,
  CaseID BIGINT NOT NULL,
  CaseReopenID BIGINT NOT NULL,
  RearrestDate DATETIME NULL,
  CreateDate DATETIME NOT NULL DEFAULT GETDATE()
);

INSERT INTO tblSetting (SettingGroup, SettingKey, SettingValue) VALUES ('OBTSReport', 'CountyCode', '03');
INSERT INTO tblSetting (SettingGroup, SettingKey, SettingValue) VALUES ('OBTSReport', 'ContributorORI', 'FL0030000');
INSERT INTO tblSetting (SettingGroup, SettingKey, SettingValue) VALUES ('OBTSReport', 'DefaultExportPath', '/tmp/');
INSERT INTO tblSetting (SettingGroup, SettingKey, SettingValue) VALUES ('OBTSReport', 'DefaultExportPathOBTS', '/tmp/');

-- The OBTS export: one row for @CaseChargeID, with a reopen (and its rearrest) dated from @FromDate to before @ThruDate.
INSERT INTO tblQuery (QueryKey, Description, LongDescription, QueryType, QueryText) VALUES ('OBTS.2.0', 'OBTS', 'OBTS report 2.0, one line per court charge', 'Export',
'SELECT ''A'' AS MessageType, cpa.OBTSNumber, c.CaseNumber, c.UniformCaseNumber,
 CAST(cc.SequenceNumber AS NVARCHAR(3)) AS InitialSequenceNumber, cc.ModifyDate AS DateRecordUpdated, ct.CourtDesignator,
 p.FullName AS DefendantName, cpa.ArrestName, p.Gender, p.Race, p.DOB, p.SSN, cpa.ArrestingCaseNumber, p.StateIDNumber, p.FBINumber,
 cpa.ORINumber, cc.ArrestDate, cc.OffenseDate, cc.OffenseDate AS MaxOffenseDate, cc.ClerkClockInDate, cc.CapiasDate, cra.RearrestDate,
 cc.InitialChargeStatus, cc.InitialChargeLevel, cc.InitialChargeDegree, cc.InitialGeneralOffenseCharacter,
 cc.InitialStatuteChapter, cc.InitialStatuteSection, cc.InitialStatuteSubSection, cc.InitialOffenseActivity, cc.InitialChargeCode,
 cc.InitialStatuteDescription, cc.BondHearingDate, cc.AdversaryPrelimHearingDate,
 cc.ProsecutorChargeStatus, cc.ProsecutorChargeLevel, cc.ProsecutorChargeDegree, cc.ProsecutorGeneralOffenseCharacter,
 cc.ProsecutorStatuteChapter, cc.ProsecutorStatuteSection, cc.ProsecutorStatuteSubSection, cc.ProsecutorOffenseActivity,
 cc.ProsecutorChargeCode, cc.ProsecutorStatuteDescription, cc.ProsecutorFileDate, cc.ProsecutorFinalDecisionDate,
 cc.ProsecutorFinalAction, cc.TypeOfCounsel,
 cc.CourtChargeStatus, cc.CourtChargeLevel, cc.CourtChargeDegree, cc.CourtGeneralOffenseCharacter,
 cc.CourtStatuteChapter, cc.CourtStatuteSection, cc.CourtStatuteSubSection, cc.CourtOffenseActivity, cc.CourtChargeCode,
 cc.CourtStatuteDescription, cc.CourtDecisionDate, cc.CourtActionTaken, c.DefendantAttorneyName, c.PlaintiffAttorneyName,
 cc.TrialType, cc.CourtFinalPlea, cc.SentenceImposedDate, cc.SentenceEffectiveDate, c.JudgeName, cc.SentenceStatus,
 c.CaseNumber AS CourtDocketNumber,
 cc.OBTSMinConfinementYears, cc.OBTSMinConfinementMonths, cc.OBTSMinConfinementDays, cc.OBTSMaxConfinementLengthCode,
 cc.OBTSMaxConfinementYears, cc.OBTSMaxConfinementMonths, cc.OBTSMaxConfinementDays, cc.ConfinementTypeCode,
 cc.OBTSSuspendConfinementYears, cc.OBTSSuspendConfinementMonths, cc.OBTSSuspendConfinementDays, cc.OBTSCreditTimeServedHours,
 cc.OBTSProbLengthCode, cc.OBTSProbationLengthYears, cc.OBTSProbationLengthMonths, cc.OBTSProbationLengthDays,
 cc.OBTSCommCtrlLengthCode, cc.OBTSCommunityControlYears, cc.OBTSCommunityControlMonths, cc.OBTSCommunityControlDays,
 cc.DateSupervisionCompleted, cc.FineAmount, cc.CourtCostAmount, cc.RestitutionAmount,
 cc.SentenceProvision1, cc.SentenceProvision2, cc.SentenceProvision3, cc.SentenceProvision4, cc.SentenceProvision5,
 cc.SpecialSentenceProvision1, cc.SpecialSentenceProvision2, cc.SpecialSentenceProvision3, cc.SpecialSentenceProvision4,
 cc.SpecialSentenceProvision5, cc.SpecialSentenceProvision6, cc.SpecialSentenceProvision7,
 cro.ReopenDate AS ReOpenDate, cro.ReopenReason AS ReOpenReason, cro.ReopenCloseDate AS ReOpenChargeClosedDate, c.AppealDate
FROM tblCaseCharge cc
 INNER JOIN tblCase c ON c.CaseID = cc.CaseID
 INNER JOIN tblCourtType ct ON ct.CourtTypeID = c.CourtTypeID
 LEFT JOIN tblCaseProcessAction cpa ON cpa.CaseProcessActionID = cc.CaseProcessActionID
 LEFT JOIN tblCaseParty cp ON cp.CaseID = c.CaseID AND cp.CasePartyType IN
   (SELECT cpt.CasePartyType FROM tblCasePartyType cpt WHERE cpt.CourtTypeID = c.CourtTypeID AND cpt.SpecialUseCode = 1)
 LEFT JOIN tblParty p ON p.PartyID = cp.PartyID AND p.Active = 1 AND p.MergedToPartyID = 0
 LEFT JOIN tblCaseReopenCaseCharge crocc ON crocc.CaseChargeID = cc.CaseChargeID AND crocc.CaseReopenID IN
   (SELECT r.CaseReopenID FROM tblCaseReopen r WHERE r.ReopenDate >= @FromDate AND r.ReopenDate < @ThruDate)
 LEFT JOIN tblCaseReopen cro ON cro.CaseReopenID = crocc.CaseReopenID
 LEFT JOIN tblCaseRearrest cra ON cra.CaseReopenID = cro.CaseReopenID
WHERE cc.CaseChargeID = @CaseChargeID');
