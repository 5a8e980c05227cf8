Imports System.IO
Imports System.Runtime.CompilerServices
Imports BrightIdeasSoftware

''' <summary>
''' One saved entry of a list's layout: a name and its configuration text, as ListViewState
''' writes and reads them.
''' </summary>
<Serializable()>
Public Class ColumnState
    Public Property Name As String
    Public Property Configuration As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal Name As String, ByVal Configuration As String)
        Me.Name = Name
        Me.Configuration = Configuration
    End Sub
End Class

''' <summary>
''' Writes the shown columns and rows of a list as a plain HTML 3.2 table.
''' </summary>
Public Class Html32XmlExport
    Public Sub Export(ByVal ListView1 As ObjectListView, ByVal Path As String)
        Using s As New StreamWriter(Path, False, System.Text.Encoding.UTF8)
            s.WriteLine("<!DOCTYPE HTML PUBLIC ""-//W3C//DTD HTML 3.2 Final//EN"">")
            s.WriteLine("<HTML><HEAD><META HTTP-EQUIV=""Content-Type"" CONTENT=""text/html; charset=utf-8""><TITLE>export</TITLE></HEAD><BODY>")
            s.WriteLine("<TABLE BORDER=1 CELLSPACING=0 CELLPADDING=2>")
            s.Write("<TR>")
            For Each clm As OLVColumn In ListView1.ColumnsInDisplayOrder
                s.Write("<TH>{0}</TH>", Net.WebUtility.HtmlEncode(clm.Text))
            Next
            s.WriteLine("</TR>")
            For i As Integer = 0 To ListView1.Items.Count - 1
                Dim oItem As ListViewItem = ListView1.Items(i)
                s.Write("<TR>")
                For Each clm As OLVColumn In ListView1.ColumnsInDisplayOrder
                    Dim text As String = If(clm.Index < oItem.SubItems.Count, oItem.SubItems(clm.Index).Text, String.Empty)
                    s.Write("<TD>{0}</TD>", Net.WebUtility.HtmlEncode(text))
                Next
                s.WriteLine("</TR>")
            Next
            s.WriteLine("</TABLE></BODY></HTML>")
        End Using
    End Sub
End Class

''' <summary>
''' Writes a caught exception to the shared log.
''' </summary>
Public Module ExceptionLogExtension
    <Extension()>
    Public Sub Log(ByVal ex As Exception, ByVal Location As String)
        Global.Logger.Error(String.Format("{0}{1}", If(Location Is Nothing, String.Empty, Location & ": "), ex.ToString()))
    End Sub
End Module
