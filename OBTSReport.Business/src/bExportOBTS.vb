' Exports OBTS case-charge data for a date range to a pipe-delimited text file, one header line
' followed by one record per row returned by the report query. ExportData runs a fixed sequence:
' it loads the report definition, optionally loads source data, opens a log, fills tOBTSs with the
' cases, writes the header, then runs the query once for each case and writes each returned row.
' Progress and failures reach callers through the four events declared at the end of the class, as
' well as through the Boolean result. A separate DataRow-based path, FormatOBTSRecord with its six
' section methods, builds a record field by field using placeholder values, cleaning helpers and
' length limits. Both paths hand the finished line to the writer through msRecord.
Imports System.Text
Imports System.Configuration
Imports System.Data.SqlClient
Imports Dapper
Imports System.Text.RegularExpressions

''' <summary>
''' Shares class-level state with its other methods instead of passing it as arguments: the export
''' dates, county and court type codes, file path, skip-load flag, the query (tQuery,
''' sQueryDescription), the writer sw, msRecord and the counter iReadTotal.
''' </summary>
Public Class bExportOBTS
    Inherits bExport

    ''' <summary>
    ''' Holds the cases to export. It stays Nothing until LoadExportReportList runs, and ExportData
    ''' reads its Count and loops over it, so that call must come first.
    ''' </summary>
    Private tOBTSs As OBTSReport.Core.cOBTSs = Nothing
    Private Const OBTSCountyCode As String = "03"
    Private Const OBTSReport As String = "OBTS"

    ' field numbers starting at 0
    Public Enum OBTSFields As Integer
        ''' <summary>
        ''' The FormatOBTSRecord section methods index prow with literal numbers that equal these
        ''' values, so renumbering a member here does not change what they read. Both must be kept
        ''' in step by hand.
        ''' </summary>
        MessageType = 0
        OBTSNumber = 1
        CaseNumber = 2
        UniformCaseNumber = 3
        InitialSequenceNumber = 4
        DateRecordUpdated = 5
        CourtDesignator = 6
        DefendantName = 7
        ArrestName = 8
        DispositionName = 9
        Gender = 10
        Race = 11
        DOB = 12
        SSN = 13
        ArrestingCaseNumber = 14
        StateIDNumber = 15
        FBINumber = 16
        ORINumber = 17
        ArrestDate = 18
        OffenseDate = 19
        MaxOffenseDate = 20
        ClerkClockInDate = 21
        CapiasDate = 22
        RearrestDate = 23

        ''' <summary>
        ''' Values 24 to 36 are the initial-charge columns read by FormatOBTSRecordInitial.
        ''' </summary>
        InitialChargeStatus = 24
        ReArrestOBTSNumber = 25
        InitialChargeLevel = 26
        InitialChargeDegree = 27
        InitialGeneralOffenseCharacter = 28
        InitialStatuteChapter = 29
        InitialStatuteSection = 30
        InitialStatuteSubSection = 31
        InitialOffenseActivity = 32
        InitialChargeCode = 33
        InitialStatuteDescription = 34
        BondHearingDate = 35
        AdversaryPrelimHearingDate = 36

        ''' <summary>
        ''' Values 37 to 50 are read by FormatOBTSRecordProsecutor.
        ''' </summary>
        ProsecutorChargeStatus = 37
        ProsecutorChargeLevel = 38
        ProsecutorChargeDegree = 39
        ProsecutorGeneralOffenseCharacter = 40
        ProsecutorStatuteChapter = 41
        ProsecutorStatuteSection = 42
        ProsecutorStatuteSubSection = 43
        ProsecutorOffenseActivity = 44
        ProsecutorChargeCode = 45
        ProsecutorStatuteDescription = 46
        ProsecutorFileDate = 47
        ProsecutorFinalDecisionDate = 48
        ProsecutorFinalAction = 49
        TypeOfCounsel = 50

        ''' <summary>
        ''' Values 51 to 66 are read by FormatOBTSRecordCourt.
        ''' </summary>
        CourtChargeStatus = 51
        CourtChargeLevel = 52
        CourtChargeDegree = 53
        CourtGeneralOffenseCharacter = 54
        CourtStatuteChapter = 55
        CourtStatuteSection = 56
        CourtStatuteSubSection = 57
        CourtOffenseActivity = 58
        CourtChargeCode = 59
        CourtStatuteDescription = 60
        CourtDecisionDate = 61
        CourtActionTaken = 62
        DefendantAttorneyName = 63
        PlaintiffAttorneyName = 64
        TypeOfTrial = 65
        CourtFinalPlea = 66

        ''' <summary>
        ''' Values 67 to 114 are read by FormatOBTSRecordSentence, although not every one of them is
        ''' written out.
        ''' </summary>
        SentenceImposedDate = 67
        SentenceEffectiveDate = 68
        JudgeName = 69
        SentenceStatus = 70
        CourtDocketNumber = 71

        ''' <summary>
        ''' Columns 72 to 74 are read as text codes. When non-empty, 72 and 73 replace the computed
        ''' primary and secondary probation lengths, and 74 selects the community control value.
        ''' </summary>
        OBTSMaxConfLengthCode = 72
        OBTSProbLengthCode = 73
        OBTSCommCtrlLengthCode = 74
        OBTSMinConfinementYears = 75
        OBTSMinConfinementMonths = 76
        OBTSMinConfinementDays = 77
        OBTSMaxConfinementYears = 78
        OBTSMaxConfinementMonths = 79
        OBTSMaxConfinementDays = 80
        ConfinementTypeCode = 81
        OBTSSuspendConfinementYears = 82
        OBTSSuspendConfinementMonths = 83
        OBTSSuspendCOnfinementDays = 84
        OBTSCreditTimeServedHours = 85
        OBTSProbationLengthYears = 86
        OBTSProbationLengthMonths = 87
        OBTSProbationLengthDays = 88
        OBTSCommunityControlYears = 89
        OBTSCommunityControlMonths = 90
        OBTSCommunityControlDays = 91
        OBTSLicenseSuspendedYears = 92
        OBTSLicenseSuspendedMonths = 93
        OBTSLicenseSuspendedDays = 94
        FineAmount = 95
        CourtCostAmount = 96
        RestitutionAmount = 97
        SentenceProvision1 = 98
        SentenceProvision2 = 99
        SentenceProvision3 = 100
        SentenceProvision4 = 101
        SentenceProvision5 = 102
        SpecialSentenceProvision1 = 103
        SpecialSentenceProvision2 = 104
        SpecialSentenceProvision3 = 105
        SpecialSentenceProvision4 = 106
        SpecialSentenceProvision5 = 107
        SpecialSentenceProvision6 = 108
        SpecialSentenceProvision7 = 109
        OBTSDrugTraffickingTermYears = 110
        OBTSDrugTraffickingTermMonths = 111
        OBTSDrugTraffickingTermDays = 112
        CostOfSupervisionRate = 113
        CountyOfSupervision = 114

        ''' <summary>
        ''' Values 115 to 118 are read by FormatOBTSRecordPostSentence.
        ''' </summary>
        ReOpenDate = 115
        ReOpenReason = 116
        ReOpenedChargeClosedDate = 117
        AppealDate = 118
    End Enum


    ''' <summary>
    ''' Passes every setting to the base constructor unchanged. No export work is done until
    ''' ExportData is called.
    ''' </summary>
    Public Sub New(ByVal psExportType As String, _
                   ByVal psFilePath As String, _
                   ByVal pdExportFromDate As DateTime, _
                   ByVal pdExportThruDate As DateTime, _
                   ByVal psCourtTypeCodes As String, _
                   ByVal psCountyCode As String, _
                   ByVal pbSkipLoad As Boolean, _
                   ByVal contributorORI As String, _
                   ByVal sendToFDLE As Boolean, _
                   ByVal sendToOSCA As Boolean)

        MyBase.New(psExportType, _
                   psFilePath, _
                   pdExportFromDate, _
                   pdExportThruDate, _
                   psCourtTypeCodes, _
                   psCountyCode, _
                   pbSkipLoad, _
                   contributorORI, _
                   sendToFDLE, _
                   sendToOSCA)
    End Sub

    ''' <summary>
    ''' Returns False when an early setup step fails or when any exception is caught, and True
    ''' otherwise. Every failure is also reported through ErrorMessage, so callers that only listen
    ''' to events still see it.
    ''' </summary>
    Public Function ExportData() As Boolean
        Dim liCasesExported As Integer = 0
        Dim lsExportType As String = String.Empty
        Dim liTotal As Integer = 0
        Dim laExportReports As New ArrayList
        Dim success As Boolean = True
        Try

            ' The first entry of the list becomes the export type. An empty list makes the index
            ' on the next line throw, and the Catch block then handles that failure.
            If Not GetExportReports(laExportReports) Then
                RaiseEvent ErrorMessage("Unable to load the export reports!", "Exporting OBTS report data terminated!")
                Return False
            End If

            lsExportType = laExportReports(0).ToString()

            If Not AddExportReport() Then
                RaiseEvent ErrorMessage("Unable to add export report!", "Exporting OBTS report data terminated!")
                Return False
            End If

            RaiseEvent ProgressMessage("Loading " & lsExportType & " Report Data...", "")
            ' With mbSkipLoad set, the export runs against whatever data an earlier load left in
            ' place.
            If Not (mbSkipLoad) Then

                If Not LoadExportReportData(mdExportFromDate, mdExportThruDate, msCourtTypeCodes) Then

                    RaiseEvent ErrorMessage("Unable to load OBTS data!", "Exporting OBTS report data terminated!")
                    Return False

                End If
            End If

            ' The log is opened before the case list loads, and it is closed on both the normal
            ' path and the Catch path.
            OpenLogFile()

            ' get list of OBTS's
            RaiseEvent ProgressMessage("Loading " & lsExportType & " Report List...", "")
            If Not LoadExportReportList() Then
                RaiseEvent ErrorMessage("Unable to load export report list!", "Exporting OBTS report data terminated!")
                Return False
            End If

            ' This count sets the maximum of the progress range announced to listeners.
            liTotal = tOBTSs.Count

            RaiseEvent ProgressInit(0, 0, liTotal)

            ' When the query cannot be found, an error event is raised and the file is never
            ' opened, so no header, records or log record are written. The method still goes on to
            ' close the log.
            If Not GetQuery(lsExportType) Then
                RaiseEvent ErrorMessage("Unable to locate report " & lsExportType, " Unable to Export!")
            Else
                RaiseEvent ProgressTotalMessage(0, sQueryDescription)
                ' The file name is built from the county code passed in, not from the
                ' OBTSCountyCode constant.
                FormatFileName(lsExportType, msCountyCode)
                OpenFile()

                ' The header must be written before any records, because ExportReportData appends
                ' to the same open writer.
                AddHeader()

                ' Each case triggers its own database round trip in ExportReportData. An exception
                ' there ends the whole loop and goes to the Catch block.
                For Each tOBTS As OBTSReport.Core.cOBTS In tOBTSs

                    ExportReportData(tOBTS)

                    iReadTotal += 1
                    ' Progress is reported on every tenth case. For example, with 25 cases,
                    ' listeners hear 10 and 20 here and then 25 from the final message after the
                    ' loop.
                    If iReadTotal Mod 10 = 0 Then
                        RaiseEvent ProgressTotalMessage(iReadTotal, sQueryDescription)
                    End If

                Next tOBTS

                RaiseEvent ProgressTotalMessage(liTotal, "")
                CloseFile()
                WriteLogRecord()
            End If

            CloseLogFile()

        Catch ex As Exception
            success = False
            ' What was written is kept: the export file and the log are closed if they were opened.
            CloseFile()
            CloseLogFile()
            RaiseEvent ErrorMessage(ex.Message & ControlChars.CrLf + ControlChars.CrLf & ex.StackTrace, "OBTS ExportData")
        Finally

            ' Finally runs on every exit, including the early Return False paths where success is
            ' still True. So which message appears here depends only on whether the Catch block
            ' ran.
            If Not success Then
                RaiseEvent ErrorMessage("Errors Exporting OBTS.", "")

            Else
                RaiseEvent ProgressMessage("Finished Export of OBTS.", "")
            End If
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Writes the single header line: from and thru dates as MMddyyyy, county code, contributor
    ''' ORI, then Y or N for sendToFDLE and for sendToOSCA. For example, with FDLE on and OSCA off,
    ''' the line ends in "|Y|N". This date format differs from the yyyyMMdd format used in the file
    ''' name.
    ''' </summary>
    Private Sub AddHeader()
        sw.Write(String.Format("{0}|{1}|{2}|{3}|{4}|{5}{6}", _
                                mdExportFromDate.ToString("MMddyyyy"), _
                                mdExportThruDate.ToString("MMddyyyy"), _
                                msCountyCode, _
                                contributorORI, _
                                If(sendToFDLE = True, "Y", "N"), _
                                If(sendToOSCA = True, "Y", "N"), _
                                Environment.NewLine))
    End Sub

    ''' <summary>
    ''' Runs the report query for one case and writes each returned row as its own CrLf-terminated
    ''' record. Exceptions are rethrown to ExportData.
    ''' </summary>
    Public Function ExportReportData(ByVal tOBTS As OBTSReport.Core.cOBTS) As Boolean
        Try
            Dim data As IEnumerable(Of cExportOBTS) = Nothing
            ' A new connection is opened and disposed for every case, using the ConnectionString
            ' app setting.
            Using cn As New SqlConnection(ConfigurationManager.AppSettings("ConnectionString"))
                cn.Open()

                ' dates are passed to the query as parameters
                Dim fromDate As Date = Me.mdExportFromDate.Date
                ' ThruDate is midnight at the start of the day after mdExportThruDate, and
                ' FromDate is midnight of the from day. For example, a thru value of 15:30 on some
                ' day becomes 00:00 of the next day, so the time of day of either setting never
                ' narrows the range passed to the query.
                Dim thruDate As Date = Me.mdExportThruDate.AddDays(1).Date

                ' Dapper binds the anonymous object's properties by name, so the query text must
                ' use CaseChargeID, FromDate and ThruDate as parameter names. Query buffers by
                ' default, so the rows can still be read after the connection closes.
                data = SqlMapper.Query(Of cExportOBTS)(cn, tQuery.QueryText, New With {tOBTS.CaseChargeID, .FromDate = fromDate, .ThruDate = thruDate})
            End Using

            If Not data Is Nothing Then
                If data.Count() > 0 Then
                    For Each row As cExportOBTS In data
                        ' The row type's ToString supplies the whole record text. This path does
                        ' not use the FormatOBTSRecord methods.
                        msRecord = row.ToString & ControlChars.CrLf
                        WriteRecord(True)
                    Next
                End If
            End If

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns True for any row, because nothing runs before the Return.
    ''' </summary>
    Protected Function VerifyRecord(ByVal prow As DataRow) As Boolean
        Try

            Return True

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Trims first and then cuts to pMaxLen characters. For example, "  ABCDEF " with a limit of 4
    ''' gives "ABCD". Null or empty input gives String.Empty.
    ''' </summary>
    Protected Function FormatStringForMaxLength(ByVal pString As String, ByVal pMaxLen As Integer) As String
        Dim sReturn As String = String.Empty

        If Not String.IsNullOrEmpty(pString) Then
            pString = pString.Trim

            If pMaxLen >= pString.Length Then
                sReturn = pString
            ElseIf pMaxLen < pString.Length Then
                sReturn = pString.Substring(0, pMaxLen)
            End If
        End If

        Return sReturn
    End Function

    ''' <summary>
    ''' Converts a value to text by its runtime type name and cuts it to piLen characters without
    ''' padding. Types not listed, such as DBNull from an empty column, fall through and give
    ''' String.Empty. A Nothing argument makes GetType throw.
    ''' </summary>
    Protected Function FormatFieldNoPad(ByVal pItem As Object, _
                                        ByVal piLen As Integer) As String

        Dim fieldValue As String = String.Empty
        Dim formatString As String = String.Empty

        Try

            ' formatString is never assigned a value, so each Case takes its plain ToString
            ' branch. DateTime and Decimal values therefore follow the current culture.
            Select Case pItem.GetType.ToString

                Case "System.String"

                    If formatString.Length = 0 Then
                        fieldValue = DirectCast(pItem, String)
                    Else
                        fieldValue = String.Format(formatString, DirectCast(pItem, String))
                    End If


                Case "System.DateTime"

                    If formatString.Length = 0 Then
                        fieldValue = DirectCast(pItem, DateTime).ToString
                    Else
                        fieldValue = String.Format(formatString, DirectCast(pItem, DateTime))
                    End If

                Case "System.Int16"
                    If formatString.Length = 0 Then
                        fieldValue = DirectCast(pItem, Int16).ToString
                    Else
                        fieldValue = String.Format(formatString, DirectCast(pItem, Int16))
                    End If

                Case "System.Int32"
                    If formatString.Length = 0 Then
                        fieldValue = DirectCast(pItem, Int32).ToString
                    Else
                        fieldValue = String.Format(formatString, DirectCast(pItem, Int32))
                    End If

                Case "System.Decimal"
                    If formatString.Length = 0 Then
                        fieldValue = DirectCast(pItem, Decimal).ToString
                    Else
                        fieldValue = String.Format(formatString, DirectCast(pItem, Decimal))
                    End If

                Case "System.Boolean"
                    If formatString.Length = 0 Then
                        fieldValue = DirectCast(pItem, Boolean).ToString
                    Else
                        fieldValue = String.Format(formatString, DirectCast(pItem, Boolean))
                    End If


            End Select

        Catch ex As Exception
            Throw
        Finally
            ' Truncation sits in Finally but only affects the returned value on the normal path.
            ' For example, an Int32 12345 with piLen 3 returns "123".
            If fieldValue.Length > piLen Then
                fieldValue = fieldValue.Substring(0, piLen)
            End If
        End Try

        Return fieldValue
    End Function

    ''' <summary>
    ''' Formats a value to exactly piLen characters. Strings and dates default to right padding
    ''' (left-justified) and numbers and Booleans to left padding. For example, Int32 42 with length
    ''' 5 and padding "0" gives "00042", and "AB" with length 4 gives "AB  ".
    ''' </summary>
    Protected Function FormatField(ByVal pItem As Object, _
                                    ByVal piLen As Integer, _
                                    Optional ByVal psPaddingDir As String = "", _
                                    Optional ByVal psPaddingChar As String = " ", _
                                    Optional ByVal psFormat As String = "") As String

        Dim fieldValue As String = String.Empty
        Dim sFormat As String = String.Empty
        Dim sPadding As String = String.Empty
        Dim cPadding As Char
        Dim sMisc As String = String.Empty


        Try
            ' A format such as "yyyyMMdd" is wrapped into the composite form "{0:yyyyMMdd}" for
            ' String.Format.
            If psFormat.Length > 0 Then
                sFormat = sFormat & "{0:" & psFormat & "}"
            End If

            sPadding = psPaddingDir
            ' VB converts the padding string to a Char, so only its first character is used.
            cPadding = psPaddingChar

            ' A type not listed here leaves fieldValue empty, and the Finally block then pads it
            ' to a field made entirely of the padding character.
            Select Case pItem.GetType.ToString

                Case "System.String"

                    If sFormat.Length = 0 Then
                        fieldValue = DirectCast(pItem, String)
                    Else
                        fieldValue = String.Format(sFormat, DirectCast(pItem, String))
                    End If

                    ' An explicit psPaddingDir given by the caller always wins over these type
                    ' defaults.
                    If sPadding.Length = 0 Then
                        sPadding = "R"
                    End If

                Case "System.DateTime"
                    If sFormat.Length = 0 Then
                        fieldValue = DirectCast(pItem, DateTime).ToString
                    Else
                        fieldValue = String.Format(sFormat, DirectCast(pItem, DateTime))
                    End If

                    If sPadding.Length = 0 Then
                        sPadding = "R"
                    End If

                Case "System.Int16"
                    If sFormat.Length = 0 Then
                        fieldValue = DirectCast(pItem, Int16).ToString
                    Else
                        fieldValue = String.Format(sFormat, DirectCast(pItem, Int16))
                    End If

                    If sPadding.Length = 0 Then
                        sPadding = "L"
                    End If

                Case "System.Int32"
                    If sFormat.Length = 0 Then
                        fieldValue = DirectCast(pItem, Int32).ToString
                    Else
                        fieldValue = String.Format(sFormat, DirectCast(pItem, Int32))
                    End If

                    If sPadding.Length = 0 Then
                        sPadding = "L"
                    End If

                Case "System.Decimal"
                    If sFormat.Length = 0 Then
                        fieldValue = DirectCast(pItem, Decimal).ToString
                    Else
                        fieldValue = String.Format(sFormat, DirectCast(pItem, Decimal))
                    End If

                    If sPadding.Length = 0 Then
                        sPadding = "L"
                    End If

                Case "System.Boolean"
                    If sFormat.Length = 0 Then
                        fieldValue = DirectCast(pItem, Boolean).ToString
                    Else
                        fieldValue = String.Format(sFormat, DirectCast(pItem, Boolean))
                    End If

                    If sPadding.Length = 0 Then
                        sPadding = "L"
                    End If

            End Select

        Catch ex As Exception
            Throw
        Finally
            ' pad and justify fieldValue
            Select Case sPadding

                ' "R" pads on the right, which keeps text at the start of the field.
                Case "R"
                    fieldValue = fieldValue.PadRight(piLen, cPadding)

                Case "L"
                    fieldValue = fieldValue.PadLeft(piLen, cPadding)

                ' Any direction other than "R", including an unlisted type with no direction, is
                ' treated like "L".
                Case Else
                    fieldValue = fieldValue.PadLeft(piLen, cPadding)

            End Select

            ' Padding only lengthens the value, so this cut is what shortens values that are
            ' longer than piLen.
            If fieldValue.Length > piLen Then
                fieldValue = fieldValue.Substring(0, piLen)
            End If
        End Try

        Return fieldValue
    End Function

    ''' <summary>
    ''' Builds one complete record into msRecord by calling the six section methods in field order
    ''' on a shared StringBuilder. Each section ends every field with "|", so a record ends in "|"
    ''' followed by CrLf.
    ''' </summary>
    Protected Function FormatOBTSRecord(ByVal prow As DataRow) As Boolean
        Dim sb As New StringBuilder

        Try

            FormatOBTSRecordBasic(prow, sb)

            FormatOBTSRecordInitial(prow, sb)

            FormatOBTSRecordProsecutor(prow, sb)

            FormatOBTSRecordCourt(prow, sb)

            FormatOBTSRecordSentence(prow, sb)

            FormatOBTSRecordPostSentence(prow, sb)

            ' The line terminator is added here, after the last section, not inside any section.
            sb.Append(ControlChars.CrLf)

            msRecord = sb.ToString

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Appends fields 0 to 23. The date columns go through CDate, which throws on DBNull, so the
    ''' source row must supply a value for every one of them.
    ''' </summary>
    Protected Sub FormatOBTSRecordBasic(ByVal prow As DataRow, ByRef sb As StringBuilder)

        Dim fieldValue As String = String.Empty

        ' Message Type (1 char) - Alpha:
        sb.Append(FormatFieldNoPad(prow(0).ToString(), 1) & "|")

        ' OBTS Number (10 chars) - Numeric:
        fieldValue = FormatFieldNoPad(prow(1), 10)
        ' An empty OBTS number, such as one from a DBNull column, is replaced by the fixed
        ' ten-character literal.
        If String.IsNullOrEmpty(fieldValue) Then
            fieldValue = "8888888888"
        End If
        sb.Append(fieldValue & "|")

        ' Case Number (14 chars) - Alphanumeric:
        sb.Append(FormatFieldNoPad(ReformatCaseNumber(prow(2).ToString()), 14) & "|")

        ' Uniform Case Number (20 chars)
        sb.Append(FormatFieldNoPad(prow(3).ToString(), 20) & "|")

        ' Initial Sequence Number (3 chars) - Numeric:
        sb.Append(FormatFieldNoPad(prow(4), 3) & "|")

        ' Date Record Updated (14 chars)
        sb.Append(CDate(prow(5)).ToString("yyyyMMddHHmmss") & "|")

        ' Court Designator (1 char) - Alpha:
        sb.Append(FormatFieldNoPad(prow(6), 1) & "|")

        ' Defendant Name (30 chars) - Alphanumeric:
        ' if null, move in arrest name
        fieldValue = prow(8).ToString

        ' Column 8 is used first, and column 7 only when column 8 is empty.
        If String.IsNullOrEmpty(fieldValue) Then
            fieldValue = prow(7).ToString
        End If
        sb.Append(FormatFieldNoPad(fieldValue, 30) & "|")

        ' Arrest Name (30 chars) - Alphanumeric: charge_person.fullname
        fieldValue = prow(9).ToString

        ' The Arrest Name field takes column 9, with the same fallback to column 7.
        If String.IsNullOrEmpty(fieldValue) Then
            fieldValue = prow(7).ToString
        End If
        sb.Append(FormatFieldNoPad(fieldValue, 30) & "|")

        ' Gender (1 char) - Alpha: (F)emale/(M)ale
        sb.Append(FormatFieldNoPad(prow(10), 1) & "|")

        ' Race (1 char) - Alpha:
        sb.Append(FormatFieldNoPad(prow(11), 1) & "|")

        ' Date of Birth (8 chars) - Numeric: 
        sb.Append(CDate(prow(12)).ToString("yyyyMMdd") & "|")

        ' Social Security Number (9 chars)- Numeric
        fieldValue = prow(13).ToString
        ' The test is on column 10, the Gender column in OBTSFields. An "N" there puts the fixed
        ' nine-digit literal into this field, as it also does for the State ID and FBI numbers
        ' below.
        If prow(10).ToString = "N" Then
            fieldValue = "888888888"
        ElseIf String.IsNullOrEmpty(fieldValue) Then
            fieldValue = String.Empty
        Else
            ' Only digits are kept before the nine-character cut. For example, "12-34" becomes
            ' "1234".
            fieldValue = ReformatSSN(fieldValue)
        End If

        sb.Append(FormatFieldNoPad(fieldValue, 9) & "|")

        ' Arresting Agency Case Number (12 chars) - Alphanumeric
        fieldValue = prow(14).ToString
        ' An empty arresting agency case number becomes twelve 9s. Otherwise only letters and
        ' digits are kept, so "AB-12 3" becomes "AB123".
        If String.IsNullOrEmpty(fieldValue) Then
            fieldValue = "999999999999"
        Else
            fieldValue = Me.ReformatArrestNumber(fieldValue).Trim
        End If
        sb.Append(FormatFieldNoPad(fieldValue, 12) & "|")

        ' State ID Number (8 chars) - Numeric:
        fieldValue = prow(15).ToString


        ' The "N" test on column 10 takes precedence over the empty test, so an "N" row gets the
        ' 8s even when a State ID is present.
        If prow(10).ToString = "N" Then
            fieldValue = "88888888"
        ElseIf String.IsNullOrEmpty(fieldValue) Then
            fieldValue = "99999999"
        End If

        sb.Append(FormatFieldNoPad(fieldValue, 8) & "|")

        ' FBI Number (9 chars) - Alphanumeric: JBTN
        fieldValue = prow(16).ToString
        If prow(10).ToString = "N" Then
            fieldValue = "888888888"
        ElseIf String.IsNullOrEmpty(fieldValue) Then
            fieldValue = "999999999"
        End If
        sb.Append(FormatFieldNoPad(fieldValue, 9) & "|")

        ' arresting agency ori (9 chars) - Alphanumeric:
        fieldValue = prow(17).ToString
        ' An empty ORI column becomes nine 8s.
        If String.IsNullOrEmpty(fieldValue) Then
            fieldValue = "888888888"
        End If
        sb.Append(FormatFieldNoPad(fieldValue, 9) & "|")

        ' Date of Arrest (8 chars) - Numeric:
        Dim dateFieldValue As Date = CDate(prow(18))
        ' The arrest date is parsed again in FormatOBTSRecordInitial to build a substitute
        ' rearrest number.
        sb.Append(dateFieldValue.ToString("yyyyMMdd") & "|")

        ' Offense Date (8 chars) - Numeric:
        sb.Append(CDate(prow(19)).ToString("yyyyMMdd") & "|")

        ' Max Offense Date (8 chars) - Numeric:
        sb.Append(CDate(prow(20)).ToString("yyyyMMdd") & "|")

        ' Date charged to Clerk – Clock-in (8 chars) - Numeric:
        sb.Append(CDate(prow(21)).ToString("yyyyMMdd") & "|")

        ' Date of first issuance of Capias/Warrant (8 chars) - Numeric: 
        sb.Append(CDate(prow(22)).ToString("yyyyMMdd") & "|")

        ' Date of Rearrest (8 chars) – Number:
        sb.Append(CDate(prow(23)).ToString("yyyyMMdd") & "|")

    End Sub

    ''' <summary>
    ''' Appends fields 24 to 36. The charge level read here also decides the form of the statute
    ''' field.
    ''' </summary>
    Protected Sub FormatOBTSRecordInitial(ByVal prow As DataRow, ByRef sb As StringBuilder)

        Dim fieldValue As String = String.Empty

        ' Initial Charge Status (1 char) – Number:
        fieldValue = FormatFieldNoPad(prow(24), 1)
        sb.Append(fieldValue & "|")

        ' OBTS Number – Rearrest (10 chars) – Number:
        Dim rearrestOBTSNumber As String = FormatFieldNoPad(prow(25), 10)
        ' Any status other than "c", compared case-insensitively, forces the ten 8s and ignores
        ' column 25.
        If String.Compare(fieldValue, "c", True) <> 0 Then
            rearrestOBTSNumber = "8888888888"
        Else
            If String.IsNullOrEmpty(rearrestOBTSNumber) Then
                Dim dateFieldValue As Date = CDate(prow(18))
                ' For a "c" status with no rearrest number, the value becomes "#" followed by the
                ' arrest date as yyyyMMdd. That is nine characters, and it is not passed through
                ' the length cut.
                rearrestOBTSNumber = "#" & dateFieldValue.ToString("yyyyMMdd")
            End If
        End If
        sb.Append(rearrestOBTSNumber & "|")

        ' Initial Charge Level (1 char) – Alphanumeric:
        Dim initialChargeLevelValue As String = FormatFieldNoPad(prow(26), 1)
        sb.Append(initialChargeLevelValue & "|")

        ' Initial Charge Degree (1 char) – Numeric:
        sb.Append(FormatFieldNoPad(prow(27), 1) & "|")

        ' Initial General Offense Character (1 char) – Alphabetic:
        sb.Append(FormatFieldNoPad(prow(28), 1) & "|")

        ' Initial Statute (25 chars) – Alphanumeric/special:
        fieldValue = FormatStatuteNumber2(prow(29).ToString, prow(30).ToString, prow(31).ToString, initialChargeLevelValue)

        ' The statute text is cut to 25 characters after FormatStatuteNumber2 builds it.
        sb.Append(FormatFieldNoPad(fieldValue, 25) & "|")

        ' Initial Offense Activity (1 char) – Alphanumeric:
        sb.Append(FormatFieldNoPad(prow(32), 1) & "|")

        ' Initial Charge FCIC Code (4 chars) – Numeric:
        sb.Append(FormatFieldNoPad(prow(33), 4) & "|")

        ' Initial Statute Description (46 chars) – Alphanumeric:
        fieldValue = ReformatChargeDescription(prow(34).ToString)
        ' The description is cleaned to letters, digits and single spaces before the 46-character
        ' cut.
        sb.Append(FormatFieldNoPad(fieldValue, 46) & "|")

        ' Bond Hearing Date (8 chars) – Numeric:
        Dim dateValue As DateTime
        Dim bondHearingDateFieldValue As String = Nothing
        dateValue = CDate(prow(35))

        ' Nothing as a DateTime is DateTime.MinValue, so any later date is written and a MinValue
        ' column gives an empty field. A DBNull column makes CDate on the line above throw
        ' instead.
        If dateValue > Nothing Then
            bondHearingDateFieldValue = dateValue.ToString("yyyyMMdd")
        Else
            bondHearingDateFieldValue = String.Empty
        End If
        sb.Append(bondHearingDateFieldValue & "|")

        ' Adversary Preliminary Hearing Date (8 chars) – Numeric:
        Dim adversaryHearingDateFieldValue As String = Nothing
        dateValue = CDate(prow(36))

        If dateValue > Nothing Then
            adversaryHearingDateFieldValue = dateValue.ToString("yyyyMMdd")
        Else
            adversaryHearingDateFieldValue = String.Empty
        End If
        sb.Append(adversaryHearingDateFieldValue & "|")


    End Sub

    ''' <summary>
    ''' Appends fields 37 to 50. The prosecutor charge level controls the statute form, as in the
    ''' initial section.
    ''' </summary>
    Protected Sub FormatOBTSRecordProsecutor(ByVal prow As DataRow, ByRef sb As StringBuilder)

        Dim fieldValue As String = String.Empty

        ' Prosecutor Charge Status (1 char) – Alphabetic:
        fieldValue = FormatFieldNoPad(prow(37), 1)
        sb.Append(fieldValue & "|")

        ' Prosecutor Charge Level (1 char) – Alphanumerical:
        Dim prosecutorChargeLevelValue As String = FormatFieldNoPad(prow(38), 1)
        sb.Append(prosecutorChargeLevelValue & "|")

        ' Prosecutor Charge Degree (1 char) – Numeric:
        fieldValue = FormatFieldNoPad(prow(39), 1)
        sb.Append(fieldValue & "|")

        ' Prosecutor General Offense Character (1 char) – Alphabetic:
        sb.Append(FormatFieldNoPad(prow(40), 1) & "|")

        ' Prosecutor Statute (25 chars) – Alphanumeric/special:
        fieldValue = FormatStatuteNumber2(prow(41).ToString, prow(42).ToString, prow(43).ToString, prosecutorChargeLevelValue)
        sb.Append(FormatFieldNoPad(fieldValue, 25) & "|")

        ' Prosecutor Statute Offense Activity (1 char) – Alphabetic:
        sb.Append(FormatFieldNoPad(prow(44), 1) & "|")

        ' Prosecutor Charge FCIC Code (4 chars) – Numeric:
        sb.Append(FormatFieldNoPad(prow(45), 4) & "|")

        ' Prosecutor Statute Description (46 chars) – Alphanumeric:
        fieldValue = ReformatChargeDescription(prow(46).ToString)
        sb.Append(FormatFieldNoPad(fieldValue, 46) & "|")

        ' Prosecutor File Date (8 chars) – Numeric:
        Dim prosecutorFileDateFieldValue As String = Nothing
        ' This date and the final decision date use the same MinValue-to-empty rule as the hearing
        ' dates.
        Dim dateValue As DateTime = CDate(prow(47))
        If dateValue > Nothing Then
            prosecutorFileDateFieldValue = dateValue.ToString("yyyyMMdd")
        Else
            prosecutorFileDateFieldValue = String.Empty
        End If
        sb.Append(prosecutorFileDateFieldValue & "|")

        ' Prosecutor Final Decision Date (8 chars) – Numeric:
        Dim prosecutorFinalDateFieldValue As String = Nothing
        dateValue = CDate(prow(48))
        If dateValue > Nothing Then
            prosecutorFinalDateFieldValue = dateValue.ToString("yyyyMMdd")
        Else
            prosecutorFinalDateFieldValue = String.Empty
        End If
        sb.Append(prosecutorFinalDateFieldValue & "|")

        ' Prosecutor Final Action (1 char) – Alpha:
        sb.Append(FormatFieldNoPad(prow(49), 1) & "|")

        ' Type of Counsel (1 char) – Alpha:
        sb.Append(FormatFieldNoPad(prow(50), 1) & "|")

    End Sub

    ''' <summary>
    ''' Appends fields 51 to 66, then one more field that is always empty.
    ''' </summary>
    Protected Sub FormatOBTSRecordCourt(ByVal prow As DataRow, ByRef sb As StringBuilder)

        Dim fieldValue As String = String.Empty

        ' Court Charge Status (1 char) – Alpha:
        sb.Append(FormatFieldNoPad(prow(51), 1) & "|")

        ' Court Charge Level (1 char) – Alphanumeric:
        Dim courtChargeLevelValue As String = FormatFieldNoPad(prow(52), 1)
        ' This value feeds FormatStatuteNumber2, so "C" or "L" here replaces the court statute
        ' with a filler value.
        sb.Append(courtChargeLevelValue & "|")

        ' Court Charge Degree (1 char) – Numeric:
        sb.Append(FormatFieldNoPad(prow(53), 1) & "|")

        ' Court General Offense Character (1 char) – Alpha:
        sb.Append(FormatFieldNoPad(prow(54), 1) & "|")

        ' Court Statute (25 chars) – Alphanumeric/special:
        fieldValue = FormatStatuteNumber2(prow(55).ToString, prow(56).ToString, prow(57).ToString, courtChargeLevelValue)
        sb.Append(FormatFieldNoPad(fieldValue, 25) & "|")

        ' Court Statute Offense Activity (1 char) – Alphanumeric:
        sb.Append(FormatFieldNoPad(prow(58), 1) & "|")

        ' Court Charge FCIC Code (4 chars) – Numeric:
        sb.Append(FormatFieldNoPad(prow(59), 4) & "|")

        ' Court Statute Description (46 chars) – Alphanumeric:
        Dim courtStatuteDescription As String = ReformatChargeDescription(prow(60).ToString)
        sb.Append(FormatFieldNoPad(courtStatuteDescription, 46) & "|")

        ' Court Decision Date (8 chars) – Numeric:
        Dim courtDecisionDateFieldValue As String = Nothing
        Dim dateValue As DateTime = CDate(prow(61))
        ' A MinValue decision date gives an empty field, and a DBNull one throws in CDate.
        If dateValue > Nothing Then
            courtDecisionDateFieldValue = dateValue.ToString("yyyyMMdd")
        Else
            courtDecisionDateFieldValue = String.Empty
        End If
        sb.Append(courtDecisionDateFieldValue & "|")

        ' Court Action Taken (1 char) – Alpha:
        sb.Append(FormatFieldNoPad(prow(62), 1) & "|")

        ' Defendant Attorney Name (30 chars) – Alphanumeric:
        sb.Append(FormatFieldNoPad(prow(63), 30) & "|")

        ' Plaintiff Attorney Name (30 chars) – Alphanumeric:
        sb.Append(FormatFieldNoPad(prow(64), 30) & "|")

        ' Type of Trial (1 char) – Alpha:
        sb.Append(FormatFieldNoPad(prow(65), 1) & "|")

        ' Final Plea (1 char) – Alpha:
        sb.Append(FormatFieldNoPad(prow(66), 1) & "|")

        ' CourtCaseKey (8 chars) – Numeric:
        sb.Append(FormatFieldNoPad("", 8) & "|")

    End Sub

    ''' <summary>
    ''' Appends fields 67 onward. Lengths are built by FormatConfinementLength from year, month and
    ''' day columns unless a text code column overrides them. The fine, court cost and restitution
    ''' amounts are written with Decimal.ToString under the current culture, and DBNull there
    ''' throws.
    ''' </summary>
    Protected Sub FormatOBTSRecordSentence(ByVal prow As DataRow, ByRef sb As StringBuilder)

        ' Sentence Imposed Date (8 chars) – Numeric:
        Dim sentencedImposedDateFieldValue As String = Nothing
        Dim dateValue As DateTime = CDate(prow(67))
        If dateValue > Nothing Then
            sentencedImposedDateFieldValue = dateValue.ToString("yyyyMMdd")
        Else
            sentencedImposedDateFieldValue = String.Empty
        End If
        sb.Append(sentencedImposedDateFieldValue & "|")

        ' Sentence Effective Date (8 chars) – Numeric:
        Dim sentencedEffectiveDateFieldValue As String = Nothing
        dateValue = CDate(prow(68))
        If dateValue > Nothing Then
            sentencedEffectiveDateFieldValue = dateValue.ToString("yyyyMMdd")
        Else
            sentencedEffectiveDateFieldValue = String.Empty
        End If
        sb.Append(sentencedEffectiveDateFieldValue & "|")

        ' Judge Name (30 chars) – Alphanumeric: JBTN
        sb.Append(FormatFieldNoPad(prow(69), 30) & "|")

        ' Sentence Status  (1 char) – Alphanumeric: JBTN
        sb.Append(FormatFieldNoPad(prow(70), 1) & "|")

        ' Court Case Number (20 chars) – Alphanumeric:
        sb.Append(FormatFieldNoPad(ReformatCaseNumber(prow(71).ToString), 20) & "|")

        ' Maximum Confinement Primary Length (15 chars) – Alphanumeric/special:
        sb.Append("|")

        ' The lone separator appended just above writes an empty field first, and this length
        ' follows as the next field. Assigning a column to Decimal throws when it holds DBNull.
        Dim confineYears As Decimal = prow(75)
        Dim confineMonths As Decimal = prow(76)
        Dim confineDays As Decimal = prow(77)

        sb.Append(FormatConfinementLength(confineYears, confineMonths, confineDays) & "|")

        ' Probation Primary Length (15 chars) – Alphanumeric/special:
        Dim probationPrimaryLengthFieldValue As String = Nothing
        ' A non-empty code in column 72 is written trimmed, in place of any length computed from
        ' columns 78 to 80.
        If Not String.IsNullOrEmpty(prow(72).ToString) Then
            probationPrimaryLengthFieldValue = prow(72).ToString.Trim
        Else
            Dim probationYears As Decimal = prow(78)
            Dim probationMonths As Decimal = prow(79)
            Dim probationDays As Decimal = prow(80)

            probationPrimaryLengthFieldValue = FormatConfinementLength(probationYears, probationMonths, probationDays)
        End If
        sb.Append(probationPrimaryLengthFieldValue & "|")

        ' Confinement Type (1 char) – Numeric:
        sb.Append(FormatFieldNoPad(prow(81), 1) & "|")

        ' Maximum Confinement Secondary Length (15 chars) – Alphanumeric/special:
        Dim confineSecondaryYears As Decimal = prow(82)
        Dim confineSecondaryMonths As Decimal = prow(83)
        Dim confineSecondaryDays As Decimal = prow(84)

        ' The secondary confinement length comes from columns 82 to 84 and is never replaced by a
        ' code.
        sb.Append(FormatConfinementLength(confineSecondaryYears, confineSecondaryMonths, confineSecondaryDays) & "|")

        ' Probation Secondary Length (15 chars) – Alphanumeric/special:
        Dim probationSecondaryLengthFieldValue As String = Nothing
        ' Column 73 overrides the secondary probation length computed from columns 86 to 88, in
        ' the same way column 72 overrides the primary one.
        If Not String.IsNullOrEmpty(prow(73).ToString) Then
            probationSecondaryLengthFieldValue = prow(73).ToString.Trim
        Else
            Dim probationYears As Decimal = prow(86)
            Dim probationMonths As Decimal = prow(87)
            Dim probationDays As Decimal = prow(88)
            probationSecondaryLengthFieldValue = FormatConfinementLength(probationYears, probationMonths, probationDays)
        End If
        sb.Append(probationSecondaryLengthFieldValue & "|")

        ' Community Control Length (15 chars) – Alphanumeric/special:
        Dim communityControl As String = Nothing
        Dim tempString As String = prow(74).ToString
        If Not String.IsNullOrEmpty(tempString) Then
            ' Only the codes "19" and "21" map to the nine-digit values. Any other non-empty code
            ' gives an empty field, and the year, month and day columns are then ignored.
            Select Case tempString
                Case "19"
                    communityControl = "666666666"
                Case "21"
                    communityControl = "555555555"
                Case Else
                    communityControl = String.Empty
            End Select
        Else
            Dim communityYears As Decimal = prow(89)
            Dim communityMonths As Decimal = prow(90)
            Dim communityDays As Decimal = prow(91)
            communityControl = FormatConfinementLength(communityYears, communityMonths, communityDays)
        End If
        ' This append is followed by a lone separator, so the License Suspension field is always
        ' empty.
        sb.Append(communityControl & "|")

        ' License Suspension Length (9 chars) – Alphanumeric/special:
        sb.Append("|")

        ' Fine (15 chars) – Amount special:
        sb.Append(CDec(prow(95)).ToString & "|")

        ' Court Cost (15 chars) – Amount special:
        sb.Append(CDec(prow(96)).ToString & "|")

        ' Restitution (15 chars) – Amount special:
        sb.Append(CDec(prow(97)).ToString & "|")

        ' Sentence Provision 1 (1 char) – Alpha:
        sb.Append(FormatFieldNoPad(prow(98), 1) & "|")

        ' Sentence Provision 2 (1 char) – Alpha:
        sb.Append(FormatFieldNoPad(prow(99), 1) & "|")

        ' Sentence Provision 3 (1 char) – Alpha:
        sb.Append(FormatFieldNoPad(prow(100), 1) & "|")

        ' Sentence Provision 4 (1 char) – Alpha:
        sb.Append(FormatFieldNoPad(prow(101), 1) & "|")

        ' Sentence Provision 5 (1 char) – Alpha:
        sb.Append(FormatFieldNoPad(prow(102), 1) & "|")

        ' Special Sentence Provision 1 (1 char) – Alphanumeric: 
        sb.Append(FormatFieldNoPad(prow(103), 1) & "|")

        ' Special Sentence Provision 2 (1 char) – Alphanumeric: 
        sb.Append(FormatFieldNoPad(prow(104), 1) & "|")

        ' Special Sentence Provision 3 (1 char) – Alphanumeric: 
        sb.Append(FormatFieldNoPad(prow(105), 1) & "|")

        ' Special Sentence Provision 4 (1 char) – Alphanumeric: 
        sb.Append(FormatFieldNoPad(prow(106), 1) & "|")

        ' Special Sentence Provision 5 (1 char) – Alphanumeric: 
        sb.Append(FormatFieldNoPad(prow(107), 1) & "|")

        ' Special Sentence Provision 6 (1 char) – Alphanumeric: 
        sb.Append(FormatFieldNoPad(prow(108), 1) & "|")

        ' Special Sentence Provision 7 (1 char) – Alphanumeric: 
        sb.Append(FormatFieldNoPad(prow(109), 1) & "|")

    End Sub


    ''' <summary>
    ''' Appends fields 115 to 118. Each date uses the MinValue-to-empty rule, and the record ends
    ''' with a trailing "|".
    ''' </summary>
    Protected Sub FormatOBTSRecordPostSentence(ByVal prow As DataRow, ByRef sb As StringBuilder)

        ' ReOpen Date (8 chars)
        Dim reOpenDateFieldValue As String = Nothing
        Dim dateValue As DateTime = CDate(prow(115))
        If dateValue > Nothing Then
            reOpenDateFieldValue = dateValue.ToString("yyyyMMdd")
        Else
            reOpenDateFieldValue = String.Empty
        End If
        sb.Append(reOpenDateFieldValue & "|")

        ' ReOpen Reason (1 char) – Alpha:
        sb.Append(FormatFieldNoPad(prow(116), 1) & "|")

        ' Reopened Charge Closed Date (8 chars)
        Dim reOpenedChargeFieldValue As String = Nothing
        dateValue = CDate(prow(117))
        If dateValue > Nothing Then
            reOpenedChargeFieldValue = dateValue.ToString("yyyyMMdd")
        Else
            reOpenedChargeFieldValue = String.Empty
        End If
        sb.Append(reOpenedChargeFieldValue & "|")

        ' Appeal Date (8 chars)
        Dim appealFieldValue As String = Nothing
        dateValue = CDate(prow(118))
        If dateValue > Nothing Then
            appealFieldValue = dateValue.ToString("yyyyMMdd")
        Else
            appealFieldValue = String.Empty
        End If
        sb.Append(appealFieldValue & "|")

    End Sub

    ''' <summary>
    ''' Each character other than a letter, digit or space becomes a space, and then any run of two
    ''' or more whitespace characters becomes one space. For example, "THEFT-GRAND/1ST" becomes
    ''' "THEFT GRAND 1ST", and "A &amp; B" becomes "A B". A single leading or trailing space is
    ''' kept.
    ''' </summary>
    Private Function ReformatChargeDescription(psInput As String) As String
        Dim description As String = String.Empty
        Try
            ' remove all none allowable characters
            description = Regex.Replace(psInput, "[^a-zA-Z0-9 ]", " ")

            ' remove all multiple white space
            Return Regex.Replace(description, "\s{2,}", " ")
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Keeps only the digits 0 to 9, so the result can be shorter than nine characters or empty.
    ''' </summary>
    Private Function ReformatSSN(ByVal psSSN As String) As String
        Try
            ' remove all none allowable characters
            Return Regex.Replace(psSSN, "[^0-9]", "")
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Keeps ASCII letters and digits, with case unchanged.
    ''' </summary>
    Private Function ReformatArrestNumber(ByVal psArrestNumber As String) As String
        Try
            ' remove all none allowable characters
            Return Regex.Replace(psArrestNumber, "[^a-zA-Z0-9]", "")
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Upper-cases first, so lower-case letters survive the A-Z filter. For example, "12-cf-00345"
    ''' becomes "12CF00345". Callers pass ToString results, so the argument is not Nothing.
    ''' </summary>
    Private Function ReformatCaseNumber(ByVal psCaseNumber As String) As String
        Try
            ' remove all none allowable characters
            Return Regex.Replace(psCaseNumber.ToUpper, "[^A-Z0-9]", "")
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns a length as three-digit years, months and days with the leading zeros trimmed, or
    ''' String.Empty when the total is zero or negative.
    ''' </summary>
    Private Function FormatConfinementLength(ByVal pdYears As Decimal, ByVal pdMonths As Decimal, ByVal pdDays As Decimal) As String
        Dim sReturn As String = String.Empty

        Try
            Dim iYears As Integer = 0
            Dim iMonths As Integer = 0
            Dim iDays As Integer = 0
            ' Everything is first converted to days using 365-day years and 30-day months, and
            ' Convert.ToInt32 rounds fractional totals to the nearest even integer. For example, 1
            ' year, 2 months and 3 days gives 365 + 60 + 3 = 428.
            Dim totalDays As Integer = Convert.ToInt32(pdYears * 365 + pdMonths * 30 + pdDays)

            If totalDays > 0 Then
                iYears = totalDays \ 365
                totalDays -= iYears * 365

                ' The day total is split again, so input months can move into years. For example,
                ' 0 years and 13 months gives 390 days, which becomes 1 year, 0 months and 25
                ' days, written as "001000025" and trimmed to "1000025".
                If totalDays > 0 Then
                    iMonths = totalDays \ 30
                    totalDays -= iMonths * 30
                End If

                ' Whatever remains after the 30-day months is the day count, which is always
                ' between 0 and 29.
                iDays = totalDays

                ' pad left with zeros
                Dim finalDays As String = iDays.ToString("000")
                Dim finalMonths As String = iMonths.ToString("000")
                Dim finalYears As String = iYears.ToString("000")

                ' Years above 999 produce more than three digits here, so the result can exceed
                ' nine characters.
                sReturn = String.Format("{0}{1}{2}", finalYears, finalMonths, finalDays)

                ' trim leading zeros
                sReturn = sReturn.TrimStart("0"c)
            End If


        Catch ex As Exception
            Throw
        End Try

        Return sReturn

    End Function

    ''' <summary>
    ''' Charge level "C" gives twenty-five 8s and "L" gives twenty-five 9s, whatever the statute
    ''' columns hold. Any other level joins the trimmed chapter, section and subsection with dots,
    ''' so "12", "34" and "5" give "12.34.5".
    ''' </summary>
    Private Function FormatStatuteNumber2(ByVal psChapter As String, ByVal psSection As String, ByVal psSubSect As String, ByVal psChargeLevel As String) As String

        Dim statute As String = Nothing

        Select Case psChargeLevel.ToUpper
            Case "C"
                statute = "8888888888888888888888888"
            Case "L"
                statute = "9999999999999999999999999"
            Case Else
                statute = String.Format("{0}.{1}.{2}", psChapter.Trim, psSection.Trim, psSubSect.Trim)
        End Select

        ' Only the case where all three parts are blank collapses to "..", which becomes
        ' String.Empty. A partial value such as "12.." is kept as it is.
        If String.Equals(statute.Trim, "..", StringComparison.CurrentCultureIgnoreCase) Then
            statute = String.Empty
        End If

        Return statute

    End Function

    ''' <summary>
    ''' Builds an 11-character statute from a 3-character chapter padded on the left and a section
    ''' and subsection each padded on the right to 4 characters, all padded with spaces. For
    ''' example, chapter 12 as Int32, section "3" and subsection "a" give " 123   a   ".
    ''' </summary>
    Private Function FormatStatuteNumber(ByVal poChapter As Object, ByVal poSection As Object, ByVal poSubSection As Object) As String

        Dim csReturn As String = String.Empty

        Try
            csReturn = FormatField(poChapter, 3, "L") & _
            FormatField(poSection, 4, "R") & _
            FormatField(poSubSection, 4, "R")

            ' This equality holds only when the three inputs render as zero strings that fill
            ' their full widths. Such a value is then replaced by eleven spaces.
            If csReturn = "00000000000" Then
                csReturn = String.Empty.PadLeft(11, " "c)
            End If
        Catch ex As Exception
            Throw
        End Try

        Return csReturn
    End Function

    Public Function LoadExportReportData(ByVal fromDate As Date, ByVal thruDate As Date, ByVal courtTypeCodes As String) As Boolean
        Try
            ' The Boolean from bOBTS.LoadData is returned unchanged, and ExportData stops the
            ' export when it is False.
            Return bOBTS.LoadData(fromDate, thruDate, courtTypeCodes)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function LoadExportReportList() As Boolean
        ' The empty list is replaced straight away by the result of LoadList. If LoadList throws,
        ' the empty list stays in tOBTSs.
        tOBTSs = New OBTSReport.Core.cOBTSs
        Try
            tOBTSs = bOBTS.LoadList()
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' psReportType does not affect the name.
    ''' </summary>
    Public Function FormatFileName(ByVal psReportType As String, _
                ByVal psCountyCode As String) As Boolean
        Try

            ' The file name is county_from_thru.txt, with both dates as yyyyMMdd. For example,
            ' county "03" gives a name starting with "03_".
            msFileName = psCountyCode & "_" & mdExportFromDate.ToString("yyyyMMdd") & "_" & _
                mdExportThruDate.ToString("yyyyMMdd") & ".txt"

            ' msFilePath is joined to the name with no separator, so it has to end with one
            ' already.
            msFileNameFullPath = msFilePath & msFileName
            Return True

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' ErrorMessage and the progress events below are the only way listeners see step-by-step
    ''' status and failures from ExportData.
    ''' </summary>
    Public Event ErrorMessage(ByVal errorMessage As String, ByVal textMessage As String)
    Public Event ProgressInit(ByVal value As Integer, ByVal minValue As Integer, ByVal maxValue As Integer)
    Public Event ProgressMessage(ByVal processing As String, ByVal processed As String)
    ''' <summary>
    ''' ProgressTotalMessage carries the number of cases processed so far along with the query
    ''' description, or an empty description for the final count.
    ''' </summary>
    Public Event ProgressTotalMessage(ByVal value As Integer, ByVal processing As String)
End Class
