' Runs the job stored procedures over a connection the caller supplies. Each method builds a
' command with MSSQL.NewCommand, fills its parameters by name, and executes it. Results come back
' in one of two ways: rows are turned into Job objects through the Job record constructor, and
' scalar outcomes are read from the command's first parameter after execution. Parameters are
' looked up rather than added, so the command returned by NewCommand must already carry every name
' used here.
Imports Microsoft.Data.SqlClient
Imports QuataRo

Public Class Jobs
    ''' <summary>
    ''' Owned by the caller. This class never opens, closes or disposes it.
    ''' </summary>
    Private cn As SqlConnection

    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub

    Public Function Details() As List(Of Job)
        Dim ris As New List(Of Job)
        Using r = MSSQL.NewCommand(cn, "ab_mc_jobdetails", True).ExecuteReader
            While r.Read
                ris.Add(New Job(r))
            End While
        End Using
        Return ris
    End Function

    ''' <summary>
    ''' Only the first returned row is used; any further rows are ignored. When no row comes back,
    ''' the result is Nothing.
    ''' </summary>
    Public Function Details(id As Integer) As Job
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_jobdetails", True)
        cmd.Parameters("@id").Value = id
        Using r = cmd.ExecuteReader
            If r.Read Then
                Return New Job(r)
            End If
        End Using
        Return Nothing
    End Function

    Public Function Add(Name As String) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_jobadd", True)
        cmd.Parameters("@name").Value = Name
        cmd.ExecuteNonQuery()
        ' After execution, the first parameter holds the procedure's result, which is converted to
        ' Integer on return.
        Return cmd.Parameters(0).Value
    End Function

    Public Function Delete(item As Job) As Boolean
        ' Delegates by ID, so item must not be Nothing.
        Return Delete(item.ID)
    End Function

    Public Function Delete(id As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_jobdelete", True)
        cmd.Parameters("@id").Value = id
        cmd.ExecuteNonQuery()
        ' True only when the first parameter ends up greater than zero. Zero or a negative value
        ' gives False.
        Return CInt(cmd.Parameters(0).Value) > 0
    End Function

    ''' <summary>
    ''' Copies every persisted property into its matching parameter and returns the first parameter
    ''' after execution. The read-only run state is not sent: Status, LastDate, LastResult, UniqueID
    ''' and IsLastSuccess.
    ''' </summary>
    Public Function Save(itm As Job) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_jobsave", True)
        cmd.Parameters("@id").Value = itm.ID
        cmd.Parameters("@name").Value = itm.Name
        cmd.Parameters("@description").Value = itm.Description
        cmd.Parameters("@isactive").Value = itm.IsActive
        With cmd
            ' A NextDate with no value is sent as DBNull, so the stored date becomes NULL rather
            ' than a default date.
            .Parameters("@nextdate").Value = If(itm.NextDate, DBNull.Value)
            .Parameters("@period").Value = itm.Period
            .Parameters("@periodevery").Value = itm.PeriodEvery
            .Parameters("@action").Value = itm.Action
            .Parameters("@filtername").Value = itm.FilterName
            .Parameters("@filtertext").Value = itm.FilterText
            .Parameters("@reportname").Value = itm.ReportName
            .Parameters("@filepath").Value = itm.FilePath
            .Parameters("@filename").Value = itm.Filename
            .Parameters("@separateabonents").Value = itm.SeparateAbonents
            .Parameters("@abonentslistsql").Value = itm.AbonentsListSQL
            .Parameters("@sendmail").Value = itm.SendMail
            .Parameters("@email").Value = itm.Email
            .Parameters("@subject").Value = itm.Subject
            .Parameters("@profilename").Value = itm.ProfileName
            .Parameters("@uploaddocument").Value = itm.UploadDocument
            .Parameters("@variables").Value = itm.Variables
            .Parameters("@documentvisibility").Value = itm.DocumentVisibility
            .Parameters("@linkedabonentid").Value = itm.LinkedAbonentId
            .Parameters("@chaintype").Value = itm.ChainType
            .Parameters("@tasks").Value = itm.Tasks
            .Parameters("@rerunattempt").Value = itm.RerunAttempt
            .Parameters("@newsletter").Value = itm.NewsletterText
            .Parameters("@abonentlisttype").Value = itm.AbonentListType
            .Parameters("@abonentlistalter").Value = itm.AbonentsListAlternative
        End With
        cmd.ExecuteNonQuery()
        Return cmd.Parameters(0).Value
    End Function

    ''' <summary>
    ''' Always returns True when no exception occurs. A failure shows up only as an exception from
    ''' ExecuteNonQuery.
    ''' </summary>
    Public Function SetActive(id As Integer, IsActive As Boolean) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_jobsetactive", True)
        cmd.Parameters("@id").Value = id
        cmd.Parameters("@isactive").Value = IsActive
        cmd.ExecuteNonQuery()
        Return True
    End Function

    Public Function SetStatus(id As Integer, Status As JobStatusEnum, LastDate As DateTime, LastResult As String, IsSuccess As Boolean, Optional IsActive As Boolean? = Nothing, Optional NextDate As DateTime? = Nothing) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_jobsetstatus", True)
        ' The success flag is sent as 1 or 0 instead of a Boolean.
        Dim IsSuc = 0
        If IsSuccess Then IsSuc = 1

        With cmd
            .Parameters("@id").Value = id
            .Parameters("@status").Value = Status
            .Parameters("@lastdate").Value = LastDate
            .Parameters("@lastresult").Value = LastResult
            .Parameters("@issuccess").Value = IsSuc
            ' The optional values are assigned only when they are given. Otherwise these
            ' parameters keep whatever value the command started with.
            If IsActive.HasValue Then .Parameters("@isactive").Value = IsActive.Value
            If NextDate.HasValue Then .Parameters("@nextdate").Value = NextDate.Value
        End With
        cmd.ExecuteNonQuery()
        Return True
    End Function

    Public Function SetStatus(id As Integer, Status As JobStatusEnum, LastDate As DateTime, LastResult As String, Optional IsActive As Boolean? = Nothing, Optional NextDate As DateTime? = Nothing) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_jobsetstatus", True)

        With cmd
            .Parameters("@id").Value = id
            .Parameters("@status").Value = Status
            .Parameters("@lastdate").Value = LastDate
            .Parameters("@lastresult").Value = LastResult
            If IsActive.HasValue Then .Parameters("@isactive").Value = IsActive.Value
            If NextDate.HasValue Then .Parameters("@nextdate").Value = NextDate.Value
        End With
        cmd.ExecuteNonQuery()
        Return True
    End Function

    ''' <summary>
    ''' Built like the parameterless Details, but it reads rows from the ab_mc_jobcurrent procedure
    ''' instead.
    ''' </summary>
    Public Function GetQueuedJobs() As List(Of Job)
        Dim ris As New List(Of Job)

        Using r = MSSQL.NewCommand(cn, "ab_mc_jobcurrent", True).ExecuteReader
            While r.Read
                ris.Add(New Job(r))
            End While
        End Using
        Return ris
    End Function

    Public Function StartProcessing(ID As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_jobstart", True)
        cmd.Parameters("@id").Value = ID
        cmd.ExecuteNonQuery()

        ' True for any non-zero first parameter after execution. For example, 1 or -1 gives True,
        ' and 0 gives False.
        Return CInt(cmd.Parameters(0).Value) <> 0
    End Function


    ''' <summary>
    ''' Returns a new wrapper on each call and shares the given connection rather than copying it.
    ''' </summary>
    Public Shared Function Instance(cn As SqlConnection) As Jobs
        Return New Jobs(cn)
    End Function
End Class
