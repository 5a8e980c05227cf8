Imports Microsoft.Data

<System.Reflection.Obfuscation(Exclude:=True)>
Public Class AbonentAccountSummary
    Public Property Payment As Decimal
    Public Property Debt As Decimal
    Public Property EndDebt As Decimal
    Public Property MonthCharge As Decimal


    ''' <summary>
    ''' Fields are read in order. If one read throws, the error is passed on to the caller.
    ''' </summary>
    Public Sub New(ByVal rs As SqlClient.SqlDataReader)
        Payment = QuataRo.Shared.Components.DAL.DataReader.GetDecimalValue(rs, "Payment")
        Debt = QuataRo.Shared.Components.DAL.DataReader.GetDecimalValue(rs, "Debt")
        EndDebt = QuataRo.Shared.Components.DAL.DataReader.GetDecimalValue(rs, "EndDebt")
        MonthCharge = QuataRo.Shared.Components.DAL.DataReader.GetDecimalValue(rs, "MonthCharge")
    End Sub

    Public Sub New()
    End Sub
End Class
