' Reads and updates call-limiting data through stored procedures on one shared SqlConnection,
' turning result rows into entity lists through MSSQL.GetList. GetAbonentLimitingInfo joins a
' subscriber's details, the restriction classes of its group on a PBX and its credits, then picks
' the class of service whose category set matches the subscriber's unrestricted categories.
' FindMatchingRestrictClass scores each class with MatchesCount and keeps the highest score. The
' connection is handed in by the caller, and every command runs on it.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL

Public Class Limiting

    Public Const ReturnCodeNewCall = 1
    Public Const ReturnCodeNewRestrictedItem = 2

#Region "Main procedure member"

    ''' <summary>
    ''' Shared by every command in the class.
    ''' </summary>
    Private ReadOnly cn As SqlConnection

    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub


    ''' <summary>
    ''' Commands built with False get their parameters added by hand through AddWithValue. Those
    ''' built with True already have their parameters, which are then set by name.
    ''' </summary>
    Public Function LoadLimitedSubscribers(ByVal NodeID As Integer, Optional ByVal ShowUnrestricted As Boolean = False) As IEnumerable(Of RestrictedObject)
        Dim cmd = MSSQL.NewCommand(cn, "[ab_mc_limiting_abonentdetails]", False)
        cmd.Parameters.AddWithValue("@nodeid", NodeID)
        cmd.Parameters.AddWithValue("@showunrestricted", ShowUnrestricted)

        Dim l As IEnumerable(Of RestrictedObject)
        Using rs = cmd.ExecuteReader
            l = MSSQL.GetList(Of RestrictedObject)(rs)
        End Using
        Return l
    End Function

    Public Function LoadLimitedDepartments(ByVal NodeID As Integer, Optional ByVal ShowUnrestricted As Boolean = False) As IEnumerable(Of RestrictedObject)
        Dim cmd = MSSQL.NewCommand(cn, "[ab_mc_limiting_departmentdetails]", False)
        cmd.Parameters.AddWithValue("@nodeid", NodeID)
        cmd.Parameters.AddWithValue("@showunrestricted", ShowUnrestricted)
        ' Same as LoadLimitedSubscribers, but the reader is disposed through the Using extension
        ' and not a Using block.
        Return cmd.ExecuteReader.Using(Function(rs) MSSQL.GetList(Of RestrictedObject)(rs))
    End Function

    Public Sub SetAbonentRestrictionStatus(AbonentID As Integer, CategoryID As Integer?, RestrictStatus As RestrictStatus)
        Dim comm = MSSQL.NewCommand(cn, "ab_engine_limiting_abonentsetstatus", True)

        comm.Parameters("@abonentid").Value = AbonentID
        ' The nullable category goes through DALHelper.ValidateParameter and is not assigned
        ' directly.
        comm.Parameters("@categoryid").Value = DALHelper.ValidateParameter(CategoryID)
        comm.Parameters("@restrictstatus").Value = RestrictStatus
        comm.ExecuteNonQuery()

    End Sub

    Public Sub SetDepartmentRestrictionStatus(DepartmentID As Integer, CategoryID As Integer?, RestrictStatus As RestrictStatus)
        Dim comm = MSSQL.NewCommand(cn, "ab_engine_limiting_departmentsetstatus", True)

        comm.Parameters("@departmentid").Value = DepartmentID
        comm.Parameters("@categoryid").Value = DALHelper.ValidateParameter(CategoryID)
        comm.Parameters("@restrictstatus").Value = RestrictStatus
        comm.ExecuteNonQuery()

    End Sub

    Public Function GetLimitingSubscribers(DepartmentID As Integer, CategoryID As Integer?, RestrictStatus As RestrictStatus) As List(Of LimitingGroupSubscribers)

        Dim comm = MSSQL.NewCommand(cn, "[ab_engine_limiting_getsubscribers]", True)
        comm.Parameters("@departmentid").Value = DepartmentID
        comm.Parameters("@categoryid").Value = DALHelper.ValidateParameter(CategoryID)
        comm.Parameters("@restrictstatus").Value = RestrictStatus

        Dim l As List(Of LimitingGroupSubscribers)

        Using r = comm.ExecuteReader

            l = MSSQL.GetList(Of LimitingGroupSubscribers)(r)

        End Using

        Return l

    End Function


    Public Function GetLimitingQueue(PBXID As Integer) As List(Of LimitingQueueItem)
        Dim cmd = MSSQL.NewCommand(cn, "ab_engine_limiting_getqueue", True)

        cmd.Parameters("@pbxid").Value = PBXID
        Dim l As List(Of LimitingQueueItem)
        Using rs = cmd.ExecuteReader
            l = MSSQL.GetList(Of LimitingQueueItem)(rs)
        End Using
        Return l

    End Function


    Public Function ClearAbonentDebit(id As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_engine_limiting_clearabonentdebit", True)
        cmd.Parameters("@creditid").Value = id
        cmd.ExecuteNonQuery()

        ' Parameters(0) is read after the procedure runs and is taken as its result. A value above
        ' zero counts as success.
        Return CInt(cmd.Parameters(0).Value) > 0

    End Function

    Public Function ClearDepartmentDebit(id As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_engine_limiting_cleardepartmentdebit", True)
        cmd.Parameters("@creditid").Value = id
        cmd.ExecuteNonQuery()

        Return CInt(cmd.Parameters(0).Value) > 0

    End Function

    Public Function ClearAllDebits(PbxId As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "[ab_engine_limiting_clearalldebit]", True)
        cmd.Parameters("@pbxid").Value = PbxId
        cmd.ExecuteNonQuery()

        Return CInt(cmd.Parameters(0).Value) > 0

    End Function


    ''' <summary>
    ''' The class of service comes back as a string, empty when no class is found.
    ''' </summary>
    Public Function GetAbonentLimitingInfo(ByVal AbonentId As Integer, ByVal Pbxid As Integer) As AbonentLimitingInfo

        Logger.Debug("Starting detection of new Class of Service for susbcriber")

        Dim s = Abonents.Instance(cn).Details(AbonentId)
        ' Only classes whose GroupID equals the subscriber's RestrictionGroup are kept, from the
        ' list loaded with 0 and the given PBX.
        Dim cls = New RestrictionClasses(cn).RestrictionGroupClasses(0, Pbxid).
            Where(Function(x) x.GroupID = s.RestrictionGroup).ToList

        Logger.Debug("Matching equipment restrict classes count: {0}", cls.Count)
        ' The first class with a null or empty category list, kept for use with ReturnDefault.
        Dim totallyRestricted = cls.FirstOrDefault(Function(x) x.CategoriesList.IsNullOrEmpty)
        If Not totallyRestricted Is Nothing Then
            Logger.Debug("Totally restricted class:{0}", totallyRestricted)
        End If
        Dim cred = AbonentCredits.Instance(cn).Load(AbonentId)

        'get existing categories
        Dim rst = FindMatchingRestrictClass(cred.Where(Function(x) CInt(x.RestrictStatus) = 0 OrElse x.RestrictStatus = RestrictStatus.QueueUnrestrict).OrderBy(Function(x) x.CategoryID), cls).ReturnDefault(totallyRestricted)

        Dim cs = rst.ReturnDefault(Of String)(Function(x) x.RestrictClass, String.Empty)

        Logger.Debug("Class Of service found: {0}", cs)


        Return New AbonentLimitingInfo(s, cred, cs)
    End Function


    Private Shared Function FindMatchingRestrictClass(UnrestrictedCategories As IEnumerable(Of AbonentCredit),
                                                RestrictClasses As IEnumerable(Of RestrictionClassItem)) As RestrictionClassItem

        ' A credit with no CategoryID is written as 0, so it is matched against a class category
        ' 0.
        Dim CategoryList = String.Join(",", UnrestrictedCategories.Select(Function(x) CStr(If(x.CategoryID, 0))).ToArray)
        Logger.Debug("Unrestricted categories of subscriber:" & CategoryList)

        For Each i In RestrictClasses
            Logger.Debug("RestrictClasses:" & i.CategoriesList)
        Next

        ' MatchesCount runs twice per class, once to filter and once to sort. Classes scoring -1
        ' are dropped, and the highest score wins. With no candidate the result is Nothing.
        Return RestrictClasses.Where(Function(x) MatchesCount(x.CategoriesList, CategoryList) >= 0).OrderByDescending(Function(x) MatchesCount(x.CategoriesList, CategoryList)).FirstOrDefault


    End Function

    ''' <summary>
    ''' Returns -1 when the class does not fit, 0 for a class with no categories, or else the number
    ''' of class categories. Example with subscriber "2,5": class "5,2" gives 2, class "" gives 0,
    ''' and classes "2" and "2,5,7" give -1. So "5,2" is chosen, and "" only when nothing fits
    ''' exactly.
    ''' </summary>
    Private Shared Function MatchesCount(ByVal RestrictClassCategories As String, ByVal AbonentCategories As String) As Integer

        ' This is checked before the subscriber list, so a class with no categories scores 0 even
        ' for a subscriber with no categories.
        If RestrictClassCategories = String.Empty Then Return 0
        If AbonentCategories = String.Empty Then Return -1


        Dim categories_rc As List(Of Integer) = RestrictClassCategories.Split(","c).Select(Function(x) CInt(x)).ToList()

        Dim abonent_categories As List(Of Integer) = AbonentCategories.Split(","c).Select(Function(x) CInt(x)).ToList()

        ' The two checks together require both lists to hold the same values. Duplicates are not
        ' counted, but they still raise the returned Count.
        For Each rc In categories_rc
            If Not abonent_categories.Contains(rc) Then Return -1
        Next

        For Each ab In abonent_categories
            If Not categories_rc.Contains(ab) Then Return -1
        Next

        Logger.Debug(String.Format("Class {0} AbonentCategories: {1}", RestrictClassCategories, AbonentCategories))


        Logger.Debug(String.Format("Result: {0}", categories_rc.Count))
        Return categories_rc.Count
    End Function

