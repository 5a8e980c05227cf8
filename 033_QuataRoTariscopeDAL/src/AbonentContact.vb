' Holds one contact entry of an abonent (type, value and description) and fills it from a data
' record by column name.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class AbonentContact
    Inherits EntityBase
    Public Sub New()
    End Sub
    Public Sub New(rs As SqlDataReader)
        Read(rs)
    End Sub
    Public Property Type As String
    Public Property AbonentID As Integer
    Public Property Description As String
    Public Property Value As String
    ''' <summary>
    ''' Runs the base class's Read first, then reads this class's four columns; the reader
    ''' constructor goes through here.
    ''' </summary>
    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)
        Me.AbonentID = DataReader.GetInt32Value(rs, "AbonentID")
        Me.Value = DataReader.GetStringValue(rs, "Value")
        Me.Type = DataReader.GetStringValue(rs, "Type")
        Me.Description = DataReader.GetStringValue(rs, "Description")

    End Sub
End Class
