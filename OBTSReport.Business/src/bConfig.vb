''' <summary>
''' Options remembered per program, in the appSettings of that executable's own config file.
''' </summary>
Public Class bConfig
    ''' <summary>
    ''' An empty string when nothing is stored under the key.
    ''' </summary>
    Public Shared Function GetValue(executablePath As String, key As String) As String
        Dim setting = Configuration.ConfigurationManager.OpenExeConfiguration(executablePath).AppSettings.Settings(key)
        If setting Is Nothing Then Return String.Empty
        Return setting.Value
    End Function

    Public Shared Sub SetValue(executablePath As String, key As String, value As String)
        Dim config = Configuration.ConfigurationManager.OpenExeConfiguration(executablePath)
        config.AppSettings.Settings.Remove(key)
        config.AppSettings.Settings.Add(key, value)
        config.Save(Configuration.ConfigurationSaveMode.Modified)
    End Sub
End Class
