''' <summary>
''' Wraps a list with a Changed flag that callers set and read, plus a ToString that joins the items
''' with ", " and caches the text. An empty list gives an empty string that is rebuilt on each call,
''' while later edits to a non-empty list are not reflected.
''' </summary>
Public Class VisualizationList(Of T)

    Public ReadOnly Items As List(Of T)

    Sub New(ByVal Items As List(Of T))
        Me.Items = Items
    End Sub

    Private _Changed As Boolean
    Public Property Changed() As Boolean
        Get
            Return _Changed
        End Get
        Set(ByVal value As Boolean)
            _Changed = value
        End Set
    End Property

    Private ToStringValue As String
    Public Overrides Function ToString() As String
        If String.IsNullOrEmpty(ToStringValue) Then
            Dim sb As New Text.StringBuilder
            For Each itm In Items
                sb.Append(itm.ToString & ", ")
            Next
            If sb.Length > 0 Then sb.Length -= 2
            ToStringValue = sb.ToString
        End If
        Return ToStringValue
    End Function
End Class
