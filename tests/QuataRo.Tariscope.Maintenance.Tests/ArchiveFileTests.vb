Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports LumenWorks.Framework.IO.Csv
Imports QuataRo.Shared.Archive
Imports QuataRo.Shared.Archive.Enums
Imports QuataRo.Shared.Csv
Imports QuataRo.Tariscope.Maintenance

Public Class ArchiveFileTests

    ''' <summary>
    ''' The path of DataArchive (CSVWriter into calls.csv, packed as TAR) and of DataRestore
    ''' (unpacked, read with CsvReader by header), without the database.
    ''' </summary>
    <Fact>
    Public Sub CallRowsSurviveTheArchiveFileAndComeBackByHeader()
        Dim calls As New DataTable()
        calls.Columns.Add("ID", GetType(Integer))
        calls.Columns.Add("PBXID", GetType(Integer))
        calls.Columns.Add("CallDateTime", GetType(Date))
        calls.Columns.Add("Dialnumber", GetType(String))
        calls.Columns.Add("Cost", GetType(Decimal))
        calls.Columns.Add("Description", GetType(String))
        calls.Rows.Add(1, 3, New Date(2024, 5, 6, 7, 8, 9), "0442345678", 1.25D, "plain")
        calls.Rows.Add(2, 3, New Date(2024, 5, 6, 10, 0, 0), "+380 44, ext 12", 0D, "says ""hi""" & vbCrLf & "twice")
        calls.Rows.Add(3, 4, DBNull.Value, "", DBNull.Value, "")

        Dim work = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim folder = Path.Combine(work, "in")
        Dim restored = Path.Combine(work, "out")
        Directory.CreateDirectory(folder)
        Directory.CreateDirectory(restored)
        Dim archive = Path.Combine(work, "calls.tar")
        Try
            Dim writer As New CSVWriter()
            Using csvfile = File.CreateText(Path.Combine(folder, "calls.csv"))
                writer.Stream = csvfile
                Using reader = calls.CreateDataReader()
                    writer.Write(reader)
                End Using
            End Using
            Using packer = PackerFactory.GetPacker(ArchiveType.TAR)
                packer.PackFolder(folder, archive)
            End Using
            Using unpacker = UnpackerFactory.GetUnpacker(ArchiveType.TariscopeArch)
                unpacker.Unpack(archive, restored)
            End Using

            Using stream As New StreamReader(Path.Combine(restored, "calls.csv"))
                Using csv As New CsvReader(stream, True)
                    Assert.Equal({"ID", "PBXID", "CallDateTime", "Dialnumber", "Cost", "Description"}, csv.GetFieldHeaders())
                    For Each row As DataRow In calls.Rows
                        Assert.True(csv.ReadNextRecord())
                        Assert.Equal(6, csv.FieldCount)
                        Assert.Equal(CInt(row("ID")), CInt(csv(0)))
                        If row.IsNull("CallDateTime") Then
                            Assert.Equal("", csv(2))
                        Else
                            ' DataRestore parses dates with CDate in the current culture, as they were written.
                            Assert.Equal(CDate(row("CallDateTime")), CDate(csv(2)))
                        End If
                        Assert.Equal(row("Dialnumber").ToString(), csv(3))
                        Assert.Equal(If(row.IsNull("Cost"), "", CDec(row("Cost")).ToString(CultureInfo.CurrentCulture)), csv(4))
                        Assert.Equal(row("Description").ToString(), csv(5))
                    Next
                    Assert.False(csv.ReadNextRecord())
                    Assert.Equal(2L, csv.CurrentRecordIndex)
                End Using
            End Using
        Finally
            Directory.Delete(work, True)
        End Try
    End Sub

    <Fact>
    Public Sub ArchiveReportsFailureWhenTheDatabaseCannotBeOpened()
        Dim job As New DataArchive() With {
            .ConnectionString = "this is not a connection string",
            .FilterText = "1 = 1",
            .Filename = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".tar")}
        Dim completed As Boolean? = Nothing
        AddHandler job.Complete, Sub(ok, message) completed = ok

        Assert.False(job.Start())
        Assert.False(completed)
        Assert.NotEmpty(job.ErrorMessage)
        Assert.False(File.Exists(job.Filename))
    End Sub
End Class
