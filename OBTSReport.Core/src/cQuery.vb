''' <summary>
''' Describes stored queries as cQuery objects, listed in cQuerys, while cQueryKeys is a plain list
''' of key strings. None of these collections adds members, enforces unique keys or links a key in
''' cQueryKeys to a cQuery.
''' </summary>
Public Class cQuerys
    Inherits List(Of cQuery)
End Class

Public Class cQueryKeys
    Inherits List(Of String)
End Class

Public Class cQuery
    Private _queryID As Integer
    Private _queryKey As String
    Private _description As String
    Private _longDescription As String
    Private _queryType As String
    Private _queryText As String

    ''' <summary>
    ''' QueryID is an Integer, unlike the Long IDs of the other record types, so it cannot hold
    ''' values beyond Integer.MaxValue.
    ''' </summary>
    Public Property QueryID As Integer
        Get
            Return _queryID
        End Get
        Set(value As Integer)
            _queryID = value
        End Set
    End Property
    Public Property QueryKey As String
        Get
            Return _queryKey
        End Get
        Set(value As String)
            _queryKey = value
        End Set
    End Property
    Public Property Description As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property
    Public Property LongDescription As String
        Get
            Return _longDescription
        End Get
        Set(value As String)
            _longDescription = value
        End Set
    End Property
    Public Property QueryType As String
        Get
            Return _queryType
        End Get
        Set(value As String)
            _queryType = value
        End Set
    End Property
    ''' <summary>
    ''' QueryText is kept verbatim, and nothing here runs or checks it.
    ''' </summary>
    Public Property QueryText As String
        Get
            Return _queryText
        End Get
        Set(value As String)
            _queryText = value
        End Set
    End Property
End Class
