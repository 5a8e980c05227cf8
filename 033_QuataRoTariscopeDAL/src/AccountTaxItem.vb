' Holds one tax line tied to a record by AHID, with its description, rate and amount. It is built
' the same way as AccountItem: the base constructor runs first, then the override Read fills these
' fields.
Imports Microsoft.Data
Imports QuataRo.Shared.Components.DAL

<System.Reflection.Obfuscation(Exclude:=True)>
Public Class AccountTaxItem : Inherits EntityBase

    Public Property AHID As Integer
    Public Property Description As String
    Public Property Percentage As Double
    Public Property Amount As Decimal

    Public Sub New(ByVal rs As SqlClient.SqlDataReader)
        MyBase.New(rs)
        Read(rs)
    End Sub

    Public Sub New()
    End Sub

    Friend Overrides Sub Read(ByVal rs As System.Data.IDataRecord)
        MyBase.Read(rs)
        Me.AHID = DataReader.GetInt32Value(rs, "AHID")
        Me.Description = DataReader.GetStringValue(rs, "Description")
        ' The rate is held as a Double, while the amount stays Decimal like the other money
        ' fields.
        Me.Percentage = DataReader.GetDoubleValue(rs, "Percentage")
        Me.Amount = DataReader.GetDecimalValue(rs, "Amount")
    End Sub

End Class
