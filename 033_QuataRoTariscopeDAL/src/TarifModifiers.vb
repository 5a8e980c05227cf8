' TarifModifiers adds, reads, updates and deletes tarif modifier rows by running stored procedures
' on the connection given at construction. Add writes the id returned in the first parameter back
' into the item, so the same object can then be passed to Save. Save refuses any item whose ID is
' not positive. Details and Load use the same procedure: Details selects by @id, and Load lists
' the modifiers of a tarif through @tarifid. Delete by item simply passes the item's ID to Delete
' by id.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL

Public Class TarifModifiers
    Private cn As SqlConnection

    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub
    Public Function Add(Item As TarifModifier) As Integer
        Dim cm = MSSQL.NewCommand(cn, "ab_mc_tarifmodifieradd", True)

        cm.Parameters("@daytype").Value = Item.DayType
        ' TarifID is sent only here. Save does not pass it, so an existing modifier cannot be
        ' moved to another tarif by saving it.
        cm.Parameters("@tarifid").Value = Item.TarifID
        cm.Parameters("@timefrom").Value = Item.TimeFrom
        cm.Parameters("@timeto").Value = Item.TimeTo
        cm.Parameters("@tarif").Value = Item.Tarif
        cm.Parameters("@minimumcost").Value = Item.MinimumCost
        cm.ExecuteNonQuery()

        Dim id = CInt(cm.Parameters(0).Value)
        ' After Add returns, the caller's object already holds the new id.
        Item.ID = id

        Return id
    End Function
    Public Function Details(id As Integer) As TarifModifier
        ' Only Details checks for a missing connection and throws a plain Exception. The other
        ' methods pass cn to MSSQL.NewCommand unchecked.
        If cn IsNot Nothing Then
            Dim cm = MSSQL.NewCommand(cn, "ab_mc_tarifmodifierdetails", True)
            cm.Parameters("@id").Value = id

            Using rs = cm.ExecuteReader
                If rs.Read Then
                    Return New TarifModifier(rs)
                End If
            End Using

            Return Nothing
        Else
            Throw New Exception("Please set valid connection")
        End If
    End Function
    Public Function Load(TarifID As Integer) As List(Of TarifModifier)
        Dim cm = MSSQL.NewCommand(cn, "ab_mc_tarifmodifierdetails", True)
        cm.Parameters("@tarifid").Value = TarifID

        Using rs = cm.ExecuteReader
            Return MSSQL.GetList(Of TarifModifier)(rs)
        End Using
    End Function
    Public Function Save(itm As TarifModifier) As Boolean
        ' An item that has never been added still has ID 0, so it throws here instead of being
        ' inserted.
        If itm.ID > 0 Then
            Dim cm = MSSQL.NewCommand(cn, "ab_mc_tarifmodifiersave", True)
            cm.Parameters("@id").Value = itm.ID
            cm.Parameters("@daytype").Value = itm.DayType
            cm.Parameters("@timefrom").Value = itm.TimeFrom
            cm.Parameters("@timeto").Value = itm.TimeTo
            cm.Parameters("@tarif").Value = itm.Tarif
            cm.Parameters("@minimumcost").Value = itm.MinimumCost

            cm.ExecuteNonQuery()
            Return CInt(cm.Parameters(0).Value) > 0
        Else
            Throw New Exception("Cannot update nonexisting item")
        End If
    End Function
    Public Function Delete(item As TarifModifier) As Boolean
        Return Delete(item.ID)
    End Function
    Public Function Delete(id As Integer) As Boolean
        Dim cm = MSSQL.NewCommand(cn, "ab_mc_tarifmodifierdelete", True)
        cm.Parameters("@id").Value = id
        cm.ExecuteNonQuery()
        ' Returns True only when the first parameter comes back greater than zero.
        Return CInt(cm.Parameters(0).Value) > 0
    End Function
End Class
