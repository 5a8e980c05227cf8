' ServiceHistory runs stored procedures that list, add, update and delete the history rows of a
' service over a connection the caller supplies. The class never opens or closes that connection.
' Every command comes from MSSQL.NewCommand with its parameters already present and looked up by
' name. The write methods read their result from the first parameter after execution, and Load
' turns each returned row into a ServiceHistoryItem.
Imports Microsoft.Data.SqlClient
Imports QuataRo.[Shared].Components.DAL

Public Class ServiceHistory
    Private ReadOnly cn As SqlConnection

    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub
    Public Function Load(ServiceID As Integer) As List(Of ServiceHistoryItem)
        Dim res As New List(Of ServiceHistoryItem)
        Dim cm = MSSQL.NewCommand(Me.cn, "ab_mc_servicehistorylist", True)
        ' When the command has no @serviceid parameter, the lookup failure is swallowed and the
        ' procedure runs without the filter value.
        Try
            cm.Parameters("@serviceid").Value = ServiceID
        Catch
        End Try

        Using r = cm.ExecuteReader
            While r.Read
                res.Add(New ServiceHistoryItem(r))
            End While
        End Using

        Return res
    End Function

    Public Function Add(ServiceID As Integer, FeeAmount As Decimal, FromDate As Date) As Integer
        Dim cm = MSSQL.NewCommand(Me.cn, "ab_mc_servicehistoryadd", True)
        cm.Parameters("@serviceid").Value = ServiceID
        cm.Parameters("@feeamount").Value = FeeAmount
        cm.Parameters("@fromdate").Value = FromDate
        cm.ExecuteNonQuery()

        ' The first parameter carries the procedure's result after execution, which is returned
        ' here as the new row's ID.
        Return CInt(cm.Parameters(0).Value)
    End Function

    Public Function Delete(ID As Integer) As Boolean
        Dim cm = MSSQL.NewCommand(Me.cn, "ab_mc_servicehistorydelete", True)
        cm.Parameters("@id").Value = ID
        cm.ExecuteNonQuery()
        ' A result above zero counts as success, so both zero and a negative value give False.
        Return CInt(cm.Parameters(0).Value) > 0
    End Function

    Public Function Delete(item As ServiceHistoryItem) As Boolean
        Return Me.Delete(item.ID)
    End Function

    ''' <summary>
    ''' Only the ID, the fee and the date are sent; the item's ServiceID is not passed, so it cannot
    ''' be changed through Save.
    ''' </summary>
    Public Function Save(item As ServiceHistoryItem) As Integer
        Dim cm = MSSQL.NewCommand(Me.cn, "ab_mc_servicehistorysave", True)
        With cm.Parameters
            .Item("@id").Value = item.ID
            .Item("@feeamount").Value = item.FeeAmount
            .Item("@fromdate").Value = item.FromDate
        End With

        cm.ExecuteNonQuery()

        Return CInt(cm.Parameters(0).Value)
    End Function

    Public Shared Function Instance(cn As SqlConnection) As ServiceHistory
        Return New ServiceHistory(cn)
    End Function
End Class

<System.Reflection.Obfuscation(Exclude:=True)>
Public Class ServiceHistoryItem
    Inherits EntityBase

    Public Property ServiceID As Integer
    Public Property FeeAmount As Decimal
    Public Property FromDate As Date

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Calls the base Read directly and then reads its own columns. FromDate uses a non-nullable
    ''' getter, unlike the nullable date used in Route.
    ''' </summary>
    Public Sub New(rs As SqlDataReader)
        MyBase.Read(rs)
        Me.ServiceID = DataReader.GetInt32Value(rs, "ServiceID")
        Me.FeeAmount = DataReader.GetDecimalValue(rs, "FeeAmount")
        Me.FromDate = DataReader.GetDate(rs, "FromDate")

    End Sub

End Class
