' Copies one call provider and everything that hangs off it between SQL Server databases as a
' DataSet. Export fills one DataSet table per entity from queries keyed on the call provider ID
' and writes every column as an XML attribute. Import creates a new call provider, then inserts
' the rows table by table. Each source ID is translated to a target ID through maps built in
' earlier steps, which is why the steps run in a fixed order. Telephones are inserted
' parent-first, and their map lives in an instance field that later steps read.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components
Imports QuataRo.Tariscope.Common

Public Class ProvidersManager


#Region "Constants"

    ''' <summary>
    ''' DataSet table names used by both Export and Import; several differ from the database tables
    ''' they are filled from, e.g. Telephones rows are stored under "Codes" and Providers rows under
    ''' "Provider".
    ''' </summary>
    Private Const TableCallProvider = "CallProvider"
    Private Const TableProvider = "Provider"
    Private Const TableCurrencyNames = "CurrencyNames"
    Private Const TableTarifTelephones = "TarifTelephones"
    Private Const TableTelephoneDescription = "TelephonesDescription"
    Private Const TableTelephones = "Codes"
    Private Const TableIPNetworks = "IPNetworks"
    Private Const TableCategories = "Categories"
    Private Const TablePlanes = "Planes"
    Private Const TableTarifs = "Tarifs"
    Private Const TableTarifSettings = "TarifSettings"
    Private Const TableTarifModifiers = "TarifModifiers"
    Private Const TableTarifStages = "TarifStages"
    Private Const TableDateModifiers = "DateModifiers"


    Private Const sqlCallProviderCommand As String = "Select * from callProvider Where Id =@id"
    ''' <summary>
    ''' Returns at most the two provider rows referenced by the call provider; if both columns hold
    ''' the same ID, one row comes back.
    ''' </summary>
    Private Const sqlProvideCommand As String =
    "Select * from Providers Where Id in (" & vbCrLf &
    "(Select CallProvider.IncomingProviderID From CallProvider Where Id = @id)," & vbCrLf &
    "(Select CallProvider.OutgoingProviderID From CallProvider Where Id = @id))"

    ''' <summary>
    ''' Currencies used by tarif settings of tarifs that belong to either provider of the call
    ''' provider.
    ''' </summary>
    Private ReadOnly sqlCurrencyCommand As String =
    "select  * from  CurrencyNames" & vbCrLf &
    "Where Id in(select  TarifSettings.CurrencyID from  TarifSettings" & vbCrLf &
    "Where TarifID in(" & vbCrLf &
    "(select Id from Tarifs" & vbCrLf &
    "Where ProviderID in (Select Id from Providers Where Id in (" & vbCrLf &
    "(Select CallProvider.IncomingProviderID From CallProvider Where Id = @id)," & vbCrLf &
    "(Select CallProvider.OutgoingProviderID From CallProvider Where Id = @id))))))"

    ''' <summary>
    ''' Selects the categories used by the provider's telephones. Export adds the categories
    ''' of the exported IP networks. Other categories, except category 1, fail on import.
    ''' </summary>
    Private ReadOnly sqlCategoriesCommand As String =
         "select  * from Categories" & vbCrLf &
    "where Id In(Select categoryId from Telephones where Telephones.ID In" & vbCrLf &
    "(select  Id from Telephones Where ProviderID in " & vbCrLf &
    "(Select Id from Providers Where Id in (" & vbCrLf &
    "(Select CallProvider.IncomingProviderID From CallProvider Where Id = @id)," & vbCrLf &
    "(Select CallProvider.OutgoingProviderID From CallProvider Where Id = @id)))))"

    ''' <summary>
    ''' Planes referenced by tarif settings of the provider's tarifs; plane 1 is handled specially
    ''' on import whether or not it appears here.
    ''' </summary>
    Private ReadOnly sqlPlanesCommand As String =
    "select  * from  Planes" & vbCrLf &
    "Where Id In(Select  TarifSettings.PlaneID from  TarifSettings" & vbCrLf &
    "Where TarifID In(" & vbCrLf &
    "(select Id from Tarifs" & vbCrLf &
    "Where ProviderID In (Select Id from Providers Where Id In (" & vbCrLf &
    "(Select CallProvider.IncomingProviderID From CallProvider Where Id = @id)," & vbCrLf &
    "(Select CallProvider.OutgoingProviderID From CallProvider Where Id = @id))))))"

    ''' <summary>
    ''' Only tarifs with a ProviderID of one of the two providers; rows with a null ProviderID are
    ''' not selected by this query.
    ''' </summary>
    Private Const sqlTarifCommand As String =
    "select  * from Tarifs" & vbCrLf &
    "Where ProviderID in (Select Id from Providers Where Id in (" & vbCrLf &
    "(Select CallProvider.IncomingProviderID From CallProvider Where Id = @id)," & vbCrLf &
    "(Select CallProvider.OutgoingProviderID From CallProvider Where Id = @id)))"

    Private Const sqlTelephonesCommand As String =
    "select  * from Telephones" & vbCrLf &
    "Where ProviderID in (Select Id from Providers Where Id in (" & vbCrLf &
    "(Select CallProvider.IncomingProviderID From CallProvider Where Id = @id)," & vbCrLf &
    "(Select CallProvider.OutgoingProviderID From CallProvider Where Id = @id)))"

    ''' <summary>
    ''' Descriptions of the provider's telephones; on import they are attached after the telephones
    ''' so their TelephoneID can be translated.
    ''' </summary>
    Private Const sqlTelephoneDescriptionCommand As String =
    "select  * from TelephonesDescription" & vbCrLf &
    "where TelephoneID in(" & vbCrLf &
    "(select  Id from Telephones Where ProviderID in " & vbCrLf &
    "(Select Id from Providers Where Id in (" & vbCrLf &
    "(Select CallProvider.IncomingProviderID From CallProvider Where Id = @id)," & vbCrLf &
    "(Select CallProvider.OutgoingProviderID From CallProvider Where Id = @id)))))"


    ''' <summary>
    ''' Links between the provider's tarifs and telephones; both sides are translated on import, so
    ''' both tarifs and telephones must be mapped first.
    ''' </summary>
    Private Const sqlTarifTelephonesCommand As String =
    "select  * from TarifTelephones" & vbCrLf &
    "where TarifID in(" & vbCrLf &
    "(select Id from Tarifs" & vbCrLf &
    "Where ProviderID in (Select Id from Providers Where Id in (" & vbCrLf &
    "(Select CallProvider.IncomingProviderID From CallProvider Where Id = @id)," & vbCrLf &
    "(Select CallProvider.OutgoingProviderID From CallProvider Where Id = @id)))))"

    Private Const sqlTarifsSettingsCommand As String =
    "select  * from  TarifSettings" & vbCrLf &
    "Where TarifID in(" & vbCrLf &
    "(select Id from Tarifs" & vbCrLf &
    "Where ProviderID in (Select Id from Providers Where Id in (" & vbCrLf &
    "(Select CallProvider.IncomingProviderID From CallProvider Where Id = @id)," & vbCrLf &
    "(Select CallProvider.OutgoingProviderID From CallProvider Where Id = @id)))))"

    Private Const sqlTarifsModifiersCommand As String =
    "select  * from  TarifModifiers" & vbCrLf &
    "Where TarifID in(" & vbCrLf &
    "(select Id from Tarifs" & vbCrLf &
    "Where ProviderID in (Select Id from Providers Where Id in (" & vbCrLf &
    "(Select CallProvider.IncomingProviderID From CallProvider Where Id = @id)," & vbCrLf &
    "(Select CallProvider.OutgoingProviderID From CallProvider Where Id = @id)))))"

    Private Const sqlTarifsStagesCommand As String =
    "select  * from  TarifStages" & vbCrLf &
    "Where TarifID in(" & vbCrLf &
    "(select Id from Tarifs" & vbCrLf &
    "Where ProviderID in (Select Id from Providers Where Id in (" & vbCrLf &
    "(Select CallProvider.IncomingProviderID From CallProvider Where Id = @id)," & vbCrLf &
    "(Select CallProvider.OutgoingProviderID From CallProvider Where Id = @id)))))"


    ''' <summary>
    ''' Builds a command that binds the given integer as the single id parameter; Export also uses
    ''' it with a category ID for the one-category query.
    ''' </summary>
    Private Function GetSqlComand(cn As SqlConnection, sqlQuery As String, callProviderId As Integer) As SqlCommand
        Dim cmd = New SqlCommand(sqlQuery, cn)
        Dim p As SqlParameter = New SqlParameter("id", callProviderId)
        cmd.Parameters.Add(p)
        Return cmd
    End Function

#End Region


    ''' <summary>
    ''' Source telephone ID to new telephone ID, rebuilt by BuildTelephones and filled by
    ''' AddTelephone, then read by Import for tarif telephones and descriptions.
    ''' </summary>
    Private TelephoneMapping As Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Set only by BuildTelephones before any AddTelephone call; AddTelephone relies on it being
    ''' assigned.
    ''' </summary>
    Private DALTelephones As Telephones
    ''' <summary>
    ''' Per instance. Set by AddProviders and cleared when an import starts or fails, so Import
    ''' returns 0 unless the import completes.
    ''' </summary>
    Private _callProviderID As Integer

    ''' <summary>
    ''' Raised with General, Tarifs and Telephones as Import moves through its phases, and always
    ''' with Finished at the end, even after a failure.
    ''' </summary>
    Public Event ImportStatusChanged As EventHandler(Of ImportStatusEventArgs)
    Private Sub OnImportStatusChanged(e As ImportStatusEventArgs)
        RaiseEvent ImportStatusChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Raised from Import's Catch with the exception that stopped the import, before the Finished
    ''' status.
    ''' </summary>
    Public Event ImportError As EventHandler(Of ImportErrorEventArgs)
    Private Sub OnImportError(e As ImportErrorEventArgs)
        RaiseEvent ImportError(Me, e)
    End Sub

    ''' <summary>
    ''' Runs one SELECT per table against the same connection through a single adapter, replacing
    ''' its SelectCommand each time, so the DataSet ends up with one table per entity named by the
    ''' constants above.
    ''' </summary>
    Public Function Export(cn As SqlConnection, CallProviderID As Integer) As DataSet
        Dim ds As New DataSet(TableCallProvider)
        ' A version marker carried in the DataSet's extended properties alongside the data.
        ds.ExtendedProperties.Add("version", "4,0,9")

        Dim da As New SqlDataAdapter()
        da.SelectCommand = GetSqlComand(cn, sqlCallProviderCommand, CallProviderID)
        da.Fill(ds, TableCallProvider)


        da.SelectCommand = GetSqlComand(cn, sqlProvideCommand, CallProviderID)
        da.Fill(ds, TableProvider)


        da.SelectCommand = GetSqlComand(cn, sqlTarifCommand, CallProviderID)
        da.Fill(ds, TableTarifs)

        da.SelectCommand = GetSqlComand(cn, sqlTarifTelephonesCommand, CallProviderID)
        da.Fill(ds, TableTarifTelephones)

        da.SelectCommand = GetSqlComand(cn, sqlTelephonesCommand, CallProviderID)
        da.Fill(ds, TableTelephones)

        da.SelectCommand = GetSqlComand(cn, sqlTelephoneDescriptionCommand, CallProviderID)
        da.Fill(ds, TableTelephoneDescription)

        ' IP networks come from a stored procedure rather than an inline query; its @providerid
        ' parameter receives the call provider ID.
        da.SelectCommand = MSSQL.NewCommand(cn, "ab_mc_ipnetworkdetails", True)
        da.SelectCommand.Parameters("@providerid").Value = CallProviderID
        da.Fill(ds, TableIPNetworks)

        ' Categories from telephones are loaded first, so the loop below only has to add what the
        ' IP networks bring in.
        da.SelectCommand = GetSqlComand(cn, sqlCategoriesCommand, CallProviderID)
        da.Fill(ds, TableCategories)
        ' Adds each distinct non-null IP network category that is not yet present, one Fill per
        ' ID. Example: network categories 3, 3, 7 and null with category 3 already loaded fetch
        ' only category 7.
        For Each categoryId As Integer In ds.Tables(TableIPNetworks).Rows.Cast(Of DataRow)().Where(Function(r) r("CategoryID") IsNot DBNull.Value).Select(Function(r) CInt(r("CategoryID"))).Distinct().ToList()
            If ds.Tables(TableCategories).Select($"ID = {categoryId}").Length = 0 Then
                da.SelectCommand = GetSqlComand(cn, "select * from Categories Where Id = @id", categoryId)
                da.Fill(ds, TableCategories)
            End If
        Next

        da.SelectCommand = GetSqlComand(cn, sqlCurrencyCommand, CallProviderID)
        da.Fill(ds, TableCurrencyNames)

        da.SelectCommand = GetSqlComand(cn, sqlPlanesCommand, CallProviderID)
        da.Fill(ds, TablePlanes)

        da.SelectCommand = GetSqlComand(cn, sqlTarifsSettingsCommand, CallProviderID)
        da.Fill(ds, TableTarifSettings)

        da.SelectCommand = GetSqlComand(cn, sqlTarifsModifiersCommand, CallProviderID)
        da.Fill(ds, TableTarifModifiers)

        da.SelectCommand = GetSqlComand(cn, sqlTarifsStagesCommand, CallProviderID)
        da.Fill(ds, TableTarifStages)

        ' Date modifiers also come from a stored procedure keyed by @providerid.
        da.SelectCommand = MSSQL.NewCommand(cn, "ab_mc_datemodifierdetails", True)
        da.SelectCommand.Parameters("@providerid").Value = CallProviderID
        da.Fill(ds, TableDateModifiers)

        ' Every column of every table is mapped as an attribute, so when the DataSet is written as
        ' XML each row is a single element with its values as attributes.
        For Each dt As DataTable In ds.Tables
            For Each dc As DataColumn In dt.Columns
                dc.ColumnMapping = MappingType.Attribute
            Next
        Next

        Return ds
    End Function

    ''' <summary>
    ''' The order matters. Providers come first because date modifiers, tarifs, telephones and
    ''' IP networks translate ProviderID through their map. Currencies, planes and categories
    ''' come before tarif settings and telephones. Tarifs come before modifiers and stages.
    ''' Telephones come before tarif telephones and descriptions. Any lookup of an unmapped
    ''' source ID throws KeyNotFoundException, which ends the import through the Catch.
    ''' </summary>
    Public Function Import(cn As SqlConnection, ds As DataSet) As Integer
        ' Cleared before anything else so a failure before AddProviders also returns 0.
        _callProviderID = 0
        Try
            Dim ProviderMapping As New Dictionary(Of Integer, Integer)
            Dim vdt As DataTable = ds.Tables(TableProvider)

            ' Must run first: it creates the target call provider and yields the provider map that
            ' date modifiers, tarifs, telephones and IP networks translate through.
            ProviderMapping = AddProviders(ds, cn)

            OnImportStatusChanged(New ImportStatusEventArgs(ImportStatus.General))

            ' add currency names
            Dim CurrencyMapping = BuildCurrencyNamesMapping(ds, cn)
            ' Create planes
            Dim PlanesMapping = BuildPlanesMapping(ds, cn)
            'Create categories
            Dim CategoriesMapping = BuildCategoriesMapping(ds, cn)

            ' Its map is not kept; nothing later refers to date modifier IDs.
            BuildDateModifiersMapping(ds, cn, ProviderMapping)

            OnImportStatusChanged(New ImportStatusEventArgs(ImportStatus.Tarifs))

            ' create common tarifs
            Dim TarifsMapping = BuildTarifsMapping(ds, cn, ProviderMapping)
            ' create tarif settings
            Dim TarifSettingsMapping = BuildTarifSettingsMapping(ds, cn, TarifsMapping, PlanesMapping, CurrencyMapping)

            ' create tarif modifiers
            BuildTarifModifiers(ds, cn, TarifsMapping)

            ' create tarif stages
            BuildTarifStages(ds, cn, TarifsMapping)

            OnImportStatusChanged(New ImportStatusEventArgs(ImportStatus.Telephones))

            ' Fills the TelephoneMapping field as a side effect; the field, not the return value,
            ' is what the next two calls receive.
            BuildTelephones(ds, cn, ProviderMapping, CategoriesMapping)

            BuildTariftelephonesMapping(ds, cn, TarifsMapping, TelephoneMapping)

            AddTelephonesDescriptions(ds, cn, TelephoneMapping)

            ' create IPNetworks
            BuildIPNetworks(ds, cn, ProviderMapping, CategoriesMapping)
        Catch ex As Exception
            ' A failure at any step makes Import return 0 even though AddProviders already
            ' produced an ID.
            _callProviderID = 0
            ' Issued on the same connection as every insert, so inserts made inside a transaction
            ' already open on cn are undone; the statement itself fails if no transaction is open.
            Dim sqlCmd As New SqlCommand("ROLLBACK TRANSACTION", cn)
            sqlCmd.ExecuteNonQuery()

            OnImportError(New ImportErrorEventArgs(ex))
        Finally
            OnImportStatusChanged(New ImportStatusEventArgs(ImportStatus.Finished))
        End Try

        Return _callProviderID
    End Function

    ''' <summary>
    ''' Existing currencies are looked up by Code and the first ID per code wins; Dictionary.Add
    ''' throws on a repeated source ID, which ends the import.
    ''' </summary>
    Private Shared Function BuildCurrencyNamesMapping(ds As DataSet, cn As SqlConnection) As Dictionary(Of Integer, Integer)
        Dim ExistingCurrencyCodes = GetCurrencyCodes(cn)
        Dim CurrencyMapping As New Dictionary(Of Integer, Integer)
        Dim currNames As DataTable = ds.Tables(TableCurrencyNames)
        For Each drCurr As DataRow In currNames.Rows
            ' Currencies are matched by Code, not by name. A currency whose insert fails
            ' aborts the import.
            If ExistingCurrencyCodes.ContainsKey(drCurr("Code").ToString) Then
                CurrencyMapping.Add(drCurr("ID"), ExistingCurrencyCodes(drCurr("Code").ToString))
            Else
                Dim newId As Integer = AddCurrencyName(drCurr, cn)
                CurrencyMapping.Add(drCurr("ID"), newId)
            End If
        Next
        Return CurrencyMapping
    End Function

    ''' <summary>
    ''' Plane 1 is preseeded to 1, so a source plane 1 is never inserted. Rows whose Name matches an
    ''' existing plane map to that plane's ID. Other rows with an ID above 1 are inserted by name.
    ''' </summary>
    Private Shared Function BuildPlanesMapping(ds As DataSet, cn As SqlConnection) As Dictionary(Of Integer, Integer)
        Dim ExistingPlanes = GetPlanes(cn)
        Dim PlanesMapping As New Dictionary(Of Integer, Integer)
        PlanesMapping.Add(1, 1) ' plane 1 is same for all
        Dim ImportPlanes As DataTable = ds.Tables(TablePlanes)
        For Each dr As DataRow In ImportPlanes.Rows
            If ExistingPlanes.ContainsKey(dr("Name").ToString) Then
                ' The Catch absorbs a key that is already in the map. Example: a source plane 1
                ' whose name exists in the target throws on Add because 1→1 is seeded, and it
                ' stays mapped to 1.
                Try
                    PlanesMapping.Add(dr("ID"), ExistingPlanes(dr("Name").ToString))
                    Continue For
                Catch x As Exception
                    Continue For
                End Try
            End If
            ' A failed insert aborts the import.
            If CInt(dr("ID")) > 1 Then
                Dim CurrentPlaneID As Integer = New TariScope.DAL.Planes(cn).Add(dr("Name").ToString())
                PlanesMapping.Add(dr("ID"), CurrentPlaneID)
            End If
        Next
        Return PlanesMapping
    End Function

    ''' <summary>
    ''' Same scheme as planes: category 1 is preseeded, names are matched against existing
    ''' categories, and the rest are inserted as custom categories with their name and description.
    ''' </summary>
    Private Shared Function BuildCategoriesMapping(ds As DataSet, cn As SqlConnection) As Dictionary(Of Integer, Integer)
        Dim ExistingCategories = GetCategories(cn)
        Dim CategoriesMapping As New Dictionary(Of Integer, Integer)
        CategoriesMapping.Add(1, 1)
        Dim ImportCategories As DataTable = ds.Tables(TableCategories)
        For Each dr As DataRow In ImportCategories.Rows
            If ExistingCategories.ContainsKey(dr("Name").ToString) Then
                Try
                    CategoriesMapping.Add(dr("ID"), ExistingCategories(dr("Name").ToString))
                    Continue For
                Catch x As Exception
                    Continue For
                End Try
            End If
            If CInt(dr("ID")) > 1 Then
                Dim CurrentCategoryID As Integer = New TariScope.DAL.Categories(cn).Add(dr("Name"), dr("Description"), CategoryType.Custom)
                CategoriesMapping.Add(dr("ID"), CurrentCategoryID)
            End If
        Next
        Return CategoriesMapping
    End Function

    ''' <summary>
    ''' Every exported date modifier is inserted as new, with no matching against existing rows;
    ''' only its ProviderID is translated.
    ''' </summary>
    Private Shared Function BuildDateModifiersMapping(ds As DataSet, cn As SqlConnection, ProviderMapping As Dictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)
        Dim DateModifierMapping As New Dictionary(Of Integer, Integer)
        Dim CurrentDateModifierID As Integer

        Dim dateModifiersTable As DataTable = ds.Tables(TableDateModifiers)
        For Each drItem As DataRow In dateModifiersTable.Rows
            CurrentDateModifierID = New TariScope.DAL.DateModifiers(cn).Add(CDate(drItem("DayDate")), CBool(drItem("EveryYear")), drItem("DayType"), drItem("Description"),
                                                  ProviderMapping(drItem.GetInt32("ProviderID")))
            DateModifierMapping.Add(drItem("ID"), CurrentDateModifierID)
        Next
        Return DateModifierMapping
    End Function

    ''' <summary>
    ''' Only tarifs with a null ProviderID are matched by name against existing tarifs; provider
    ''' tarifs with an ID above 1 are always inserted under the translated provider.
    ''' </summary>
    Private Shared Function BuildTarifsMapping(ds As DataSet, cn As SqlConnection, ProviderMapping As Dictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)
        Dim ExistingTarifs = GetCommonTarifs(cn)
        Dim TarifsMapping As New Dictionary(Of Integer, Integer)
        TarifsMapping.Add(1, 1)
        Dim CurrentTarifID As Integer
        Dim tarifsTable As DataTable = ds.Tables(TableTarifs)
        For Each dr As DataRow In tarifsTable.Rows
            If dr("ProviderID") Is DBNull.Value AndAlso ExistingTarifs.ContainsKey(dr("Name")) Then
                Try
                    TarifsMapping.Add(dr("ID"), ExistingTarifs(dr("Name")))
                    Continue For
                Catch
                    Continue For
                End Try
            End If

            ' Rows with ID 1 or lower are never inserted. A failure while inserting aborts
            ' the import.
            If CInt(dr("ID")) > 1 Then
                ' The insert happens before the mapping; if the source ID is already mapped, the
                ' row is still inserted but the first mapping is kept.
                CurrentTarifID = New TariScope.DAL.Tarifs(cn).Add(dr("Name"), ProviderMapping(dr.GetInt32("ProviderID")))
                Try
                    TarifsMapping.Add(dr("ID"), CurrentTarifID)
                Catch
                End Try
            End If
        Next
        Return TarifsMapping
    End Function

    ''' <summary>
    ''' Inserts one link per row through a single DAO, translating both sides; an unmapped tarif or
    ''' telephone throws KeyNotFoundException. Import does not use the returned map.
    ''' </summary>
    Private Shared Function BuildTariftelephonesMapping(ds As DataSet, cn As SqlConnection, TarifsMapping As IDictionary(Of Integer, Integer), TelephonesMapping As IDictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)
        Dim TarifTelephonesMapping As New Dictionary(Of Integer, Integer)
        TarifTelephonesMapping.Add(1, 1)
        Dim tarifTelephonesTable As DataTable = ds.Tables(TableTarifTelephones)
        Dim tDao As New TariScope.DAL.TarifTelephones(cn)
        For Each dr As DataRow In tarifTelephonesTable.Rows
            Dim idx As Integer = tDao.Add(TarifsMapping(dr("TarifID")), TelephonesMapping(dr("TelephoneID")))
            Try
                TarifTelephonesMapping.Add(dr("ID"), idx)
            Catch
            End Try

        Next

        Return TarifTelephonesMapping

    End Function

    ''' <summary>
    ''' Looks for an existing setting with the same new tarif, new plane and RecDate. A match needs
    ''' GetKey's string to equal the ToString of an existing setting, as keyed in GetTarifSettings.
    ''' </summary>
    Private Shared Function BuildTarifSettingsMapping(ds As DataSet, cn As SqlConnection, TarifsMapping As IDictionary(Of Integer, Integer), PlanesMapping As IDictionary(Of Integer, Integer), CurrencyMapping As IDictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)
        Dim ExistingTarifsSettings = GetTarifSettings(cn)
        Dim TarifSettingsMapping As New Dictionary(Of Integer, Integer)
        Dim currTarifSetting As DataTable = ds.Tables(TableTarifSettings)

        Try
            For Each dr As DataRow In currTarifSetting.Rows
                ' Translation happens before the lookup, so an unmapped tarif or plane throws here
                ' even if a matching setting exists.
                Dim SettingKey = TarifSetting.GetKey(TarifsMapping(dr("TarifID")), PlanesMapping(dr("PlaneID")), dr("RecDate"))
                If ExistingTarifsSettings.ContainsKey(SettingKey) Then
                    Try
                        TarifSettingsMapping.Add(dr("ID"), ExistingTarifsSettings(SettingKey))
                        Continue For
                    Catch ex As Exception
                        Continue For
                    End Try
                End If

                Dim NewTarifID As Integer = TarifsMapping(dr("TarifID"))
                Dim NewPlaneID As Integer = PlanesMapping(dr("PlaneID"))
                ' The currency is translated only for settings that are actually inserted.
                Dim NewCurrencyID As Integer = CurrencyMapping(dr("CurrencyID"))

                Dim ts As New TarifSetting With {
                    .TarifID = NewTarifID,
                    .PlaneID = NewPlaneID,
                    .RecDate = CDate(dr("RecDate")),
                    .CurrencyID = NewCurrencyID,
                    .Tarif = dr("Tarif"),
                    .RoundTo = dr("RoundTo"),
                    .FreeSeconds = dr("FreeSeconds"),
                    .SubstractSeconds = dr("SubstractSeconds"),
                    .RoundCostTo = dr("RoundCostTo"),
                    .ConnectionCostBefore = dr("ConnectionCostBefore"),
                    .ConnectionCostAfter = dr("ConnectionCostAfter"),
                    .ConnectionCostBound = dr("ConnectionCostBound"),
                    .RoundDurationDown = dr("RoundDurationDown"),
                    .RoundCostDown = dr("RoundCostDown"),
                    .MinimumDuration = dr.GetInt32("MinimumDuration", 0),
                    .MinimumCost = dr.GetDecimal("MinimumCost", 0),
                    .NoAccounts = dr("NoAccounts"),
                    .AccountsDescription = dr("AccountsDescription"),
                    .AccountsDNs = dr("AccountsDNs")
                }
                ' Settings whose mapped tarif is 1 or lower are never inserted and get no mapping.
                If ts.TarifID > 1 Then
                    Dim idx As Integer = New TariScope.DAL.TarifSettings(cn).Add(ts)
                    Try
                        TarifSettingsMapping.Add(dr("ID"), idx)
                    Catch
                    End Try
                End If
            Next
        Catch
            Throw
        End Try
        Return TarifSettingsMapping
    End Function

    ''' <summary>
    ''' Inserts every modifier under its translated tarif; the local map is built but not returned,
    ''' so later steps cannot refer to modifier IDs.
    ''' </summary>
    Private Shared Sub BuildTarifModifiers(ds As DataSet, cn As SqlConnection, TarifsMapping As IDictionary(Of Integer, Integer))
        Dim TarifModifierMapping As New Dictionary(Of Integer, Integer)

        Dim currTarifModifier As DataTable = ds.Tables(TableTarifModifiers)
        For Each dr As DataRow In currTarifModifier.Rows
            Dim tm As New TarifModifier With {
                .DayType = dr("DayType"),
                .TarifID = TarifsMapping(dr("TarifID")),
                .TimeFrom = dr("TimeFrom"),
                .TimeTo = dr("TimeTo"),
                .Tarif = dr("Tarif"),
                .MinimumCost = dr.GetDecimal("MinimumCost", 0)
            }
            Dim idx As Integer = New TariScope.DAL.TarifModifiers(cn).Add(tm)
            StringExtension.TryAction(Sub() TarifModifierMapping.Add(dr("ID"), idx))
        Next

    End Sub

    ''' <summary>
    ''' Inserts every stage under its translated tarif; as with modifiers, its map stays local.
    ''' </summary>
    Private Shared Sub BuildTarifStages(ds As DataSet, cn As SqlConnection, TarifsMapping As IDictionary(Of Integer, Integer))
        Dim TarifStageMapping As New Dictionary(Of Integer, Integer)

        Dim currTarifStage As DataTable = ds.Tables(TableTarifStages)
        For Each dr As DataRow In currTarifStage.Rows
            Dim ts As New TarifStage With {
                .TarifID = TarifsMapping(dr("TarifID")),
                .MaxAmount = dr("MaxAmount"),
                .ScaleFactor = dr("ScaleFactor")
            }
            Dim idx As Integer = New TariScope.DAL.TarifStages(cn).Add(ts)
            Try
                TarifStageMapping.Add(dr("ID"), idx)
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Runs last because each network needs both the provider map and the category map; every
    ''' network is inserted as new.
    ''' </summary>
    Private Shared Sub BuildIPNetworks(ds As DataSet, cn As SqlConnection, ProviderMapping As Dictionary(Of Integer, Integer), CategoriesMapping As Dictionary(Of Integer, Integer))
        Dim currIPN As DataTable = ds.Tables(TableIPNetworks)
        Dim dao As IPNetworks = IPNetworks.Instance(cn)
        For Each dr As DataRow In currIPN.Rows
            dao.Add(ProviderMapping(dr.GetInt32("ProviderID")), dr("Network"), dr("Mask"), dr("Description"), CategoriesMapping(dr("CategoryID")), -1)
        Next

    End Sub

    ''' <summary>
    ''' Works on a sorted copy, so ds itself is left unchanged. An empty table returns an empty map
    ''' before the DAO is created.
    ''' </summary>
    Private Function BuildTelephones(ds As DataSet, cn As SqlConnection, ProviderMapping As IDictionary(Of Integer, Integer), CategoriesMapping As IDictionary(Of Integer, Integer)) As IDictionary(Of Integer, Integer)

        TelephoneMapping = New Dictionary(Of Integer, Integer)
        Dim currCodes As DataTable = ds.Tables(TableTelephones).Copy
        If Not currCodes.Rows.OfType(Of Object)().Any() Then
            Return TelephoneMapping
        End If

        DALTelephones = TariScope.DAL.Telephones.Instance(cn)
        ' Rows run in ascending source ID order, but a child can still come before its parent, so
        ' AddTelephone inserts missing parents on demand.
        currCodes.DefaultView.Sort = "ID"
        currCodes = currCodes.DefaultView.ToTable
        For Each dr As DataRow In currCodes.Rows
            ' Skips rows already inserted as a parent of an earlier row. Example: row 5 with
            ' ParentID 9 inserts 9 then 5, and when the loop reaches 9 it is skipped.
            If Not TelephoneMapping.ContainsKey(dr.GetInt32("ID")) Then
                AddTelephone(cn, ProviderMapping, dr, currCodes, CategoriesMapping)
            End If
        Next

        Return TelephoneMapping

    End Function

    ''' <summary>
    ''' Creates a DAO per row; each description is attached to the translated telephone ID with its
    ''' language.
    ''' </summary>
    Private Sub AddTelephonesDescriptions(ds As DataSet, cn As SqlConnection, phoneMapping As Dictionary(Of Integer, Integer))
        Dim currTelephonesDescription As DataTable = ds.Tables(TableTelephoneDescription)
        For Each dr As DataRow In currTelephonesDescription.Rows
            Dim dao = New TariScope.DAL.Telephones(cn)
            dao.AddTelephoneDescription(phoneMapping(dr.GetInt32("TelephoneID")), dr.GetString("Description"), dr.GetString("Language"))
        Next
    End Sub

    ''' <summary>
    ''' Inserts one telephone after making sure its parent exists in the target, recursing up the
    ''' ParentID chain, then records the source-to-new ID in TelephoneMapping.
    ''' </summary>
    Private Sub AddTelephone(cn As SqlConnection,
                             ProviderMapping As IDictionary(Of Integer, Integer),
                             dr As DataRow,
                             dt As DataTable,
                             CategoriesMapping As IDictionary(Of Integer, Integer)
                            )
        Dim current_ParentID = dr.GetInt32("ParentID")
        ' A ParentID of 0 marks a root code and is stored unchanged.
        If current_ParentID <> 0 Then
            Dim newParentId = 0
            If Not TelephoneMapping.TryGetValue(current_ParentID, newParentId) Then
                Dim filter = $"ID = {current_ParentID}"
                ' The parent is searched in the same sorted copy the caller iterates, so a parent
                ' anywhere in the export can be inserted ahead of its turn.
                Dim parentRows = dt.Select(filter)
                If parentRows.Length > 0 Then
                    AddTelephone(cn, ProviderMapping, parentRows.FirstOrDefault(), dt, CategoriesMapping)
                    ' After the recursive call, the parent's new ID is read from the map it just
                    ' filled.
                    current_ParentID = TelephoneMapping(current_ParentID)
                Else
                    Debugger.Break()
                End If
            Else
                current_ParentID = newParentId
            End If
        End If


        Dim _dtF As Date? = dr.GetNullableDate("FromDate")
        Dim _dtT As Date? = dr.GetNullableDate("ToDate")

        ' Null FromDate and ToDate become 1900-01-01 and 3000-01-01, giving an open validity
        ' range.
        Dim _ModifDateF As Date = New Date(1900, 1, 1)
        Dim _ModifDateT As Date = New Date(3000, 1, 1)

        If _dtF.HasValue Then _ModifDateF = _dtF.Value
        If _dtT.HasValue Then _ModifDateT = _dtT.Value

        Dim NewTele As New TelephoneCode With {
            .ProviderID = ProviderMapping(dr.GetInt32("ProviderId")),
            .Code = dr.GetString("Code"),
            .TelephoneGuid = Guid.Parse(dr("TelephoneGuid").ToString),
            .ParentID = current_ParentID,
            .CategoryID = CategoriesMapping(dr("CategoryID")),
            .CallType = If(dr("CallType") Is DBNull.Value, -1, dr("CallType")),
            .Latitude = dr.GetDouble("Latitude", 0),
            .Longitude = dr.GetDouble("Longitude", 0),
            .FromDate = _ModifDateF,
            .ToDate = _ModifDateT
            }

        Dim newIndex = DALTelephones.Add(NewTele, False)
        ' Added only after the insert succeeds, so a mapped ID always refers to an inserted
        ' telephone.
        TelephoneMapping.Add(dr.GetInt32("ID"), newIndex)
    End Sub

