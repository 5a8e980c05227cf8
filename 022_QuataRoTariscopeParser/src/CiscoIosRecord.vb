' Groups one CallItem with the legs that make it up. WriteToDatabase first marks zero-duration
' calls as not answered. It then moves numbers into the originator and terminator according to the
' call direction, optionally swaps the two sides, and finally either skips the call or saves it.
' When the save happens and ExtendedLog is on, each leg's raw fields are written as extended rows
' inside the save callback.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Tariscope.Common

Class CiscoIosRecord
    Private ReadOnly _cdrFormat As CiscoIOSConfiguration
    Public Property CallItem As CallItem
    Public IsOriginatorExternal As Boolean
    Public IsTerminatorExternal As Boolean
    Public ReadOnly Legs As New List(Of CiscoIosCallLeg)

    Friend Function WriteToDatabase(databaseWriter As ICallsController, cmdSaveExtended As SqlCommand) As Long
        Dim direction = ParserCommon.GetCallDirection(IsOriginatorExternal, IsTerminatorExternal)

        With CallItem

            ' A zero duration forces NotAnswered, and a still-unknown reason becomes
            ' NoAnswerUserAlterted.
            If .CallDurationSeconds = 0 AndAlso .RecordType <> RecordTypeEnum.NotAnswered Then
                .RecordType = RecordTypeEnum.NotAnswered
                If .TerminateReason = EnumTerminateReason.Unknown Then .TerminateReason = EnumTerminateReason.NoAnswerUserAlterted
            End If

            ' Incoming calls move CLID to Originator, outgoing calls move Dialnumber to
            ' Terminator, and internal calls do both. Each moved source is cleared, and Transit
            ' leaves every field as it is.
            Select Case direction
                Case CallDirection.Incoming
                    .Originator = .CLID
                    .CLID = String.Empty
                Case CallDirection.Outgoing
                    .Terminator = .Dialnumber
                    .Dialnumber = String.Empty
                Case CallDirection.Internal
                    .Originator = .CLID
                    .CLID = String.Empty
                    .Terminator = .Dialnumber
                    .Dialnumber = String.Empty
                Case CallDirection.Transit
            End Select

            ' The swap runs after the direction mapping, so it exchanges the already mapped
            ' values.
            If _cdrFormat.ReverseCallDirection Then
                Dim TmpOriginator = .Originator
                Dim TmpCLID = .CLID
                .Originator = .Terminator
                .CLID = .Dialnumber
                .Terminator = TmpOriginator
                .Dialnumber = TmpCLID
            End If

            ' A skipped call returns 0 instead of a call ID.
            If _cdrFormat.IgnoreNoAnswered AndAlso .RecordType = RecordTypeEnum.NotAnswered Then
                Return 0
            Else
                databaseWriter.Save(CallItem, Sub(cn As SqlConnection)

                                                  If (_cdrFormat.ExtendedLog) Then
                                                      For Each leg In Legs
                                                          ' Each leg gets its own clone of the passed command
                                                          ' rather than reusing the original.
                                                          Dim ci_cmdSaveExtended = cmdSaveExtended.Clone
                                                          databaseWriter.SaveExtendedInfo(leg.GetLeg(), CallItem.ID, ci_cmdSaveExtended)
                                                      Next
                                                  End If
                                              End Sub)


                Return .ID
            End If

        End With

    End Function

    Public Sub New(conf As CiscoIOSConfiguration, pbxId As Integer)
        Me.CallItem = New CallItem With {.PBXID = pbxId}
        Me._cdrFormat = conf
    End Sub
End Class
