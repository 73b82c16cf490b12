''' <summary>
''' Reads settings through a Data.dSetting context that each call opens from the ConnectionString
''' app setting and disposes on return, fetching either one key within the configured group or the
''' whole set.
''' </summary>
Public NotInheritable Class bSetting
    Public Shared Function GetSetting(settingKey As String) As Core.cSetting
        Try
            Using context As New Data.dSetting(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
                ' Single settings are scoped to the SettingsGroup app setting. GetSettings below
                ' passes no group.
                Return context.GetSetting(Configuration.ConfigurationManager.AppSettings("SettingsGroup"), settingKey)
            End Using
        Catch ex As Exception
            ' Rethrows unchanged, so callers see the original exception and its stack trace.
            Throw
        End Try
    End Function
    Public Shared Function GetSettings() As Core.cSettings
        Try
            Using context As New Data.dSetting(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
                Return context.GetSettings()
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
