Imports Microsoft.Data

<System.Reflection.Obfuscation(Exclude:=True)>
Public Class AbonentAccountSummary
    Public Property Payment As Decimal
    Public Property Debt As Decimal
    Public Property EndDebt As Decimal
    Public Property MonthCharge As Decimal


    ''' <summary>
    ''' Fields are read in order. If one read throws, that field and every later one stay zero,
    ''' and the caller gets no error.
    ''' </summary>
    Public Sub New(ByVal rs As SqlClient.SqlDataReader)
        Try
            Payment = QuataRo.Shared.Components.DAL.DataReader.GetDecimalValue(rs, "Payment")
            Debt = QuataRo.Shared.Components.DAL.DataReader.GetDecimalValue(rs, "Debt")
            EndDebt = QuataRo.Shared.Components.DAL.DataReader.GetDecimalValue(rs, "EndDebt")
            MonthCharge = QuataRo.Shared.Components.DAL.DataReader.GetDecimalValue(rs, "MonthCharge")
        Catch
        End Try
    End Sub

    Public Sub New()
    End Sub
End Class
