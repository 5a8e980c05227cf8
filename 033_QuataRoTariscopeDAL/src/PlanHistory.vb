' Reads and changes the dated plan history of an owner through stored procedures and SQL
' functions, on a connection supplied by the caller. Every call takes an IsForAbonent flag. The
' flag is passed to the database as 1 or 0, and when loading it also decides which column mapping
' PlanHistoryItem uses. Instances are made only through Instance, and no method opens or closes
' the connection.
Option Explicit On
Imports Microsoft.Data.SqlClient

Public Class PlanHistory

    Private cn As SqlConnection

    ''' <summary>
    ''' Private so callers go through Instance; the connection is kept exactly as given.
    ''' </summary>
    Private Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub

    Public Shared Function Instance(cn As SqlConnection) As PlanHistory
        Return New PlanHistory(cn)
    End Function


    Public Function Load(OwnerID As Integer, IsForAbonent As Boolean) As List(Of PlanHistoryItem)
        Dim lst As New List(Of PlanHistoryItem)
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_planhistoryload", True)
        cmd.Parameters("@ownerid").Value = OwnerID
        If IsForAbonent Then
            cmd.Parameters("@isabonent").Value = 1
        Else
            cmd.Parameters("@isabonent").Value = 0
        End If
        ' DbEnumerator created with closeReader True closes the reader once MoveNext runs out of
        ' rows, so the loop must reach its end to release it.
        Dim rs As New System.Data.Common.DbEnumerator(cmd.ExecuteReader(), True)
        While rs.MoveNext()
            Dim itm As New PlanHistoryItem
            ' Abonent rows carry AbonentId/AbonentPlaneID and DN rows carry DNID/DNPlaneID, so the
            ' read method must match the flag sent to the procedure.
            If IsForAbonent Then
                itm.ReadForAbonent(DirectCast(rs.Current, System.Data.IDataRecord))
            Else
                itm.ReadForDN(DirectCast(rs.Current, System.Data.IDataRecord))
            End If
            lst.Add(itm)
        End While
        Return lst
    End Function


    Public Sub Add(OwnerID As Integer, PlanID As Integer, From As Date, IsForAbonent As Boolean)
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_planhistoryadd", True)
        cmd.Parameters("@ownerid").Value = OwnerID
        cmd.Parameters("@planid").Value = PlanID
        cmd.Parameters("@from").Value = From
        If IsForAbonent Then
            cmd.Parameters("@isabonent").Value = 1
        Else
            cmd.Parameters("@isabonent").Value = 0
        End If
        cmd.ExecuteNonQuery()
    End Sub


    Public Sub Delete(Id As Integer, IsForAbonent As Boolean)
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_planhistorydelete", True)
        cmd.Parameters("@id").Value = Id
        If IsForAbonent Then
            cmd.Parameters("@isabonent").Value = 1
        Else
            cmd.Parameters("@isabonent").Value = 0
        End If
        cmd.ExecuteNonQuery()
    End Sub

    Public Function GetPlanForDate(OwnerId As Integer, FromDate As Date, IsForAbonent As Boolean) As Integer
        ' The flag picks the scalar function: GetPlanForDN by default, or GetPlanForAbonent when
        ' IsForAbonent is True. Both take the owner id and the date.
        Dim query As String = "select dbo.GetPlanForDN(@id, @dt)"
        If IsForAbonent Then
            query = "select dbo.GetPlanForAbonent(@id, @dt)"
        End If
        Dim cmd As SqlCommand = MSSQL.NewQuery(cn, query, 30)
        cmd.Parameters.AddWithValue("@id", OwnerId)
        cmd.Parameters.AddWithValue("@dt", FromDate)
        ' The scalar result goes through CInt, so the function has to return a number for the
        ' given owner and date.
        Return CInt(cmd.ExecuteScalar())
    End Function

    Public Sub Update(ID As Integer, NewPlanID As Integer, NewFromDate As Date, IsForAbonent As Boolean)
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_planhistoryupdate", True)
        cmd.Parameters("@id").Value = ID
        cmd.Parameters("@planeid").Value = NewPlanID
        cmd.Parameters("@from").Value = NewFromDate
        If IsForAbonent Then
            cmd.Parameters("@isabonent").Value = 1
        Else
            cmd.Parameters("@isabonent").Value = 0
        End If
        cmd.ExecuteNonQuery()
    End Sub

End Class
