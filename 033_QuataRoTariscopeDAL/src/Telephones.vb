' Runs stored procedures over a provider's tree of telephone codes: it lists countries and
' regions, reads the root, children, search results and details, and adds, saves, moves and
' deletes nodes. Each method builds or reuses a command from MSSQL.NewCommand on the connection
' given to the constructor, fills named parameters and runs it. Rows become CodeInfo or
' TelephoneCode objects; write calls read the command's first parameter after execution as their
' result. Write commands are cached per instance, while the child query is one command shared by
' all instances and serialized by a lock. Calls that send @language take it from Languege, so set
' that property before them.
Imports QuataRo.Tariscope.Common
Imports Microsoft.Data.SqlClient

Public Class Telephones

    ''' <summary>
    ''' Every command this instance creates is bound to this connection; the class never opens or
    ''' closes it.
    ''' </summary>
    Private ReadOnly cn As SqlConnection
    ''' <summary>
    ''' Cached by the third Add overload and rebuilt by the other two, so whichever Add ran last
    ''' decides what this holds.
    ''' </summary>
    Private cmdAdd As SqlCommand = Nothing
    Private cmdDelete As SqlCommand = Nothing
    Private cmdSave As SqlCommand = Nothing
    ''' <summary>
    ''' Rebuilt on each MultiSave call rather than reused, so parameters a call skips never carry
    ''' values from an earlier call.
    ''' </summary>
    Private cmdMultiSave As SqlCommand = Nothing
    Private cmdMoveTo As SqlCommand = Nothing
    Private cmdIDForName As SqlCommand = Nothing
    Private cmdIDForCode As SqlCommand = Nothing
    ''' <summary>
    ''' Shared by every Telephones instance, whatever connection each holds; GetChilds points it at
    ''' the caller's connection under getChildsLock before running it.
    ''' </summary>
    Private Shared cmdGetChilds As SqlCommand = Nothing
    Private Shared ReadOnly getChildsLock As New Object

    Public Property Languege As String = Nothing

    Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub

    ''' <summary>
    ''' Each row becomes a CodeInfo with the raw Code and a trimmed Description.
    ''' </summary>
    Public Function GetCountryList(ProviderID As Long) As List(Of CodeInfo)
        Dim result As New List(Of CodeInfo)
        ' Any failure is passed on to the caller, so a returned list holds every row.
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_getcountrylist", True)
        cmd.Parameters("@providerid").Value = ProviderID
        Using rs = cmd.ExecuteReader
            While rs.Read
                result.Add(New CodeInfo() With {
                    .Code = rs("Code").ToString,
                    .Name = rs("Description").ToString.Trim
                })
            End While
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Region codes come back with the country prefix included, so it is cut off by length: with
    ''' CountryCode "12", a row code "12345" becomes "345". A row code shorter than CountryCode
    ''' makes Substring throw, and a null CountryCode throws as well.
    ''' </summary>
    Public Function GetRegionList(ProviderID As Integer, CountryCode As String) As List(Of CodeInfo)
        Dim result As New List(Of CodeInfo)
        ' Same error handling as GetCountryList: any failure is passed on to the caller.
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_getregionlist", True)
        cmd.Parameters("@providerid").Value = ProviderID
        cmd.Parameters("@countrycode").Value = CountryCode
        Using rd = cmd.ExecuteReader
            While rd.Read
                result.Add(New CodeInfo() With {
                    .Code = rd("Code").ToString.Substring(CountryCode.Length),
                    .Name = rd("Description").ToString.Trim
                })
            End While
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Always returns a one-item list; if GetRoot finds no row, that item is Nothing.
    ''' </summary>
    Public Function GetRootCodes(ProviderID As Integer) As List(Of TelephoneCode)
        Dim result As New List(Of TelephoneCode)
        result.Add(GetRoot(ProviderID))
        Return result
    End Function

    ''' <summary>
    ''' Looks the root up by the fixed name "-" for the provider and returns the first row only, or
    ''' Nothing when the procedure returns none.
    ''' </summary>
    Public Function GetRoot(ProviderID As Integer) As TelephoneCode
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_telephonesgetroot", True)
        cmd.Parameters("@providerid").Value = ProviderID
        cmd.Parameters("@rootname").Value = "-"
        Using rd = cmd.ExecuteReader
            If rd.Read() Then
                Return New TelephoneCode(rd)
            End If
        End Using
        Return Nothing
    End Function

    Public Function GetChilds(ParentID As Integer) As List(Of TelephoneCode)
        Dim result As New List(Of TelephoneCode)
        ' The lock covers creating the shared command, rebinding its connection, setting @parentid
        ' and reading every row, so two instances cannot run it at the same time.
        SyncLock getChildsLock
            If cmdGetChilds Is Nothing Then
                cmdGetChilds = MSSQL.NewCommand(cn, "ab_mc_telephonesgetchilds", True)
            End If
            ' Needed on each call because the shared command may have been created by another
            ' instance with a different connection.
            cmdGetChilds.Connection = cn
            With cmdGetChilds
                .Parameters("@parentid").Value = ParentID
                Using rd = .ExecuteReader
                    While rd.Read
                        result.Add(New TelephoneCode(rd))
                    End While
                End Using
            End With
        End SyncLock
        Return result
    End Function

    ''' <summary>
    ''' The cached command is reused, and all three parameters are overwritten on each call, so no
    ''' value leaks between calls. The result is the command's first parameter after execution,
    ''' converted with CInt.
    ''' </summary>
    Public Function IDForName(ParentID As Integer, Description As String, Optional ProviderID As Integer = 0) As Integer
        If cmdIDForName Is Nothing Then
            cmdIDForName = MSSQL.NewCommand(cn, "ab_mc_telephoneidforname", True)
        End If
        With cmdIDForName
            .Parameters("@parentid").Value = ParentID
            .Parameters("@description").Value = Description
            .Parameters("@providerid").Value = ProviderID
            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value)
        End With
    End Function

    Public Function IDForCode(ParentID As Integer, code As String, Optional ProviderID As Integer = 0) As Integer
        If cmdIDForCode Is Nothing Then
            cmdIDForCode = MSSQL.NewCommand(cn, "ab_mc_telephoneidforcode", True)
        End If
        With cmdIDForCode
            .Parameters("@parentid").Value = ParentID
            .Parameters("@code").Value = code
            .Parameters("@providerid").Value = ProviderID
            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value)
        End With
    End Function

    Public Function MultiSave(ID As Integer, ReplaceNumber As Integer, ReplaceTo As String, Description As String, CategoryID As Integer?, Bracetext As String,
                              CallType As Integer?, FromDate As Date?, ToDate As Date?, Recursive As Boolean) As Boolean

        cmdMultiSave = MSSQL.NewCommand(cn, "ab_mc_telephonemultisave", True)
        With cmdMultiSave
            .Parameters("@id").Value = ID
            If ReplaceNumber >= 0 Then
                .Parameters("@replacenumber").Value = ReplaceNumber
                .Parameters("@replaceto").Value = ReplaceTo
            End If
            If Description IsNot Nothing Then .Parameters("@description").Value = Description
            If CategoryID.HasValue Then .Parameters("@categoryid").Value = CategoryID
            If Bracetext IsNot Nothing Then .Parameters("@bracetext").Value = Bracetext
            If CallType.HasValue Then .Parameters("@calltype").Value = CallType
            If FromDate.HasValue Then .Parameters("@fromdate").Value = FromDate
            If ToDate.HasValue Then .Parameters("@todate").Value = ToDate
            .Parameters("@recursive").Value = Recursive
            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value) > 0
        End With
    End Function

    ''' <summary>
    ''' Sends the node and its new parent; True when the first parameter after execution is greater
    ''' than zero.
    ''' </summary>
    Public Function MoveTo(ID As Integer, NewId As Integer) As Boolean
        If cmdMoveTo Is Nothing Then
            cmdMoveTo = MSSQL.NewCommand(cn, "ab_mc_telephonemove", True)
        End If
        With cmdMoveTo
            .Parameters("@id").Value = ID
            .Parameters("@newparentid").Value = NewId
            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value) > 0
        End With
    End Function

    Public Function Search(text As String, ParentId As Integer) As List(Of TelephoneCode)
        Dim cmd = MSSQL.NewCommand(cn, "[ab_mc_telephonesearch]", True)
        cmd.Parameters("@search").Value = text
        cmd.Parameters("@areaid").Value = ParentId
        Using rd = cmd.ExecuteReader
            Return MSSQL.GetList(Of TelephoneCode)(rd)
        End Using
    End Function


    ''' <summary>
    ''' Returns the first row as a TarifTelephone, or Nothing when the procedure returns no row.
    ''' </summary>
    Public Function GetTarifTelephone(providerId As Integer, thelephoneId As Integer) As TarifTelephone
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_tariftelephonequery", True)
        cmd.Parameters("@providerid").Value = providerId
        cmd.Parameters("@telephoneid").Value = thelephoneId
        Using rd = cmd.ExecuteReader
            If rd.Read Then
                Return New TarifTelephone(rd)
            Else
                Return Nothing
            End If
        End Using
    End Function

    Public Function Load(ProviderId As Integer) As List(Of TelephoneCode)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_telephonedetails", True)
        cmd.Parameters("@language").Value = Languege
        cmd.Parameters("@providerid").Value = ProviderId
        Using rd = cmd.ExecuteReader
            Return MSSQL.GetList(Of TelephoneCode)(rd)
        End Using
    End Function

    ''' <summary>
    ''' Skip and Take are passed straight to the procedure, which does the paging; rows are mapped
    ''' through MSSQL.GetList.
    ''' </summary>
    Public Function PartialLoad(ProviderId As Integer, Skip As Integer, Take As Integer, Optional Search As String = "") As List(Of TelephoneCode)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_telephonedetails2", True)
        cmd.Parameters("@providerid").Value = ProviderId
        cmd.Parameters("@skip").Value = Skip
        cmd.Parameters("@take").Value = Take
        cmd.Parameters("@search").Value = Search
        Using rd = cmd.ExecuteReader
            Return MSSQL.GetList(Of TelephoneCode)(rd)
        End Using
    End Function


    Public Function Details(id As Integer) As TelephoneCode
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_telephonedetails", True)
        cmd.Parameters("@language").Value = Languege
        cmd.Parameters("@id").Value = id
        Using rd = cmd.ExecuteReader
            If rd.Read Then Return New TelephoneCode(rd)
        End Using
        Return Nothing
    End Function

    Public Function Add(providerId As Integer, parentId As Integer, code As String, description As String) As Integer
        Try

            Dim telephoneGuid = Guid.NewGuid()
            ' cmdAdd is shared by all three Add overloads. This overload builds it fresh, so
            ' @categoryid, @calltype, @latitude, @longitude, @fromdate, @todate and
            ' @adddescription keep the values NewCommand created them with.
            cmdAdd = MSSQL.NewCommand(cn, "ab_mc_telephoneadd", True)
            With cmdAdd
                .Parameters("@language").Value = Languege
                .Parameters("@providerid").Value = providerId
                .Parameters("@code").Value = code
                .Parameters("@parentid").Value = parentId
                .Parameters("@description").Value = description
                .Parameters("@guide").Value = telephoneGuid
                .ExecuteNonQuery()
                Return CInt(.Parameters(0).Value)
            End With
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Without dates, FromDate is sent as 1900-01-01 and ToDate as 3000-01-01, so the new code
    ''' counts as open on both ends. Like the first overload, any exception gives 0.
    ''' </summary>
    Public Function Add(ProviderID As Integer, Code As String, ParentID As Integer, Description As String, CategoryID As Integer, Calltype As Integer?,
                        Optional Latitude As Double = 0, Optional Longitude As Double = 0, Optional FromDate As Date? = Nothing, Optional ToDate As Date? = Nothing) As Integer
        Try

            Dim telephoneGuid = Guid.NewGuid()

            cmdAdd = MSSQL.NewCommand(cn, "ab_mc_telephoneadd", True)
            ' This overload does not set @language or @adddescription, so both keep the
            ' values NewCommand created them with.
            With cmdAdd
                .Parameters("@providerid").Value = ProviderID
                .Parameters("@code").Value = Code
                .Parameters("@parentid").Value = ParentID
                .Parameters("@description").Value = Description
                .Parameters("@categoryid").Value = CategoryID
                .Parameters("@calltype").Value = Calltype
                .Parameters("@latitude").Value = Latitude
                .Parameters("@longitude").Value = Longitude
                .Parameters("@fromdate").Value = FromDate.GetValueOrDefault(New Date(1900, 1, 1))
                .Parameters("@todate").Value = ToDate.GetValueOrDefault(New Date(3000, 1, 1))
                .Parameters("@guide").Value = telephoneGuid
                .ExecuteNonQuery()
                Return CInt(.Parameters(0).Value)
            End With

        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Reuses cmdAdd if an earlier Add built it; this overload sets every parameter it uses, so
    ''' values left by another overload are overwritten.
    ''' </summary>
    Public Function Add(itm As TelephoneCode, Optional addDescription As Boolean = True) As Integer
        Try
            ' The generated GUID is written back to itm, so the caller's object holds the same
            ' GUID that was stored.
            If itm.TelephoneGuid = Guid.Empty Then
                itm.TelephoneGuid = Guid.NewGuid()
            End If
            If cmdAdd Is Nothing Then
                cmdAdd = MSSQL.NewCommand(cn, "ab_mc_telephoneadd", True)
            End If
            With cmdAdd
                .Parameters("@language").Value = Languege
                .Parameters("@providerid").Value = itm.ProviderID
                .Parameters("@code").Value = itm.Code
                .Parameters("@parentid").Value = itm.ParentID
                .Parameters("@description").Value = itm.Description
                .Parameters("@categoryid").Value = itm.CategoryID
                .Parameters("@calltype").Value = itm.CallType
                .Parameters("@latitude").Value = itm.Latitude
                .Parameters("@longitude").Value = itm.Longitude
                .Parameters("@fromdate").Value = itm.FromDate
                .Parameters("@todate").Value = itm.ToDate
                ' The caller controls @adddescription here; the other two overloads leave it as
                ' NewCommand set it.
                .Parameters("@adddescription").Value = addDescription
                .Parameters("@guide").Value = itm.TelephoneGuid
                .ExecuteNonQuery()
                Return CInt(.Parameters(0).Value)
            End With
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Always returns True when the procedure runs; a database failure throws instead of returning
    ''' False.
    ''' </summary>
    Public Function Delete(id As Integer) As Boolean
        If cmdDelete Is Nothing Then
            cmdDelete = MSSQL.NewCommand(cn, "ab_mc_telephonedelete", True)
        End If
        With cmdDelete
            .Parameters("@id").Value = id
            .ExecuteNonQuery()
            Return True
        End With
    End Function

    Public Function AddTelephoneDescription(telephoneID As Integer, description As String, language As String) As Integer
        If cmdSave Is Nothing Then
            cmdSave = MSSQL.NewCommand(cn, "ab_mc_telephonesave", True)
        End If
        Try
            Dim cmd = MSSQL.NewCommand(cn, "ab_mc_telephonesdescriptionadd", True)
            cmd.Parameters("@telephonid").Value = telephoneID
            cmd.Parameters("@description").Value = description
            cmd.Parameters("@language").Value = language
            cmd.ExecuteNonQuery()
            Return CInt(cmd.Parameters(0).Value)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Updates the node by itm.ID using the cached command; all parameters are overwritten on each
    ''' call. Exceptions are rethrown to the caller rather than turned into 0, unlike the Add
    ''' overloads.
    ''' </summary>
    Public Function Save(itm As TelephoneCode) As Integer
        If cmdSave Is Nothing Then
            cmdSave = MSSQL.NewCommand(cn, "ab_mc_telephonesave", True)
        End If
        Try
            With cmdSave
                .Parameters("@guide").Value = itm.TelephoneGuid
                .Parameters("@language").Value = Languege
                .Parameters("@id").Value = itm.ID
                .Parameters("@description").Value = itm.Description
                .Parameters("@code").Value = itm.Code
                .Parameters("@categoryid").Value = itm.CategoryID
                .Parameters("@calltype").Value = itm.CallType
                .Parameters("@latitude").Value = itm.Latitude
                .Parameters("@longitude").Value = itm.Longitude
                .Parameters("@extendedinfo").Value = itm.ExtendedInfo
                .Parameters("@fromdate").Value = itm.FromDate
                .Parameters("@todate").Value = itm.ToDate
                .ExecuteNonQuery()
                Return CInt(.Parameters(0).Value)
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Delegates to Delete(id), so the same always-True result and throwing behaviour apply.
    ''' </summary>
    Public Function Delete(item As TelephoneCode) As Boolean
        Return Delete(item.ID)
    End Function

    ''' <summary>
    ''' Returns a new instance on each call, so per-instance cached commands are not shared between
    ''' callers; only the child query is.
    ''' </summary>
    Public Shared Function Instance(cn As SqlConnection) As Telephones
        Return New Telephones(cn)
    End Function
End Class

<System.Reflection.Obfuscation(Exclude:=True)>
Public Class CodeInfo
    ''' <summary>
    ''' A code with its display name, as produced by GetCountryList and GetRegionList.
    ''' </summary>
    Public Name As String
    Public Code As String

    ''' <summary>
    ''' Code first, then Name: Code "7" and Name "Alpha" give "7 - Alpha".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Code + " - " + Name
    End Function

