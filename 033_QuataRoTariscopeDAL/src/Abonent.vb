' Models one subscriber row loaded from a SqlClient data record and builds display text from
' related tables. The IDataRecord constructor calls Read, which copies every column into the
' Fields dictionary and then fills the typed properties. The DN flag chosen at construction
' decides which column names Read uses. The Get methods each take an open SqlConnection and query
' related data keyed by the inherited ID. Most of them keep only rows whose date window covers the
' current time. GetBalance keeps its first result for the life of the object.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL
Imports QuataRo.Shared.Extensions

''' <summary>
''' Binary serialization carries the typed properties but not Fields, because the backing field is
''' NonSerialized; after such a round trip Fields is Nothing until reassigned.
''' </summary>
<Serializable()>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class Abonent
    Inherits EntityBase
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Holds every raw column from the last Read, keyed by column name; GetItem, SetItem and
    ''' GetAbonentName work on this rather than on the typed properties.
    ''' </summary>
    <NonSerialized()> _
    Private _fields As Dictionary(Of String, Object)
    Property AbonentID As Integer?
    Property uid As Guid?
    Property FirstDN As String
    Property FirstName As String
    Property SecondName As String
    Property LastName As String
    Property NodeID As Integer
    Property PBXID As Integer?
    Property DepartmentID As Integer
    Property DepartmentName As String
    Property EMail As String
    Property Description As String
    Property AbonentPlaneID As Integer
    Property RestrictStatus As RestrictStatus?
    Property Credit As Decimal
    Property Debit As Decimal
    Property RestrictType As String
    Property RestrictionGroup As Integer
    Property AuthCode As String
    Property Password As String
    Property IsPublic As Boolean
    Property ConnectDate As Date?
    Property DisconnectDate As Date?
    Property AbonentType As Integer
    Property BankName As String
    Property BankAddressesId As Integer?
    Property FullName As String
    Property Code As String
    Property PersonalCode As String
    Property ContractID As String
    Property Information As String
    Property PrivilegesInfo As String
    Property ContractDate As Date?
    Property BankAccount As String
    Property BankMFO As String
    Property TaxCode As String
    Property DeliveryType As DeliveryType
    Property PrivilegesDiscount As Decimal
    Property LastEditDate As Date?
    Property LastEditUser As String
    Property AccountId As String
    Property Gender As Gender
    Property Birthday As DateTime
    Property FirstAddress As String

    ''' <summary>
    ''' Filled by the first GetBalance call and never cleared, so later balance changes in the
    ''' database are not seen by this instance.
    ''' </summary>
    Private BalanceCache As Decimal?

