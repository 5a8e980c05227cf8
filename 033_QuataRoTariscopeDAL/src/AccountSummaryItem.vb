' Holds one line of an account summary for one service on a DN: amount, cost, tax total, usage
' count and whether it was charged this month. It is filled only through the reader constructor,
' because there is no parameterless constructor and no base-class Read.
Imports Microsoft.Data
Imports QuataRo.Shared.Components.DAL

<System.Reflection.Obfuscation(Exclude:=True)>
Public Class AccountSummaryItem

    Public Property ID As Int64
    Public Property ServiceName As String
    Public Property ServiceCode As String
    Public Property Amount As Decimal
    Public Property Description As String
    Public Property Cost As Decimal
    Public Property TaxTotal As Decimal
    Public Property ServiceUsedAmount As Int64
    Public Property DN As String
    Public Property ChargedThisMonth As Boolean

    ''' <summary>
    ''' Reads the columns of the current row in the order listed. There is no Try here, so an
    ''' exception from any read reaches the caller and no object is created.
    ''' </summary>
    Public Sub New(ByVal rs As SqlClient.SqlDataReader)
        ID = DataReader.GetInt32Value(rs, "ID")
        Me.ServiceName = DataReader.GetStringValue(rs, "ServiceName")
        Me.ServiceCode = DataReader.GetStringValue(rs, "ServiceCode")
        Me.Amount = DataReader.GetDecimalValue(rs, "Amount")
        Me.Description = DataReader.GetStringValue(rs, "Description")
        Me.Cost = DataReader.GetDecimalValue(rs, "Cost")
        Me.TaxTotal = DataReader.GetDecimalValue(rs, "TaxTotal")
        Me.ServiceUsedAmount = DataReader.GetInt64Value(rs, "ServiceUsedAmount")
        Me.DN = DataReader.GetStringValue(rs, "DN")
        Me.ChargedThisMonth = DataReader.GetBooleanValue(rs, "ChargedThisMonth")
    End Sub


End Class
