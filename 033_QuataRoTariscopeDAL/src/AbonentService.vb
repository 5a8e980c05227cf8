' Reads, edits, adds and removes the services attached to an abonent by calling stored procedures
' on a connection passed to the constructor, and turns each result row into an AbonentService
' object. The Load overloads and Details build one AbonentService per reader row through its
' SqlDataReader constructor. Save and Add store their commands in fields after first use, so later
' calls on the same instance reuse that command and only overwrite its parameter values. Add and
' Delete report their outcome through the first parameter of the command after it runs.
Imports Microsoft.Data.SqlClient

Imports QuataRo.Shared.Components
Imports QuataRo.Shared.Components.DAL

Public Class AbonentServices
    ''' <summary>
    ''' Shared by every command this instance creates, including the two cached ones below.
    ''' </summary>
    Private ReadOnly cn As SqlConnection
    ''' <summary>
    ''' Created on the first Save and kept for the life of the instance; each later Save only
    ''' rewrites its parameter values.
    ''' </summary>
    Private cmdSave As SqlCommand = Nothing

    ''' <summary>
    ''' Created on the first Add and reused the same way as cmdSave.
    ''' </summary>
    Private cmditemadd As SqlCommand = Nothing


    Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub


    ''' <summary>
    ''' Delegates to the fuller overload with its defaults: inactive and auto entries hidden and no
    ''' date filter.
    ''' </summary>
    Public Function Load(ByVal ParentAbonent As Abonent) As List(Of AbonentService)
        Return Load(ParentAbonent.ID)
    End Function

    ''' <summary>
    ''' ShowAtDate goes through DALHelper.ValidateParameter like the other nullable values, while
    ''' the three flags are sent as they are. An abonent with no matching services yields an empty
    ''' list, not Nothing.
    ''' </summary>
    Public Function Load(ByVal AbonentID As Integer, Optional ByVal ShowInactive As Boolean = False, Optional ByVal ShowAtDate As DateTime? = Nothing, Optional ByVal Showauto As Boolean = False) As List(Of AbonentService)
        Dim l As New List(Of AbonentService)
        Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_abonentservicedetails", False)

        cmd.Parameters.AddWithValue("@abonentid", AbonentID)
        cmd.Parameters.AddWithValue("@showinactive", ShowInactive)
        cmd.Parameters.AddWithValue("@showatdate", DALHelper.ValidateParameter(ShowAtDate))
        cmd.Parameters.AddWithValue("@showauto", Showauto)

        Using dr As SqlDataReader = cmd.ExecuteReader
            While dr.Read
                l.Add(New AbonentService(dr))
            End While
        End Using

        Return l
    End Function


    ''' <summary>
    ''' Same row mapping as the other Load, but a different procedure narrows the rows by BundleID.
    ''' </summary>
    Public Function Load(ByVal AbonentID As Integer, ByVal BundleID As Integer) As List(Of AbonentService)
        Dim l As New List(Of AbonentService)
        Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_abonentservicedetailsbundled", False)
        cmd.Parameters.AddWithValue("@abonentid", AbonentID)
        cmd.Parameters.AddWithValue("@bundleid", BundleID)

        Using dr As SqlDataReader = cmd.ExecuteReader
            While dr.Read
                l.Add(New AbonentService(dr))
            End While
        End Using

        Return l
    End Function

    Public Function Details(ID As Integer) As AbonentService
        Dim cmd As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_abonentservicedetails", False)

        cmd.Parameters.AddWithValue("@id", ID)

        Using dr As SqlDataReader = cmd.ExecuteReader
            If dr.Read Then
                Return New AbonentService(dr)
            Else
                Return Nothing
            End If
        End Using

    End Function

    Sub Save(itm As AbonentService)
        If cmdSave Is Nothing Then
            cmdSave = MSSQL.NewCommand(Me.cn, "ab_mc_abonentservicesave", True)
        End If

        With cmdSave
            .Parameters("@id").Value = itm.ID

            .Parameters("@fromdate").Value = DALHelper.ValidateParameter(itm.FromDate)
            .Parameters("@todate").Value = DALHelper.ValidateParameter(itm.ToDate)
            .Parameters("@description").Value = itm.Description
            .Parameters("@dnid").Value = DALHelper.ValidateParameter(itm.DNID)
            .Parameters("@amount").Value = itm.Amount
            .Parameters("@customfee").Value = itm.CustomFeeAmount
            .Parameters("@bundleID").Value = itm.BundleID

            .ExecuteNonQuery()
        End With
    End Sub

    ''' <summary>
    ''' The value of the first parameter after execution is returned, converted with CInt.
    ''' </summary>
    Public Function Add(AbonentID As Integer, ServiceID As Integer) As Integer
        If cmditemadd Is Nothing Then
            cmditemadd = MSSQL.NewCommand(Me.cn, "ab_mc_abonentserviceadd", True)
        End If

        With cmditemadd
            .Parameters("@abonentid").Value = AbonentID
            .Parameters("@serviceid").Value = ServiceID

            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value)
        End With
    End Function

    ''' <summary>
    ''' A new command on each call; returns True only when the first parameter comes back greater
    ''' than zero, so 0 or a negative value both give False.
    ''' </summary>
    Function Delete(ID As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(Me.cn, "ab_mc_abonentservicedelete", True)
        cmd.Parameters("@id").Value = ID
        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value) > 0
    End Function

    Function Delete(itm As AbonentService) As Boolean
        Return Delete(itm.ID)
    End Function

    ''' <summary>
    ''' Only a CustomFeeAmount of exactly 1 counts; 0, 2 or any other value returns False.
    ''' </summary>
    Function IsHasIndividualCost(itm As AbonentService) As Boolean
        Return itm.CustomFeeAmount = 1
    End Function

    ''' <summary>
    ''' Each call makes a new instance, so the cached Save and Add commands are never shared between
    ''' two calls' results.
    ''' </summary>
    Public Shared Function Instance(cn As SqlConnection) As AbonentServices
        Return New AbonentServices(cn)
    End Function

