' Provides data access for tariffs over one SqlConnection given at construction, plus the Tarif
' entity and the wider TarifView read model. Tarifs members mostly call stored procedures through
' MSSQL.NewCommand, set named parameters, and read the outcome from the command's first parameter
' after execution, while MultiplyRates runs inline SQL. Readers are turned into Tarif or TarifView
' objects by their reader constructors, which fill the base fields through EntityBase.Read before
' their own. TarifView narrows to Tarif and keeps only ID, Name and ProviderID, either as a new
' object through CType or onto an existing one through CopyTo.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL


Public Class Tarifs

    Public Const Empty As Int32 = 1

    Private cn As SqlConnection

    Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub

    Public Function Load() As List(Of Tarif)
        Dim L As New List(Of Tarif)

        Using rs = MSSQL.NewCommand(cn, "ab_mc_tariflist", False).ExecuteReader
            While rs.Read
                L.Add(New Tarif(rs))
            End While
        End Using

        Return L
    End Function

    Public Function Load(ByVal ProviderID? As Int32) As List(Of Tarif)
        Dim L As New List(Of Tarif)

        Dim c = MSSQL.NewCommand(cn, "ab_mc_tariflist", True)
        ' Assigned even when ProviderID is null, so the procedure always receives this parameter's
        ' value from here.
        c.Parameters("@providerid").Value = ProviderID

        Using rs = c.ExecuteReader
            While rs.Read
                L.Add(New Tarif(rs))
            End While
        End Using

        Return L
    End Function

    ''' <summary>
    ''' Runs the procedure for one tariff and plane pair and returns nothing, so callers get no
    ''' count of affected rows.
    ''' </summary>
    Public Sub DeleteTarifSettingsByPlane(ByVal tarifId As Integer, ByVal planeId As Integer)
        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifplanedelete", True)
        c.Parameters("@tarifid").Value = tarifId
        c.Parameters("@planeid").Value = planeId
        c.ExecuteNonQuery()
    End Sub

    Public Function Add(ByVal Name As String, ByVal ProviderID? As Int32) As Int32
        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifadd", True)
        c.Parameters("@name").Value = Name
        c.Parameters("@providerid").Value = ProviderID
        c.ExecuteNonQuery()

        ' The new tariff id, taken from the first parameter after execution.
        Return c.Parameters(0).Value

    End Function

    Public Function DetailsView(ByVal ProviderID? As Int32, ByVal PlaneID? As Int32, ByVal ShowAllDates As Boolean) As List(Of TarifView)

        Dim L As New List(Of TarifView)

        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifdetails", True)
        ' With PlaneID null, PlaneID > 0 evaluates to Nothing, which If treats as False, so
        ' @planeid stays unset. A PlaneID of 0 also stays unset.
        If (PlaneID > 0) Then c.Parameters("@planeid").Value = PlaneID
        If (ProviderID IsNot Nothing) Then c.Parameters("@providerid").Value = ProviderID
        ' Always assigned, unlike the two filters above.
        c.Parameters("@showalldates").Value = ShowAllDates

        Using rs = c.ExecuteReader
            While rs.Read
                L.Add(New TarifView(rs))
            End While
        End Using

        Return L
    End Function

    ''' <summary>
    ''' Returns the first TarifView for one tariff, or Nothing when no row comes back.
    ''' </summary>
    Public Function DetailsView2(ByVal ID As Int32, Optional ByVal PlaneID? As Int32 = Nothing) As TarifView

        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifdetails", True)
        c.Parameters("@id").Value = ID
        If (PlaneID IsNot Nothing AndAlso PlaneID > 0) Then c.Parameters("@planeid").Value = PlaneID

        Using rs = c.ExecuteReader
            If (rs.Read) Then
                Return New TarifView(rs)
            End If
        End Using

        Return Nothing
    End Function


    ''' <summary>
    ''' Uses the same procedure as the views but builds the plain Tarif, which reads only Name and
    ''' ProviderID beyond the base fields.
    ''' </summary>
    Public Function Details(id As Int32) As Tarif

        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifdetails", True)
        c.Parameters("@id").Value = id

        Using rs = c.ExecuteReader
            If (rs.Read) Then
                Return New Tarif(rs)
            End If
        End Using

        Return Nothing
    End Function


    Public Function Delete(ByVal item As Tarif) As Boolean
        Return Delete(item.ID)
    End Function

    Public Function Delete(ByVal id As Int32) As Boolean
        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifdelete", True)
        c.Parameters("@id").Value = id
        c.ExecuteNonQuery()

        ' True only when the first parameter after execution is above zero.
        Return CInt(c.Parameters(0).Value) > 0
    End Function


    ''' <summary>
    ''' Sends only id and name, so a provider change has to go through SetProvider.
    ''' </summary>
    Public Function Save(ByVal itm As Tarif) As Boolean
        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifsave", True)
        c.Parameters("@id").Value = itm.ID
        c.Parameters("@name").Value = itm.Name
        c.ExecuteNonQuery()
        Return CInt(c.Parameters(0).Value) > 0
    End Function


    Public Function Save(ByVal itm As TarifView) As Boolean
        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifsave", True)
        c.Parameters("@id").Value = itm.ID
        c.Parameters("@name").Value = itm.Name
        c.ExecuteNonQuery()
        Return CInt(c.Parameters(0).Value) > 0
    End Function


    ''' <summary>
    ''' Returns the command's first parameter after the copy.
    ''' </summary>
    Public Function CopyToPlane(id As Int32, FromPlane As Int32, ToPlane As Int32) As Int32

        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifcopytoplane", True)
        c.Parameters("@id").Value = id
        c.Parameters("@fromplane").Value = FromPlane
        c.Parameters("@toplane").Value = ToPlane
        c.ExecuteNonQuery()
        Return c.Parameters(0).Value

    End Function


    Public Function SetProvider(id As Int32, ProviderID? As Int32) As Boolean
        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifsetprovider", True)
        c.Parameters("@id").Value = id
        ' A null, zero or negative ProviderID leaves @providerid unset. For example, with 0 only
        ' @id is assigned.
        If ProviderID > 0 Then c.Parameters("@providerid").Value = ProviderID
        c.ExecuteNonQuery()

        Return CInt(c.Parameters(0).Value) > 0
    End Function

    ''' <summary>
    ''' Multiply all rates for planeid and tarifid
    ''' </summary>
    ''' <returns>True if update was successfull</returns>
    Public Function MultiplyRates(TarifID As Int32, PlaneID As Int32, Factor As Decimal) As Boolean

        ' The XML literal's Value gives the element's inner text, which is two UPDATEs run as one
        ' batch. The first leaves TarifID and PlaneID unchanged, so the second statement's
        ' subquery selects the same setting rows and scales their modifiers too. With Factor 1.1,
        ' a Tarif of 0.50 becomes 0.55.
        Dim sql = <a>
                        UPDATE TarifSettings SET Tarif=Tarif*@factor WHERE TarifID=@tarifid AND PlaneID=@planeid;
                        UPDATE TarifModifiers SET Tarif=Tarif*@factor WHERE TarifID IN (SELECT ID FROM TarifSettings WHERE TarifID=@tarifid AND PlaneID=@planeid)
                    </a>

        Dim c = New SqlCommand(sql.Value) With {
            .Connection = cn
        }
        c.Parameters.AddWithValue("@tarifid", TarifID)
        c.Parameters.AddWithValue("@planeid", PlaneID)
        c.Parameters.AddWithValue("@factor", Factor)

        ' ExecuteNonQuery counts the rows changed across both statements, so True means at least
        ' one row changed in either table.
        Return c.ExecuteNonQuery > 0
    End Function

    ''' <summary>
    ''' Copies tariff FromID under the given name and returns the command's first parameter.
    ''' </summary>
    Public Function AddCopy(FromID As Int32, Name As String) As Int32
        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifcopy", True)
        c.Parameters("@fromid").Value = FromID
        c.Parameters("@name").Value = Name
        c.ExecuteNonQuery()

        Return c.Parameters(0).Value
    End Function

    Public Shared Function Instance(ByVal cn As SqlConnection) As Tarifs
        Return New Tarifs(cn)
    End Function

