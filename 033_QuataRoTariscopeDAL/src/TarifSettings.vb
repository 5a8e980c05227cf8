' Reads and writes tariff setting rows over one SqlConnection given at construction and kept for
' the object's life. Most members build stored-procedure commands through MSSQL.NewCommand, fill
' named parameters, run them, and read the outcome from the command's first parameter after
' execution. LoadFromTarif and the ProviderID overload of Load use inline SQL instead. Rows come
' back as TarifSetting objects built straight from the open reader. Add(TarifSetting) depends on
' Save: it inserts a bare row, copies the new id onto the item, then saves the other fields, so
' Save's positive-id rule must already hold by then.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL

Public Class TarifSettings

    ''' <summary>
    ''' The connection is never opened or closed here, so callers must open it before any call,
    ''' because readers and non-queries run on it directly.
    ''' </summary>
    Private ReadOnly cn As SqlConnection

    Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub

    ''' <summary>
    ''' Returns only the Ids of the setting rows for one tariff, in reader order, and an empty list
    ''' when none match.
    ''' </summary>
    Public Function LoadFromTarif(ByVal tarifId As Int32) As List(Of Int32)
        Dim tarifSettingsId as New List(Of Int32)
        Dim command = cn.CreateCommand()
        command.CommandText = "Select Id from tarifsettings where TarifId = @id"
        command.Parameters.AddWithValue("@id", tarifId)
        Using reader = command.ExecuteReader()
            while (reader.Read())
                tarifSettingsId.Add(DataReader.GetInt32Value(reader, "ID"))
            end While
        End Using
        return tarifSettingsId
    End Function

    ''' <summary>
    ''' Returns every setting row whose tariff belongs to the given provider, or to no provider when
    ''' ProviderID is null.
    ''' </summary>
    Public Function Load(ByVal ProviderID As Int32?) As List(Of TarifSetting)
        Dim L As New List(Of TarifSetting)

        If Not cn Is Nothing Then
            Dim cmd As New SqlCommand(String.Empty, cn)

            ' A null ProviderID needs the IS NULL form, because comparing a NULL column with =
            ' never matches in SQL.
            If (ProviderID.HasValue) Then
                cmd.CommandText = "SELECT * FROM dbo.TarifSettings WHERE TarifID IN (SELECT ID FROM Tarifs WHERE ProviderID = @id)"
                cmd.Parameters.AddWithValue("@id", ProviderID)
            Else
                cmd.CommandText = "SELECT * FROM dbo.TarifSettings WHERE TarifID IN (SELECT ID FROM Tarifs WHERE ProviderID IS NULL)"
            End If

            Using rs = cmd.ExecuteReader
                While rs.Read
                    L.Add(New TarifSetting(rs))
                End While
            End Using

            Return L
        Else
            Throw New Exception("Please set valid connection")
        End If
    End Function

    ''' <summary>
    ''' Each filter is assigned only when it has a value, and unset ones stay as the command was
    ''' built. This is the same procedure Details calls, so passing only ID yields a list holding
    ''' the row Details would read.
    ''' </summary>
    Public Function Load(PlaneId As Int32?, TarifID As Int32?, Optional ByVal ID As Int32? = Nothing) As List(Of TarifSetting)
        Dim L As New List(Of TarifSetting)

        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_tarifsettingsdetails", True)
        If PlaneId.HasValue Then
            cmd.Parameters("@planeid").Value = PlaneId
        End If
        If tarifId.HasValue Then
            cmd.Parameters("@tarifid").Value = TarifID
        End If
        If ID.HasValue Then
            cmd.Parameters("@id").Value = ID
        End If

        Using rs = cmd.ExecuteReader
            While rs.Read
                L.Add(New TarifSetting(rs))
            End While
        End Using

        Return L
    End Function

    ''' <summary>
    ''' Reads the first row only and returns Nothing when there is none. The Return inside Using
    ''' still disposes the reader.
    ''' </summary>
    Public Function Details(ByVal ID As Int32) As TarifSetting

        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifsettingsdetails", True)
        c.Parameters("@id").Value = ID

        Using rs = c.ExecuteReader
            If (rs.Read) Then
                Return New TarifSetting(rs)
            End If
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Inserts a row with just plane, tariff and date, and returns the new id taken from the
    ''' command's first parameter.
    ''' </summary>
    Public Function Add(ByVal PlaneID As Int32, ByVal TarifID As Int32, ByVal Recdate As DateTime) As Int32
        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifsettingsadd", True)
        c.Parameters("@planeid").Value = PlaneID
        c.Parameters("@tarifid").Value = TarifID
        c.Parameters("@recdate").Value = Recdate
        c.ExecuteNonQuery()

        Return c.Parameters(0).Value
    End Function

    ''' <summary>
    ''' Copies the setting row tarifSettingsFromId under tariff tarifToId and returns the command's
    ''' first parameter, as Add does.
    ''' </summary>
    Public Function AddCopy(ByVal tarifSettingsFromId As Int32, ByVal tarifToId As Int32) As Int32
        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifsettingscopy", True)
        c.Parameters("@fromid").Value = tarifSettingsFromId
        c.Parameters("@tarifid").Value = tarifToId
        c.ExecuteNonQuery()

        Return c.Parameters(0).Value
    End Function

    ''' <summary>
    ''' The order matters. The row is inserted first, its id is written to Item.ID, and only then
    ''' can Save send the remaining fields, because Save rejects items whose ID is not positive.
    ''' </summary>
    Public Function Add(Item As TarifSetting) As Int32
        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifsettingsadd", True)
        c.Parameters("@planeid").Value = Item.PlaneID
        c.Parameters("@tarifid").Value = Item.TarifID
        c.Parameters("@recdate").Value = Item.RecDate
        c.ExecuteNonQuery()

        Dim out As Int32 = c.Parameters(0).Value
        Item.ID = out
        ' If the procedure hands back 0 or less, Save throws here. Save's Boolean result is
        ' ignored, and the new id is returned whatever Save reports.
        Save(Item)
        Return out
    End Function

    Public Function Delete(ByVal item As TarifSetting) As Boolean
        Return Delete(item.ID)
    End Function

    Public Function Delete(ByVal id As Int32) As Boolean
        Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifsettingsdelete", True)
        c.Parameters("@id").Value = id
        c.ExecuteNonQuery()

        ' Success is read as a first-parameter value above zero, for example 1 gives True and 0
        ' gives False.
        Return CInt(c.Parameters(0).Value) > 0
    End Function

    ''' <summary>
    ''' Updates every stored field of an existing row. ID must be positive, and a zero or negative
    ''' ID throws before any command runs.
    ''' </summary>
    Public Function Save(ByVal itm As TarifSetting) As Boolean

        If itm.ID > 0 Then

            Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifsettingssave", True)
            With c
                .Parameters("@id").Value = itm.ID
                ' A null RecDate leaves @recdate as the command was built rather than assigning
                ' Nothing.
                If itm.RecDate.HasValue Then .Parameters("@recdate").Value = itm.RecDate
                .Parameters("@currencyid").Value = itm.CurrencyID
                .Parameters("@tarif").Value = itm.Tarif
                .Parameters("@roundto").Value = itm.RoundTo
                .Parameters("@freeseconds").Value = itm.FreeSeconds
                .Parameters("@substractseconds").Value = itm.SubstractSeconds
                .Parameters("@roundcostto").Value = itm.RoundCostTo
                .Parameters("@connectioncostbound").Value = itm.ConnectionCostBound
                .Parameters("@connectioncostbefore").Value = itm.ConnectionCostBefore
                .Parameters("@connectioncostafter").Value = itm.ConnectionCostAfter
                .Parameters("@rounddurationdown").Value = itm.RoundDurationDown
                .Parameters("@roundcostdown").Value = itm.RoundCostDown
                .Parameters("@noaccounts").Value = itm.NoAccounts
                .Parameters("@accountsdescription").Value = itm.AccountsDescription
                .Parameters("@accountsdns").Value = itm.AccountsDNs
                .Parameters("@minimumduration").Value = itm.MinimumDuration
                .Parameters("@minimumcost").Value = itm.MinimumCost
                ' @stages is assigned only in this overload, not in the TarifSettingMulti one.
                .Parameters("@stages").Value = itm.Stages
            End With

            c.ExecuteNonQuery()
            Return CInt(c.Parameters(0).Value) > 0

        Else
            Throw New Exception("Cannot update nonexisting item")
        End If

    End Function

    ''' <summary>
    ''' Same update as the TarifSetting overload, except that RecDate is assigned even when it has
    ''' no value.
    ''' </summary>
    Public Function Save(ByVal itm As TarifSettingMulti) As Boolean

        If itm.ID > 0 Then

            Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifsettingssave", True)
            c.Parameters("@id").Value = itm.ID
            c.Parameters("@recdate").Value = itm.RecDate
            c.Parameters("@currencyid").Value = itm.CurrencyID
            c.Parameters("@tarif").Value = itm.Tarif
            c.Parameters("@roundto").Value = itm.RoundTo
            c.Parameters("@freeseconds").Value = itm.FreeSeconds
            c.Parameters("@substractseconds").Value = itm.SubstractSeconds
            c.Parameters("@roundcostto").Value = itm.RoundCostTo
            c.Parameters("@connectioncostbound").Value = itm.ConnectionCostBound
            c.Parameters("@connectioncostbefore").Value = itm.ConnectionCostBefore
            c.Parameters("@connectioncostafter").Value = itm.ConnectionCostAfter
            c.Parameters("@rounddurationdown").Value = itm.RoundDurationDown
            c.Parameters("@roundcostdown").Value = itm.RoundCostDown
            c.Parameters("@noaccounts").Value = itm.NoAccounts
            c.Parameters("@accountsdescription").Value = itm.AccountsDescription
            c.Parameters("@accountsdns").Value = itm.AccountsDNs
            c.Parameters("@minimumduration").Value = itm.MinimumDuration
            c.Parameters("@minimumcost").Value = itm.MinimumCost
            c.ExecuteNonQuery()
            Return CInt(c.Parameters(0).Value) > 0

        Else
            Throw New Exception("Cannot update nonexisting item")
        End If

    End Function

    Public Function SaveDate(ByVal itm As TarifSetting) As Boolean

        If itm.ID > 0 Then

            Dim c = MSSQL.NewCommand(cn, "ab_mc_tarifsettingssave", True)
            With c
                .Parameters("@id").Value = itm.ID
                If itm.RecDate.HasValue Then .Parameters("@recdate").Value = itm.RecDate
            End With

            c.ExecuteNonQuery()
            Return CInt(c.Parameters(0).Value) > 0

        Else
            Throw New Exception("Cannot update nonexisting item")
        End If

    End Function


    ''' <summary>
    ''' Shared factory equivalent to New, handy where a call chain needs an expression.
    ''' </summary>
    Public Shared Function Instance(ByVal cn As SqlConnection) As TarifSettings
        Return New TarifSettings(cn)
    End Function

End Class
