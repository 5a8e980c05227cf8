Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Fills a LinkLabel from a text that marks its links as &lt;a href="target"&gt;caption&lt;/a&gt;:
''' the captions become links whose LinkData is the target, e.g. "lnk://ShowLog".
''' </summary>
Public Class LinkTextBuilder
    Private Shared ReadOnly LinkPattern As New Regex("<a\s+href\s*=\s*""(?<target>[^""]*)""\s*>(?<caption>.*?)</a>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    Public Shared Sub SetLinkText(ByVal Label As LinkLabel, ByVal Text As String)
        Dim plain As New StringBuilder()
        Dim links As New List(Of LinkLabel.Link)
        Dim last As Integer = 0
        For Each m As Match In LinkPattern.Matches(If(Text, String.Empty))
            plain.Append(Text, last, m.Index - last)
            Dim caption As String = m.Groups("caption").Value
            links.Add(New LinkLabel.Link(plain.Length, caption.Length, m.Groups("target").Value))
            plain.Append(caption)
            last = m.Index + m.Length
        Next
        If Text IsNot Nothing Then plain.Append(Text, last, Text.Length - last)
        Label.Text = plain.ToString()
        Label.Links.Clear()
        For Each l As LinkLabel.Link In links
            Label.Links.Add(l)
        Next
    End Sub
End Class
