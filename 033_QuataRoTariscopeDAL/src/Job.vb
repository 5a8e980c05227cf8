' Holds the full configuration and run state of one scheduled job, loaded from a data record. The
' Read override first lets the base class read its own columns, then maps each named column onto a
' property. FileMask and FileType are views over the single Filename string, split at its last
' dot. Setting either one rebuilds Filename and keeps the other half unchanged.
Imports System.Reflection
Imports QuataRo.Shared.Components.DAL

<Obfuscation(Exclude:=True)>
Public Class Job
    Inherits EntityBase
    ''' <summary>
    ''' These initializers run for both constructors. Read overwrites every initialized property
    ''' from the record, so the defaults only matter for a Job built without a record.
    ''' </summary>
    Public Property Name As String = String.Empty
    Public Property Description As String = String.Empty
    Public Property IsActive As Boolean
    Public Property NextDate As DateTime? = Nothing
    Public Property Period As JobPeriodEnum
    Public Property PeriodEvery As Integer
    Public Property Action As ActionTypeEnum

    Public Property FilterName As String = String.Empty
    Public Property FilterText As String = String.Empty
    Public Property ReportName As String = String.Empty
    Public Property FilePath As String = "%MyDocuments%\Tariscope\"
    Public Property Filename As String = String.Empty
    Public Property SeparateAbonents As Boolean
    Public Property AbonentsListSQL As String = "SELECT ID FROM dbo.ab_mc_abonents WHERE GetDate() BETWEEN ConnectDate AND DisconnectDate"
    Public Property AbonentListType As AbonentListEnum
    Public Property AbonentsListAlternative As String = String.Empty

    Public Property SendMail As Boolean = False
    Public Property Email As String = String.Empty
    Public Property Subject As String = String.Empty

    Public Property Status As JobStatusEnum
    Public Property LastDate As DateTime? = Nothing
    Public Property LastResult As String = String.Empty
    Public Property ProfileName As String = String.Empty
    Public Property UniqueID As Guid

    Public Property UploadDocument As Boolean
    Public Property Variables As String
    Public Property DocumentVisibility As Integer
    Public Property LinkedAbonentId As Integer
    Public Property IsLastSuccess As Integer
    Public Property ChainType As ChainTypeEnum
    Public Property Tasks As String
    Public Property RerunAttempt As Integer
    Public Property NewsletterText As String
    ''' <summary>
    ''' Returns the text from the last dot onward, dot included. For example, "calls.2.xlsx" gives
    ''' ".xlsx", and a name with no dot gives an empty string.
    ''' </summary>
    Private Function GetExtension(Filename As String) As String
        Dim i = Filename.LastIndexOf(".")
        Return If(i = -1, String.Empty, Filename.Substring(i))
    End Function

    ''' <summary>
    ''' Returns the text before the last dot, or the whole name when there is no dot. For example,
    ''' "calls.xlsx" gives "calls".
    ''' </summary>
    Private Function GetFileMaskWithoutExtension(FileName As String) As String
        Dim i = FileName.LastIndexOf(".")
        Return If(i = -1, FileName, FileName.Substring(0, i))
    End Function

    ''' <summary>
    ''' Replaces only the part before the extension. With Filename "old.pdf", setting "new" makes
    ''' Filename "new.pdf", and reading returns "new".
    ''' </summary>
    Public Property FileMask() As String
        Set(ByVal value As String)
            Filename = value & GetExtension(Filename)
        End Set
        Get
            Return GetFileMaskWithoutExtension(Filename)
        End Get
    End Property

    ''' <summary>
    ''' Replaces only the extension and adds no dot, so the value must bring its own. With Filename
    ''' "report.pdf", setting ".xlsx" gives "report.xlsx", while setting "xlsx" gives "reportxlsx".
    ''' </summary>
    Public Property FileType() As String
        Set(ByVal value As String)
            Filename = GetFileMaskWithoutExtension(Filename) & value
        End Set
        Get
            Return GetExtension(Filename)
        End Get
    End Property


    Public Sub New()
    End Sub

    ''' <summary>
    ''' Reads the record's current row, so the caller must already have advanced the reader onto a
    ''' row.
    ''' </summary>
    Public Sub New(rs As IDataRecord)
        Read(rs)
    End Sub


    Friend Overrides Sub Read(rs As IDataRecord)
        ' The base fields are filled first, then this type's columns. A subclass override that
        ' skipped this call would leave the base fields unset.
        MyBase.Read(rs)

        IsActive = GetNullableBoolean(rs, "IsActive")
        Name = GetStringValue(rs, "Name")
        Description = GetStringValue(rs, "Description")
        NextDate = GetNullableDate(rs, "NextDate")
        ' The integer column values go straight into the enum-typed properties. Each stored number
        ' therefore maps to the enum member with the same value.
        Period = GetInt32Value(rs, "Period")
        PeriodEvery = GetInt32Value(rs, "PeriodEvery")
        Action = GetInt32Value(rs, "Action")

        FilterName = GetStringValue(rs, "FilterName")
        FilterText = GetStringValue(rs, "FilterText")
        ReportName = GetStringValue(rs, "ReportName")
        FilePath = GetStringValue(rs, "FilePath")
        Filename = GetStringValue(rs, "Filename")
        SeparateAbonents = GetBooleanValue(rs, "SeparateAbonents")
        AbonentsListSQL = GetStringValue(rs, "AbonentsListSQL")
        SendMail = GetBooleanValue(rs, "SendMail")
        Email = GetStringValue(rs, "Email")
        Subject = GetStringValue(rs, "Subject")
        Status = GetInt32Value(rs, "Status")
        LastDate = GetNullableDate(rs, "LastDate")

        LastResult = GetStringValue(rs, "LastResult")
        ProfileName = GetStringValue(rs, "ProfileName")

        ' UniqueID is read directly rather than through a helper. A Nothing or DBNull value falls
        ' back to a default Guid; otherwise the column value is converted to Guid.
        Dim coll = rs("UniqueID")
        UniqueID = If(coll Is Nothing OrElse IsDBNull(coll), New Guid, coll)

        UploadDocument = GetBooleanValue(rs, "UploadDocument")
        Variables = GetStringValue(rs, "Variables")
        DocumentVisibility = GetInt32Value(rs, "DocumentVisibility")
        LinkedAbonentId = GetInt32Value(rs, "LinkedAbonentId")
        IsLastSuccess = GetInt32Value(rs, "IsLastSuccess")
        RerunAttempt = GetInt32Value(rs, "RerunAttempt")
        Tasks = GetStringValue(rs, "Tasks")
        ChainType = GetInt32Value(rs, "ChainType")
        NewsletterText = GetStringValue(rs, "NewsletterText")


        AbonentListType = GetInt32Value(rs, "AbonentListType")
        AbonentsListAlternative = GetStringValue(rs, "AbonentsListAlternative")
    End Sub

    ''' <summary>
    ''' Returns the job name, so lists and combo boxes that call ToString show the job by name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
