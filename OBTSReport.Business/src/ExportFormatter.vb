' Shared helpers turn raw report values into export text. They convert a typed value to a
' length-limited string, strip identifiers down to letters and digits, build a dotted statute
' number and encode a confinement term as years, months and days. The methods share no state and
' do not call one another, so each can be called on its own in any order.
Imports System.Text.RegularExpressions
Public Class ExportFormatter

    ''' <summary>
    ''' Returns an empty string for Nothing and for any runtime type not named in the cases below.
    ''' Values are never padded, only cut to piLen characters; "ABCDEF" with piLen 3 gives "ABC".
    ''' </summary>
    Public Shared Function FormatFieldNoPad(pItem As Object, piLen As Integer) As String
        Dim sFormattedValue As String = String.Empty
        Dim sFormatString As String = String.Empty

        If pItem IsNot Nothing Then
            Try
                ' Matches on the full runtime type name. Because sFormatString stays empty, each
                ' case takes the plain ToString branch, so dates and decimals come out in the
                ' current culture's format.
                Select Case pItem.GetType().ToString
                    Case "System.String"
                        If sFormatString.Length = 0 Then
                            sFormattedValue = CType(pItem, String)
                        Else
                            sFormattedValue = String.Format(sFormatString, CType(pItem, String))
                        End If

                    Case "System.DateTime"
                        If sFormatString.Length = 0 Then
                            sFormattedValue = CType(pItem, Date).ToString
                        Else
                            sFormattedValue = String.Format(sFormatString, CType(pItem, Date))
                        End If

                    Case "System.Int16"
                        If sFormatString.Length = 0 Then
                            sFormattedValue = CType(pItem, Int16).ToString
                        Else
                            sFormattedValue = String.Format(sFormatString, CType(pItem, Int16))
                        End If

                    Case "System.Int32"
                        If sFormatString.Length = 0 Then
                            sFormattedValue = CType(pItem, Int32).ToString
                        Else
                            sFormattedValue = String.Format(sFormatString, CType(pItem, Int32))
                        End If

                    Case "System.Decimal"
                        If sFormatString.Length = 0 Then
                            sFormattedValue = CType(pItem, Decimal).ToString
                        Else
                            sFormattedValue = String.Format(sFormatString, CType(pItem, Decimal))
                        End If


                    Case "System.Boolean"
                        If sFormatString.Length = 0 Then
                            sFormattedValue = CType(pItem, Boolean).ToString
                        Else
                            sFormattedValue = String.Format(sFormatString, CType(pItem, Boolean))
                        End If
                End Select

            Catch ex As Exception
                Throw
            Finally
                ' Runs in Finally, so truncation applies to whatever text was produced before
                ' leaving the Try.
                If sFormattedValue.Length > piLen Then sFormattedValue = sFormattedValue.Substring(0, piLen)
            End Try
        End If
        Return sFormattedValue
    End Function

    Public Shared Function ReformatSSN(psSSN As String) As String
        Dim sFormattedValue As String = String.Empty
        If Not String.IsNullOrEmpty(psSSN) Then
            Try
                ' Keeps digits only, so "123-45-6789" becomes "123456789". Null or empty input
                ' gives an empty string.
                sFormattedValue = Regex.Replace(psSSN, "[^0-9]", String.Empty)
            Catch ex As Exception
                Throw
            End Try
        End If
        Return sFormattedValue
    End Function

    Public Shared Function ReformatArrestNumber(ByVal psArrestNumber As String) As String
        Try
            ' Keeps ASCII letters and digits with their case unchanged. A null argument makes
            ' Regex.Replace throw, and the Catch rethrows it.
            Return Regex.Replace(psArrestNumber, "[^a-zA-Z0-9]", String.Empty)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A charge level of "C" or "L", in any case, returns a fixed 25-character filler instead of a
    ''' statute. Any other level gives the chapter, section and subsection, each trimmed and joined
    ''' by dots. For example, "893", "13", "1a" gives "893.13.1a".
    ''' </summary>
    Public Shared Function FormatStatuteNumber2(psChapter As String, psSection As String, psSubSect As String, psChargeLevel As String) As String
        Dim sFormattedValue As String = Nothing

        psChargeLevel = If(psChargeLevel = Nothing, String.Empty, psChargeLevel)
        Select Case psChargeLevel.ToUpper
            Case "C"
                sFormattedValue = "8888888888888888888888888"
            Case "L"
                sFormattedValue = "9999999999999999999999999"
            Case Else
                psChapter = If(psChapter = Nothing, String.Empty, psChapter)
                psSection = If(psSection = Nothing, String.Empty, psSection)
                psSubSect = If(psSubSect = Nothing, String.Empty, psSubSect)
                sFormattedValue = String.Format("{0}.{1}.{2}", psChapter.Trim(), psSection.Trim(), psSubSect.Trim())
                ' Blanks out the result only when all three parts are empty. A partly empty result
                ' such as "893.." is returned unchanged.
                If String.Equals(sFormattedValue.Trim, "..", StringComparison.CurrentCultureIgnoreCase) Then
                    sFormattedValue = String.Empty
                End If
        End Select

        Return sFormattedValue
    End Function

    Public Shared Function ReformatChargeDescription(ByVal psInput As String) As String
        Dim sFormattedValue As String = String.Empty
        If psInput IsNot Nothing Then
            Try
                ' Each character other than a letter, digit or space becomes a space. The next
                ' step then collapses every run of two or more whitespace characters into one
                ' space. "DUI-BAC >.08" becomes "DUI BAC 08". Leading and trailing spaces are not
                ' trimmed.
                sFormattedValue = Regex.Replace(psInput, "[^a-zA-Z0-9 ]", " ")
                sFormattedValue = Regex.Replace(sFormattedValue, "\s{2,}", " ")
            Catch ex As Exception
                Throw
            End Try
        End If
        Return sFormattedValue
    End Function

    Public Shared Function ReformatCaseNumber(ByVal psCaseNumber As String) As String
        Try
            psCaseNumber = If(psCaseNumber = Nothing, String.Empty, psCaseNumber)
            ' Uppercasing first keeps lowercase letters, so "2021-cf-0012" becomes "2021CF0012".
            Return Regex.Replace(psCaseNumber.ToUpper, "[^A-Z0-9]", String.Empty)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The output is years, months and days, each zero-padded to three digits, joined together with
    ''' the leading zeros then stripped. An input of 1.5 years gives 6 months and "001006000", which
    ''' becomes "1006000".
    ''' </summary>
    Public Shared Function FormatConfinementLength(pdYears As Decimal, pdMonths As Decimal, pdDays As Decimal) As String
        Dim sFormattedValue As String = String.Empty
        Dim sYears, sMonths, sDays As String

        Try
            Dim dYears As Double = Convert.ToDouble(pdYears)
            Dim dMonths As Double = Convert.ToDouble(pdMonths)
            Dim dDays As Double = Convert.ToDouble(pdDays)

            'Check whether any of the input values have a fraction
            Dim dWholeYears As Double = Math.Truncate(dYears)
            Dim dFract As Double = dYears - dWholeYears
            ' A fractional year carries into months at 12 per year, and a fractional month carries
            ' into days at 30 per month.
            If dFract > 0 Then dMonths += (dFract * 12)

            Dim dWholeMonths As Double = Math.Truncate(dMonths)
            dFract = dMonths - dWholeMonths
            If dFract > 0 Then dDays += (dFract * 30)

            ' When any part exceeds three digits, the term is recomputed by adding it to today's
            ' date. The elapsed days are then split into years of 365.25 days. For 1000 days this
            ' gives 2 years and 269.5 days, which rounds to 270. The result depends on today's
            ' date, and dates past the DateTime range throw.
            If dWholeYears > 999.0 OrElse
                dWholeMonths > 999.0 OrElse
                    dDays > 999.0 Then

                Dim dResult As Date = Date.Today.AddYears(CInt(dWholeYears))
                dResult = dResult.AddMonths(CInt(dWholeMonths))
                dResult = dResult.AddDays(CInt(dDays))
                dDays = DateAndTime.DateDiff(DateInterval.Day, Date.Today, dResult)
                dWholeYears = Math.Truncate(dDays / 365.25)
                dDays = dDays - dWholeYears * 365.25
                dDays = Math.Round(dDays)
                ' Any months are now in the day count, so they are derived again from it.
                If dWholeMonths > 0 OrElse
                    dDays > 999.0 Then

                    ' Months are counted at 30.42 days each, and the remaining days are truncated.
                    dWholeMonths = Math.Truncate(dDays / 30.42)
                    dDays = dDays - (dWholeMonths * 30.42)
                    dDays = Math.Truncate(dDays)
                End If
            End If

            sYears = dWholeYears.ToString("000")
            sMonths = dWholeMonths.ToString("000")
            sDays = dDays.ToString("000")
            sFormattedValue = String.Format("{0}{1}{2}", sYears, sMonths, sDays)
            ' With no leading zeros kept, the width varies, and an all-zero term returns an empty
            ' string.
            sFormattedValue = sFormattedValue.TrimStart("0"c)

        Catch ex As Exception
            Throw
        End Try
        Return sFormattedValue
    End Function

End Class
