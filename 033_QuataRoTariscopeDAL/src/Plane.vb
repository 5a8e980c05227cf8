' Loads, adds, saves and deletes plane records through stored procedures. Planes issues the
' commands on a connection supplied by the caller, and Plane holds one row. The plane whose ID
' equals Plane.Empty (1) is treated specially: Load drops it while LoadDetails keeps it. Save only
' updates an existing ID, and a new plane is created by name through Add.
Imports QuataRo.Shared.Components.DAL.DataReader
Imports Microsoft.Data.SqlClient


Public Class Planes
    ''' <summary>
    ''' The connection is never closed here, so its lifetime stays with the caller.
    ''' </summary>
    Private ReadOnly cn As SqlConnection
    Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub

    Public Function Load() As List(Of Plane)
        Dim Items As New List(Of Plane)

        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_planedetails", True)
        Using r As SqlDataReader = cmd.ExecuteReader()

            Do While r.Read
                Dim itm As New Plane(r)

                ' IDs of 1 or less are skipped, so with Empty = 1 a row with ID 1 never appears in
                ' the list.
                If (itm.ID > Plane.Empty) Then Items.Add(itm) ' no empty plane
            Loop
        End Using

        Return Items
    End Function

Public Function LoadDetails() As List(Of Plane)
Dim Items As New List(Of Plane)

' This command is built directly instead of through NewCommand and carries no parameters. Every
' row is kept, including the empty plane.
Dim cmd As New SqlCommand("ab_mc_planedetails", cn)
cmd.CommandType = CommandType.StoredProcedure

Using r As SqlDataReader = cmd.ExecuteReader()

Do While r.Read
	Dim itm As New Plane(r)
	Items.Add(itm)
Loop

End Using

Return Items
End Function

Public Function Details(id As Integer) As Plane

Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_planedetails", True)
cmd.Parameters("@id").Value = id

Using r As SqlDataReader = cmd.ExecuteReader()

If r.Read Then
	Return New Plane(r)
End If

End Using

Return Nothing
End Function

Public Function Add(Name As String) As Integer
Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_planeadd", True)
cmd.Parameters("@name").Value = Name
cmd.ExecuteNonQuery()

' Returns the command's first parameter after execution.
Return cmd.Parameters(0).Value
End Function

Public Function Delete(item As Plane) As Boolean
Return Delete(item.ID)
End Function
Public Function Delete(id As Integer) As Boolean
Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_planedelete", True)
cmd.Parameters("@id").Value = id
cmd.ExecuteNonQuery()

Return CInt(cmd.Parameters(0).Value) > 0
End Function

Public Function Save(itm As Plane) As Integer
' Only an item with an ID above 0 can be saved, and anything else throws instead of inserting.
If itm.ID > 0 Then
Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_planesave", True)
With cmd.Parameters
	.Item("@id").Value = itm.ID
	.Item("@name").Value = itm.Name
	.Item("@description").Value = itm.Description
	.Item("@active").Value = itm.IsActive
	.Item("@attribute").Value = itm.Attribute
End With
cmd.ExecuteNonQuery()
Return cmd.Parameters(0).Value
Else
Throw New Exception("Cannot update nonexisting item")
End If

End Function

Public Shared Function Instance(cn As SqlConnection) As Planes
Return New Planes(cn)
End Function
End Class

<Serializable()>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class Plane
    Inherits EntityBase
    ''' <summary>
    ''' ID of the placeholder plane, which PBX also uses as the default AutoPlaneID of a new
    ''' instance.
    ''' </summary>
    Public Const Empty As Integer = 1
    Public Property Description As String
    Public Property Name As String
    Public Property ServicesCount As Integer
    Public Property DNsCount As Integer
    ''' <summary>
    ''' The reader constructor does not read this column, so a loaded plane keeps True here.
    ''' </summary>
    Public Property IsActive As Boolean = True

Public Property Attribute As String
Public Sub New()
End Sub
Public Sub New(rs As SqlDataReader)
        Read(rs)
        Name = GetStringValue(rs, "Name")
        Description = GetStringValue(rs, "Description")
        ' Column and property names differ here: "ServicesAmount" fills ServicesCount and
        ' "DNsAmount" fills DNsCount.
        ServicesCount = GetInt32Value(rs, "ServicesAmount")
        DNsCount = GetInt32Value(rs, "DNsAmount")
Attribute = GetStringValue(rs, "Attribute")
End Sub
Public Overrides Function ToString() As String
Return Name
End Function
End Class
