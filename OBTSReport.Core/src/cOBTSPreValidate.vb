''' <summary>
''' Stores one pre-validation result for a case and sequence number, with fields for who created and
''' last modified it. Every property is a direct pass-through to its field with no validation, so
''' unset IDs are 0 and unset dates are Date.MinValue.
''' </summary>
Public Class cOBTSPreValidate
    Private _obtsPreValidateID As Long
    Private _caseID As Long
    ''' <summary>
    ''' SequenceNumber is an Integer here, while cOBTSError keeps its sequence number as a String,
    ''' so matching the two needs a conversion.
    ''' </summary>
    Private _sequenceNumber As Integer
    Private _obtsErrors As String
    Private _obtsHasErrors As Boolean
    Private _createByUserID As Long
    Private _createDate As Date
    Private _modifyByUserID As Long
    Private _modifyDate As Date

    Public Property OBTSPreValidateID As Long
        Get
            Return _obtsPreValidateID
        End Get
        Set(value As Long)
            _obtsPreValidateID = value
        End Set
    End Property
    Public Property CaseID As Long
        Get
            Return _caseID
        End Get
        Set(value As Long)
            _caseID = value
        End Set
    End Property
    Public Property SequenceNumber As Integer
        Get
            Return _sequenceNumber
        End Get
        Set(value As Integer)
            _sequenceNumber = value
        End Set
    End Property
    Public Property OBTSErrors As String
        Get
            Return _obtsErrors
        End Get
        Set(value As String)
            _obtsErrors = value
        End Set
    End Property
    ''' <summary>
    ''' OBTSHasErrors is stored independently of OBTSErrors, and setting the error text does not set
    ''' this flag. Code that writes one must keep the other consistent.
    ''' </summary>
    Public Property OBTSHasErrors As Boolean
        Get
            Return _obtsHasErrors
        End Get
        Set(value As Boolean)
            _obtsHasErrors = value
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
    Public Property ModifyByUserID As Long
        Get
            Return _modifyByUserID
        End Get
        Set(value As Long)
            _modifyByUserID = value
        End Set
    End Property
    Public Property ModifyDate As Date
        Get
            Return _modifyDate
        End Get
        Set(value As Date)
            _modifyDate = value
        End Set
    End Property
End Class
