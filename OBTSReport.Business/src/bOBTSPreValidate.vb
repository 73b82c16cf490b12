''' <summary>
''' Turns one parsed error into a pre-validation note keyed by case id and charge sequence number.
''' The note is the trimmed element name and description followed by a form reference. A numeric
''' sequence number resolves the case charge and points at that charge's initial view. Any other
''' value uses sequence 0 and points at the case's general form. Errors whose case resolves to an id
''' of zero or less are dropped. A new case and sequence pair is inserted with the note, -1 markers
''' and today's date, while an existing pair is updated with the note prefixed by a line break.
''' ClearOBTSPreValidate passes through to the data layer.
''' </summary>
Public Class bOBTSPreValidate
    Private editPartyForm As String = "~frmEditParty({0})"
    Private generalForm As String = "~frmCaseInformation({0}).General"
    Private caseChargeForm As String = "~frmCaseInformation({0}).ucCharges({1}).initial"
    Public Shared Function AddOBTSPreValidate(tOBTSError As Core.cOBTSError) As Long
        Dim refValue As New Text.StringBuilder
        Try

            refValue.Append(tOBTSError.ElementName.Trim & ": " & tOBTSError.ErrorDescription.Trim)
            Dim caseId As Long = bCase.GetCaseID(tOBTSError.CaseNumber)
            Dim caseChargeId As Long
            Dim sequenceNumber As Long
            If Long.TryParse(tOBTSError.SequenceNumber, sequenceNumber) Then
                caseChargeId = bCaseCharge.GetCaseChargeID(caseId, sequenceNumber)
                refValue.Append(String.Format("~frmCaseInformation({0}).ucCharges({1}).initial", caseId, caseChargeId))
            Else
                caseChargeId = 0
                sequenceNumber = 0
                refValue.Append(String.Format("~frmCaseInformation({0}).General", caseId))
            End If

            If caseId > 0 Then
                Using context As New Data.dOBTSPreValidate(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
                    If context.GetOBTSPreValidateID(caseId, sequenceNumber) = 0 Then
                        context.AddOBTSPreValidate(caseId, sequenceNumber, refValue.ToString, -1, Date.Today, -1, Date.Today)
                    Else
                        context.UpdateOBTSPreValidate(caseId, sequenceNumber, vbCrLf & refValue.ToString)
                    End If
                End Using
            End If
        Catch ex As Exception
            Throw
        End Try

    End Function
    Public Shared Function ClearOBTSPreValidate() As Boolean
        Try

            Using context As New Data.dOBTSPreValidate(Configuration.ConfigurationManager.AppSettings("ConnectionString"))
                Return context.ClearOBTSPreValidate
            End Using

        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
