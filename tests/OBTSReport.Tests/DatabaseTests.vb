Imports OBTSReport.Data

Public Class DatabaseTests

    <Fact>
    Public Sub SettingsComeFromTheSettingsGroup()
        ' CountyCode reads as the seeded "03"; a key that is not stored still returns an object,
        ' whose SettingValue is Nothing.
        Assert.Equal("03", bSetting.GetSetting("CountyCode").SettingValue)
        Assert.Null(bSetting.GetSetting("NoSuchKey").SettingValue)
        ' Path settings end in a slash because the export code joins folder and file name by plain
        ' concatenation, as bExport does for the log path.
        Assert.Contains(bSetting.GetSettings(), Function(s) s.SettingKey = "DefaultExportPathOBTS" AndAlso s.SettingValue.EndsWith("/"))
    End Sub

    <Fact>
    Public Sub QueriesAreFoundByKeyAndByPrefix()
        Dim query = bQuery.GetQuery("Export", "OBTS.2.0").Single()
        Assert.Contains("@CaseChargeID", query.QueryText)

        ' A prefix with a trailing space still finds OBTS.2.0, while GetQuery needs the whole key:
        ' "OBTS" alone gives an empty result, not an error.
        Assert.Equal({"OBTS.2.0"}, bQuery.GetQueryKeys("Export", "OBTS "))
        Assert.Empty(bQuery.GetQueryKeys("Export", "Case"))
        Assert.Empty(bQuery.GetQuery("Export", "OBTS"))
    End Sub

    <Fact>
    Public Sub PreValidateRowsAreAddedAppendedReadAndCleared()
        Using context As New dOBTSPreValidate(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
            context.ClearOBTSPreValidate()
            Dim id = context.AddOBTSPreValidate(7, 2, "first", -1, Date.Today, -1, Date.Today)

            Assert.True(id > 0)
            Assert.Equal(id, context.GetOBTSPreValidateID(7, 2))
            Assert.Equal(0L, context.GetOBTSPreValidateID(7, 3))
            ' The update appends to the stored text rather than replacing it, so the caller
            ' supplies the vbCrLf; it returns False when no row has that case and sequence.
            Assert.True(context.UpdateOBTSPreValidate(7, 2, vbCrLf & "second"))
            Assert.False(context.UpdateOBTSPreValidate(7, 3, "none"))
            Assert.Equal("first" & vbCrLf & "second", Scalar("SELECT OBTSErrors FROM tblOBTSPreValidate WHERE OBTSPreValidateID = @p0", id))

            context.ClearOBTSPreValidate()
            Assert.Equal(0L, context.GetOBTSPreValidateID(7, 2))
        End Using
    End Sub

    <Fact>
    Public Sub DataTablesHoldTheQueryRows()
        Execute("INSERT INTO tblOBTS (CaseChargeID, RecordKey, CreateDate) VALUES (@p0, 'DT-KEY', @p1)", 9001, New Date(2026, 3, 10))
        Dim sql = "SELECT CaseChargeID, CreateDate FROM tblOBTS WHERE CaseChargeID = @CaseChargeID"

        Dim table = bOBTS.GetDataTable(sql, 9001)
        Assert.Equal(New Date(2026, 3, 10), table.Rows.Cast(Of DataRow).Single()("CreateDate"))

        Dim ranged = sql & " AND CreateDate >= @FromDate AND CreateDate < @ThruDate"
        ' The from date is 15:00 and the thru date is that same day at midnight, yet the midnight
        ' row counts, so GetDataTable must move @FromDate back to midnight and @ThruDate past the
        ' thru day; the 11 to 12 March range then finds nothing.
        Assert.Equal(1, bOBTS.GetDataTable(ranged, 9001, New Date(2026, 3, 10, 15, 0, 0), New Date(2026, 3, 10)).Rows.Count)
        Assert.Equal(0, bOBTS.GetDataTable(ranged, 9001, New Date(2026, 3, 11), New Date(2026, 3, 12)).Rows.Count)
    End Sub

    <Fact>
    Public Sub AFailingStatementReachesTheCaller()
        ' A database error is not swallowed into an empty table; any exception type passes.
        Assert.ThrowsAny(Of Exception)(Function() bOBTS.GetDataTable("SELECT * FROM tblMissing WHERE CaseChargeID = @CaseChargeID", 1))
    End Sub

End Class
