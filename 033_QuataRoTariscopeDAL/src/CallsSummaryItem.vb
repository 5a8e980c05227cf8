' Holds one line of a call summary for a DN: call type, category, cost, amount and a text summary.
' It is filled only by the reader constructor, which reads each column by name from the current
' row.
Imports Microsoft.Data
Imports QuataRo.Shared.Components.DAL

<System.Reflection.Obfuscation(Exclude:=True)>
Public Class CallsSummaryItem

    Public Property CallType As Integer
    Public Property CategoryID As Integer
    Public Property Cost As Decimal
    Public Property Amount As Decimal
    Public Property Summary As String
    Public Property DN As String

    Public Sub New(ByVal rs As SqlClient.SqlDataReader)
        Me.CallType = DataReader.GetInt32Value(rs, "CallType")
        Me.CategoryID = DataReader.GetInt32Value(rs, "CategoryID")
        Me.Cost = DataReader.GetDecimalValue(rs, "Cost")
        Me.Amount = DataReader.GetDecimalValue(rs, "Amount")
        Me.Summary = DataReader.GetStringValue(rs, "Summary")
        Me.DN = DataReader.GetStringValue(rs, "DN")
    End Sub


End Class
