' Holds one address record. The base entity reads its own columns from a data row first. Then each
' address part (name, city, street, house, flat, zip code, area, building, floor) is copied as a
' string from the column of the same name.
Imports QuataRo.Shared.Components.DAL

<System.Serializable()> <System.Reflection.Obfuscation(Exclude:=True)> _
Public Class Address
    Inherits EntityBase

    Public Property Name As String

    Public Property City As String

    Public Property Street As String

    Public Property House As String

    Public Property Flat As String

    Public Property ZipCode As String

    Public Property Area As String

    Public Property Building As String

    Public Property FloorNumber As String

    Sub New(rs As Microsoft.Data.SqlClient.SqlDataReader)
        MyBase.New(rs)

        Me.Read(rs)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Base columns are read first. Then every address column goes through
    ''' DataReader.GetStringValue, so all nine properties are set on each call.
    ''' </summary>
    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)

        Name = DataReader.GetStringValue(rs, "Name")
        City = DataReader.GetStringValue(rs, "City")
        Street = DataReader.GetStringValue(rs, "Street")
        House = DataReader.GetStringValue(rs, "House")
        Flat = DataReader.GetStringValue(rs, "Flat")
        ZipCode = DataReader.GetStringValue(rs, "ZipCode")
        Area = DataReader.GetStringValue(rs, "Area")
        Building = DataReader.GetStringValue(rs, "Building")
        FloorNumber = DataReader.GetStringValue(rs, "FloorNumber")
    End Sub
End Class
