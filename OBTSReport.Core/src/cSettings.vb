''' <summary>
''' Typed list of cSetting items, adding nothing beyond the inherited List behaviour.
''' </summary>
Public Class cSettings
    Inherits List(Of cSetting)

End Class
