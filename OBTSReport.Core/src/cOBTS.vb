' Defines cOBTS, a plain record tied to a case charge by CaseChargeID and listed in cOBTSs, and
' cOBTSError, one reported data element problem listed in cOBTSErrors. cOBTSErrors derives from
' BindingList, imported from System.ComponentModel. Adding or removing errors therefore raises
' ListChanged, so a bound control can refresh.
Imports System.ComponentModel

Public Class cOBTSs
    Inherits List(Of cOBTS)

End Class
Public Class cOBTS
    Private _OBTSID As Long
    Private _caseChargeID As Long
    Private _recordKey As String
    Private _createDate As Date

    Public Property OBTSID As Long
        Get
            Return _OBTSID
        End Get
        Set(value As Long)
            _OBTSID = value
        End Set
    End Property
    Public Property CaseChargeID As Long
        Get
            Return _caseChargeID
        End Get
        Set(value As Long)
            _caseChargeID = value
        End Set
    End Property
    Public Property RecordKey As String
        Get
            Return _recordKey
        End Get
        Set(value As String)
            _recordKey = value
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

Public Class cOBTSErrors
    Inherits BindingList(Of cOBTSError)

End Class
Public Class cOBTSError

    ''' <summary>
    ''' Declaring the seven-argument constructor removes the implicit parameterless one. This empty
    ''' New is needed for New cOBTSError() and for BindingList.AddNew, which only allows new items
    ''' when a public parameterless constructor exists.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' All seven parameters are strings, so passing them in the wrong order still compiles, and
    ''' callers must match this exact order.
    ''' </summary>
    Public Sub New(caseNumber As String, sequenceNumber As String, dataElementNumber As String, dataDictPageNumber As String, elementName As String, elementValue As String, errorDescription As String)
        _caseNumber = caseNumber
        _sequenceNumber = sequenceNumber
        _dataElementNumber = dataElementNumber
        _dataDictPageNumber = dataDictPageNumber
        _elementName = elementName
        _elementValue = elementValue
        _errorDescription = errorDescription
    End Sub
	
    ''' <summary>
    ''' Every value is held as text, including the sequence, data element and page numbers, so no
    ''' numeric parsing or range check happens here.
    ''' </summary>
    Private _caseNumber As String
    Private _sequenceNumber As String
    Private _dataElementNumber As String
	Private _dataDictPageNumber As String
    Private _elementName As String
    Private _elementValue As String
    Private _errorDescription As String

    ''' <summary>
    ''' The class does not implement INotifyPropertyChanged. Editing a property of an item already
    ''' in cOBTSErrors raises no ListChanged event, and only additions and removals do.
    ''' </summary>
    Public Property CaseNumber As String
        Get
            Return _caseNumber
        End Get
        Set(value As String)
            _caseNumber = value
        End Set
    End Property
    Public Property SequenceNumber As String
        Get
            Return _sequenceNumber
        End Get
        Set(value As String)
            _sequenceNumber = value
        End Set
    End Property
    Public Property DataElementNumber As String
        Get
            Return _dataElementNumber
        End Get
        Set(value As String)
            _dataElementNumber = value
        End Set
    End Property
    Public Property DataDictPageNumber As String
        Get
            Return _dataDictPageNumber
        End Get
        Set(value As String)
            _dataDictPageNumber = value
        End Set
    End Property
    Public Property ElementName As String
        Get
            Return _elementName
        End Get
        Set(value As String)
            _elementName = value
        End Set
    End Property
    Public Property ElementValue As String
        Get
            Return _elementValue
        End Get
        Set(value As String)
            _elementValue = value
        End Set
    End Property
    Public Property ErrorDescription As String
        Get
            Return _errorDescription
        End Get
        Set(value As String)
            _errorDescription = value
        End Set
    End Property

End Class
