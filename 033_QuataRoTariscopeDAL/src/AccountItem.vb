' Turns one row of an account query into an account entry: a payment or charge with its billing
' period, invoice data, payment type and the joined service details. The reader constructor passes
' the row to the base class first and then calls Read, which fills the base fields before this
' class's own columns. Read is an override, so a caller that holds an EntityBase can refill the
' object from another record. IsPeriodic is computed from ServicePeriod and is not stored.
Imports Microsoft.Data
Imports QuataRo.Shared.Components.DAL

<Serializable()>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class AccountItem : Inherits EntityBase

    Public Property AbonentID As Integer
    Public Property ServiceID As Integer?
    Public Property RecDate As Date
    Public Property Description As String
    Public Property Payment As Decimal
    Public Property Charge As Decimal
    Public Property FromDate As Date
    Public Property ToDate As Date
    Public Property DN As String
    Public Property PaymentType As PaymentType
    Public Property InvoiceNumber As String
    Public Property InvoiceDate As Date?
    Public Property BankAuthority As String

    Public Property ServiceName As String
    Public Property ServiceCode As String
    Public Property ServiceID2 As Integer?
    Public Property ServicePeriod As ServicePeriodEnum
    Public Property Tax As Decimal

    ''' <summary>
    ''' True only for EveryDay, EveryWeek, EveryMonth and EveryYear. Any other ServicePeriod value
    ''' gives False, including a code from the database that matches no named member. For example,
    ''' EveryWeek gives True.
    ''' </summary>
    Public ReadOnly Property IsPeriodic As Boolean
        Get
            Return (ServicePeriod = ServicePeriodEnum.EveryDay OrElse
                    ServicePeriod = ServicePeriodEnum.EveryWeek OrElse
                    ServicePeriod = ServicePeriodEnum.EveryMonth OrElse
                    ServicePeriod = ServicePeriodEnum.EveryYear)
        End Get
    End Property

    ''' <summary>
    ''' The reader must already be positioned on a row. Both the base constructor and Read take
    ''' their values from that same current row.
    ''' </summary>
    Public Sub New(ByVal rs As SqlClient.SqlDataReader)
        MyBase.New(rs)
        Read(rs)
    End Sub

    ''' <summary>
    ''' Every property keeps its type's default here: Nothing for strings and nullable values, 0 for
    ''' numbers, and Date's minimum value for dates.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' MyBase.Read runs first, so the base fields are set before the columns below. An exception
    ''' from any column read stops the method, and the fields read so far keep their new values.
    ''' </summary>
    Friend Overrides Sub Read(ByVal rs As System.Data.IDataRecord)
        MyBase.Read(rs)
        AbonentID = DataReader.GetInt32Value(rs, "AbonentID")
        ' NULL is kept as Nothing here, for InvoiceDate and for ServiceID2. The other columns are read into
        ' non-nullable types.
        ServiceID = DataReader.GetNullableInt32(rs, "ServiceID")
        RecDate = DataReader.GetDate(rs, "RecDate")
        Me.Description = DataReader.GetStringValue(rs, "Description")
        Me.Payment = DataReader.GetDecimalValue(rs, "Payment")
        Me.Charge = DataReader.GetDecimalValue(rs, "Charge")
        FromDate = DataReader.GetDate(rs, "FromDate")
        ToDate = DataReader.GetDate(rs, "ToDate")
        Me.DN = DataReader.GetStringValue(rs, "DN")
        Me.InvoiceNumber = DataReader.GetStringValue(rs, "InvoiceNumber")
        Me.InvoiceDate = DataReader.GetNullableDate(rs, "InvoiceDate")
        Me.BankAuthority = DataReader.GetStringValue(rs, "BankAuthority")
        ' VB's CType does not check that an integer is a defined member of the enum. An unknown
        ' code is kept as its bare number instead of failing.
        Me.PaymentType = CType(DataReader.GetInt32Value(rs, "PaymentType"), DAL.PaymentType)
        Me.ServiceName = DataReader.GetStringValue(rs, "ServiceName")
        Me.ServiceCode = DataReader.GetStringValue(rs, "ServiceCode")
        Me.ServiceID2 = DataReader.GetNullableInt32(rs, "ServiceID2")
        ' The same unchecked cast is used here. A code that matches no named period makes
        ' IsPeriodic return False.
        Me.ServicePeriod = CType(DataReader.GetInt32Value(rs, "ServicePeriod"), ServicePeriodEnum)
        Me.Tax = DataReader.GetDecimalValue(rs, "Tax")
    End Sub

End Class