End Class



<System.Reflection.Obfuscation(Exclude:=True)>
Public Class AbonentService
    Public Property ID As Integer
    Public Property AbonentID As Integer
    Public Property ServiceID As Integer

    Public Property FromDate As DateTime?
    Public Property ToDate As DateTime?
    Public Property ServiceName As String
    Public Property Description As String

    Public Property DNID As Integer?

    Public Property Amount As Decimal

    Public Property IsDNActive As Boolean
    Public Property IsServiceActive As Boolean
    Public Property CustomFeeAmount As Integer
    Public Property BundleID As Integer?

    ''' <summary>
    ''' The reader constructor does not set these, so they stay "-" unless assigned afterwards.
    ''' </summary>
    Public Property CurrentFeeAmount As String = "-"
    Public Property TotalFeeAmount As String = "-"

    Sub New()

    End Sub

    ''' <summary>
    ''' Reads every stored column by name; the nullable columns are read with the GetNullable
    ''' helpers into the nullable properties, and the fee strings are left at their defaults.
    ''' </summary>
    Sub New(rs As SqlDataReader)
        With rs
            Me.ID = DataReader.GetInt32Value(rs, "ID")
            Me.AbonentID = DataReader.GetInt32Value(rs, "AbonentID")
            Me.ServiceID = DataReader.GetInt32Value(rs, "ServiceID")

            Me.Description = DataReader.GetStringValue(rs, "Description")


            Me.FromDate = DataReader.GetNullableDate(rs, "FromDate")
            Me.ToDate = DataReader.GetNullableDate(rs, "ToDate")
            Me.ServiceName = DataReader.GetStringValue(rs, "ServiceName")

            Me.DNID = DataReader.GetNullableInt32(rs, "DNID")
            Me.Amount = DataReader.GetDecimalValue(rs, "Amount")

            Me.IsDNActive = DataReader.GetBooleanValue(rs, "IsDNActive")
            Me.IsServiceActive = DataReader.GetBooleanValue(rs, "IsServiceActive")
            Me.CustomFeeAmount = DataReader.GetInt32Value(rs, "CustomFeeAmount")
            Me.BundleID = DataReader.GetNullableInt32(rs, "BundleID")
        End With
    End Sub
End Class
