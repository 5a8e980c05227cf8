Imports Microsoft.Data.SqlClient
Imports QuataRo.Tariscope.Common
Imports QuataRo.Shared.Components.Entity
Imports System.Reflection
Imports QuataRo.Shared.Components.DAL

''' <summary>
''' Data access for issues, issue types, their messages and attachments, with each method wrapping
''' one stored procedure. Parameters are only assigned by name and never added, so the command from
''' MSSQL.NewCommand must already carry every name used here, or the collection indexer throws.
''' </summary>
Public Class Issues

    ''' <summary>
    ''' Shared by all methods. Nothing in this class opens, closes or disposes it, so the caller
    ''' owns it and must keep it usable for as long as the object is used.
    ''' </summary>
    Private ReadOnly cn As SqlConnection
    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub

    ''' <summary>
    ''' Returns a fresh object on every call, not a cached one. Two calls with the same connection
    ''' give two separate instances sharing that connection.
    ''' </summary>
    Public Shared Function Instance(cn As SqlConnection) As Issues
        Instance = New Issues(cn)
    End Function

#Region "Types"

    ''' <summary>
    ''' Builds one IssueType per row in reader order. With no rows the result is an empty list, not
    ''' Nothing.
    ''' </summary>
    Public Function LoadIssueTypes() As List(Of IssueType)
        LoadIssueTypes = New List(Of IssueType)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issueloadtypes", True)
        ' The reader is disposed before returning so the connection is free for the next command.
        ' Without multiple active result sets, a connection cannot run a second command while a
        ' reader is still open on it.
        Using rs = cmd.ExecuteReader()
            While rs.Read()
                LoadIssueTypes.Add(New IssueType(rs))
            End While
        End Using
    End Function

    ''' <summary>
    ''' Only the first row is read. When the procedure returns none the result is Nothing, so
    ''' callers must check before using it.
    ''' </summary>
    Public Function DetailsIssueType(ID As Integer) As IssueType
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issuetypedetails", True)
        cmd.Parameters("@id").Value = ID
        Using rs = cmd.ExecuteReader()
            DetailsIssueType = If(rs.Read(), New IssueType(rs), Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Sends the Boolean UseAttachments as 1 or 0, the same encoding IssueType.Read turns back into
    ''' a Boolean.
    ''' </summary>
    Public Function AddIssueType(issuetype As IssueType) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issueaddtype", True)
        cmd.Parameters("@name").Value = issuetype.Name
        cmd.Parameters("@description").Value = issuetype.Description
        cmd.Parameters("@useatt").Value = If(issuetype.UseAttachments, 1, 0)
        cmd.Parameters("@attsize").Value = issuetype.AttachmentSizeMB
        cmd.Parameters("@user").Value = issuetype.UserID
        cmd.ExecuteNonQuery()
        ' The result is taken from the first parameter of the command after execution, then
        ' converted to Integer implicitly. If that value comes back as DBNull the conversion
        ' throws InvalidCastException.
        Return cmd.Parameters(0).Value
    End Function

    Public Function DeleteIssueType(IssueTypeID As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issuedeletetype", True)
        cmd.Parameters("@id").Value = IssueTypeID
        cmd.ExecuteNonQuery()
        ' The first parameter's value is treated as a count: 0 gives False and any positive value
        ' gives True.
        Dim affectedRows As Integer = cmd.Parameters(0).Value
        Return affectedRows > 0
    End Function

    Public Function SaveIssueType(issuetype As IssueType) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issuesavetype", True)
        cmd.Parameters("@id").Value = issuetype.ID
        cmd.Parameters("@name").Value = issuetype.Name
        cmd.Parameters("@description").Value = issuetype.Description
        cmd.Parameters("@useatt").Value = If(issuetype.UseAttachments, 1, 0)
        cmd.Parameters("@attsize").Value = issuetype.AttachmentSizeMB
        cmd.Parameters("@user").Value = issuetype.UserID
        cmd.ExecuteNonQuery()
        Return cmd.Parameters(0).Value
    End Function

#End Region

#Region "Issuess"

    ''' <summary>
    ''' The Object from ExecuteScalar is converted implicitly. No row gives Nothing, which becomes
    ''' 0, while a DBNull value throws on conversion.
    ''' </summary>
    Public Function GetUnreadedIssuesCountForUser(UserID As String) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issuegetnotificationcount", True)
        cmd.Parameters("@userID").Value = UserID
        Return cmd.ExecuteScalar()
    End Function

    Public Function GetUnreadedIssuesCountForAbonent(Abonent As Integer) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issuegetnotificationcountabonent", True)
        cmd.Parameters("@abonentId").Value = Abonent
        Return cmd.ExecuteScalar()
    End Function
    ''' <summary>
    ''' Only a scalar equal to 1 counts as permission. A 0, any other number, or no row at all
    ''' (Nothing converts to 0) gives False.
    ''' </summary>
    Public Function AbonentHasPermision(AbonentID As Integer, IssueID As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issueabonentpermision", True)
        cmd.Parameters("@abonentID").Value = AbonentID
        cmd.Parameters("@issueID").Value = IssueID
        Dim result As Integer = cmd.ExecuteScalar()
        Return result = 1
    End Function


    Public Sub UpdateMessageReadedDate(ID As Integer, IsAbonent As Boolean)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issueupdatemessage", True)
        Dim iIsAbonent As Integer = 0
        If IsAbonent Then iIsAbonent = 1
        cmd.Parameters("@id").Value = ID
        cmd.Parameters("@isAbonent").Value = iIsAbonent
        cmd.ExecuteNonQuery()
    End Sub

    Public Sub ArchiveIssue(IssueID As Integer)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issuearchive", True)
        cmd.Parameters("@issueID").Value = IssueID
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' The enum is sent as its underlying integer. The end date is stamped with the application
    ''' machine's local clock, not the database server's.
    ''' </summary>
    Public Sub CloseIssue(IssueID As Integer, CloseInitiator As IssueStatusEnum, Reason As String)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issueclose", True)
        cmd.Parameters("@issueID").Value = IssueID
        cmd.Parameters("@status").Value = CInt(CloseInitiator)
        cmd.Parameters("@endDate").Value = DateTime.Now
        cmd.Parameters("@result").Value = Reason
        cmd.ExecuteNonQuery()
    End Sub

    Public Function GetAttachment(ID As Integer, FullInfo As Boolean) As IssueAttachment
        GetAttachment = Nothing
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issueattachmentdetails", True)
        cmd.Parameters("@id").Value = ID
        If FullInfo Then cmd.Parameters("@full").Value = 1 Else cmd.Parameters("@full").Value = 0
        Using rs = cmd.ExecuteReader()
            If rs.Read() Then
                GetAttachment = New IssueAttachment(rs, FullInfo)
            End If
        End Using
    End Function

    Public Function LoadMessages(ID As Integer, LastID As Integer) As List(Of IssueMessage)
        LoadMessages = New List(Of IssueMessage)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issueloadmessages", True)
        cmd.Parameters("@id").Value = ID
        cmd.Parameters("@lastId").Value = LastID
        Using rs = cmd.ExecuteReader()
            While rs.Read()
                LoadMessages.Add(New IssueMessage(rs))
            End While
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing when the procedure yields no row. Issue.Read leaves MessagesCount and the
    ''' unread counts at 0, so such numbers must be fetched separately, for instance with
    ''' GetTotalMessages.
    ''' </summary>
    Public Function DetailsIssue(ID As Integer) As Issue
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issuedetails", True)
        cmd.Parameters("@id").Value = ID
        Using rs = cmd.ExecuteReader()
            DetailsIssue = If(rs.Read(), New Issue(rs), Nothing)
        End Using
    End Function

    ''' <summary>
    ''' CInt turns a Nothing scalar into 0 but throws on DBNull.
    ''' </summary>
    Public Function GetTotalMessages(IssueID As Integer) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issuetotalmessages", True)
        cmd.Parameters("@issueID").Value = IssueID
        GetTotalMessages = CInt(cmd.ExecuteScalar())
    End Function

    ''' <summary>
    ''' Same pattern as GetTotalMessages, run against the procedure for messages unread on the
    ''' abonent side.
    ''' </summary>
    Public Function GetTotalUnreadMessagesForAbonent(IssueID As Integer) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issuetotalmessages_unreadabonent", True)
        cmd.Parameters("@issueID").Value = IssueID
        GetTotalUnreadMessagesForAbonent = CInt(cmd.ExecuteScalar())
    End Function

    Public Function GetTotalUnreadMessagesForUser(IssueID As Integer) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issuetotalmessages_unreaduser", True)
        cmd.Parameters("@issueID").Value = IssueID
        GetTotalUnreadMessagesForUser = CInt(cmd.ExecuteScalar())
    End Function

    Public Function Write(AbonentID As Integer, IssueID As Integer, Message As String, Optional AttachmentID As Integer? = Nothing) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issuewrite", True)
        cmd.Parameters("@issueID").Value = IssueID
        cmd.Parameters("@abonentID").Value = AbonentID
        cmd.Parameters("@recDate").Value = DateTime.Now
        cmd.Parameters("@message").Value = Message
        cmd.Parameters("@abRead").Value = DateTime.Now
        ' Without a value the attachment parameter is not touched at all, so whatever default
        ' NewCommand gave it is sent.
        If AttachmentID.HasValue Then cmd.Parameters("@attachID").Value = AttachmentID.Value
        cmd.ExecuteNonQuery()
        Return cmd.Parameters(0).Value
    End Function

    Public Function Write(UserID As String, IssueID As Integer, Message As String, Optional AttachmentID As Integer? = Nothing) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issuewrite", True)
        cmd.Parameters("@issueID").Value = IssueID
        cmd.Parameters("@userID").Value = UserID
        cmd.Parameters("@recDate").Value = DateTime.Now
        cmd.Parameters("@message").Value = Message
        cmd.Parameters("@usRead").Value = DateTime.Now
        If AttachmentID.HasValue Then cmd.Parameters("@attachID").Value = AttachmentID.Value
        cmd.ExecuteNonQuery()
        Return cmd.Parameters(0).Value
    End Function

    ''' <summary>
    ''' Stores raw bytes with a name and type string. The returned Integer is read from the first
    ''' command parameter, like the other insert methods.
    ''' </summary>
    Public Function UploadAttachment(name As String, type As String, data As Byte()) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issueuploaddata", True)
        cmd.Parameters("@name").Value = name
        cmd.Parameters("@type").Value = type
        cmd.Parameters("@data").Value = data
        cmd.ExecuteNonQuery()
        Return cmd.Parameters(0).Value
    End Function

    ''' <summary>
    ''' Loads every issue type with all its columns just to count them. True means at least one type
    ''' exists, so an empty type table reports False.
    ''' </summary>
    Public Function IsEnabled() As Boolean
        Return Me.LoadIssueTypes().Count > 0
    End Function

    ''' <summary>
    ''' Only abonent, type and start date are sent. EndDate, Result and Status of the passed Issue
    ''' are ignored here.
    ''' </summary>
    Public Function AddIssue(issue As Issue) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issueadd", True)
        cmd.Parameters("@abonentID").Value = issue.AbonentID
        cmd.Parameters("@typeID").Value = issue.TypeID
        cmd.Parameters("@startDate").Value = issue.StartDate
        cmd.ExecuteNonQuery()
        Return cmd.Parameters(0).Value
    End Function

    Public Function LoadIssuesForUser(UserID As String, ActiveOnly As Boolean) As List(Of Issue)
        LoadIssuesForUser = New List(Of Issue)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issueloadforuser", True)
        cmd.Parameters("@userId").Value = UserID
        cmd.Parameters("@active").Value = If(ActiveOnly, 1, 0)
        Using rs = cmd.ExecuteReader()
            While rs.Read()
                LoadIssuesForUser.Add(New Issue(rs))
            End While
        End Using
    End Function

    Public Function LoadIssues(Optional ActiveOnly As Boolean = True) As List(Of Issue)
        LoadIssues = New List(Of Issue)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issueload", True)
        cmd.Parameters("@active").Value = If(ActiveOnly, 1, 0)
        Using rs = cmd.ExecuteReader()
            While rs.Read()
                LoadIssues.Add(New Issue(rs))
            End While
        End Using
    End Function

    Public Function LoadIssuesForAbonent(AbonentID As Integer, Optional ActiveOnly As Boolean = True) As List(Of Issue)
        LoadIssuesForAbonent = New List(Of Issue)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issueloadforabonent", True)
        cmd.Parameters("@abonentID").Value = AbonentID
        cmd.Parameters("@active").Value = If(ActiveOnly, 1, 0)
        Using rs = cmd.ExecuteReader()
            While rs.Read()
                LoadIssuesForAbonent.Add(New Issue(rs))
            End While
        End Using
    End Function

    ''' <summary>
    ''' Has no active flag, unlike LoadIssuesForAbonent, so the selection rests wholly on its own
    ''' procedure.
    ''' </summary>
    Public Function LoadIssuesForAbonent_Archived(AbonentID As Integer) As List(Of Issue)
        LoadIssuesForAbonent_Archived = New List(Of Issue)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issueloadforabonent_archived", True)
        cmd.Parameters("@abonentID").Value = AbonentID
        Using rs = cmd.ExecuteReader()
            While rs.Read()
                LoadIssuesForAbonent_Archived.Add(New Issue(rs))
            End While
        End Using
    End Function

    ''' <summary>
    ''' Convenience overload that passes abonent.ID to the integer version. A Nothing abonent throws
    ''' NullReferenceException before any database call.
    ''' </summary>
    Public Function LoadIssuesForAbonent(abonent As Abonent, Optional ActiveOnly As Boolean = True) As List(Of Issue)
        Return LoadIssuesForAbonent(abonent.ID, ActiveOnly)
    End Function

    Public Function LoadIssuesByType(TypeID As Integer, Optional ActiveOnly As Boolean = True) As List(Of Issue)
        LoadIssuesByType = New List(Of Issue)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_issueloadbytype", True)
        cmd.Parameters("@abonentID").Value = TypeID
        cmd.Parameters("@active").Value = If(ActiveOnly, 1, 0)
        Using rs = cmd.ExecuteReader()
            While rs.Read()
                LoadIssuesByType.Add(New Issue(rs))
            End While
        End Using
    End Function

    ''' <summary>
    ''' Convenience overload delegating with type.ID, with the same null behaviour as the Abonent
    ''' overload above.
    ''' </summary>
    Public Function LoadIssuesByType(type As IssueType, Optional ActiveOnly As Boolean = True) As List(Of Issue)
        Return LoadIssuesByType(type.ID, ActiveOnly)
    End Function

#End Region

End Class

''' <summary>
''' Attachment metadata plus, optionally, its bytes. Whether the bytes are loaded depends on the
''' full flag given at construction; the parameterless constructor leaves it False.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class IssueAttachment
    Inherits EntityBase

    Public Property AttachmentName As String
    Public Property AttachmentType As String
    Public Property Attachment As Byte()
    Private Property Full As Boolean
    Public Property Readed As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Full is stored before Read runs because Read checks it. Swapping these two lines would
    ''' always skip the data column, since Full would still be False.
    ''' </summary>
    Public Sub New(rs As IDataRecord, full As Boolean)
        Me.Full = full
        Read(rs)
    End Sub

    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)
        AttachmentName = DataReader.GetStringValue(rs, "AttachmentName")
        AttachmentType = DataReader.GetStringValue(rs, "AttachmentType")
        If Full Then
            ' The data is taken by ordinal 3, not by name, so the procedure's result must keep the
            ' bytes in the fourth column.
            Attachment = rs.GetValue(3)
            ' Readed is only set when Full is True; otherwise it keeps its default of False.
            Readed = Not Attachment Is Nothing
        End If
    End Sub
