Public Class CurrencyRates
    Private cn As Microsoft.Data.SqlClient.SqlConnection
    Public Sub New(cn As Microsoft.Data.SqlClient.SqlConnection)
        Me.cn = cn
    End Sub

    Public Function Load(CurrencyID As Integer) As List(Of CurrencyRate)
        Dim retval As New List(Of CurrencyRate)
        Dim cmd As Microsoft.Data.SqlClient.SqlCommand = QuataRo.Tariscope.MSSQL.NewCommand(cn, "ab_mc_ratedetails", True)
        ' Only @currencyid is set, so the result is every rate the procedure returns for that
        ' currency.
        cmd.Parameters("@currencyid").Value = CurrencyID
        Using rs As Microsoft.Data.SqlClient.SqlDataReader = cmd.ExecuteReader
            While rs.Read
                Dim itm As New CurrencyRate(rs)
                retval.Add(itm)
            End While
        End Using
        Return retval
    End Function

    Public Function Details(ID As Integer) As CurrencyRate
        Dim cmd As Microsoft.Data.SqlClient.SqlCommand = QuataRo.Tariscope.MSSQL.NewCommand(cn, "ab_mc_ratedetails", True)
        cmd.Parameters("@id").Value = ID
        Using rs As Microsoft.Data.SqlClient.SqlDataReader = cmd.ExecuteReader
            ' Returning from inside Using still disposes the reader; a missing row gives Nothing.
            Return If(rs.Read, New CurrencyRate(rs), Nothing)
        End Using
    End Function

    Public Function Save(itm As CurrencyRate) As Boolean
        ' A rate without a positive ID cannot be saved and raises an exception; new rates go
        ' through Add.
        If itm.ID > 0 Then
            Dim cmd As Microsoft.Data.SqlClient.SqlCommand = QuataRo.Tariscope.MSSQL.NewCommand(cn, "ab_mc_ratesave", True)
            With cmd.Parameters
                .Item("@id").Value = itm.ID
                ' The entity's RateDate and RateValue map to the procedure's @recdate and @rate;
                ' ToCurrencyID and the names are not sent.
                .Item("@recdate").Value = itm.RateDate
                .Item("@rate").Value = itm.RateValue
            End With
            cmd.ExecuteNonQuery()
            Return CInt(cmd.Parameters(0).Value) > 0
        Else
            Throw New Exception("Cannot update nonexisting rate")
        End If
    End Function

    Public Function Delete(ID As Integer) As Boolean
        ' No ID check here, unlike the overload taking a CurrencyRate; any value, including 0, is
        ' sent to the procedure.
        Dim cmd As Microsoft.Data.SqlClient.SqlCommand = QuataRo.Tariscope.MSSQL.NewCommand(cn, "ab_mc_ratedelete", True)
        cmd.Parameters("@id").Value = ID
        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value) > 0
    End Function

    Public Function Delete(itm As CurrencyRate) As Boolean
        ' Unsaved rates, with an ID of 0 or below, return False without calling the database.
        If itm.ID > 0 Then
            Return Delete(itm.ID)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' CurrencyID ties the new rate to a currency; the first parameter's value after execution is
    ''' returned as an Integer.
    ''' </summary>
    Public Function Add(CurrencyID As Integer, RecDate As Date, Rate As Decimal) As Integer
        Dim cmd As Microsoft.Data.SqlClient.SqlCommand = QuataRo.Tariscope.MSSQL.NewCommand(cn, "ab_mc_rateadd", True)
        cmd.Parameters("@currencyid").Value = CurrencyID
        cmd.Parameters("@recdate").Value = RecDate
        cmd.Parameters("@rate").Value = Rate
        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value)
    End Function

    Public Shared Function Instance(cn As Microsoft.Data.SqlClient.SqlConnection) As CurrencyRates
        Return New CurrencyRates(cn)
    End Function
End Class

''' <summary>
''' Exchange-rate entity; besides its own currency it carries ToCurrencyID and both currency names
''' as read from the row.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
Public Class CurrencyRate
    Inherits EntityBase
    Private _CurrencyID As Integer
    Public Property CurrencyID() As Integer
        Get
            Return Me._CurrencyID
        End Get
        Set(ByVal value As Integer)
            Me._CurrencyID = value
        End Set
    End Property
    Private _ToCurrencyID As Integer
    Public Property ToCurrencyID() As Integer
        Get
            Return Me._ToCurrencyID
        End Get
        Set(ByVal value As Integer)
            Me._ToCurrencyID = value
        End Set
    End Property
    Private _RateDate As Date
    Public Property RateDate As Date
        Get
            Return Me._RateDate
        End Get
        Set(value As Date)
            Me._RateDate = value
        End Set
    End Property

    Private _RateValue As Decimal
    Public Property RateValue As Decimal
        Get
            Return Me._RateValue
        End Get
        Set(value As Decimal)
            Me._RateValue = value
        End Set
    End Property
    Private _ToCurrencyName As String
    Public Property ToCurrencyName() As String
        Get
            Return Me._ToCurrencyName
        End Get
        Set(ByVal value As String)
            Me._ToCurrencyName = value
        End Set
    End Property

    Private _CurrencyName As String
    Public Property CurrencyName() As String
        Get
            Return Me._CurrencyName
        End Get
        Set(ByVal value As String)
            Me._CurrencyName = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(rs As Microsoft.Data.SqlClient.SqlDataReader)

        ' A Nothing reader leaves every property at its default, as after the parameterless
        ' constructor.
        If rs IsNot Nothing Then
            MyBase.Read(rs)
            ' Column names differ from property names here: RecDate fills RateDate and Rate fills
            ' RateValue.
            Me.RateDate = QuataRo.Shared.Components.DAL.DataReader.GetDate(rs, "RecDate")
            Me.RateValue = QuataRo.Shared.Components.DAL.DataReader.GetDecimalValue(rs, "Rate")
            Me.CurrencyID = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(rs, "CurrencyID")
            Me.ToCurrencyID = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(rs, "ToCurrencyID")
            Me.ToCurrencyName = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "ToCurrencyName")
            Me.CurrencyName = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "CurrencyName")
        End If
    End Sub


End Class
