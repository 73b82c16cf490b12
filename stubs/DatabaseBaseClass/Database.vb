' Stand-in for the data-access library that the Data classes import as Database_Base_Class.Database:
' a small working replacement over System.Data.SqlClient with only the members the project calls.
Namespace Database

    ''' <summary>
    ''' Base of the Data classes: holds the connection string and hands out commands.
    ''' </summary>
    Public Class DataModuleCore
        Implements IDisposable

        Private ReadOnly _connectionString As String

        Public Sub New(ByVal connectionString As String)
            _connectionString = connectionString
        End Sub

        ''' <summary>
        ''' Each command opens its own connection, so a reader may stay open while other commands run.
        ''' </summary>
        Public Function NewSqlCommand(ByVal sql As String) As DataCommand
            Return New DataCommand(_connectionString, sql)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class DataCommand
        Implements IDisposable

        Private ReadOnly _connection As SqlConnection
        Private ReadOnly _command As SqlCommand
        Private ReadOnly _parameters As DataParameters

        Friend Sub New(ByVal connectionString As String, ByVal sql As String)
            _connection = New SqlConnection(connectionString)
            _command = New SqlCommand(sql, _connection)
            _parameters = New DataParameters(_command)
        End Sub

        Public ReadOnly Property NewParameter As DataParameters
            Get
                Return _parameters
            End Get
        End Property

        Private Function OpenCommand() As SqlCommand
            If _connection.State <> ConnectionState.Open Then _connection.Open()
            Return _command
        End Function

        Public Function ExecuteReader() As DataReader
            Return New DataReader(OpenCommand().ExecuteReader())
        End Function

        ''' <summary>
        ''' The first column of the first row as Int64; no row or NULL gives 0.
        ''' </summary>
        Public Function ExecuteScalarInt64() As Long
            Dim value As Object = OpenCommand().ExecuteScalar()
            If value Is Nothing OrElse IsDBNull(value) Then Return 0
            Return Convert.ToInt64(value)
        End Function

        Public Function ExecuteScalarInt() As Integer
            Return CInt(ExecuteScalarInt64())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return OpenCommand().ExecuteNonQuery()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _command.Dispose()
            _connection.Dispose()
        End Sub
    End Class

    Public Class DataParameters
        Private ReadOnly _command As SqlCommand

        Friend Sub New(ByVal command As SqlCommand)
            _command = command
        End Sub

        Public Sub StringParameter(ByVal name As String, ByVal value As String)
            _command.Parameters.Add(name, SqlDbType.NVarChar, -1).Value = If(value, CObj(DBNull.Value))
        End Sub

        Public Sub Int64Parameter(ByVal name As String, ByVal value As Long)
            _command.Parameters.Add(name, SqlDbType.BigInt).Value = value
        End Sub

        Public Sub DateTimeParameter(ByVal name As String, ByVal value As Date)
            _command.Parameters.Add(name, SqlDbType.DateTime).Value = value
        End Sub
    End Class

    ''' <summary>
    ''' Reads columns by name; a NULL reads as the type's default.
    ''' </summary>
    Public Class DataReader
        Implements IDisposable

        Private ReadOnly _reader As SqlDataReader

        Friend Sub New(ByVal reader As SqlDataReader)
            _reader = reader
        End Sub

        Public Function Read() As Boolean
            Return _reader.Read()
        End Function

        Private Function Value(ByVal column As String) As Object
            Dim v As Object = _reader.GetValue(_reader.GetOrdinal(column))
            If IsDBNull(v) Then Return Nothing
            Return v
        End Function

        Public Function ReadInt32(ByVal column As String) As Integer
            Return Convert.ToInt32(Value(column))
        End Function

        Public Function ReadInt64(ByVal column As String) As Long
            Return Convert.ToInt64(Value(column))
        End Function

        Public Function ReadString(ByVal column As String) As String
            Dim v As Object = Value(column)
            If v Is Nothing Then Return Nothing
            Return v.ToString()
        End Function

        Public Function ReadDateTime(ByVal column As String) As Date
            Dim v As Object = Value(column)
            If v Is Nothing Then Return Date.MinValue
            Return Convert.ToDateTime(v)
        End Function

        Public Function ReadBoolean(ByVal column As String) As Boolean
            Return Convert.ToBoolean(Value(column))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _reader.Dispose()
        End Sub
    End Class

End Namespace
