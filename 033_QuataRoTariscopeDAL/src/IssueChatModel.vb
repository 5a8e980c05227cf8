' A plain data holder for one issue and its message list. The constructor gives every field a
' visible placeholder, so a new instance never holds Nothing for its texts or its list.
Imports System.Reflection

<Obfuscation(Exclude:=True)>
Public Class IssueChatModel
    Public Property IssueID As Integer
    Public Property AbonentID As Integer
    Public Property IssueTypeName As String
    Public Property IssueStatus As String
    Public Property IssueStartDate As String
    Public Property IssueEndDate As String
    Public Property IsClosed As Boolean
    Public Property ClosedMessage As String
    Public Property ClosedReason As String
    Public Property WithAttachment As Boolean
    Public Property AttachmentSize As Integer
    Public Property LastMessageID As Integer?
    Public Property Messages As List(Of IssueMessage)


    ''' <summary>
    ''' Ids start at -1 and texts at "NaN", so callers can tell an unfilled model from a loaded one.
    ''' Messages starts as an empty list, so adding to it or counting it needs no null check.
    ''' </summary>
    Sub New()
        IssueID = -1
        AbonentID = -1
        IssueTypeName = "NaN"
        IssueStatus = "NaN"
        IssueStartDate = "NaN"
        IssueEndDate = "NaN"
        ClosedMessage = "NaN"
        ClosedReason = "NaN"
        IsClosed = False
        WithAttachment = False
        AttachmentSize = 0
        ' An empty nullable means no last message is known. This differs from any real id,
        ' including -1.
        LastMessageID = New Integer?()
        Messages = New List(Of IssueMessage)
    End Sub

End Class
