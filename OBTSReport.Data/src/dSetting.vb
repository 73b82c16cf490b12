' Loads configuration values from tblSetting, either the whole table as a cSettings list or one
' group and key pair as a single cSetting. Both public methods run their SQL through the inherited
' DataModuleCore, pass the open reader to a private mapper inside Using blocks, and rethrow any
' exception unchanged.
Imports Database_Base_Class.Database
Imports OBTSReport.Core

Public Class dSetting : Inherits DataModuleCore

#Region "Constantes"

  Private Const _getSetting As String = "SELECT SettingGroup,SettingKey,SettingValue FROM tblSetting WHERE SettingGroup=@settingGroup AND SettingKey=@settingKey"
  Private Const _getSettings As String = "SELECT SettingGroup,SettingKey,SettingValue FROM tblSetting"

#End Region

#Region "Constructeur"

  Public Sub New(ByVal connectionString As String)
    MyBase.New(connectionString)
  End Sub

#End Region

#Region "Methods"

  Public Function GetSettings() As cSettings
    Try
      Using cmd As DataCommand = NewSqlCommand(_getSettings)
        Using reader As DataReader = cmd.ExecuteReader()
          Return DataReaderToSettings(reader)
        End Using
      End Using
    Catch ex As Exception
      Throw
    End Try
  End Function

  Public Function GetSetting(ByVal settingGroup As String, ByVal settingKey As String) As cSetting
    Try
      Using cmd As DataCommand = NewSqlCommand(_getSetting)
        cmd.NewParameter.StringParameter("@settingGroup", settingGroup)
        cmd.NewParameter.StringParameter("@settingKey", settingKey)

        Using reader As DataReader = cmd.ExecuteReader()
          Return DataReaderToSetting(reader)
        End Using
      End Using
    Catch ex As Exception
      Throw
    End Try
  End Function

  Private Function DataReaderToSetting(ByVal reader As DataReader) As cSetting
    Dim setting As New cSetting
    Try
      ' Every row read overwrites the same object, so with several matching rows the last one
      ' wins, and with none the caller gets a new cSetting whose fields were never assigned here.
      Do While reader.Read()
        setting.SettingGroup = reader.ReadString("SettingGroup")
        setting.SettingKey = reader.ReadString("SettingKey")
        setting.SettingValue = reader.ReadString("SettingValue")
      Loop

      Return setting
    Catch ex As Exception
      Throw
    End Try
  End Function

  Private Function DataReaderToSettings(ByVal reader As DataReader) As cSettings
    Dim list As New cSettings
    Try
      ' A fresh cSetting per row keeps the entries distinct, and an empty table yields an empty
      ' cSettings.
      Do While reader.Read()
        Dim setting As New cSetting
        setting.SettingGroup = reader.ReadString("SettingGroup")
        setting.SettingKey = reader.ReadString("SettingKey")
        setting.SettingValue = reader.ReadString("SettingValue")

        list.Add(setting)
      Loop

      Return list
    Catch ex As Exception
      Throw
    End Try
  End Function

#End Region

End Class
