' Services wraps the stored procedures for services (listing, details, add, save, delete, tax
' links and fee lookup) over a connection the caller supplies and keeps open. Each command comes
' from MSSQL.NewCommand with named parameters already present. Write calls report their outcome
' through the first parameter, and GetFeeAmount reads the named @feeamount parameter instead.
' NumberOfServicesOnDn is the only query written as inline SQL, and GetHistory hands off to
' ServiceHistory on the same connection.
Imports Microsoft.Data.SqlClient

Public Class Services
    Private ReadOnly cn As SqlConnection

    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub
    Public Function Load(Optional IncludeAuto As Boolean = False) As List(Of Service)
        Dim res As New List(Of Service)
        Dim cm = MSSQL.NewCommand(Me.cn, "ab_mc_servicelist", True)
        ' If the procedure has no @includeauto parameter, the failed lookup is ignored and the
        ' list is loaded without that flag.
        Try
        cm.Parameters("@includeauto").Value = IncludeAuto
        Catch
        End Try

        Using r = cm.ExecuteReader
            While r.Read
                res.Add(New Service(r))
            End While
        End Using

        Return res
    End Function

    ''' <summary>
    ''' Returns a Service built from the first row only, or Nothing when the procedure returns no
    ''' rows. Returning inside the Using block still disposes the reader.
    ''' </summary>
    Public Function Details(id As Integer) As Service
        Dim cm = MSSQL.NewCommand(Me.cn, "ab_mc_servicedetails", True)
        cm.Parameters("@id").Value = id

        Using rs = cm.ExecuteReader
            If rs.Read Then
                Return New Service(rs)
            End If
        End Using

        Return Nothing
    End Function

    Public Function Add(Name As String) As Integer
        Dim cm = MSSQL.NewCommand(Me.cn, "ab_mc_serviceadd", True)
        cm.Parameters("@name").Value = Name
        cm.ExecuteNonQuery()

        Return CInt(cm.Parameters(0).Value)
    End Function

    Public Function Delete(item As Service) As Boolean
        Return Me.Delete(item.ID)
    End Function

    Public Function Delete(id As Integer) As Boolean
        Dim cm = MSSQL.NewCommand(Me.cn, "ab_mc_servicedelete", True)
        cm.Parameters("@id").Value = id
        cm.ExecuteNonQuery()

        Return CInt(cm.Parameters(0).Value) > 0
    End Function

    Public Function Save(itm As Service) As Integer
        Dim cm = MSSQL.NewCommand(Me.cn, "ab_mc_servicesave", True)
        With cm.Parameters
            .Item("@id").Value = itm.ID
            .Item("@name").Value = itm.Name
            .Item("@description").Value = itm.Description
            .Item("@code").Value = itm.Code
            .Item("@currencyid").Value = itm.CurrencyID
            .Item("@period").Value = itm.Period
            .Item("@multiplydns").Value = itm.MultiplyDNs
            .Item("@tarifid").Value = itm.TarifID
            .Item("@aligntoperiod").Value = itm.AlignToPeriod
            .Item("@assumemonthfee").Value = itm.AssumeMonthFee
            .Item("@nonegativecharge").Value = itm.NoNegativeCharge
            .Item("@respectdamages").Value = itm.RespectDamages
            .Item("@requiredn").Value = itm.RequireDN
            .Item("@postpaid").Value = itm.PostPaid
            .Item("@active").Value = itm.Active
            .Item("@periodevery").Value = itm.PeriodEvery
            .Item("@daytypes").Value = itm.UseDateModifiers
        End With


        cm.ExecuteNonQuery()

        Return CInt(cm.Parameters(0).Value)
    End Function

    ''' <summary>
    ''' Counts the DN's services whose FromDate and ToDate both lie strictly around the server's
    ''' current time. Any error, including a failed connection, returns 0, so 0 does not by itself
    ''' mean that no services exist.
    ''' </summary>
    Public Function NumberOfServicesOnDn(DNID As Integer) As Integer
        Try
            Dim cm = MSSQL.NewQuery(Me.cn, "select count(id) from AbonentServices where DNID=@dnid and FromDate < GetDate() and ToDate > GetDate()", 30)
            cm.Parameters.AddWithValue("@dnid", DNID)
            Return CInt(cm.ExecuteScalar)
        Catch
            Return 0
        End Try
    End Function

    Public Function GetTaxes(serviceId As Integer) As List(Of Tax)
        Dim res As New List(Of Tax)

        Dim cm = MSSQL.NewCommand(Me.cn, "ab_mc_servicetaxes", True)
        cm.Parameters("@serviceid").Value = serviceId

        Using rs = cm.ExecuteReader
            While rs.Read
                res.Add(New Tax(rs))
            End While
        End Using

        Return res
    End Function


    Public Function GetFeeAmount(ServiceID As Integer, Optional FromDate As Date = Nothing) As Decimal
        Dim cm = MSSQL.NewCommand(Me.cn, "ab_mc_servicegetfeeamount", True)
        With cm
            .Parameters("@id").Value = ServiceID
            If FromDate <> Date.MinValue Then
                .Parameters("@fromdate").Value = FromDate
            Else
                .Parameters("@fromdate").Value = "1899-01-01"
            End If
            .Parameters("@feeamount").Value = 0

            .ExecuteNonQuery()
            Return CDec(.Parameters("@feeamount").Value)
        End With
    End Function

    Public Function GetHistory(serviceId As Integer) As List(Of ServiceHistoryItem)
        Return ServiceHistory.Instance(cn).Load(serviceId)
    End Function

    ''' <summary>
    ''' ApplyTax and CieseTax share the same shape: they pass the service and tax IDs, then treat a
    ''' first-parameter value above zero as success.
    ''' </summary>
    Public Function ApplyTax(serviceId As Integer, taxId As Integer) As Boolean
        Dim cm = MSSQL.NewCommand(Me.cn, "ab_mc_serviceapplytax", True)
        With cm
            .Parameters("@serviceid").Value = serviceId
            .Parameters("@taxid").Value = taxId
            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value) > 0
        End With
    End Function

    Public Function CieseTax(serviceId As Integer, taxId As Integer) As Boolean
        Dim cm = MSSQL.NewCommand(Me.cn, "ab_mc_serviceciesetax", True)
        With cm
            .Parameters("@serviceid").Value = serviceId
            .Parameters("@taxid").Value = taxId
            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value) > 0
        End With
    End Function


    ''' <summary>
    ''' Creates a new wrapper on every call; nothing is cached or shared between instances apart
    ''' from the connection passed in.
    ''' </summary>
    Public Shared Function Instance(cn As SqlConnection) As Services
        Return New Services(cn)
    End Function
End Class
