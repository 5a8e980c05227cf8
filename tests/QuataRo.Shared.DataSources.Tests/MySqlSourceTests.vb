Imports System.Collections.Concurrent
Imports System.Text
Imports MySql.Data.MySqlClient
Imports QuataRo.Shared.DataSources
Imports QuataRo.Shared.Extensions

''' <summary>
''' Needs a MariaDB/MySQL server with database dstest and user dstest/dstest (see the README). The
''' connection string can be replaced with DATASOURCES_MYSQL. Outside CI the test returns early
''' when no server answers; under CI (CI=true) it fails instead.
''' </summary>
Public Class MySqlSourceTests

    Private Shared ReadOnly ConnectionString As String =
        If(Environment.GetEnvironmentVariable("DATASOURCES_MYSQL"), "server=127.0.0.1;user id=dstest;password=dstest;database=dstest")

    <Fact>
    Public Sub MySqlSource_ReadsRowsAfterTheLastEndTime()
        Dim table = "cdr_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Try
            Using con As New MySqlConnection(ConnectionString)
                con.Open()
                Using cmd As New MySqlCommand($"CREATE TABLE {table} (calldate DATETIME, src VARCHAR(20), dst VARCHAR(20), duration INT)", con)
                    cmd.ExecuteNonQuery()
                End Using
                Using cmd As New MySqlCommand($"INSERT INTO {table} VALUES (@d1, '100', '200', 30), (@d2, '101', '201', 60), (@d0, '102', '202', 10)", con)
                    cmd.Parameters.AddWithValue("@d1", New Date(2024, 5, 1, 10, 0, 0))
                    cmd.Parameters.AddWithValue("@d2", New Date(2024, 5, 1, 11, 0, 0))
                    cmd.Parameters.AddWithValue("@d0", New Date(2024, 5, 1, 9, 0, 0))
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As MySqlException When Environment.GetEnvironmentVariable("CI") <> "true"
            Return ' no database server on this machine
        End Try

        ' The call that ended at 09:00:10 is before LastID and must not be sent.
        Dim source As New MySqlClientSource With {
            .Configuration = New MySqlClientSourceSettings With {
                .ConnectionString = ConnectionString, .TableName = table, .DateFieldName = "calldate",
                .LastID = New Date(2024, 5, 1, 9, 30, 0), .LastDate = New Date(2024, 5, 1)}.ToString()
        }
        Dim chunks As New BlockingCollection(Of String)
        Dim saved As New BlockingCollection(Of Boolean)
        AddHandler source.ReceiveData, Sub(s, e) chunks.Add(Encoding.UTF8.GetString(e.Data))
        AddHandler source.SaveConfiguration, Sub(s, e) saved.Add(True)
        Try
            source.Open()
            Assert.True(saved.TryTake(Nothing, 15000), "the scan did not finish")
            Dim text = String.Concat(chunks)
            Assert.StartsWith("#""calldate"",""src"",""dst"",""duration""" & vbCrLf, text)
            Assert.Contains("""100"",""200"",""30""", text)
            Assert.Contains("""101"",""201"",""60""", text)
            Assert.DoesNotContain("""102""", text)
            ' The next scan starts after the end of the last call sent.
            Dim settings = New MySqlClientSourceSettings().FromXml(source.Configuration)
            Assert.Equal(New Date(2024, 5, 1, 11, 1, 0), settings.LastID)
        Finally
            source.Close()
            Using con As New MySqlConnection(ConnectionString)
                con.Open()
                Using cmd As New MySqlCommand($"DROP TABLE {table}", con)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Try
    End Sub
End Class