End Class

''' <summary>
''' One message of an issue. AbonentID, AttachmentID and both read dates are nullable and are read
''' with the nullable helpers, so database NULLs become Nothing.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class IssueMessage
    Inherits EntityBase

    Public Property IssueID As Integer
    Public Property AbonentID As Integer?
    Public Property AttachmentID As Integer?
    Public Property UserID As String
    Public Property Message As String
    Public Property RecDate As Date
    Public Property AbonentReadDate As Date?
    Public Property UserReadDate As Date?

    Public Property AttachmentName As String
    Public Property AttachmentType As String

    Public Sub New()

    End Sub

    Public Sub New(rs As IDataRecord)
        Read(rs)
    End Sub

    ''' <summary>
    ''' Base fields are read first, then each column by name. AttachmentName and AttachmentType are
    ''' not filled here and stay Nothing unless set elsewhere.
    ''' </summary>
    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)
        IssueID = DataReader.GetInt32Value(rs, "IssueID")

        AbonentID = DataReader.GetNullableInt32(rs, "AbonentID")
        AttachmentID = DataReader.GetNullableInt32(rs, "AttachmentID")

        UserID = DataReader.GetStringValue(rs, "UserID")
        Message = DataReader.GetStringValue(rs, "Message")
        RecDate = DataReader.GetDate(rs, "RecDate")
        AbonentReadDate = DataReader.GetNullableDate(rs, "AbonentReadDate")
        UserReadDate = DataReader.GetNullableDate(rs, "UserReadDate")
    End Sub
End Class

''' <summary>
''' Issue category whose attachment settings are written by AddIssueType and SaveIssueType and read
''' back here.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class IssueType
    Inherits EntityBase

    Public Property Name As String
    Public Property Description As String
    Public Property UseAttachments As Boolean
    Public Property AttachmentSizeMB As Integer
    Public Property UserID As String

    Public Sub New()

    End Sub

    Public Sub New(rs As IDataRecord)
        Read(rs)
    End Sub

    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)
        Name = DataReader.GetStringValue(rs, "Name")
        Description = DataReader.GetStringValue(rs, "Description")
        ' Only the value 1 maps to True; 0 or any other number gives False, matching the 1/0
        ' encoding used when saving.
        UseAttachments = DataReader.GetInt32Value(rs, "UseAttachments") = 1
        AttachmentSizeMB = DataReader.GetInt32Value(rs, "AttachmentSizeMB")
        UserID = DataReader.GetStringValue(rs, "UserID")
    End Sub
End Class

''' <summary>
''' An issue row. The three count properties are not part of Read, so a freshly loaded Issue reports
''' 0 for each.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class Issue
    Inherits EntityBase

    Public Property AbonentID As Integer
    Public Property TypeID As Integer
    Public Property StartDate As Date
    Public Property EndDate As Date?
    Public Property Result As String
    Public Property Status As IssueStatusEnum
    Public Property MessagesCount As Integer
    Public Property AdminUnreadMessagesCount As Integer
    Public Property AbonentUnreadMessagesCount As Integer

    Public Sub New()

    End Sub

    Public Sub New(rs As IDataRecord)
        Read(rs)
    End Sub

    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)
        AbonentID = DataReader.GetInt32Value(rs, "AbonentID")
        TypeID = DataReader.GetInt32Value(rs, "TypeID")
        StartDate = DataReader.GetDate(rs, "StartDate")
        EndDate = DataReader.GetNullableDate(rs, "EndDate")
        Result = DataReader.GetStringValue(rs, "Result")
        ' The integer column is converted implicitly to IssueStatusEnum. A number outside the
        ' enum's members is still stored as is, because enum conversion does not check the range.
        Status = DataReader.GetInt32Value(rs, "Status")
    End Sub
End Class
