Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.DataSources
Imports QuataRo.Shared.Extensions

''' <summary>
''' Reads the Lync session table from the SQL Server stand-in (stubs/SqlServer), which answers the
''' rows in the order they were written.
''' </summary>
Public Class MsLyncTests

    ''' <summary>
    ''' The rows are written newest first. A source that kept the date of the last row it read would
    ''' store 10:00, but the next scan must start from the latest date, 11:00.
    ''' </summary>
    <Fact>
    Public Sub MsLync_NextScanStartsAfterTheLatestRowSent()
        Using server As New SqlServerStandIn()
            Using con As New SqlConnection(server.ConnectionString)
                con.Open()
                ' One INSERT writes the 11:00 row before the 10:00 row, and the test server
                ' returns rows in the order they were written.
                Using cmd As New SqlCommand("INSERT INTO SessionDetails (SessionIdTime, FromUser, ToUser) VALUES (@d2, @f2, @t2), (@d1, @f1, @t1)", con)
                    cmd.Parameters.AddWithValue("@d2", New Date(2024, 5, 1, 11, 0, 0))
                    cmd.Parameters.AddWithValue("@f2", "101")
                    cmd.Parameters.AddWithValue("@t2", "201")
                    cmd.Parameters.AddWithValue("@d1", New Date(2024, 5, 1, 10, 0, 0))
                    cmd.Parameters.AddWithValue("@f1", "100")
                    cmd.Parameters.AddWithValue("@t1", "200")
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Dim source As New MsLync With {._isTest = True}
            ' A LastDate of midnight puts both rows after the starting point, so both must be
            ' sent.
            source.Configuration = New MsLyncSettings With {.ConnectionString = server.ConnectionString, .LastDate = New Date(2024, 5, 1)}.ToString()
            Dim chunks As New BlockingCollection(Of String)
            Dim saved As New BlockingCollection(Of Boolean)
            ' Each ReceiveData chunk is decoded as UTF-8 and collected. SaveConfiguration marks
            ' the end of a scan.
            AddHandler source.ReceiveData, Sub(s, e) chunks.Add(Encoding.UTF8.GetString(e.Data))
            AddHandler source.SaveConfiguration, Sub(s, e) saved.Add(True)
            Try
                source.Open()
                ' Waits up to 15 seconds for the first save. The chunks collected by then are the
                ' output of that scan.
                Assert.True(saved.TryTake(Nothing, 15000), "the scan did not finish")
                Dim text = String.Concat(chunks)
                ' Cells are quoted and separated by commas, so the from and to users of one row
                ' appear side by side.
                Assert.Contains("""100"",""200""", text)
                Assert.Contains("""101"",""201""", text)
                ' The rows came out of order; the next scan starts after the latest of them.
                Assert.Equal(New Date(2024, 5, 1, 11, 0, 0), New MsLyncSettings().FromXml(source.Configuration).LastDate)
            Finally
                ' Close runs even when an assertion fails, so the source is stopped before the
                ' server is disposed.
                source.Close()
            End Try
        End Using
    End Sub
End Class
