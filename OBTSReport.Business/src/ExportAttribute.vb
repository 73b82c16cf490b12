''' <summary>
''' Marker attribute with no members; it carries no data or behavior.
''' </summary>
Public Class ExportAttribute
    Inherits Attribute

End Class