#Region "getting IDs for existing database entities like currency names, planes, categories etc"
    ''' <summary>
    ''' Creates the target call provider from the first CallProvider row's Name and records its ID
    ''' in _callProviderID. An empty table throws before anything is created.
    ''' </summary>
    Private Function AddProviders(ds As DataSet, cn As SqlConnection) As Dictionary(Of Integer, Integer)
        Dim providersMapping As New Dictionary(Of Integer, Integer)

        Dim callProviderName As String = ds.Tables(TableCallProvider).Rows(0).GetString("Name")

        Dim DALCallProviders = New TariScope.DAL.CallProviders(cn)
        _callProviderID = DALCallProviders.Add(callProviderName)
        ' The new call provider's details supply the target incoming and outgoing provider IDs
        ' that every source provider maps onto.
        Dim cp As CallProvider = DALCallProviders.Details(_callProviderID)

        Dim vdt As DataTable = ds.Tables(TableProvider)

        For Each drProvider As DataRow In vdt.Rows

            ' A TypeCode read as the string "True" marks the incoming provider. Example: source
            ' provider 12 with True and 13 with False map to cp.IncomingProviderID and
            ' cp.OutgoingProviderID.
            If drProvider.GetString("TypeCode") = "True" Then
                providersMapping.Add(drProvider.GetInt32("ID"), cp.IncomingProviderID)
            Else
                providersMapping.Add(drProvider.GetInt32("ID"), cp.OutgoingProviderID)
            End If
        Next
        Return providersMapping
    End Function

    Private Shared Function AddCurrencyName(dr As DataRow, cn As SqlConnection) As Integer
        Return CurrencyNames.Instance(cn).Add(dr.GetString("Name"), dr.GetString("Description"), dr.GetString("Code"))
    End Function

    ''' <summary>
    ''' Groups by Code and keeps the first currency of each group, so ToDictionary never sees a
    ''' duplicate key.
    ''' </summary>
    Private Shared Function GetCurrencyCodes(cn As SqlConnection) As Dictionary(Of String, Integer)
        Dim names = CurrencyNames.Instance(cn).Load()

        Return (From x In names Group By x.Code Into g = Group
                Select g.First).ToDictionary(Function(x) x.Code, Function(x) x.ID)
    End Function


    ''' <summary>
    ''' Same grouping by Name for planes; when names repeat, the first loaded plane's ID is used.
    ''' </summary>
    Private Shared Function GetPlanes(cn As SqlConnection) As Dictionary(Of String, Integer)
        Dim items = Planes.Instance(cn).Load()

        Return (From x In items Group By x.Name Into g = Group
                Select g.First).ToDictionary(Function(y) y.Name, Function(y) y.ID)
    End Function

    ''' <summary>
    ''' Categories are keyed by Name in the same way; name matching in BuildCategoriesMapping
    ''' depends on this first-wins choice.
    ''' </summary>
    Private Shared Function GetCategories(cn As SqlConnection) As Dictionary(Of String, Integer)
        Dim items = Categories.Instance(cn).Load()

        Return (From x In items Group By x.Name Into g = Group
                Select g.First).ToDictionary(Function(y) y.Name, Function(y) y.ID)
    End Function

    Private Shared Function GetRootTelephones(cn As SqlConnection, ProviderID As Integer) As List(Of Integer)
        Dim items = TariScope.DAL.Telephones.Instance(cn).GetRootCodes(ProviderID)

        Return ((From x In items
                Select x.ID).Distinct()).ToList
    End Function

    ''' <summary>
    ''' Tarifs loaded with a Nothing argument, grouped by Name with the first ID kept, for matching
    ''' the exported tarifs that have no provider.
    ''' </summary>
    Private Shared Function GetCommonTarifs(cn As SqlConnection) As Dictionary(Of String, Integer)
        Dim items = Tarifs.Instance(cn).Load(Nothing)

        Return (From x In items Group By x.Name Into g = Group
                Select g.First).ToDictionary(Function(y) y.Name, Function(y) y.ID)
    End Function

    ''' <summary>
    ''' Keys each existing setting by its ToString, first ID per key; BuildTarifSettingsMapping
    ''' compares these keys with TarifSetting.GetKey.
    ''' </summary>
    Private Shared Function GetTarifSettings(cn As SqlConnection) As Dictionary(Of String, Integer)
        Dim items = TarifSettings.Instance(cn).Load(Nothing)

        Return (From x In items Group By Key = x.ToString Into g = Group
                Select g.First).ToDictionary(Function(y) y.ToString, Function(y) y.ID)
    End Function
#End Region
End Class
