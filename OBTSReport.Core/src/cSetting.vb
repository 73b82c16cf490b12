''' <summary>
''' One row of tblSetting: a value under a group and a key.
''' </summary>
Public Class cSetting
    ''' <summary>
    ''' These fields are plain backing stores with no checks of their own; a lookup by a key that is
    ''' not stored still yields a cSetting, with SettingValue left Nothing, as DatabaseTests
    ''' expects.
    ''' </summary>
    Private _settingGroup As String
    Private _settingKey As String
    Private _settingValue As String

    Public Property SettingGroup As String
        Get
            Return _settingGroup
        End Get
        Set(value As String)
            _settingGroup = value
        End Set
    End Property
    Public Property SettingKey As String
        Get
            Return _settingKey
        End Get
        Set(value As String)
            _settingKey = value
        End Set
    End Property
    Public Property SettingValue As String
        Get
            Return _settingValue
        End Get
        Set(value As String)
            _settingValue = value
        End Set
    End Property
End Class
