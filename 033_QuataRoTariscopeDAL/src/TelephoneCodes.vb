' Wraps SQL Server stored procedures that manage telephone codes: their parent and child
' hierarchy, per-provider tariffs, localized names and a cache table. Every method runs its
' command on the one connection passed to Instance. Result rows are mapped into TelephoneCodeInfo
' or TelephoneCodeTarif, which first let EntityBase.Read take its columns and then read their own
' by name. Writes that change codes (AddCode, DeleteCode, Save, SaveMulti) empty the whole
' TelephoneCodesCache table when the procedure reports success. For write procedures, success is
' read from the command's first parameter after execution.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL
Imports QuataRo.Shared.Logger

Public Class TelephoneCodes
    ''' <summary>
    ''' Nothing in this class opens or closes the connection, so the caller must keep it open for as
    ''' long as the instance is used, because SqlCommand requires an open connection to execute.
    ''' </summary>
    Private ReadOnly cn As SqlConnection
    Private Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub
    ''' <summary>
    ''' The constructor is private, so this is the only way to create an instance; each call returns
    ''' a new wrapper over the same connection.
    ''' </summary>
    Public Shared Function Instance(cn As SqlConnection) As TelephoneCodes
        Return New TelephoneCodes(cn)
    End Function
    ''' <summary>
    ''' Only the first row of the result is mapped. When the procedure returns no rows, Read and
    ''' HasRows are both false and the caller gets Nothing.
    ''' </summary>
    Public Function GetCode(ByVal ID As Integer) As TelephoneCodeInfo
        Using c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_get", True)
            c.Parameters("@id").Value = ID
            Using rs As SqlDataReader = c.ExecuteReader
                rs.Read()
                If rs.HasRows Then
                    GetCode = New TelephoneCodeInfo(rs)
                Else
                    GetCode = Nothing
                End If
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Follows the same lookup as the ID overload but finds the code by its code string, through a
    ''' different procedure.
    ''' </summary>
    Public Function GetCode(ByVal Code As String) As TelephoneCodeInfo
        Using c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_get2", True)
            c.Parameters("@code").Value = Code
            Using rs As SqlDataReader = c.ExecuteReader
                rs.Read()
                If rs.HasRows Then
                    GetCode = New TelephoneCodeInfo(rs)
                Else
                    GetCode = Nothing
                End If
            End Using
        End Using
    End Function

    ''' <summary>
    ''' ExecuteScalar gives the first column of the first row; that value is converted to Integer,
    ''' and any positive number counts as success.
    ''' </summary>
    Public Function DeleteSettingsForCallProvider(ByVal CallProviderID As Integer) As Boolean
        Dim c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_deletesettings", True)
        c.Parameters("@calproviderid").Value = CallProviderID
        Return CInt(c.ExecuteScalar) > 0
    End Function

    ''' <summary>
    ''' Maps rows with IsProvider False, so FromDate and ToDate are filled while RateName,
    ''' CategoryName and CallType keep their defaults.
    ''' </summary>
    Public Function LoadParent() As List(Of TelephoneCodeInfo)
        LoadParent = New List(Of TelephoneCodeInfo)
        Using c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_loadparent", True)
            Using rs As SqlDataReader = c.ExecuteReader
                While rs.Read
                    LoadParent.Add(New TelephoneCodeInfo(rs, False))
                End While
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Returns the children of ParentID that are not tied to a provider, mapped with the same
    ''' date-only column set as LoadParent.
    ''' </summary>
    Public Function LoadChildCommon(ByVal ParentID As Integer) As List(Of TelephoneCodeInfo)
        LoadChildCommon = New List(Of TelephoneCodeInfo)
        Using c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_loadchildcommon", True)
            c.Parameters("@id").Value = ParentID
            Using rs As SqlDataReader = c.ExecuteReader
                While rs.Read
                    LoadChildCommon.Add(New TelephoneCodeInfo(rs, False))
                End While
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Maps rows with IsProvider True, so each row must carry RateName, CategoryName and CallType,
    ''' and the dates stay unset.
    ''' </summary>
    Public Function LoadChildProvider(ByVal ParentID As Integer, ByVal ProviderID As Integer) As List(Of TelephoneCodeInfo)
        LoadChildProvider = New List(Of TelephoneCodeInfo)
        Using c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_loadchildprovider", True)
            c.Parameters("@id").Value = ParentID
            c.Parameters("@providerid").Value = ProviderID
            Using rs As SqlDataReader = c.ExecuteReader
                While rs.Read
                    LoadChildProvider.Add(New TelephoneCodeInfo(rs, True))
                End While
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Rows go through MakeCountry, so only Code and Name are filled on each item.
    ''' </summary>
    Public Function LoadCountryCodes() As List(Of TelephoneCodeInfo)
        LoadCountryCodes = New List(Of TelephoneCodeInfo)
        Using c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_getcountries", True)
            Using rs As SqlDataReader = c.ExecuteReader
                While rs.Read
                    LoadCountryCodes.Add(TelephoneCodeInfo.MakeCountry(rs))
                End While
            End Using
        End Using
    End Function
    ''' <summary>
    ''' The SQL text runs exactly as given. IsProvider decides which column set the two-argument
    ''' constructor reads, so the query must return those columns. CommandTimeout defaults to 30.
    ''' </summary>
    Public Function LoadWithQuery(ByVal Query As String, ByVal IsProvider As Boolean, Optional ByVal CommandTimeout As Integer = 30) As List(Of TelephoneCodeInfo)
        LoadWithQuery = New List(Of TelephoneCodeInfo)
        Using c As SqlCommand = MSSQL.NewQuery(cn, Query, CommandTimeout)
            Using rs As SqlDataReader = c.ExecuteReader
                While rs.Read
                    LoadWithQuery.Add(New TelephoneCodeInfo(rs, IsProvider))
                End While
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Returns the number of rows deleted. The write methods below call this after a successful
    ''' change, which drops every cached row.
    ''' </summary>
    Public Function ClearTelephonesCache() As Integer
        Using c As SqlCommand = MSSQL.NewQuery(cn, "DELETE FROM TelephoneCodesCache", 30)
            ClearTelephonesCache = c.ExecuteNonQuery()
        End Using
    End Function
    ''' <summary>
    ''' Deletes only rows whose OriginDate is earlier than DT. The value is written in the yyyyMMdd
    ''' HH:mm:ss form with the invariant culture, so the result does not depend on the thread's
    ''' culture settings.
    ''' </summary>
    Public Function ClearTelephonesCache(ByVal DT As DateTime) As Integer
        Using c As SqlCommand = MSSQL.NewQuery(cn, "DELETE FROM TelephoneCodesCache WHERE OriginDate < '" & DT.ToString("yyyyMMdd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "'", 30)
            ClearTelephonesCache = c.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' ToAll is sent as 1 or 0. The method returns True only when the first parameter, read after
    ''' execution, holds a positive value.
    ''' </summary>
    Public Function SaveTarif(ByVal CodeID As Integer, ByVal ProviderID As Integer, ByVal TariffID As Integer, ByVal CategoryID As Integer, ByVal CallType As Integer, ByVal ToAll As Boolean) As Boolean
        Dim c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_savetariff", True)
        c.Parameters("@codeID").Value = CodeID
        c.Parameters("@tariffID").Value = TariffID
        c.Parameters("@callType").Value = CallType
        c.Parameters("@categoryID").Value = CategoryID
        c.Parameters("@providerID").Value = ProviderID
        c.Parameters("@toall").Value = If(ToAll, 1, 0)
        c.ExecuteNonQuery()
        Return CInt(c.Parameters(0).Value) > 0
    End Function
    ''' <summary>
    ''' Returns the tariff row for one code and provider. It maps only the first row and returns
    ''' Nothing when there are none.
    ''' </summary>
    Public Function GetTarifForCode(ByVal CodeID As Integer, ByVal ProviderID As Integer) As TelephoneCodeTarif
        Using c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_loadtariff", True)
            c.Parameters("@codeID").Value = CodeID
            c.Parameters("@providerID").Value = ProviderID

            Using rs As SqlDataReader = c.ExecuteReader
                rs.Read()
                If rs.HasRows Then
                    GetTarifForCode = New TelephoneCodeTarif(rs)
                Else
                    GetTarifForCode = Nothing
                End If
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Runs the rebuild procedure and takes no result from it.
    ''' </summary>
    Public Sub RebuildLenghtStorage()
        Using c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_rebuildstorage", True)
            c.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Returns one TelephoneCodeTarif for each row the procedure gives for this provider. The list
    ''' is empty when there are no rows.
    ''' </summary>
    Public Function GetTarifsForCodes(ByVal ProviderID As Integer) As List(Of TelephoneCodeTarif)
        GetTarifsForCodes = New List(Of TelephoneCodeTarif)
        Using c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_codetarifs", True)
            c.Parameters("@providerid").Value = ProviderID

            Using rs As SqlDataReader = c.ExecuteReader
                While rs.Read
                    GetTarifsForCodes.Add(New TelephoneCodeTarif(rs))
                End While
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Builds a map from the Lang column to the String column. Dictionary.Add throws if the same
    ''' Lang appears twice.
    ''' </summary>
    Public Function GetNamesForCode(ByVal CodeID As Integer) As Dictionary(Of String, String)
        GetNamesForCode = New Dictionary(Of String, String)

        Using c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_names", True)
            c.Parameters("@codeid").Value = CodeID
            Using rs As SqlDataReader = c.ExecuteReader
                While rs.Read
                    If rs.HasRows Then GetNamesForCode.Add(rs.GetStringValue("Lang"), rs.GetStringValue("String"))
                End While
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Uses the same 1/0 ToAll encoding and first-parameter success check as SaveTarif.
    ''' </summary>
    Public Function DeleteTariff(ByVal ProviderID As Integer, ByVal CodeID As Integer, ByVal ToAll As Boolean) As Boolean
        Dim c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_deletetariff", True)
        c.Parameters("@codeID").Value = CodeID
        c.Parameters("@providerID").Value = ProviderID
        c.Parameters("@toall").Value = If(ToAll, 1, 0)
        c.ExecuteNonQuery()
        Return CInt(c.Parameters(0).Value) > 0
    End Function
    ''' <summary>
    ''' The integer from the first parameter is returned as is; a positive value is treated as
    ''' success and clears the cache.
    ''' </summary>
    Public Function AddCode(ByVal ParentID As Integer, ByVal Name As String, ByVal Code As String, ByVal FromDate As Date, ByVal ToDate As Date, Optional ByVal Area As Integer? = Nothing) As Integer
        Dim c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_add", True)
        c.Parameters("@parentID").Value = ParentID
        c.Parameters("@name").Value = Name
        c.Parameters("@code").Value = Code
        c.Parameters("@from").Value = FromDate
        c.Parameters("@to").Value = ToDate
        ' When Area has no value, @area keeps whatever value MSSQL.NewCommand gave it.
        If Area.HasValue Then c.Parameters("@area").Value = Area.Value
        c.ExecuteNonQuery()

        AddCode = CInt(c.Parameters(0).Value)
        If AddCode > 0 Then ClearTelephonesCache()
    End Function
    ''' <summary>
    ''' Returns True when the first parameter is positive; only then is the cache cleared.
    ''' </summary>
    Public Function DeleteCode(ByVal ID As Integer) As Boolean
        Dim c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_delete", True)
        c.Parameters("@id").Value = ID
        c.ExecuteNonQuery()

        DeleteCode = CInt(c.Parameters(0).Value) > 0
        If DeleteCode Then ClearTelephonesCache()
    End Function
    ''' <summary>
    ''' Updates one code with all fields supplied; the success check and cache clearing follow
    ''' DeleteCode.
    ''' </summary>
    Public Function Save(ByVal ID As Integer, ByVal Name As String, ByVal Code As String, ByVal FromDate As Date, ByVal ToDate As Date) As Boolean
        Dim c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_save", True)
        c.Parameters("@id").Value = ID
        c.Parameters("@name").Value = Name
        c.Parameters("@code").Value = Code
        c.Parameters("@from").Value = FromDate
        c.Parameters("@to").Value = ToDate
        c.ExecuteNonQuery()

        Save = CInt(c.Parameters(0).Value) > 0
        If Save Then ClearTelephonesCache()
    End Function
    Public Function SaveMulti(ByVal ID As Integer, ByVal Name As String, ByVal FromDate As Date?, ByVal ToDate As Date?) As Boolean
        Dim c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_multisave", True)
        c.Parameters("@id").Value = ID
        If Not String.IsNullOrWhiteSpace(Name) Then c.Parameters("@name").Value = Name
        If FromDate.HasValue Then c.Parameters("@from").Value = FromDate.Value
        If ToDate.HasValue Then c.Parameters("@to").Value = ToDate.Value
        c.ExecuteNonQuery()

        SaveMulti = CInt(c.Parameters(0).Value) > 0
        If SaveMulti Then ClearTelephonesCache()
    End Function
    ''' <summary>
    ''' ExecuteNonQuery is used because the answer comes back in the first parameter rather than in
    ''' rows, and that integer is returned without further checks.
    ''' </summary>
    Public Function FindParent(ByVal Code As String) As Integer
        Dim c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_getparentfor", True)
        c.Parameters("@code").Value = Code
        c.ExecuteNonQuery()
        FindParent = CInt(c.Parameters(0).Value)
    End Function
    Public Function AddLanguageString(ByVal CodeID As Integer, ByVal Locale As String, ByVal LanguageString As String) As Integer
        Dim c As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_telephonecodes_addstring", True)
        c.Parameters("@codeID").Value = CodeID
        c.Parameters("@name").Value = LanguageString
        c.Parameters("@lang").Value = Locale
        c.ExecuteNonQuery()
        AddLanguageString = CInt(c.Parameters(0).Value)
    End Function
End Class

''' <summary>
''' Entity for one telephone code. Which properties are filled depends on the constructor or factory
''' that built it; unread properties keep their type defaults.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
Public Class TelephoneCodeInfo
    Inherits EntityBase
    Public Sub New()
        'nothing
    End Sub
    Public Sub New(ByVal id As Integer)
        Me.ID = id
    End Sub
    ''' <summary>
    ''' Expects the full column set, including CodeLenght, AreaCode and OriginDate, on top of
    ''' whatever EntityBase.Read takes.
    ''' </summary>
    Public Sub New(ByVal rs As SqlDataReader)
        MyBase.Read(rs)

        Me.Code = rs.GetStringValue("Code")
        Me.CodeLenght = rs.GetInt32Value("CodeLenght")
        Me.ParentId = rs.GetInt32Value("ParentId")
        Me.FromDate = rs.GetDate("FromDate")
        Me.ToDate = rs.GetDate("ToDate")
        Me.OriginDate = rs.GetDate("OriginDate")
        Me.Name = rs.GetStringValue("Name")
        Me.OriginDate = rs.GetDate("OriginDate")
        Me.AreaCode = rs.GetInt32Value("AreaCode")
        Me.RateName = rs.GetStringValue("RateName")
        Me.CategoryName = rs.GetStringValue("CategoryName")
        Me.CallType = rs.GetInt32Value("CallType")
    End Sub
    ''' <summary>
    ''' Always reads Name, ParentId and Code. Then it reads either the provider columns or the date
    ''' range, never both, so the result set needs only one of those groups.
    ''' </summary>
    Public Sub New(ByVal rs As SqlDataReader, ByVal IsProvider As Boolean)
        MyBase.Read(rs)
        Me.Name = rs.GetStringValue("Name")
        Me.ParentId = rs.GetInt32Value("ParentId")
        Me.Code = rs.GetStringValue("Code")
        If IsProvider Then
            Me.RateName = rs.GetStringValue("RateName")
            Me.CategoryName = rs.GetStringValue("CategoryName")
            Me.CallType = rs.GetInt32Value("CallType")
        Else
            Me.FromDate = rs.GetDate("FromDate")
            Me.ToDate = rs.GetDate("ToDate")
        End If
    End Sub
    ''' <summary>
    ''' Reads only Code and Name and skips EntityBase.Read, so ID and the other properties stay
    ''' unset.
    ''' </summary>
    Public Shared Function MakeCountry(ByVal rs As SqlDataReader) As TelephoneCodeInfo
        MakeCountry = New TelephoneCodeInfo With {
            .Code = rs.GetStringValue("Code"),
            .Name = rs.GetStringValue("Name")
        }
    End Function

    Public Property Code As String
    Public Property CodeLenght As Integer
    Public Property ParentId As Integer
    Public Property FromDate As Date
    Public Property ToDate As Date
    Public Property OriginDate As Date
    Public Property Name As String
    Public Property AreaCode As Integer
    Public Property RateName As String
    Public Property CategoryName As String
    Public Property CallType As Integer
End Class
''' <summary>
''' Entity for one tariff setting that links a code to a call provider, tariff, category and call
''' type.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
Public Class TelephoneCodeTarif
    Inherits EntityBase
    Public Sub New()
        'nothing
    End Sub
    Public Sub New(ByVal id As Integer)
        Me.ID = id
    End Sub
    ''' <summary>
    ''' Base fields come from EntityBase.Read; the remaining five columns must exist in the row.
    ''' </summary>
    Public Sub New(ByVal rs As SqlDataReader)
        MyBase.Read(rs)
        Me.Name = rs.GetStringValue("Name")
        Me.CallProviderID = rs.GetInt32Value("CallProviderID")
        Me.TariffID = rs.GetInt32Value("TariffID")
        Me.CategoryID = rs.GetInt32Value("CategoryID")
        Me.CallType = rs.GetInt32Value("CallType")
    End Sub
    Public Property TariffID As Integer
    Public Property CallProviderID As Integer
    Public Property CategoryID As Integer
    Public Property CallType As Integer
    Public Property Name As String
End Class