End Class

<System.Reflection.Obfuscation(Exclude:=True)>
Public Class TelephoneCode
    Inherits EntityBase
    Public Property Code As String
    Public Property Description As String
    Public Property CategoryID As Integer
    Public Property ProviderID As Integer
    Public Property ParentID As Integer
    Public Property TelephoneGuid As Guid
    Public Property CallType As EnumCallType?
    Public Property ParentName As String
    Public Property Latitude As Double
    Public Property Longitude As Double
    Public Property ExtendedInfo As String
    ''' <summary>
    ''' Child nodes count
    ''' </summary>
    Public Property ChildsCount As Integer
    ''' <summary>
    ''' Child nodes
    ''' </summary>
    Public Property Children As List(Of TelephoneCode)

    ''' <summary>
    ''' Property initializers run before the constructor body, so these defaults are in place when
    ''' Read keeps them for NULL date columns.
    ''' </summary>
    Public Property FromDate As Date = Abonents.MinConnectDate
    Public Property ToDate As Date = Abonents.MaxDisconnectDate

    Public Property TarifID As Integer


    Public Sub New()

    End Sub

    ''' <summary>
    ''' Read first lets EntityBase read its own columns, then fills the fields below.
    ''' </summary>
    Public Sub New(rs As IDataRecord)
        Read(rs)
    End Sub

    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)
        Code = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "Code")
        Description = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "Description")
        ' Read with a direct CInt rather than a helper, so a NULL CategoryID throws here instead
        ' of giving a default.
        CategoryID = CInt(rs("CategoryID"))
        ProviderID = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(rs, "ProviderID")
        ParentID = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(rs, "ParentID")
        ' The integer column is cast straight to EnumCallType, so the property always gets a value
        ' from the helper's result.
        CallType = CType(QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(rs, "CallType"), EnumCallType)
        ParentName = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "ParentName")
        ChildsCount = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(rs, "ChildCount")
        Latitude = QuataRo.Shared.Components.DAL.DataReader.GetDoubleValue(rs, "Latitude")
        Longitude = QuataRo.Shared.Components.DAL.DataReader.GetDoubleValue(rs, "Longitude")
        ExtendedInfo = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "ExtendedInfo")
        ' A NULL FromDate keeps the current value, which for a new instance is
        ' Abonents.MinConnectDate.
        FromDate = QuataRo.Shared.Components.DAL.DataReader.GetNullableDate(rs, "FromDate").GetValueOrDefault(FromDate)
        ' Follows the same rule as FromDate, falling back to Abonents.MaxDisconnectDate for a new
        ' instance.
        ToDate = QuataRo.Shared.Components.DAL.DataReader.GetNullableDate(rs, "ToDate").GetValueOrDefault(ToDate)
        TelephoneGuid = QuataRo.Shared.Components.DAL.DataReader.GetGuid(rs, "TelephoneGuid")
        TarifID = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(rs, "TarifID")
    End Sub

End Class
