' Holds one charge record for an offender-based export and turns it into a single pipe-delimited
' text line. Callers set raw values through the read-write properties: strings, nullable dates,
' and decimal year/month/day and money amounts. Getters marked with Export return text ready for
' output. Plain strings go through ExportFormatter with a fixed width, nullable dates get
' companion string properties in compact digit formats, and several getters put fixed filler
' strings in place of missing values. ToString then uses reflection to find every Export-marked
' property, reads each getter in turn and joins the results with pipes, so all values must be set
' before ToString is called.
Imports System.Text
Imports System.Reflection

''' <summary>
''' One instance is one output record. Most properties stand alone, but some getters read other
''' properties. ArrestName and DispositionName read DefendantName. SSN, StateIDNumber and FBINumber
''' read Gender. ReArrestOBTSNumber reads InitialChargeStatus and ArrestDate. Each statute number
''' reads its chapter, section, subsection and charge level. The order of the setter calls therefore
''' does not matter, but every input must be in place before an exported getter or ToString is read.
''' </summary>
Public Class cExportOBTS

    Private _MessageType As String
    <Export()> _
    Public Property MessageType() As String
        Get
            ' String getters keep the raw value in the field and format only on the way out.
            ' Reading a property back gives the formatted text from FormatFieldNoPad with the
            ' given width, here 1, not necessarily the text that was set.
            Return ExportFormatter.FormatFieldNoPad(_MessageType, 1)
        End Get
        Set(ByVal value As String)
            _MessageType = value
        End Set
    End Property

    Private _OBTSNumber As String
    <Export()> _
    Public Property OBTSNumber() As String
        Get
            ' A null or empty number skips the formatter and returns a fixed string of ten eights.
            ' This field is never blank in the output, even when no number was set.
            If Not String.IsNullOrEmpty(Me._OBTSNumber) Then
                Return ExportFormatter.FormatFieldNoPad(Me._OBTSNumber, 10)
            End If
            Return "8888888888"
        End Get
        Set(ByVal value As String)
            _OBTSNumber = value
        End Set
    End Property

    Private _CaseNumber As String
    <Export()> _
    Public Property CaseNumber() As String
        Get
            ' Width 14 is passed to the formatter. The stored case number is returned through
            ' FormatFieldNoPad only and is not reformatted in any other way.
            Return ExportFormatter.FormatFieldNoPad(_CaseNumber, 14)
        End Get
        Set(ByVal value As String)
            _CaseNumber = value
        End Set
    End Property

    Private _UniformCaseNumber As String
    <Export()> _
    Public Property UniformCaseNumber() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_UniformCaseNumber, 20)
        End Get
        Set(ByVal value As String)
            _UniformCaseNumber = value
        End Set
    End Property

    Private _InitialSequenceNumber As String
    <Export()> _
    Public Property InitialSequenceNumber() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_InitialSequenceNumber, 3)
        End Get
        Set(ByVal value As String)
            _InitialSequenceNumber = value
        End Set
    End Property

    ''' <summary>
    ''' The raw nullable date has no Export attribute, so ToString skips it. Only the string form
    ''' below reaches the output.
    ''' </summary>
    Private _DateRecordUpdated As Date?
    Public Property DateRecordUpdated() As Date?
        Get
            Return _DateRecordUpdated
        End Get
        Set(ByVal value As Date?)
            _DateRecordUpdated = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sDateRecordUpdated() As String
        Get
            ' Starts as an empty string, so a record with no update date still gives an empty
            ' field between its two pipes rather than dropping the field.
            Dim val As String = String.Empty
            If Me.DateRecordUpdated.HasValue Then
                ' This is the only date in the record written with a time part. It gives fourteen
                ' digits: year, month, day, then hour in 24-hour form, minutes and seconds. For
                ' example, a time of 14:05:09 ends the value with 140509. No format provider is
                ' passed, so the current culture's calendar applies.
                val = Me.DateRecordUpdated.GetValueOrDefault.ToString("yyyyMMddHHmmss")
            End If
            Return val
        End Get
    End Property

    Private _CourtDesignator As String
    <Export()> _
    Public Property CourtDesignator() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_CourtDesignator, 1)
        End Get
        Set(ByVal value As String)
            _CourtDesignator = value
        End Set
    End Property

    Private _DefendantName As String
    ''' <summary>
    ''' Not exported on its own. It is returned unformatted and serves only as the fallback source
    ''' for ArrestName and DispositionName when their own fields are null or empty.
    ''' </summary>
    Public Property DefendantName() As String
        Get
            Return _DefendantName
        End Get
        Set(ByVal value As String)
            _DefendantName = value
        End Set
    End Property

    Private _ArrestName As String
    <Export()> _
    Public Property ArrestName() As String
        Get
            ' Uses the arrest name when one was set and otherwise falls back to DefendantName.
            ' Both cases then pass through the same width-30 formatting. If both names are empty,
            ' the formatter receives DefendantName's null or empty value.
            Dim val = String.Empty
            If String.IsNullOrEmpty(Me._ArrestName) Then
                val = Me.DefendantName
            Else
                val = Me._ArrestName
            End If
            Return ExportFormatter.FormatFieldNoPad(val, 30)
        End Get
        Set(ByVal value As String)
            _ArrestName = value
        End Set
    End Property

    Private _DispositionName As String
    <Export()> _
    Public Property DispositionName() As String
        Get
            ' Mirrors ArrestName: an empty disposition name falls back to DefendantName before
            ' width-30 formatting. Setting only DefendantName fills both name fields with the same
            ' text.
            Dim val = String.Empty
            If String.IsNullOrEmpty(Me._DispositionName) Then
                val = Me.DefendantName
            Else
                val = Me._DispositionName
            End If
            Return ExportFormatter.FormatFieldNoPad(val, 30)
        End Get
        Set(ByVal value As String)
            _DispositionName = value
        End Set
    End Property

    Private _Gender As String
    <Export()> _
    Public Property Gender() As String
        Get
            ' This formatted value, not the raw field, is what SSN, StateIDNumber and FBINumber
            ' compare against "n". Any change to its width or to what the formatter returns can
            ' change how those three fields behave.
            Return ExportFormatter.FormatFieldNoPad(_Gender, 1)
        End Get
        Set(ByVal value As String)
            _Gender = value
        End Set
    End Property

    Private _Race As String
    <Export()> _
    Public Property Race() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_Race, 1)
        End Get
        Set(ByVal value As String)
            _Race = value
        End Set
    End Property

    Private _DOB As Date?
    Public Property DOB() As Date?
        Get
            Return _DOB
        End Get
        Set(ByVal value As Date?)
            _DOB = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sDOB() As String
        Get
            Dim val As String = String.Empty
            If Me.DOB.HasValue Then
                ' Dates other than the record-update date use an eight-digit year-month-day form.
                ' A null date gives an empty string, which keeps the field slot in the
                ' pipe-delimited line.
                val = Me.DOB.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _SSN As String
    <Export()> _
    Public Property SSN() As String
        Get
            Dim val As String = Nothing
            ' String.Compare with ignoreCase True matches both "n" and "N". When Gender matches,
            ' nine eights replace the SSN and the stored SSN is never read. Otherwise the stored
            ' value goes through ReformatSSN first.
            If String.Compare(Gender, "n", True) = 0 Then
                val = "888888888"
            Else
                val = ExportFormatter.ReformatSSN(Me._SSN)
            End If
            ' Both branches end in width-9 formatting, so the filler and the reformatted SSN get
            ' the same treatment on output.
            Return ExportFormatter.FormatFieldNoPad(val, 9)
        End Get
        Set(ByVal value As String)
            _SSN = value
        End Set
    End Property

    Private _ArrestingCaseNumber As String
    <Export()> _
    Public Property ArrestingCaseNumber() As String
        Get
            Dim val As String = Nothing
            ' A null or empty arresting case number becomes twelve nines. A set value goes through
            ' ReformatArrestNumber, and either result is then formatted to width 12.
            If String.IsNullOrEmpty(Me._ArrestingCaseNumber) Then
                val = "999999999999"
            Else
                val = ExportFormatter.ReformatArrestNumber(Me._ArrestingCaseNumber)
            End If
            Return ExportFormatter.FormatFieldNoPad(val, 12)
        End Get
        Set(ByVal value As String)
            _ArrestingCaseNumber = value
        End Set
    End Property

    Private _StateIDNumber As String
    <Export()> _
    Public Property StateIDNumber() As String
        Get
            Dim val As String = Nothing
            ' The Gender test comes before the empty test. A record with Gender "n" therefore
            ' outputs eight eights even when a state ID is stored, and eight nines appear only for
            ' an empty ID on a record whose Gender is not "n".
            If String.Compare(Gender, "n", True) = 0 Then
                val = "88888888"
            ElseIf String.IsNullOrEmpty(Me._StateIDNumber) Then
                val = "99999999"
            Else
                val = Me._StateIDNumber
            End If
            Return ExportFormatter.FormatFieldNoPad(val, 8)
        End Get
        Set(ByVal value As String)
            _StateIDNumber = value
        End Set
    End Property

    Private _FBINumber As String
    <Export()> _
    Public Property FBINumber() As String
        Get
            Dim val As String = Nothing
            ' Same precedence as StateIDNumber but with nine-character fillers. Gender "n" gives
            ' nine eights whatever is stored, an empty FBI number gives nine nines, and otherwise
            ' the stored value is used before width-9 formatting.
            If String.Compare(Gender, "n", True) = 0 Then
                val = "888888888"
            ElseIf String.IsNullOrEmpty(Me._FBINumber) Then
                val = "999999999"
            Else
                val = Me._FBINumber
            End If
            Return ExportFormatter.FormatFieldNoPad(val, 9)
        End Get
        Set(ByVal value As String)
            _FBINumber = value
        End Set
    End Property

    Private _ORINumber As String
    <Export()> _
    Public Property ORINumber() As String
        Get
            ' Starts from nine eights and replaces them only when a non-empty value is stored. An
            ' unset ORI number is never blank here.
            Dim val As String = "888888888"
            If Not String.IsNullOrEmpty(Me._ORINumber) Then
                val = Me._ORINumber
            End If
            Return ExportFormatter.FormatFieldNoPad(val, 9)
        End Get
        Set(ByVal value As String)
            _ORINumber = value
        End Set
    End Property

    Private _ArrestDate As Date?
    ''' <summary>
    ''' Besides feeding sArrestDate, the raw value is read directly by ReArrestOBTSNumber to build
    ''' its placeholder, so clearing it changes that field as well.
    ''' </summary>
    Public Property ArrestDate() As Date?
        Get
            Return _ArrestDate
        End Get
        Set(ByVal value As Date?)
            _ArrestDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sArrestDate() As String
        Get
            Dim val As String = String.Empty
            If Me.ArrestDate.HasValue Then
                val = Me.ArrestDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _OffenseDate As Date?
    Public Property OffenseDate() As Date?
        Get
            Return _OffenseDate
        End Get
        Set(ByVal value As Date?)
            _OffenseDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sOffenseDate() As String
        Get
            Dim val As String = String.Empty
            If Me.OffenseDate.HasValue Then
                val = Me.OffenseDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _MaxOffenseDate As Date?
    Public Property MaxOffenseDate() As Date?
        Get
            Return _MaxOffenseDate
        End Get
        Set(ByVal value As Date?)
            _MaxOffenseDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sMaxOffenseDate() As String
        Get
            Dim val As String = String.Empty
            If Me.MaxOffenseDate.HasValue Then
                val = Me.MaxOffenseDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _ClerkClockInDate As Date?
    Public Property ClerkClockInDate() As Date?
        Get
            Return _ClerkClockInDate
        End Get
        Set(ByVal value As Date?)
            _ClerkClockInDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sClerkClockInDate() As String
        Get
            Dim val As String = String.Empty
            If Me.ClerkClockInDate.HasValue Then
                val = Me.ClerkClockInDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _CapiasDate As Date?
    Public Property CapiasDate() As Date?
        Get
            Return _CapiasDate
        End Get
        Set(ByVal value As Date?)
            _CapiasDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sCapiasDate() As String
        Get
            Dim val As String = String.Empty
            If Me.CapiasDate.HasValue Then
                val = Me.CapiasDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _RearrestDate As Date?
    Public Property RearrestDate() As Date?
        Get
            Return _RearrestDate
        End Get
        Set(ByVal value As Date?)
            _RearrestDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sRearrestDate() As String
        Get
            Dim val As String = String.Empty
            If Me.RearrestDate.HasValue Then
                val = Me.RearrestDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _InitialChargeStatus As String
    ''' <summary>
    ''' The formatted status is read by ReArrestOBTSNumber, where a value equal to "C" under the
    ''' current culture's case-insensitive comparison switches on the placeholder logic.
    ''' </summary>
    <Export()> _
    Public Property InitialChargeStatus() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_InitialChargeStatus, 1)
        End Get
        Set(ByVal value As String)
            _InitialChargeStatus = value
        End Set
    End Property

    Private _ReArrestOBTSNumber As String
    <Export()> _
    Public Property ReArrestOBTSNumber() As String
        Get
            Dim val As String = Nothing
            ' Only a status of "C" or "c" can produce the "#" placeholder. Any other status,
            ' including an empty one, formats the stored re-arrest number to width 10 even when it
            ' is empty.
            If String.Equals(InitialChargeStatus, "C", StringComparison.CurrentCultureIgnoreCase) Then
                If String.IsNullOrEmpty(Me._ReArrestOBTSNumber) Then
                    'Valid OBTS numbers usually begin with 0, thus, this error value begins with #
                    val = "#" & Me.ArrestDate.GetValueOrDefault.ToString("yyyyMMdd")
                Else
                    ' When a re-arrest number exists, the "C" branch formats it exactly as the
                    ' non-"C" branch does. The status only matters when the number is missing.
                    val = ExportFormatter.FormatFieldNoPad(Me._ReArrestOBTSNumber, 10)
                End If
            Else
                val = ExportFormatter.FormatFieldNoPad(Me._ReArrestOBTSNumber, 10)
            End If

            ' The "#" placeholder skips FormatFieldNoPad, so it is nine characters long: "#" plus
            ' eight date digits. When ArrestDate is null, GetValueOrDefault yields the minimum
            ' date and the result is "#00010101".
            Return val
        End Get
        Set(ByVal value As String)
            _ReArrestOBTSNumber = value
        End Set
    End Property

    Private _InitialChargeLevel As String
    <Export()> _
    Public Property InitialChargeLevel() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_InitialChargeLevel, 1)
        End Get
        Set(ByVal value As String)
            _InitialChargeLevel = value
        End Set
    End Property

    Private _InitialChargeDegree As String
    <Export()> _
    Public Property InitialChargeDegree() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_InitialChargeDegree, 1)
        End Get
        Set(ByVal value As String)
            _InitialChargeDegree = value
        End Set
    End Property

    Private _InitialGeneralOffenseCharacter As String
    <Export()> _
    Public Property InitialGeneralOffenseCharacter() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_InitialGeneralOffenseCharacter, 1)
        End Get
        Set(ByVal value As String)
            _InitialGeneralOffenseCharacter = value
        End Set
    End Property

    Private _InitialStatuteChapter As String
    ''' <summary>
    ''' Chapter, section and subsection are stored raw and are not exported one by one. They reach
    ''' the output only through InitialStatuteNumber, joined into one field.
    ''' </summary>
    Public Property InitialStatuteChapter() As String
        Get
            Return Me._InitialStatuteChapter
        End Get
        Set(ByVal value As String)
            Me._InitialStatuteChapter = value
        End Set
    End Property

    Private _InitialStatuteSection As String
    Public Property InitialStatuteSection() As String
        Get
            Return Me._InitialStatuteSection
        End Get
        Set(ByVal value As String)
            Me._InitialStatuteSection = value
        End Set
    End Property

    Private _InitialStatuteSubSection As String
    Public Property InitialStatuteSubSection() As String
        Get
            Return Me._InitialStatuteSubSection
        End Get
        Set(ByVal value As String)
            Me._InitialStatuteSubSection = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property InitialStatuteNumber() As String
        Get
            ' Combines the three statute parts with the formatted InitialChargeLevel through
            ' FormatStatuteNumber2, then formats the joined text to width 25. Changing the charge
            ' level therefore also changes this field.
            Return ExportFormatter.FormatFieldNoPad(ExportFormatter.FormatStatuteNumber2(Me.InitialStatuteChapter, Me.InitialStatuteSection, Me.InitialStatuteSubSection, Me.InitialChargeLevel), 25)
        End Get
    End Property

    Private _InitialOffenseActivity As String
    <Export()> _
    Public Property InitialOffenseActivity() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_InitialOffenseActivity, 1)
        End Get
        Set(ByVal value As String)
            _InitialOffenseActivity = value
        End Set
    End Property

    Private _InitialChargeCode As String
    <Export()> _
    Public Property InitialChargeCode() As String
        Get
            ' Charge codes are the only four-character code fields in each charge block. Initial,
            ' prosecutor and court codes all use width 4.
            Return ExportFormatter.FormatFieldNoPad(_InitialChargeCode, 4)
        End Get
        Set(ByVal value As String)
            _InitialChargeCode = value
        End Set
    End Property

    Private _InitialStatuteDescription As String
    <Export()> _
    Public Property InitialStatuteDescription() As String
        Get
            ' The description is reformatted by ReformatChargeDescription first and only then
            ' limited by width-46 formatting. The width applies to the reformatted text, not to
            ' the stored text.
            Return ExportFormatter.FormatFieldNoPad(ExportFormatter.ReformatChargeDescription(Me._InitialStatuteDescription), 46)
        End Get
        Set(ByVal value As String)
            _InitialStatuteDescription = value
        End Set
    End Property

    Private _BondHearingDate As Date?
    ''' <summary>
    ''' The two hearing dates below follow the same pattern as the other nullable dates: a raw Date?
    ''' that is not exported, plus an exported eight-digit string that is empty when no date was
    ''' set.
    ''' </summary>
    Public Property BondHearingDate() As Date?
        Get
            Return _BondHearingDate
        End Get
        Set(ByVal value As Date?)
            _BondHearingDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sBondHearingDate() As String
        Get
            Dim val As String = String.Empty
            If Me.BondHearingDate.HasValue Then
                val = Me.BondHearingDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _AdversaryPrelimHearingDate As Date?
    Public Property AdversaryPrelimHearingDate() As Date?
        Get
            Return _AdversaryPrelimHearingDate
        End Get
        Set(ByVal value As Date?)
            _AdversaryPrelimHearingDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sAdversaryPrelimHearingDate() As String
        Get
            Dim val As String = String.Empty
            If Me.AdversaryPrelimHearingDate.HasValue Then
                val = Me.AdversaryPrelimHearingDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _ProsecutorChargeStatus As String
    <Export()> _
    Public Property ProsecutorChargeStatus() As String
        Get
            ' The prosecutor block repeats the initial-charge layout field for field: status,
            ' level, degree, offense character, statute number, activity, code and description.
            ' The same widths apply in each block.
            Return ExportFormatter.FormatFieldNoPad(_ProsecutorChargeStatus, 1)
        End Get
        Set(ByVal value As String)
            _ProsecutorChargeStatus = value
        End Set
    End Property

    Private _ProsecutorChargeLevel As String
    <Export()> _
    Public Property ProsecutorChargeLevel() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_ProsecutorChargeLevel, 1)
        End Get
        Set(ByVal value As String)
            _ProsecutorChargeLevel = value
        End Set
    End Property

    Private _ProsecutorChargeDegree As String
    <Export()> _
    Public Property ProsecutorChargeDegree() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_ProsecutorChargeDegree, 1)
        End Get
        Set(ByVal value As String)
            _ProsecutorChargeDegree = value
        End Set
    End Property

    Private _ProsecutorGeneralOffenseCharacter As String
    <Export()> _
    Public Property ProsecutorGeneralOffenseCharacter() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_ProsecutorGeneralOffenseCharacter, 1)
        End Get
        Set(ByVal value As String)
            _ProsecutorGeneralOffenseCharacter = value
        End Set
    End Property

    Private _ProsecutorStatuteChapter As String
    Public Property ProsecutorStatuteChapter() As String
        Get
            Return Me._ProsecutorStatuteChapter
        End Get
        Set(ByVal value As String)
            Me._ProsecutorStatuteChapter = value
        End Set
    End Property

    Private _ProsecutorStatuteSection As String
    Public Property ProsecutorStatuteSection() As String
        Get
            Return Me._ProsecutorStatuteSection
        End Get
        Set(ByVal value As String)
            Me._ProsecutorStatuteSection = value
        End Set
    End Property

    Private _ProsecutorStatuteSubSection As String
    Public Property ProsecutorStatuteSubSection() As String
        Get
            Return Me._ProsecutorStatuteSubSection
        End Get
        Set(ByVal value As String)
            Me._ProsecutorStatuteSubSection = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property ProsecutorStatuteNumber() As String
        Get
            ' Uses ProsecutorChargeLevel, not the initial level, as the fourth input. Each of the
            ' three statute numbers depends only on its own block's chapter, section, subsection
            ' and level.
            Return ExportFormatter.FormatFieldNoPad(ExportFormatter.FormatStatuteNumber2(Me.ProsecutorStatuteChapter, Me.ProsecutorStatuteSection, Me.ProsecutorStatuteSubSection, Me.ProsecutorChargeLevel), 25)
        End Get
    End Property

    Private _ProsecutorOffenseActivity As String
    <Export()> _
    Public Property ProsecutorOffenseActivity() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_ProsecutorOffenseActivity, 1)
        End Get
        Set(ByVal value As String)
            _ProsecutorOffenseActivity = value
        End Set
    End Property

    Private _ProsecutorChargeCode As String
    <Export()> _
    Public Property ProsecutorChargeCode() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_ProsecutorChargeCode, 4)
        End Get
        Set(ByVal value As String)
            _ProsecutorChargeCode = value
        End Set
    End Property

    Private _ProsecutorStatuteDescription As String
    <Export()> _
    Public Property ProsecutorStatuteDescription() As String
        Get
            ' The reformatted description is held in a local before width-46 formatting. The
            ' result is the same as the one-line form used by the initial and court descriptions.
            Dim val = ExportFormatter.ReformatChargeDescription(Me._ProsecutorStatuteDescription)
            Return ExportFormatter.FormatFieldNoPad(val, 46)
        End Get
        Set(ByVal value As String)
            _ProsecutorStatuteDescription = value
        End Set
    End Property

    Private _ProsecutorFileDate As Date?
    Public Property ProsecutorFileDate() As Date?
        Get
            Return _ProsecutorFileDate
        End Get
        Set(ByVal value As Date?)
            _ProsecutorFileDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sProsecutorFileDate() As String
        Get
            Dim val As String = String.Empty
            If Me.ProsecutorFileDate.HasValue Then
                val = Me.ProsecutorFileDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _ProsecutorFinalDecisionDate As Date?
    Public Property ProsecutorFinalDecisionDate() As Date?
        Get
            Return _ProsecutorFinalDecisionDate
        End Get
        Set(ByVal value As Date?)
            _ProsecutorFinalDecisionDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sProsecutorFinalDecisionDate() As String
        Get
            Dim val As String = String.Empty
            If Me.ProsecutorFinalDecisionDate.HasValue Then
                val = Me.ProsecutorFinalDecisionDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _ProsecutorFinalAction As String
    <Export()> _
    Public Property ProsecutorFinalAction() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_ProsecutorFinalAction, 1)
        End Get
        Set(ByVal value As String)
            _ProsecutorFinalAction = value
        End Set
    End Property

    Private _TypeOfCounsel As String
    <Export()> _
    Public Property TypeOfCounsel() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_TypeOfCounsel, 1)
        End Get
        Set(ByVal value As String)
            _TypeOfCounsel = value
        End Set
    End Property

    Private _CourtChargeStatus As String
    <Export()> _
    Public Property CourtChargeStatus() As String
        Get
            ' The court block repeats the same eight-field charge layout a third time and adds a
            ' decision date and an action taken after it.
            Return ExportFormatter.FormatFieldNoPad(_CourtChargeStatus, 1)
        End Get
        Set(ByVal value As String)
            _CourtChargeStatus = value
        End Set
    End Property

    Private _CourtChargeLevel As String
    <Export()> _
    Public Property CourtChargeLevel() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_CourtChargeLevel, 1)
        End Get
        Set(ByVal value As String)
            _CourtChargeLevel = value
        End Set
    End Property

    Private _CourtChargeDegree As String
    <Export()> _
    Public Property CourtChargeDegree() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_CourtChargeDegree, 1)
        End Get
        Set(ByVal value As String)
            _CourtChargeDegree = value
        End Set
    End Property

    Private _CourtGeneralOffenseCharacter As String
    <Export()> _
    Public Property CourtGeneralOffenseCharacter() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_CourtGeneralOffenseCharacter, 1)
        End Get
        Set(ByVal value As String)
            _CourtGeneralOffenseCharacter = value
        End Set
    End Property

    Private _CourtStatuteChapter As String
    Public Property CourtStatuteChapter() As String
        Get
            Return Me._CourtStatuteChapter
        End Get
        Set(ByVal value As String)
            Me._CourtStatuteChapter = value
        End Set
    End Property

    Private _CourtStatuteSection As String
    Public Property CourtStatuteSection() As String
        Get
            Return Me._CourtStatuteSection
        End Get
        Set(ByVal value As String)
            Me._CourtStatuteSection = value
        End Set
    End Property

    Private _CourtStatuteSubSection As String
    Public Property CourtStatuteSubSection() As String
        Get
            Return Me._CourtStatuteSubSection
        End Get
        Set(ByVal value As String)
            Me._CourtStatuteSubSection = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property CourtStatuteNumber() As String
        Get
            ' Court statute number. Chapter, section and subsection come from the court properties
            ' and the level comes from CourtChargeLevel, then the result is formatted to width 25
            ' like the other two statute numbers.
            Return ExportFormatter.FormatFieldNoPad(ExportFormatter.FormatStatuteNumber2(Me.CourtStatuteChapter, Me.CourtStatuteSection, Me.CourtStatuteSubSection, Me.CourtChargeLevel), 25)
        End Get
    End Property

    Private _CourtOffenseActivity As String
    <Export()> _
    Public Property CourtOffenseActivity() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_CourtOffenseActivity, 1)
        End Get
        Set(ByVal value As String)
            _CourtOffenseActivity = value
        End Set
    End Property

    Private _CourtChargeCode As String
    <Export()> _
    Public Property CourtChargeCode() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_CourtChargeCode, 4)
        End Get
        Set(ByVal value As String)
            _CourtChargeCode = value
        End Set
    End Property

    Private _CourtStatuteDescription As String
    <Export()> _
    Public Property CourtStatuteDescription() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(ExportFormatter.ReformatChargeDescription(Me._CourtStatuteDescription), 46)
        End Get
        Set(ByVal value As String)
            _CourtStatuteDescription = value
        End Set
    End Property

    Private _CourtDecisionDate As Date?
    Public Property CourtDecisionDate() As Date?
        Get
            Return _CourtDecisionDate
        End Get
        Set(ByVal value As Date?)
            _CourtDecisionDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sCourtDecisionDate() As String
        Get
            Dim val As String = String.Empty
            If Me.CourtDecisionDate.HasValue Then
                val = Me.CourtDecisionDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _CourtActionTaken As String
    <Export()> _
    Public Property CourtActionTaken() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_CourtActionTaken, 1)
        End Get
        Set(ByVal value As String)
            _CourtActionTaken = value
        End Set
    End Property

    Private _DefendantAttorneyName As String
    <Export()> _
    Public Property DefendantAttorneyName() As String
        Get
            ' Both attorney names and JudgeName are formatted to width 30, the same width used for
            ' the defendant name fields.
            Return ExportFormatter.FormatFieldNoPad(_DefendantAttorneyName, 30)
        End Get
        Set(ByVal value As String)
            _DefendantAttorneyName = value
        End Set
    End Property

    Private _PlaintiffAttorneyName As String
    <Export()> _
    Public Property PlaintiffAttorneyName() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_PlaintiffAttorneyName, 30)
        End Get
        Set(ByVal value As String)
            _PlaintiffAttorneyName = value
        End Set
    End Property

    Private _TypeOfTrial As String
    ''' <summary>
    ''' TrialType is the only setter for the trial type field and has no Export attribute.
    ''' TypeOfTrial below reads the same field and is the exported one, so the value is written once
    ''' under that name.
    ''' </summary>
    Public Property TrialType() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_TypeOfTrial, 1)
        End Get
        Set(ByVal value As String)
            _TypeOfTrial = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property TypeOfTrial() As String
        Get
            ' Returns the same formatted text as TrialType's getter. The two properties never
            ' differ.
            Return ExportFormatter.FormatFieldNoPad(_TypeOfTrial, 1)
        End Get
    End Property

    Private _CourtFinalPlea As String
    <Export()> _
    Public Property CourtFinalPlea() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_CourtFinalPlea, 1)
        End Get
        Set(ByVal value As String)
            _CourtFinalPlea = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sDatePreTrialDiversionComplete() As String
        Get
            ' Always returns an empty string. The field still takes its slot between pipes, so
            ' every record has the same number of fields whether or not this value is known.
            Return String.Empty
        End Get
    End Property

    Private _SentenceImposedDate As Date?
    Public Property SentenceImposedDate() As Date?
        Get
            Return _SentenceImposedDate
        End Get
        Set(ByVal value As Date?)
            _SentenceImposedDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sSentenceImposedDate() As String
        Get
            Dim val As String = String.Empty
            If Me.SentenceImposedDate.HasValue Then
                val = Me.SentenceImposedDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _SentenceEffectiveDate As Date?
    Public Property SentenceEffectiveDate() As Date?
        Get
            Return _SentenceEffectiveDate
        End Get
        Set(ByVal value As Date?)
            _SentenceEffectiveDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sSentenceEffectiveDate() As String
        Get
            Dim val As String = String.Empty
            If Me.SentenceEffectiveDate.HasValue Then
                val = Me.SentenceEffectiveDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _JudgeName As String
    <Export()> _
    Public Property JudgeName() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_JudgeName, 30)
        End Get
        Set(ByVal value As String)
            _JudgeName = value
        End Set
    End Property

    Private _SentenceStatus As String
    <Export()> _
    Public Property SentenceStatus() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_SentenceStatus, 1)
        End Get
        Set(ByVal value As String)
            _SentenceStatus = value
        End Set
    End Property

    Private _CourtDocketNumber As String
    <Export()> _
    Public Property CourtDocketNumber() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_CourtDocketNumber, 20)
        End Get
        Set(ByVal value As String)
            _CourtDocketNumber = value
        End Set
    End Property

    Private _CourtDocketSequenceNumber As String
    <Export()> _
    Public Property CourtDocketSequenceNumber() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_CourtDocketSequenceNumber, 3)
        End Get
        Set(ByVal value As String)
            _CourtDocketSequenceNumber = value
        End Set
    End Property

    Private _OBTSMinConfinementYears As Decimal
    ''' <summary>
    ''' Length parts are Decimal fields that default to zero when never set, so a record with no
    ''' minimum confinement passes 0, 0, 0 to the formatter rather than null.
    ''' </summary>
    Public Property OBTSMinConfinementYears() As Decimal
        Get
            Return Me._OBTSMinConfinementYears
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSMinConfinementYears = value
        End Set
    End Property

    Private _OBTSMinConfinementMonths As Decimal
    Public Property OBTSMinConfinementMonths() As Decimal
        Get
            Return Me._OBTSMinConfinementMonths
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSMinConfinementMonths = value
        End Set
    End Property

    Private _OBTSMinConfinementDays As Decimal
    Public Property OBTSMinConfinementDays() As Decimal
        Get
            Return Me._OBTSMinConfinementDays
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSMinConfinementDays = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property MinConfinementLength() As String
        Get
            ' Passes the three minimum-confinement parts straight to FormatConfinementLength.
            ' Unlike the maximum, probation and community-control lengths, there is no code
            ' property that can override them.
            Return ExportFormatter.FormatConfinementLength(Me.OBTSMinConfinementYears, Me.OBTSMinConfinementMonths, Me.OBTSMinConfinementDays)
        End Get
    End Property

    Private _OBTSMaxConfLengthCode As String
    ''' <summary>
    ''' When this code is non-empty it takes the place of the maximum-confinement years, months and
    ''' days in the output, and those three values are ignored.
    ''' </summary>
    Public Property OBTSMaxConfinementLengthCode() As String
        Get
            Return Me._OBTSMaxConfLengthCode
        End Get
        Set(ByVal value As String)
            Me._OBTSMaxConfLengthCode = value
        End Set
    End Property

    Private _OBTSMaxConfinementYears As Decimal
    Public Property OBTSMaxConfinementYears() As Decimal
        Get
            Return Me._OBTSMaxConfinementYears
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSMaxConfinementYears = value
        End Set
    End Property

    Private _OBTSMaxConfinementMonths As Decimal
    Public Property OBTSMaxConfinementMonths() As Decimal
        Get
            Return Me._OBTSMaxConfinementMonths
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSMaxConfinementMonths = value
        End Set
    End Property

    Private _OBTSMaxConfinementDays As Decimal
    Public Property OBTSMaxConfinementDays() As Decimal
        Get
            Return Me._OBTSMaxConfinementDays
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSMaxConfinementDays = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property MaxConfinementLength() As String
        Get
            Dim val As String = Nothing
            ' A non-empty code is used as is, with no width formatting. Only when the code is null
            ' or empty are the years, months and days turned into text by FormatConfinementLength.
            If Not String.IsNullOrEmpty(Me.OBTSMaxConfinementLengthCode) Then
                'use OBTS values
                val = Me.OBTSMaxConfinementLengthCode
            Else
                val = ExportFormatter.FormatConfinementLength(OBTSMaxConfinementYears, OBTSMaxConfinementMonths, OBTSMaxConfinementDays)
            End If

            ' Guards against a Nothing result from either branch, so the field comes out as an
            ' empty string and never as a null value.
            If val IsNot Nothing Then
                Return val
            End If
            Return String.Empty
        End Get
    End Property

    Private _ConfinementTypeCode As String
    <Export()> _
    Public Property ConfinementTypeCode() As String
        Get
            Return ExportFormatter.FormatFieldNoPad(_ConfinementTypeCode, 1)
        End Get
        Set(ByVal value As String)
            _ConfinementTypeCode = value
        End Set
    End Property

    Private _OBTSSuspendConfinementYears As Decimal
    Public Property OBTSSuspendConfinementYears() As Decimal
        Get
            Return Me._OBTSSuspendConfinementYears
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSSuspendConfinementYears = value
        End Set
    End Property

    Private _OBTSSuspendConfinementMonths As Decimal
    Public Property OBTSSuspendConfinementMonths() As Decimal
        Get
            Return Me._OBTSSuspendConfinementMonths
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSSuspendConfinementMonths = value
        End Set
    End Property

    Private _OBTSSuspendConfinementDays As Decimal
    Public Property OBTSSuspendConfinementDays() As Decimal
        Get
            Return Me._OBTSSuspendConfinementDays
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSSuspendConfinementDays = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property SuspendConfinementLength() As String
        Get
            ' Suspended confinement has no override code. The output is always built from the
            ' three decimal parts.
            Return ExportFormatter.FormatConfinementLength(Me.OBTSSuspendConfinementYears, Me.OBTSSuspendConfinementMonths, Me.OBTSSuspendConfinementDays)
        End Get
    End Property

    Private _OBTSCreditTimeServedHours As Decimal
    Public Property OBTSCreditTimeServedHours() As Decimal
        Get
            Return Me._OBTSCreditTimeServedHours
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSCreditTimeServedHours = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sCreditTimeServedDays() As String
        Get
            Dim val As String = String.Empty
            ' Zero or negative hours give an empty string, so no value is written for records
            ' without credit time.
            If Me.OBTSCreditTimeServedHours > 0 Then
                'convert hours to days by dividing by 24
                val = Convert.ToInt32(Me.OBTSCreditTimeServedHours / 24).ToString
            End If
            Return val
        End Get
    End Property

    Private _OBTSProbLengthCode As String
    ''' <summary>
    ''' When non-empty, this probation length code is written in place of the years, months and days
    ''' in ProbationLength.
    ''' </summary>
    Public Property OBTSProbLengthCode() As String
        Get
            Return Me._OBTSProbLengthCode
        End Get
        Set(ByVal value As String)
            Me._OBTSProbLengthCode = value
        End Set
    End Property

    Private _OBTSProbationLengthYears As Decimal
    Public Property OBTSProbationLengthYears() As Decimal
        Get
            Return Me._OBTSProbationLengthYears
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSProbationLengthYears = value
        End Set
    End Property

    Private _OBTSProbationLengthMonths As Decimal
    Public Property OBTSProbationLengthMonths() As Decimal
        Get
            Return Me._OBTSProbationLengthMonths
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSProbationLengthMonths = value
        End Set
    End Property

    Private _OBTSProbationLengthDays As Decimal
    Public Property OBTSProbationLengthDays() As Decimal
        Get
            Return Me._OBTSProbationLengthDays
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSProbationLengthDays = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property ProbationLength() As String
        Get
            Dim val As String = string.Empty
            ' Same precedence as MaxConfinementLength: a non-empty code wins and is written
            ' without width formatting. Otherwise the three probation parts are formatted.
            If Not String.IsNullOrEmpty(OBTSProbLengthCode) Then
                val = OBTSProbLengthCode
            Else
                val = ExportFormatter.FormatConfinementLength(Me.OBTSProbationLengthYears, Me.OBTSProbationLengthMonths, Me.OBTSProbationLengthDays)
            End If

            ' Turns a Nothing result from FormatConfinementLength into an empty string so the
            ' field always has text.
            If val IsNot Nothing Then
                Return val
            End If
            Return String.Empty
        End Get
    End Property

    Private _OBTSCommCtrlLengthCode As String
    Public Property OBTSCommCtrlLengthCode() As String
        Get
            Return Me._OBTSCommCtrlLengthCode
        End Get
        Set(ByVal value As String)
            Me._OBTSCommCtrlLengthCode = value
        End Set
    End Property

    Private _OBTSCommunityControlYears As Decimal
    Public Property OBTSCommunityControlYears() As Decimal
        Get
            Return Me._OBTSCommunityControlYears
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSCommunityControlYears = value
        End Set
    End Property

    Private _OBTSCommunityControlMonths As Decimal
    Public Property OBTSCommunityControlMonths() As Decimal
        Get
            Return Me._OBTSCommunityControlMonths
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSCommunityControlMonths = value
        End Set
    End Property

    Private _OBTSCommunityControlDays As Decimal
    Public Property OBTSCommunityControlDays() As Decimal
        Get
            Return Me._OBTSCommunityControlDays
        End Get
        Set(ByVal value As Decimal)
            Me._OBTSCommunityControlDays = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property CommunityControlLength() As String
        Get
            Dim val As String = Nothing
            If Not String.IsNullOrEmpty(Me.OBTSCommCtrlLengthCode) Then
                ' Only two codes are recognised. "19" gives nine sixes and "21" gives nine fives.
                ' Any other non-empty code gives an empty field, and in every non-empty case the
                ' years, months and days are ignored.
                Select Case Me.OBTSCommCtrlLengthCode
                    Case "19"
                        val = "666666666"
                    Case "21"
                        val = "555555555"
                    Case Else
                        val = String.Empty
                End Select
            Else
                ' The community-control years, months and days are used only when no code is set.
                val = ExportFormatter.FormatConfinementLength(Me.OBTSCommunityControlYears, Me.OBTSCommunityControlMonths, Me.OBTSCommunityControlDays)
            End If

            ' Both the code branch and the formatted branch can leave val as a non-null string.
            ' This check turns only a Nothing result from the formatter into an empty string.
            If val IsNot Nothing Then
                Return val
            End If
            Return String.Empty
        End Get
    End Property

    Private _OBTSLicenseSuspendedYears As Decimal
    Private _OBTSLicenseSuspendedMonths As Decimal
    Private _OBTSLicenseSuspendedDays As Decimal

    Private _DateSupervisionCompleted As Date?
    Public Property DateSupervisionCompleted() As Date?
        Get
            Return _DateSupervisionCompleted
        End Get
        Set(ByVal value As Date?)
            _DateSupervisionCompleted = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sDateSupervisionCompleted() As String
        Get
            Dim val As String = String.Empty
            If Me.DateSupervisionCompleted.HasValue Then
                val = Me.DateSupervisionCompleted.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _FineAmount As Decimal
    ''' <summary>
    ''' The three money amounts are stored as plain decimals and are not exported. Only their string
    ''' forms below are written.
    ''' </summary>
    Public Property FineAmount() As Decimal
        Get
            Return Me._FineAmount
        End Get
        Set(ByVal value As Decimal)
            Me._FineAmount = value
        End Set
    End Property

    Private _CourtCostAmount As Decimal
    Public Property CourtCostAmount() As Decimal
        Get
            Return Me._CourtCostAmount
        End Get
        Set(ByVal value As Decimal)
            Me._CourtCostAmount = value
        End Set
    End Property

    Private _RestitutionAmount As Decimal
    Public Property RestitutionAmount() As Decimal
        Get
            Return Me._RestitutionAmount
        End Get
        Set(ByVal value As Decimal)
            Me._RestitutionAmount = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property FineAmountExport() As String
        Get
            ' The "###0.00" format has no thousands separator and always shows two decimals. For
            ' example, 1234.5 gives "1234.50", 0 gives "0.00" and -5 gives "-5.00". The decimal
            ' separator follows the current culture.
            Return Me._FineAmount.ToString("###0.00")
        End Get
    End Property
    <Export()> _
    Public ReadOnly Property CourtCostAmountExport() As String
        Get
            Return Me._CourtCostAmount.ToString("###0.00")
        End Get
    End Property
    <Export()> _
    Public ReadOnly Property RestitutionAmountExport() As String
        Get
            Return Me._RestitutionAmount.ToString("###0.00")
        End Get
    End Property

    Private _SentenceProvision1 As String
    ''' <summary>
    ''' The five provision codes are stored raw and are not exported one by one. They are combined
    ''' into the single SentenceProvisions field.
    ''' </summary>
    Public Property SentenceProvision1() As String
        Get
            Return Me._SentenceProvision1
        End Get
        Set(ByVal value As String)
            Me._SentenceProvision1 = value
        End Set
    End Property

    Private _SentenceProvision2 As String
    Public Property SentenceProvision2() As String
        Get
            Return Me._SentenceProvision2
        End Get
        Set(ByVal value As String)
            Me._SentenceProvision2 = value
        End Set
    End Property

    Private _SentenceProvision3 As String
    Public Property SentenceProvision3() As String
        Get
            Return Me._SentenceProvision3
        End Get
        Set(ByVal value As String)
            Me._SentenceProvision3 = value
        End Set
    End Property

    Private _SentenceProvision4 As String
    Public Property SentenceProvision4() As String
        Get
            Return Me._SentenceProvision4
        End Get
        Set(ByVal value As String)
            Me._SentenceProvision4 = value
        End Set
    End Property

    Private _SentenceProvision5 As String
    Public Property SentenceProvision5() As String
        Get
            Return Me._SentenceProvision5
        End Get
        Set(ByVal value As String)
            Me._SentenceProvision5 = value
        End Set
    End Property

    <Export()> _
    Public ReadOnly Property SentenceProvisions() As String
        Get
            ' Each provision is formatted to width 1 and trimmed, then all five are joined with no
            ' separator. A provision that formats to whitespace or nothing drops out, so the field
            ' length varies and later codes shift left instead of keeping a fixed position.
            Return ExportFormatter.FormatFieldNoPad(_SentenceProvision1, 1).Trim & ExportFormatter.FormatFieldNoPad(_SentenceProvision2, 1).Trim & ExportFormatter.FormatFieldNoPad(_SentenceProvision3, 1).Trim & ExportFormatter.FormatFieldNoPad(_SentenceProvision4, 1).Trim & ExportFormatter.FormatFieldNoPad(_SentenceProvision5, 1).Trim
        End Get
    End Property

    Private _SpecialSentenceProvision1 As String
    ''' <summary>
    ''' The seven special provisions work like the five sentence provisions. They are stored raw and
    ''' written only through SpecialSentenceProvisions.
    ''' </summary>
    Public Property SpecialSentenceProvision1() As String
        Get
            Return Me._SpecialSentenceProvision1
        End Get
        Set(ByVal value As String)
            Me._SpecialSentenceProvision1 = value
        End Set
    End Property

    Private _SpecialSentenceProvision2 As String
    Public Property SpecialSentenceProvision2() As String
        Get
            Return Me._SpecialSentenceProvision2
        End Get
        Set(ByVal value As String)
            Me._SpecialSentenceProvision2 = value
        End Set
    End Property

    Private _SpecialSentenceProvision3 As String
    Public Property SpecialSentenceProvision3() As String
        Get
            Return Me._SpecialSentenceProvision3
        End Get
        Set(ByVal value As String)
            Me._SpecialSentenceProvision3 = value
        End Set
    End Property

    Private _SpecialSentenceProvision4 As String
    Public Property SpecialSentenceProvision4() As String
        Get
            Return Me._SpecialSentenceProvision4
        End Get
        Set(ByVal value As String)
            Me._SpecialSentenceProvision4 = value
        End Set
    End Property

    Private _SpecialSentenceProvision5 As String
    Public Property SpecialSentenceProvision5() As String
        Get
            Return Me._SpecialSentenceProvision5
        End Get
        Set(ByVal value As String)
            Me._SpecialSentenceProvision5 = value
        End Set
    End Property

    Private _SpecialSentenceProvision6 As String
    Public Property SpecialSentenceProvision6() As String
        Get
            Return Me._SpecialSentenceProvision6
        End Get
        Set(ByVal value As String)
            Me._SpecialSentenceProvision6 = value
        End Set
    End Property

    Private _SpecialSentenceProvision7 As String
    Public Property SpecialSentenceProvision7() As String
        Get
            Return Me._SpecialSentenceProvision7
        End Get
        Set(ByVal value As String)
            Me._SpecialSentenceProvision7 = value
        End Set
    End Property

    <Export()> _
    Public ReadOnly Property SpecialSentenceProvisions() As String
        Get
            ' Same join rule as SentenceProvisions but over seven codes. Each is formatted to
            ' width 1, trimmed and appended without separators, so blank codes leave no gap in the
            ' result.
            Return ExportFormatter.FormatFieldNoPad(_SpecialSentenceProvision1, 1).Trim & ExportFormatter.FormatFieldNoPad(_SpecialSentenceProvision2, 1).Trim & ExportFormatter.FormatFieldNoPad(_SpecialSentenceProvision3, 1).Trim & ExportFormatter.FormatFieldNoPad(_SpecialSentenceProvision4, 1).Trim & ExportFormatter.FormatFieldNoPad(_SpecialSentenceProvision5, 1).Trim & ExportFormatter.FormatFieldNoPad(_SpecialSentenceProvision6, 1).Trim & ExportFormatter.FormatFieldNoPad(_SpecialSentenceProvision7, 1).Trim
        End Get
    End Property

    Private _OBTSDrugTraffickingTermYears As Decimal
    Private _OBTSDrugTraffickingTermMonths As Decimal
    Private _OBTSDrugTraffickingTermDays As Decimal

    Private _CostOfSupervisionRate As Decimal
    Private _CountyOfSupervision As String

    Private _ReOpenDate As Date?
    ''' <summary>
    ''' ReOpenDate and the date fields after it use the same raw-date and exported-string pattern.
    ''' An empty string stands for a missing date.
    ''' </summary>
    Public Property ReOpenDate() As Date?
        Get
            Return _ReOpenDate
        End Get
        Set(ByVal value As Date?)
            _ReOpenDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sReOpenDate() As String
        Get
            Dim val As String = String.Empty
            If Me.ReOpenDate.HasValue Then
                val = Me.ReOpenDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _ReOpenReason As String
    <Export()> _
    Public Property ReOpenReason() As String
        Get
            ' The re-open reason is a single-character code, formatted like the other
            ' one-character status fields.
            Return ExportFormatter.FormatFieldNoPad(_ReOpenReason, 1)
        End Get
        Set(ByVal value As String)
            _ReOpenReason = value
        End Set
    End Property

    Private _ReOpenedChargeClosedDate As Date?
    ''' <summary>
    ''' The property name differs slightly from its backing field, and the exported string form
    ''' below reads the property. The record-building code sees only sReOpenChargeClosedDate.
    ''' </summary>
    Public Property ReOpenChargeClosedDate() As Date?
        Get
            Return _ReOpenedChargeClosedDate
        End Get
        Set(ByVal value As Date?)
            _ReOpenedChargeClosedDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sReOpenChargeClosedDate() As String
        Get
            Dim val As String = String.Empty
            If Me.ReOpenChargeClosedDate.HasValue Then
                val = Me.ReOpenChargeClosedDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property

    Private _AppealDate As Date?
    Public Property AppealDate() As Date?
        Get
            Return _AppealDate
        End Get
        Set(ByVal value As Date?)
            _AppealDate = value
        End Set
    End Property
    <Export()> _
    Public ReadOnly Property sAppealDate() As String
        Get
            Dim val As String = String.Empty
            If Me.AppealDate.HasValue Then
                val = Me.AppealDate.GetValueOrDefault.ToString("yyyyMMdd")
            End If
            Return val
        End Get
    End Property
    Public Overrides Function ToString() As String
        ' Builds the export line by reflection, not with a fixed list. Adding, removing or
        ' un-marking an Export property changes the record layout and the field count.
        Dim m_text As New StringBuilder
        Dim props() = GetType(cExportOBTS).GetProperties
        ' Keeps only properties that carry the Export attribute, with inherited attributes
        ' included. Raw dates, decimals and statute parts drop out here and appear only through
        ' their exported string forms.
        Dim query = From m In props
                    Where m.GetCustomAttributes(GetType(ExportAttribute), True).Count > 0
        ' Counts the exported properties visited so far, so the loop can tell the last field from
        ' the rest.
        Dim num = 0
        ' Fields are appended in the order GetProperties returns them. The position of each value
        ' in the line comes from that order.
        For Each m As PropertyInfo In query
            num += 1
            ' The class marks 84 properties with Export. The first 83 values are each followed by
            ' a pipe and the 84th is written without one, so the line has 83 pipes and no trailing
            ' delimiter. Any change to the number of exported properties needs a matching change
            ' to this limit.
            If num < 84 Then
                ' ToString is called on each value, so every exported getter must return a
                ' non-Nothing string for the line to be built.
                m_text.Append(m.GetValue(Me, Nothing).ToString & "|")
            Else
                m_text.Append(m.GetValue(Me, Nothing).ToString)
            End If
        Next
        Return m_text.ToString
    End Function

End Class
