' Holds one department row read from a data record: its name, description, address, the two
' counts, and the node and parent IDs. Read runs the base Read first and then fills each property
' from its column.
Imports QuataRo.Shared.Components.DAL
Imports System.Reflection

<Obfuscation(Exclude:=True)>
Public Class Department
    Inherits EntityBase
    Public Property Name As String
    Public Property Description As String
    Public Property Address As String
    Public Property DepartmentsCount As Integer
    Public Property AbonentsCount As Integer
    Public Property NodeID As Integer
    Public Property ParentID As Integer

    Public Sub New()
    End Sub
    Public Sub New(rs As IDataRecord)
        MyBase.New(rs)
    End Sub
    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)
        Name = DataReader.GetStringValue(rs, "Name")
        Description = DataReader.GetStringValue(rs, "Description")
        Address = DataReader.GetStringValue(rs, "Address")
        DepartmentsCount = DataReader.GetInt32Value(rs, "DepartmentsCount")
        AbonentsCount = DataReader.GetInt32Value(rs, "AbonentsCount")
        NodeID = DataReader.GetInt32Value(rs, "NodeID")
        ParentID = DataReader.GetInt32Value(rs, "ParentID")
    End Sub
    ''' <summary>
    ''' Joins ID and Name with a space, so ID 12 and "Sales" give "12 Sales".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ID & " " & Name
    End Function
End Class
