' Work order entity filled from a data record by Read, with property defaults for orders built in
' code. GetDeadLine works out an effective deadline from the stored deadline or from the start
' time plus the expected duration, and IsExpired compares that against the current local time.
Imports System.Data
Imports QuataRo.Shared.Components.DAL.DataReader
<Reflection.Obfuscation(Exclude:=True)>
Public Class WorkOrder
    Inherits EntityBase

    Public Property State As OrderStateEnum = OrderStateEnum.NewOrder
    Public Property Title As String = String.Empty
    Public Property Code As String = String.Empty

    Public Property Description As String = String.Empty
    Public Property ResponsiblePersonId As String = String.Empty
    Public Property OrderIssuerId As String = String.Empty

    Public Property RecDate As Date
    Public Property StartWork As Date?
    Public Property EndWork As Date?
    Public Property Deadline As Date?

    ''' <summary>
    ''' Duration in hours, because GetDeadLine adds it with AddHours; it defaults to 4.
    ''' </summary>
    Public Property ExpectedTime As Double = 4
    Public Property NotifyResponsiblePerson As Boolean = True
    Public Property NotifyIssuer As Boolean = True
    Public Property EndComment As String = String.Empty
    Public Property EndActionType As OrderEndActionEnum = OrderEndActionEnum.Empty
    Public Property EndActionScenario As String = String.Empty
    Public Property IsPrefub As Boolean = False

    Public Sub New()
    End Sub
    Public Sub New(rs As IDataRecord)
        Read(rs)
    End Sub

    ''' <summary>
    ''' Base fields are read first, then each column by name. Integer columns become enum values,
    ''' and flag columns count as True when they hold any nonzero value.
    ''' </summary>
    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)
        Me.State = GetInt32Value(rs, "State")
        Me.Title = GetStringValue(rs, "Title")
        Me.Code = GetStringValue(rs, "Code")
        Me.Description = GetStringValue(rs, "Description")
        Me.ResponsiblePersonId = GetStringValue(rs, "ResponsiblePersonId")
        Me.OrderIssuerId = GetStringValue(rs, "OrderIssuerId")

        Me.RecDate = GetDate(rs, "RecDate")
        Me.Deadline = GetNullableDate(rs, "Deadline")
        Me.StartWork = GetNullableDate(rs, "StartWork")
        Me.EndWork = GetNullableDate(rs, "EndWork")
        Me.ExpectedTime = GetDoubleValue(rs, "ExpectedTime")
        Me.NotifyResponsiblePerson = GetInt32Value(rs, "NotifyResponsiblePerson") <> 0
        Me.EndComment = GetStringValue(rs, "EndComment")
        Me.EndActionScenario = GetStringValue(rs, "EndActionScenario")
        Me.EndActionType = GetInt32Value(rs, "EndActionType")
        Me.IsPrefub = GetInt32Value(rs, "IsPrefub") <> 0
        Me.NotifyIssuer = GetInt32Value(rs, "NotifyIssuer") <> 0
    End Sub

    ''' <summary>
    ''' An explicit Deadline wins. Otherwise, StartWork 09:00 with ExpectedTime 4 gives 13:00; with
    ''' neither set, the result is Nothing.
    ''' </summary>
    Public Function GetDeadLine() As Date?
        If Me.Deadline.HasValue Then
            Return Me.Deadline.Value
        ElseIf Me.StartWork.HasValue Then
            Return Me.StartWork.Value.AddHours(ExpectedTime)
        End If
        Return Nothing
    End Function

    Public Function IsExpired() As Boolean
        Dim dl = GetDeadLine()
        ' An order with no computable deadline is never expired.
        Return dl.HasValue AndAlso (Date.Now > dl.Value)
    End Function
End Class