#End Region

    ''' <summary>
    ''' Builds a new Limiting each time it is called; nothing is cached.
    ''' </summary>
    Public Shared Function Instance(cn As SqlConnection) As Limiting
        Return New Limiting(cn)
    End Function


    ''' <summary>
    ''' The item type is passed to the procedure as an enum value.
    ''' </summary>
    Public Sub AddQueue(pbxid As Integer, ObjectId As Integer, RestrictType As RestrictQueueItemType)
        Dim cmd = MSSQL.NewCommand(cn, "[ab_mc_limiting_queueadd]", True)
        cmd.Parameters("@pbxid").Value = pbxid
        cmd.Parameters("@objectid").Value = ObjectId
        cmd.Parameters("@restricttype").Value = RestrictType
        cmd.ExecuteNonQuery()

    End Sub

End Class

''' <summary>
''' Holds the result of GetAbonentLimitingInfo. The constructor is Friend, so only code in this
''' assembly can create it.
''' </summary>
Public Class AbonentLimitingInfo
    Public ReadOnly CosValue As String
    Public ReadOnly Subscriber As Abonent
    Public ReadOnly AbonentCredits As List(Of AbonentCredit)

    Friend Sub New(Subscriber As Abonent, AbonentCredits As List(Of AbonentCredit), CosValue As String)
        Me.AbonentCredits = AbonentCredits
        Me.Subscriber = Subscriber
        Me.CosValue = CosValue
    End Sub
End Class

Public Class LimitingQueueItem
    Inherits EntityBase


    Public ObjectId As Integer
    Public RestrictType As RestrictQueueItemType

    ''' <summary>
    ''' Base fields are read first, then ObjectID, and the integer RestrictType is cast to the enum.
    ''' </summary>
    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)
        ObjectId = DataReader.GetInt32Value(rs, "ObjectID")
        RestrictType = CType(DataReader.GetInt32Value(rs, "RestrictType"), RestrictQueueItemType)
    End Sub
End Class

Public Class LimitingGroupSubscribers
    Inherits EntityBase


    Public AbonentCreditId As Integer
    Public Credit As Decimal
    Public Debit As Decimal
    ''' <summary>
    ''' Nullable, because LastRestrictDate is read with GetNullableDate.
    ''' </summary>
    Public LastRestrictDate As Date?

    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)
        AbonentCreditId = DataReader.GetInt32Value(rs, "AbonentCreditId")
        Credit = DataReader.GetDecimalValue(rs, "Credit")
        Debit = DataReader.GetDecimalValue(rs, "Debit")
        LastRestrictDate = DataReader.GetNullableDate(rs, "LastRestrictDate")
    End Sub
End Class
