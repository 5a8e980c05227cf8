' Work order data access over a caller-supplied connection, which this class stores but never
' opens or closes. Most writes and reads go through stored procedures whose parameters are derived
' from the server and set by name, with the procedure's return value read back from parameter
' index 0. Link and performer lists come from inline parameterised queries instead. Instances come
' only from the Instance factory, since the constructor is private.
Imports Microsoft.Data.SqlClient

Public Class WorkOrders
    Private ReadOnly cn As SqlConnection
    Private Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub

    Public Shared Function Instance(cn As SqlConnection) As WorkOrders
        Return New WorkOrders(cn)
    End Function

    Public Function Details() As List(Of WorkOrder)
        Dim L As New List(Of WorkOrder)
        Using rs = MSSQL.NewCommand(cn, "ab_mc_workorderdetails").ExecuteReader()
            Do While rs.Read()
                L.Add(New WorkOrder(rs))
            Loop
        End Using
        Return L
    End Function
    ''' <summary>
    ''' Only the first row is used, and Nothing comes back when there is none. The Using block still
    ''' disposes the reader when Return exits from inside it.
    ''' </summary>
    Public Function Details(id As Integer) As WorkOrder
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_workorderdetails")
        cmd.Parameters("@id").Value = id
        Using rs = cmd.ExecuteReader()
            If rs.Read() Then
                Return New WorkOrder(rs)
            End If
        End Using
        Return Nothing
    End Function

    Public Sub ClearPerformers(ByVal id As Integer)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_workorderclearperformers")
        cmd.Parameters("@id").Value = id
        cmd.ExecuteNonQuery()
    End Sub
    Public Sub ClearAbonents(ByVal id As Integer)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_workorderclearlinked")
        cmd.Parameters("@id").Value = id
        cmd.ExecuteNonQuery()
    End Sub

    Public Function AddPerformer(WorkOrderId As Integer, PerformerId As String) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_workorderaddperformer")
        cmd.Parameters("@wid").Value = WorkOrderId
        cmd.Parameters("@pid").Value = PerformerId
        cmd.ExecuteNonQuery()
        ' Parameters(0) is the derived return value, so any positive return code counts as
        ' success.
        Return CInt(cmd.Parameters(0).Value) > 0
    End Function
    Public Function AddLinkedAbonent(ByVal WorkOrderId As Integer, ByVal AbonentId As String) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_workorderaddlinked")
        cmd.Parameters("@id").Value = WorkOrderId
        cmd.Parameters("@abonentId").Value = AbonentId
        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value) > 0
    End Function
    Public Function GetLinkedAbonents(WorkOrderId As Integer) As List(Of String)
        Dim L As New List(Of String)
        Dim cmd = MSSQL.NewQuery(cn, "select AbonentId from WorkOrderAbonents where WorkOrderId=@WorkOrderId")
        cmd.Parameters.AddWithValue("@WorkOrderId", WorkOrderId)
        Using rs = cmd.ExecuteReader()
            Do While rs.Read()
                Dim aid = rs(0).ToString()
                ' Values of "-1" are dropped. A DBNull cell becomes an empty string and is kept.
                If aid <> "-1" Then
                    L.Add(aid)
                End If
            Loop
        End Using
        Return L
    End Function
    Public Function GetLinkedDepartments(WorkOrderId As Integer) As List(Of String)
        Dim L As New List(Of String)
        Dim cmd = MSSQL.NewQuery(cn, "select DepartmentId from WorkOrderAbonents where WorkOrderId=@WorkOrderId")
        cmd.Parameters.AddWithValue("@WorkOrderId", WorkOrderId)
        Using rs = cmd.ExecuteReader()
            Do While rs.Read()
                Dim aid = rs(0).ToString()
                ' Same "-1" filter as GetLinkedAbonents, applied to the DepartmentId column.
                If aid <> "-1" Then
                    L.Add(aid)
                End If
            Loop
        End Using
        Return L
    End Function
    Public Function AddLinkedDepartment(ByVal WorkOrderId As Integer, ByVal DepartmentId As String) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_workorderaddlinked")
        cmd.Parameters("@id").Value = WorkOrderId
        cmd.Parameters("@departmentId").Value = DepartmentId
        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value) > 0
    End Function
    Public Function GetPerformers(ByVal WorkOrderId As Integer) As List(Of String)
        Dim L As New List(Of String)
        Dim cmd = MSSQL.NewQuery(cn, "select PerformerId from WorkOrderPerformers where WorkOrderId=@WorkOrderId")
        cmd.Parameters.AddWithValue("@WorkOrderId", WorkOrderId)
        Using rs = cmd.ExecuteReader()
            Do While rs.Read()
                ' No "-1" filter here, so every PerformerId row is returned as text.
                L.Add(rs(0).ToString())
            Loop
        End Using
        Return L
    End Function

    ''' <summary>
    ''' Copies every WorkOrder property into the save procedure, including the three nullable dates.
    ''' It returns the procedure's return value from the derived return parameter.
    ''' </summary>
    Public Function Save(ByVal order As WorkOrder) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_workordersave")
        cmd.Parameters("@ID").Value = order.ID
        cmd.Parameters("@State").Value = order.State
        cmd.Parameters("@Title").Value = order.Title
        cmd.Parameters("@Code").Value = order.Code
        cmd.Parameters("@Description").Value = order.Description
        cmd.Parameters("@ResponsiblePersonId").Value = order.ResponsiblePersonId
        cmd.Parameters("@OrderIssuerId").Value = order.OrderIssuerId
        cmd.Parameters("@RecDate").Value = order.RecDate
        cmd.Parameters("@ExpectedTime").Value = order.ExpectedTime
        cmd.Parameters("@NotifyResponsiblePerson").Value = order.NotifyResponsiblePerson
        cmd.Parameters("@EndComment").Value = order.EndComment
        cmd.Parameters("@EndActionType").Value = order.EndActionType
        cmd.Parameters("@EndActionScenario").Value = order.EndActionScenario
        cmd.Parameters("@IsPrefub").Value = order.IsPrefub
        cmd.Parameters("@NotifyIssuer").Value = order.NotifyIssuer
        cmd.Parameters("@StartWork").Value = order.StartWork
        cmd.Parameters("@EndWork").Value = order.EndWork
        cmd.Parameters("@Deadline").Value = order.Deadline
        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value)
    End Function
    ''' <summary>
    ''' Removes only the WorkOrders row by ID; this method runs no statement against the performer
    ''' or link tables.
    ''' </summary>
    Public Sub Delete(ByVal id As Integer)
        Dim cmd = MSSQL.NewQuery(cn, "delete from WorkOrders where ID=@id")
        cmd.Parameters.AddWithValue("@id", id)
        cmd.ExecuteNonQuery()
    End Sub
End Class
