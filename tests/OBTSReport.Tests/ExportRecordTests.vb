''' <summary>
''' Checks the pipe-separated line that cExportOBTS.ToString builds for one charge: the field count,
''' the fixed fillers, how values are cut and reformatted, and how a long confinement term is
''' rewritten. The first test fills one record and checks fields by position, the second shows the
''' filler used when the gender is N, and the theory converts a written term back into days and
''' compares it with the term it came from.
''' </summary>
Public Class ExportRecordTests

    <Fact>
    Public Sub ExportLineHas84FieldsWithWidthsFillersAndDates()
        Dim row As New cExportOBTS With {
            .MessageType = "AB",
            .CaseNumber = "2026CF000123XX99",
            .UniformCaseNumber = "262026CF000123AXXXMB",
            .DefendantName = "DOE JOHN",
            .Gender = "M",
            .DOB = New Date(1980, 2, 3),
            .SSN = "123-45-6789",
            .DateRecordUpdated = New Date(2026, 1, 2, 13, 4, 5),
            .InitialChargeStatus = "C",
            .ArrestDate = New Date(2026, 1, 1),
            .FineAmount = 1234.5D}
        Dim fields = row.ToString.Split("|"c)

        Assert.Equal(84, fields.Length)
        ' Values are cut or reshaped: the message type "AB" keeps only its first letter, the case
        ' number is cut to 14 characters, the update time becomes yyyyMMddHHmmss and the SSN loses
        ' its dashes.
        Assert.Equal("A", fields(0))
        Assert.Equal("8888888888", fields(1))
        Assert.Equal("2026CF000123XX", fields(2))
        Assert.Equal("20260102130405", fields(5))
        Assert.Equal("DOE JOHN", fields(7))
        Assert.Equal("DOE JOHN", fields(8))
        Assert.Equal("19800203", fields(11))
        Assert.Equal("123456789", fields(12))
        Assert.Equal("999999999999", fields(13))
        Assert.Equal("99999999", fields(14))
        ' The arrest date's position is not fixed here; it is written with a leading #, and the
        ' fine always carries two decimals, 1234.5 giving 1234.50.
        Assert.Contains("#20260101", fields)
        Assert.Contains("1234.50", fields)
    End Sub

    <Fact>
    Public Sub GenderNFillsTheIdentityNumbers()
        Dim fields = New cExportOBTS With {.Gender = "N", .SSN = "123456789", .StateIDNumber = "1234"}.ToString.Split("|"c)

        ' With gender N the given SSN and state ID are not written; their slots get runs of 8,
        ' nine characters and eight characters long.
        Assert.Equal("888888888", fields(12))
        Assert.Equal("88888888", fields(14))
    End Sub

    ''' <summary>
    ''' Past 999 in a field the term is counted again from today's date; the years, months and
    ''' days written still add up to it, within the rounding.
    ''' </summary>
    <Theory>
    <InlineData(6, 1000)>
    <InlineData(1200, 0)>
    Public Sub ALongTermIsWrittenAsTheSameNumberOfDays(months As Integer, days As Integer)
        Dim written = New cExportOBTS With {.OBTSMinConfinementMonths = months, .OBTSMinConfinementDays = days}.MinConfinementLength.PadLeft(9, "0"c)
        ' The three 3-digit groups are years, months and days, weighted by 365.25 and 30.42; for
        ' example 6 months and 1000 days come to about 1182 to 1184 days from today, and the
        ' written parts must add back to between 2 days under and 1 day over.
        Dim total = CInt(written.Substring(0, 3)) * 365.25 + CInt(written.Substring(3, 3)) * 30.42 + CInt(written.Substring(6, 3))
        Dim expected = (Date.Today.AddMonths(months).AddDays(days) - Date.Today).TotalDays

        Assert.InRange(total, expected - 2, expected + 1)
    End Sub

End Class
