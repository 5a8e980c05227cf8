Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL

''' <summary>
''' Runs the stored procedures for equipment nodes on the caller's connection. Load executes on
''' that connection exactly as it is given.
''' </summary>
Public Class Nodes
  Private cn As SqlConnection

  Public Sub New(cn As SqlConnection)
    Me.cn = cn
  End Sub

  ''' <summary>
  ''' Loads all equipment nodes
  ''' </summary>
  ''' <returns>List of loaded Node instances</returns>
  ''' <remarks></remarks>
  Public Function Load() As List(Of Node)
    Dim itms As New List(Of Node)

    ' This command is built without MSSQL.NewCommand, so CommandType stays Text. SQL Server runs
    ' a batch that is only a procedure name as a call to that procedure, and no @id is sent.
    Dim cmd As New SqlCommand("ab_mc_nodedetails", cn)
    Using rs As SqlDataReader = cmd.ExecuteReader
      While rs.Read
        itms.Add(New Node(rs))
      End While
    End Using

    Return itms
  End Function

  ''' <summary>
  ''' Loads the requested Node by reading the id param.
  ''' </summary>
  ''' <returns>Node instance</returns>
  ''' <remarks></remarks>
  Public Function Details(ID As Integer) As Node
    ' A missing row ends in Nothing. Any exception is passed on to the caller, so a failed read
    ' is not mistaken for an unknown ID.
    Dim cmd = MSSQL.NewCommand(cn, "ab_mc_nodedetails", True)
    cmd.Parameters.Item("@id").Value = ID

    Using rs As SqlDataReader = cmd.ExecuteReader
      ' Only the first row is used.
      If rs.Read Then
        Return New Node(rs)
      End If
    End Using

    Return Nothing
  End Function

  ''' <summary>
  ''' Save data from Node to the repository
  ''' </summary>
  ''' <param name="itm">Node instance to save</param>
  ''' <returns>The ID of the Node after the save</returns>
  ''' <remarks></remarks>
  Public Function Save(ByVal itm As Node) As Integer
    ' An ID of zero or below means a new node. The add branch writes the new ID back into itm.
    If itm.ID > 0 Then
      Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_nodesave", True)
      With cmd.Parameters
        .Item("@id").Value = itm.ID
        .Item("@name").Value = itm.Name
        .Item("@description").Value = itm.Description
      End With

      cmd.ExecuteNonQuery()
      Return CInt(cmd.Parameters.Item(0).Value)
    Else
      Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_nodeadd", True)

      With cmd
        With .Parameters
          .Item("@name").Value = itm.Name
          .Item("@description").Value = itm.Description
        End With
        cmd.ExecuteNonQuery()
        itm.ID = CInt(cmd.Parameters.Item(0).Value)
        Return itm.ID
      End With
    End If
  End Function

  ''' <summary>
  ''' Save data from Node to the repository
  ''' </summary>
  ''' <param name="ID">The ID of Node to save</param>
  ''' <param name="Name">The Name of Node to save or Nothing if the save should not alter the Name</param>
  ''' <param name="Description">The Description of Node to save or Nothing if the save should not alter the Description</param>
  ''' <returns>The ID of the Node after the save</returns>
  ''' <remarks></remarks>
  Public Function Save(ByVal ID As Integer, ByVal Name As String, Optional ByVal Description As String = Nothing) As Integer
    Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_nodesave", True)
    With cmd.Parameters
      .Item("@id").Value = ID

      ' Passing Nothing skips the assignment, so Name and Description can each be left out on
      ' their own.
      If Not Name Is Nothing Then .Item("@name").Value = Name
      If Not Description Is Nothing Then .Item("@description").Value = Description
    End With

    cmd.ExecuteNonQuery()
    Return CInt(cmd.Parameters.Item(0).Value)
  End Function

  ''' <summary>
  ''' Delete data from Node repository
  ''' </summary>
  ''' <param name="ID">The ID of Node to delete</param>
  ''' <returns>True if the operation succeds</returns>
  ''' <remarks></remarks>
  Public Function Delete(ID As Integer) As Boolean
    Dim cmd = MSSQL.NewCommand(cn, "ab_mc_nodedelete", True)
    ' CommandTimeout is in seconds, so 3000 is 50 minutes.
    cmd.CommandTimeout = 3000
    cmd.Parameters.Item("@id").Value = ID

    cmd.ExecuteNonQuery()

    Return CInt(cmd.Parameters.Item(0).Value) > 0
  End Function

  ''' <summary>
  ''' Delete data from Note repository
  ''' </summary>
  ''' <param name="itm">Node instance to delete</param>
  ''' <returns>True if the operation succeds</returns>
  ''' <remarks></remarks>
  Public Function Delete(ByVal itm As Node) As Boolean
    Return Delete(itm.ID)
  End Function

  Public Function Add(ByVal Name As String, ByVal PBXName As String) As Integer
    Dim cmd = MSSQL.NewCommand(cn, "ab_mc_nodeadd", True)
    ' 30000 seconds is about 8.3 hours.
    cmd.CommandTimeout = 30000

    cmd.Parameters.Item("@name").Value = Name
    ' This add path sends @pbxname, which the add branch of Save never sets.
    cmd.Parameters.Item("@pbxname").Value = PBXName

    cmd.ExecuteNonQuery()

    Return CInt(cmd.Parameters.Item(0).Value)
  End Function


  Public Shared Function Instance(cn As SqlConnection) As Nodes
    Return New Nodes(cn)
  End Function
End Class

''' <summary>
''' Node class. 
''' This is the representation of the storing entity
''' </summary>
''' <remarks></remarks>
<Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
Public Class Node
  Inherits EntityBase


  Public Property Description As String
  Public Property Name As String

  Public Property EquipmentCount As Integer
  Public Property ActiveAbonentsCount As Integer
  Public Property ActiveExtensionsCount As Integer

  Public Sub New()
  End Sub

  ''' <summary>
  ''' Sets only the ID. That is enough for Delete(Node), and for Save to take the update branch
  ''' when the ID is positive.
  ''' </summary>
  Public Sub New(id As Integer)
    Me.ID = id
  End Sub

  ''' <summary>
  ''' Fills the base fields through EntityBase first, then the named columns.
  ''' </summary>
  Public Sub New(rs As SqlDataReader)
    MyBase.Read(rs)
    Name = DataReader.GetStringValue(rs, "Name")
    EquipmentCount = DataReader.GetInt32Value(rs, "EquipmentCount")
    ActiveAbonentsCount = DataReader.GetInt32Value(rs, "ActiveAbonentsCount")
    ActiveExtensionsCount = DataReader.GetInt32Value(rs, "ActiveExtensionsCount")
  End Sub
End Class
