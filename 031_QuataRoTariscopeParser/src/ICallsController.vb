' Declares the call-storage contract: CreateCall yields a CallItem, Save or SaveAsync stores it
' with an optional callback given the SQL connection, SaveExtendedInfo writes extra fields by call
' id, and UpdateParent re-links a record.
Imports QuataRo.Tariscope.Common

Public Interface ICallsController

    Sub Flush()

    Sub Save(newCall As CallItem, Optional saveExtendedAction As Action(Of Microsoft.Data.SqlClient.SqlConnection) = Nothing)

    Sub SaveAsync(newCall As CallItem, Optional saveExtendedAction As Action(Of Microsoft.Data.SqlClient.SqlConnection) = Nothing, Optional afterAddAction() As Action = Nothing)

    Sub SaveExtendedInfo(fieldValues As String(), callId As Long, cmdSaveExtended As System.Data.Common.DbCommand)

    Sub UpdateParent(cn As Microsoft.Data.SqlClient.SqlConnection, id As Long, newParentId As Long, Optional newRecordType As RecordTypeEnum? = Nothing)

    Function CreateCall() As CallItem

End Interface