End Class

<Reflection.Obfuscation(Exclude:=True)>
Public Class Tarif
    Inherits EntityBase

    Sub New()
    End Sub

    ''' <summary>
    ''' Base fields are read by EntityBase.Read before the two tariff columns.
    ''' </summary>
    Sub New(rs As SqlDataReader)
        MyBase.Read(rs)
        Name = DataReader.GetStringValue(rs, "Name")
        ProviderID = DataReader.GetNullableInt32(rs, "ProviderID")

    End Sub

    Public Property ProviderID As Int32?
    Public Property Name As String

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class

<Reflection.Obfuscation(Exclude:=True)>
Public Class TarifView
    Inherits EntityBase

    Sub New()
    End Sub

    ''' <summary>
    ''' Every column except Name and AccountsDescription goes through a nullable getter, so the
    ''' matching property stays null when the column is NULL.
    ''' </summary>
    Sub New(rs As SqlDataReader)
        MyBase.Read(rs)
        Name = DataReader.GetStringValue(rs, "Name")
        ProviderID = DataReader.GetNullableInt32(rs, "ProviderID")
        Tarif = DataReader.GetNullableDecimal(rs, "Tarif")
        CurrencyID = DataReader.GetNullableInt32(rs, "CurrencyID")
        RecDate = DataReader.GetNullableDate(rs, "RecDate")
        RoundTo = DataReader.GetNullableInt32(rs, "RoundTo")
        FreeSeconds = DataReader.GetNullableInt32(rs, "FreeSeconds")
        SubstractSeconds = DataReader.GetNullableInt32(rs, "SubstractSeconds")
        RoundCostTo = DataReader.GetNullableInt32(rs, "RoundCostTo")
        RoundDurationDown = DataReader.GetNullableBoolean(rs, "RoundDurationDown")
        PlaneID = DataReader.GetNullableInt32(rs, "PlaneID")
        AccountsDescription = DataReader.GetStringValue(rs, "AccountsDescription")
        TarifSettingID = DataReader.GetNullableInt32(rs, "TarifSettingID")
    End Sub

    Public Property ProviderID As Int32?
    Public Property Name As String
    Public Property Tarif As Decimal?
    Public Property CurrencyID As Int32?
    Public Property RecDate As Date?
    Public Property RoundTo As Int32?
    Public Property FreeSeconds As Int32?
    Public Property SubstractSeconds As Int32?
    Public Property RoundCostTo As Int32?
    Public Property RoundDurationDown As Boolean?

    Public Property PlaneID As Int32?

    Public Property AccountsDescription As String
    Public Property TarifSettingID As Int32?


    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' The narrowing conversion drops every view-only field, such as Tarif, RecDate and PlaneID,
    ''' and keeps just ProviderID, ID and Name.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal c As TarifView) As Tarif
        Return New Tarif With {.ProviderID = c.ProviderID, .ID = c.ID, .Name = c.Name}
    End Operator

    ''' <summary>
    ''' Copies the fields a Tarif holds (ID, Name, ProviderID) onto an existing one, as CType does
    ''' onto a new one.
    ''' </summary>
    Public Sub CopyTo(ByVal target As Tarif)
        target.ID = ID
        target.Name = Name
        target.ProviderID = ProviderID
    End Sub
End Class
