''' <summary>
''' Holds audit records as cAudit objects, grouped in cAudits, a List(Of cAudit) that adds nothing
''' to the inherited list behaviour. cAudit is a plain property bag. Each property reads and writes
''' its own private field with no validation, conversion or change notification, so the code that
''' fills these objects decides what the values mean.
''' </summary>
Public Class cAudits
    Inherits List(Of cAudit)

End Class

''' <summary>
''' Unset fields keep the .NET defaults: Long IDs are 0, strings are Nothing, Obts is False and
''' CreateDate is Date.MinValue. A 0 or MinValue therefore cannot be told apart here from a real
''' stored value.
''' </summary>
Public Class cAudit
    Private _auditID As Long
    Private _sourceTableName As String
    Private _parentTableName As String
    Private _sourceTableID As Long
    Private _parentTableID As Long
    Private _action As String
    Private _oldXml As String
    Private _newXml As String
    Private _obts As Boolean
    Private _createDate As Date

    Public Property AuditID As Long
        Get
            Return _auditID
        End Get
        Set(value As Long)
            _auditID = value
        End Set
    End Property
    Public Property SourceTableName As String
        Get
            Return _sourceTableName
        End Get
        Set(value As String)
            _sourceTableName = value
        End Set
    End Property
    Public Property ParentTableName As String
        Get
            Return _parentTableName
        End Get
        Set(value As String)
            _parentTableName = value
        End Set
    End Property
    Public Property SourceTableID As Long
        Get
            Return _sourceTableID
        End Get
        Set(value As Long)
            _sourceTableID = value
        End Set
    End Property
    Public Property ParentTableID As Long
        Get
            Return _parentTableID
        End Get
        Set(value As Long)
            _parentTableID = value
        End Set
    End Property
    Public Property Action As String
        Get
            Return _action
        End Get
        Set(value As String)
            _action = value
        End Set
    End Property
    ''' <summary>
    ''' OldXml and NewXml are kept as raw strings, and nothing here parses them or checks that they
    ''' hold well-formed XML.
    ''' </summary>
    Public Property OldXml As String
        Get
            Return _oldXml
        End Get
        Set(value As String)
            _oldXml = value
        End Set
    End Property
    Public Property NewXml As String
        Get
            Return _newXml
        End Get
        Set(value As String)
            _newXml = value
        End Set
    End Property
    Public Property Obts As Boolean
        Get
            Return _obts
        End Get
        Set(value As Boolean)
            _obts = value
        End Set
    End Property
    Public Property CreateDate As Date
        Get
            Return _createDate
        End Get
        Set(value As Date)
            _createDate = value
        End Set
    End Property
End Class
