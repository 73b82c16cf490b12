' Reads a tab-separated error export line by line into a bindable list of cOBTSError objects
' exposed through OBTSErrors. The reader, current line and split fields live in instance fields,
' and nothing clears the list, so a second load appends to it.
Imports System.IO
Imports OBTSReport.Core
Imports System.ComponentModel

Public Class bOBTSFileErrors
    Private WithEvents _obtsErrors As BindingList(Of cOBTSError)
    Public ReadOnly Property OBTSErrors As BindingList(Of cOBTSError)
        Get
            Return _obtsErrors
        End Get
    End Property
    Private record As String
    Private fields() As String
    Private sw As StreamReader = Nothing
    Public Sub New()
        ' Callers may add items but not remove or edit them, and change events are raised so bound
        ' views update.
        _obtsErrors = New System.ComponentModel.BindingList(Of OBTSReport.Core.cOBTSError)
        _obtsErrors.AllowNew = True
        _obtsErrors.AllowRemove = False
        _obtsErrors.RaiseListChangedEvents = True
        _obtsErrors.AllowEdit = False
    End Sub
    Public Function LoadExcelFile(fileName As String, skipFirstRecord As Boolean, skipLastRecord As Boolean) As Boolean
        Try
            Return LoadExcelFile(fileName, 0, skipFirstRecord, skipLastRecord)
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function LoadExcelFile(fileName As String, breakCount As Integer, skipFirstRecord As Boolean, skipLastRecord As Boolean) As Boolean
        Dim skipRecord As Boolean = False
        Dim recordCount As Integer
        Try
            sw = New StreamReader(fileName)
            record = sw.ReadLine
            Do While Not record Is Nothing

                recordCount += 1
                ' A breakCount of zero or less reads the whole file; with 5, the sixth line makes
                ' recordCount 6 and stops the loop after five lines.
                If breakCount > 0 And recordCount > breakCount Then Exit Do
                If skipFirstRecord And recordCount = 1 Then
                    skipRecord = True
                End If

                fields = record.Split(vbTab)
                ' Just fields 1 to 7, CaseNumber through ErrorDescription, go into the error;
                ' RecordNumber and the rule columns are dropped.
                If Not skipRecord And fields.Length = ExcelFieldCount Then
                    _obtsErrors.Add(New OBTSReport.Core.cOBTSError(fields(1), fields(2), fields(3), fields(4), fields(5), fields(6), fields(7)))
                End If
                record = sw.ReadLine
                skipRecord = False
                ' Peek returns -1 at end of file, so the line just read is the last one and is
                ' skipped on the next pass.
                If skipLastRecord And sw.Peek = -1 Then
                    skipRecord = True
                End If
            Loop
            sw.Close()
            Return True
        Catch ex As Exception
            sw?.Close()
            Throw
        End Try
    End Function

End Class
