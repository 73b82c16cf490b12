''' <summary>
''' Carries export report data rows as cExport objects, collected in cExports, a List(Of cExport)
''' with no added members. Each property stores and returns its backing field unchanged. Ordering,
''' filtering and any meaning of the key and action values are left to the code that builds or reads
''' these lists.
''' </summary>
Public Class cExports
    Inherits List(Of cExport)

End Class
''' <summary>
''' No constructor or setter assigns defaults, so unset numeric fields stay 0, strings stay Nothing
''' and dates stay Date.MinValue.
''' </summary>
Public Class cExport

    Private _exportReportDataID As Long
    Private _exportReportID As Long
    Private _recordType As String
    Private _exportKeyID As Long
    Private _exportKeyData As String
    Private _action As String
    Private _actionSort As Integer
    Private _actionDate As Date
    Private _reportData As String
    Private _createByUserID As Long
    Private _createDate As Date

    Public Property ExportReportDataID As Long
        Get
            Return _exportReportDataID
        End Get
        Set(value As Long)
            _exportReportDataID = value
        End Set
    End Property
    Public Property ExportReportID As Long
        Get
            Return _exportReportID
        End Get
        Set(value As Long)
            _exportReportID = value
        End Set
    End Property
    Public Property RecordType As String
        Get
            Return _recordType
        End Get
        Set(value As String)
            _recordType = value
        End Set
    End Property
    ''' <summary>
    ''' ExportKeyID and ExportKeyData are independent fields, and setting one never updates or
    ''' checks the other.
    ''' </summary>
    Public Property ExportKeyID As Long
        Get
            Return _exportKeyID
        End Get
        Set(value As Long)
            _exportKeyID = value
        End Set
    End Property
    Public Property ExportKeyData As String
        Get
            Return _exportKeyData
        End Get
        Set(value As String)
            _exportKeyData = value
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
    ''' ActionSort is an Integer kept separately from the Action string, and nothing here derives
    ''' one from the other. Anything that sorts by it relies on the caller having set both
    ''' consistently.
    ''' </summary>
    Public Property ActionSort As Integer
        Get
            Return _actionSort
        End Get
        Set(value As Integer)
            _actionSort = value
        End Set
    End Property
    Public Property ActionDate As Date
        Get
            Return _actionDate
        End Get
        Set(value As Date)
            _actionDate = value
        End Set
    End Property
    ''' <summary>
    ''' ReportData is stored exactly as given, with no length limit or format check.
    ''' </summary>
    Public Property ReportData As String
        Get
            Return _reportData
        End Get
        Set(value As String)
            _reportData = value
        End Set
    End Property

    Public Property CreateByUserID As Long
        Get
            Return _createByUserID
        End Get
        Set(value As Long)
            _createByUserID = value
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
