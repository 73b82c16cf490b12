Imports System.Data.SqlClient

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Direct access to the test database that test.sh starts, for arranging rows and reading them back.
''' </summary>
Public Module TestDb
    Public Function Scalar(sql As String, ParamArray values() As Object) As Object
        Using cn As New SqlConnection(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Execute(sql As String, ParamArray values() As Object)
        Scalar(sql, values)
    End Sub
End Module