#Region " INotifyPropertyChanged Members "

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region " Constructors "

    Public Sub New()
        Fields = New Dictionary(Of String, Object)
    End Sub

    ''' <summary>
    ''' The field initializer for _isDn runs inside Me.New, so the flag must be assigned after that
    ''' call and before Read, or Read would always take the non-DN column names.
    ''' </summary>
    Public Sub New(rs As IDataRecord, Optional IsDN As Boolean = False)
        Me.New
        Me._isDn = IsDN
        Read(rs)
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Dictionary.Add throws on a duplicate key, so every column name in the record must be unique
    ''' and Fields must not already hold it when Read runs.
    ''' </summary>
    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)
        For i = 0 To rs.FieldCount - 1
            Fields.Add(rs.GetName(i), rs(i))
        Next

        ' In DN mode the record uses DN-specific column names (DN, DNDescription, DNPlaneID,
        ' FromDate, ToDate) for the same properties.
        If Me._isDn = True Then
            FirstDN = DataReader.GetStringValue(rs, "DN")
        Else
            FirstDN = DataReader.GetStringValue(rs, "FirstDN")
        End If


        AbonentID = DataReader.GetInt32Value(rs, "AbonentID")
        FirstName = DataReader.GetStringValue(rs, "FirstName")
        SecondName = DataReader.GetStringValue(rs, "SecondName")
        LastName = DataReader.GetStringValue(rs, "LastName")
        NodeID = DataReader.GetInt32Value(rs, "NodeID")
        If Me._isDn = True Then
            ' DN-mode rows get a fixed DepartmentID of 1, and only they set PBXID; otherwise PBXID
            ' stays Nothing.
            DepartmentID = 1
            PBXID = DataReader.GetInt32Value(rs, "PBXID")
        Else
            DepartmentID = DataReader.GetInt32Value(rs, "DepartmentID")
        End If
        DepartmentName = DataReader.GetStringValue(rs, "DepartmentName")
        BankName = DataReader.GetStringValue(rs, "BankName")
        BankAddressesId = DataReader.GetNullableInt32(rs, "BankAddressesId")
        EMail = DataReader.GetStringValue(rs, "EMail")
        If Me._isDn = True Then
            Description = DataReader.GetStringValue(rs, "DNDescription")
            AbonentPlaneID = DataReader.GetInt32Value(rs, "DNPlaneID")
        Else
            Description = DataReader.GetStringValue(rs, "Description")
            AbonentPlaneID = DataReader.GetInt32Value(rs, "AbonentPlaneID")
        End If

        RestrictionGroup = DataReader.GetInt32Value(rs, "RestrictionGroup")
        Credit = DataReader.GetDecimalValue(rs, "Credit")
        Debit = DataReader.GetDecimalValue(rs, "Debit")
        RestrictType = DataReader.GetStringValue(rs, "RestrictType")
        RestrictStatus = DataReader.GetInt32Value(rs, "RestrictStatus")
        AuthCode = DataReader.GetStringValue(rs, "AuthCode")
        Password = DataReader.GetStringValue(rs, "Password")
        IsPublic = DataReader.GetBooleanValue(rs, "IsPublic")
        AbonentType = DataReader.GetInt32Value(rs, "AbonentType")
        FullName = DataReader.GetStringValue(rs, "FullName")
        Code = DataReader.GetStringValue(rs, "Code")
        PersonalCode = DataReader.GetStringValue(rs, "PersonalCode")
        ContractID = DataReader.GetStringValue(rs, "ContractID")
        ContractDate = DataReader.GetDate(rs, "ContractDate")
        Information = DataReader.GetStringValue(rs, "Information")
        PrivilegesInfo = DataReader.GetStringValue(rs, "PrivilegesInfo")
        BankAccount = DataReader.GetStringValue(rs, "BankAccount")
        BankMFO = DataReader.GetStringValue(rs, "BankMFO")
        TaxCode = DataReader.GetStringValue(rs, "TaxCode")
        DeliveryType = DataReader.GetInt32Value(rs, "DeliveryType")
        PrivilegesDiscount = DataReader.GetDecimalValue(rs, "PrivilegesDiscount")
        uid = DataReader.GetGuid(rs, "uid")

        If Me._isDn = True Then
            ConnectDate = DataReader.GetDate(rs, "FromDate")
            DisconnectDate = DataReader.GetDate(rs, "ToDate")
        Else
            ConnectDate = DataReader.GetNullableDate(rs, "ConnectDate")
            DisconnectDate = DataReader.GetNullableDate(rs, "DisconnectDate")
        End If
        AccountId = DataReader.GetStringValue(rs, "AccountId")
        Gender = DataReader.GetInt32Value(rs, "Gender")
        Birthday = DataReader.GetDate(rs, "Birthday")
    End Sub

    Public Overrides Function ToString() As String
        ' If() only falls back when FullName is Nothing, so an empty FullName is returned as is.
        ' For example, LastName "L", SecondName "S" and ID 7 give "L S (7)", while ID 0 gives "L S
        ' " with a trailing space.
        Return If(FullName, String.Format("{0} {1} {2}", LastName, SecondName, If(ID > 0, "(" & ID & ")", String.Empty)))
    End Function

    ''' <summary>
    ''' Reads the raw columns, not the properties, so values changed through SetItem show here.
    ''' DBNull.ToString yields an empty string, so NULL parts are skipped: last "L", first empty,
    ''' second "S" gives "L S".
    ''' </summary>
    Private Function GetAbonentName() As String
        Dim lName As String = GetItem("LastName", "").ToString
        Dim fName As String = GetItem("FirstName", "").ToString
        Dim mName As String = GetItem("SecondName", "").ToString
        Return (lName & If(fName <> String.Empty, " " & fName, String.Empty) & If(mName <> String.Empty, " " & mName, String.Empty)).Trim()
    End Function

    ''' <summary>
    ''' Lines are street, house and flat, then area, city and zip code. Trim strips leading and
    ''' trailing spaces and newlines when the outer parts are blank; "-" means no address row was
    ''' found.
    ''' </summary>
    Public Function GetAddress(cn As SqlConnection) As String
        Dim obj As Address = Addresses.Instance(cn).First(ID)
        If obj IsNot Nothing Then
            Return (obj.Street & " " & obj.House & " - " & obj.Flat & vbNewLine &
                obj.Area & vbNewLine & obj.City & vbNewLine & obj.ZipCode).Trim
        Else
            Return "-"
        End If
    End Function

    Public Function GetDNs(cn As SqlConnection) As String
        Dim tbl As New DNs(cn)
        Dim sb As New System.Text.StringBuilder
        For Each item In tbl.Load(ID, True)
            ' narrow DNs to the actual time.
            If Date.Now >= item.FromDate.GetValueOrDefault(Date.MinValue) AndAlso
               Date.Now <= item.ToDate.GetValueOrDefault(Date.MaxValue) Then
                sb.Append(item.fc & ", ")
            End If
        Next
        ' Drops the final ", " separator; an empty result stays an empty string.
        If sb.Length > 0 Then sb.Length -= 2
        Return sb.ToString
    End Function

    Public Function GetCurrentPlan(cn As SqlConnection) As Integer
        Dim command As SqlCommand = MSSQL.NewQuery(cn, "select dbo.GetPlanForAbonent(@id, @dt)", 30)
        command.Parameters.AddWithValue("@id", ID)
        command.Parameters.AddWithValue("@dt", Date.Now)
        ' The scalar is converted with CInt, so a NULL result from the SQL function surfaces as a
        ' conversion exception rather than zero.
        Return CInt(command.ExecuteScalar)
    End Function

    Public Function GetExtensions(cn As SqlConnection) As VisualizationList(Of DN)
        Dim lst As New List(Of DN)
        For Each item As DN In DNs.Instance(cn).Load(ID, True)
            ' Keeps entries whose fc passes IsNumeric or is blank, within the same current date
            ' window as GetDNs. GetLogins takes the non-numeric side of the same test.
            If (DatabaseModelExtensions.IsNumeric(item.fc) OrElse item.fc.Trim = String.Empty) AndAlso Date.Now >= item.FromDate.GetValueOrDefault(Date.MinValue) AndAlso Date.Now <= item.ToDate.GetValueOrDefault(Date.MaxValue) Then
                lst.Add(item)
            End If
        Next

        Return New VisualizationList(Of DN)(lst)
    End Function

    Public Function GetExtensionDescriptions(cn As SqlConnection) As VisualizationList(Of String)
        Dim tmp As List(Of DN) = DNs.Instance(cn).Load(ID, True)
        ' Entries whose Description is null or whitespace are dropped even when their date window
        ' is current.
        Dim lst As List(Of String) = (From x In tmp
                                     Where Not StringExtension.IsNullOrWhitespace(x.Description) AndAlso Date.Now >= x.FromDate.GetValueOrDefault(Date.MinValue) AndAlso Date.Now <= x.ToDate.GetValueOrDefault(Date.MaxValue) Select x.Description).ToList
        Return New VisualizationList(Of String)(lst)
    End Function


    Public Function GetLogins(cn As SqlConnection) As VisualizationList(Of DN)
        Dim lst As New List(Of DN)
        For Each item As DN In DNs.Instance(cn).Load(ID, True)
            ' Complements GetExtensions: only entries whose fc fails IsNumeric and whose date
            ' window covers now are kept.
            If Not DatabaseModelExtensions.IsNumeric(item.fc) AndAlso Date.Now >= item.FromDate.GetValueOrDefault(Date.MinValue) AndAlso Date.Now <= item.ToDate.GetValueOrDefault(Date.MaxValue) Then
                lst.Add(item)
            End If
        Next

        Return New VisualizationList(Of DN)(lst)
    End Function

    Public Function GetAuxIDs(cn As SqlConnection) As String
        Dim tbl As New AuxIDs(cn)
        Dim sb As New System.Text.StringBuilder
        ' Unlike GetDNs, no date filter is applied here, so every loaded entry is joined, for
        ' example "a, b".
        For Each item In tbl.Load(ID)
            sb.Append(item.fb & ", ")
        Next
        If sb.Length > 0 Then sb.Length -= 2
        Return sb.ToString
    End Function

    Public Function GetBalance(cn As SqlConnection) As Decimal
        If BalanceCache.HasValue Then Return BalanceCache.GetValueOrDefault()
        Dim tbl As New Accounts(cn)
        ' The balance is the negated end debt at the current time: an EndDebt of 150 gives -150,
        ' and a negative debt of -20 gives a positive balance of 20.
        BalanceCache = -tbl.GetAccountSummary(ID, Date.Now).EndDebt
        Return BalanceCache.GetValueOrDefault()
    End Function

    Public Function GetContactPhones(cn As SqlConnection) As String
        Dim tbl As New AbonentContacts(cn)
        Dim sb As New System.Text.StringBuilder
        ' All loaded contact values are joined with no filtering by kind or date.
        For Each item In tbl.Load(ID)
            sb.Append(item.Value & ", ")
        Next
        If sb.Length > 0 Then sb.Length -= 2
        Return sb.ToString
    End Function


    Public Function GetItem(Key As String, Optional DefaultValue As Object = "") As Object
        Dim Result As Object = DefaultValue
        ' Returns DefaultValue both when the key is absent and when Fields is Nothing, as after
        ' binary deserialization.
        If Fields IsNot Nothing AndAlso Fields.ContainsKey(Key) Then Fields.TryGetValue(Key, Result)
        Return Result
    End Function

    Public Sub SetItem(Key As String, value As Object)
        Try
            ' Assigning through the Dictionary indexer inserts a missing key or overwrites an
            ' existing one.
            Me.Fields(Key) = value
        Catch
            Me.Fields.Add(Key, value)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Returns account id, which can be different from AbonentId
    ''' </summary>
    Public ReadOnly Property GetAccountId As String
        Get
            Dim result As String
            ' A null, empty or whitespace AccountId falls back to the inherited ID as text, so a
            ' record with ID 42 and no AccountId reports "42".
            If String.IsNullOrWhiteSpace(AccountId) Then
                result = ID.ToString
            Else
                result = AccountId
            End If
            Return result
        End Get
    End Property

    Public ReadOnly Property AbonentName As String
        Get
            Dim result As String
            ' Prefers the name composed from the raw columns and falls back to FullName only when
            ' all three name columns are blank.
            Dim realAbonentName As String = GetAbonentName()
            If String.IsNullOrWhiteSpace(realAbonentName) Then
                result = FullName
            Else
                result = realAbonentName
            End If
            Return result
        End Get
    End Property
    ''' <summary>
    ''' Set only by the record constructor; it decides the column set that Read uses.
    ''' </summary>
    Private _isDn As Boolean = False

    ''' <summary>
    ''' XmlIgnore keeps the raw column dictionary out of XML serialization as well.
    ''' </summary>
    <XmlIgnore>
    Public Property Fields() As Dictionary(Of String, Object)
        Get
            Return _fields
        End Get
        Set(ByVal value As Dictionary(Of String, Object))
            _fields = value
        End Set
    End Property

End Class
