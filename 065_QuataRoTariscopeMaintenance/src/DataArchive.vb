Imports QuataRo.Shared.Csv
Imports QuataRo.Shared.Archive
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Archive.Enums
Imports QuataRo.Shared.Archive.Interfaces
Imports System.IO

''' <summary>
''' Exports the Calls and IPv4Traffic rows that match FilterText to two CSV files in a temporary
''' folder, then packs that folder into a TAR archive at Filename, reporting through the
''' StatusChange, Progress and Complete events.
''' </summary>
Public Class DataArchive
    Public Event Complete(IsSuccessfull As Boolean, Message As String)
    Public Event Progress(TotalRecords As Integer, Complete As Integer)
    Public Event StatusChange(Message As String)


    ''' <summary>
    ''' ConnectionString, FilterText and Filename must be set before Start, because Start reads all
    ''' three and none of them has a default.
    ''' </summary>
    Public Property ConnectionString As String
    Public Property FilterText As String
    Public Property Filename As String
    ''' <summary>
    ''' Stays empty unless Start catches an exception, which fills it with the full exception text,
    ''' including the stack trace.
    ''' </summary>
    Public Property ErrorMessage As String = ""

    Public Function Start() As Boolean
        RaiseEvent StatusChange(My.Resources.Info.ArchiveReadingFromDatabase)
        Dim IsError = False

        ' The XML literal serves as a multi-line string: its Value holds the query text, and
        ' FilterText is inserted at {0} as the WHERE condition.
        Dim SqlCmdCalls As XElement = <a>
                          SELECT * FROM Calls WHERE {0}
                    </a>
        Dim SqlCmdIPV4Traffic As XElement = <a>
                             SELECT * FROM IPv4Traffic WHERE {0}
                    </a>
        Dim TempFolder As String = Nothing
        Try
            ' GetTempFileName creates an empty file with a unique name; that file is deleted so a
            ' directory can take the same name as the working folder.
            TempFolder = Path.GetTempFileName()
            If File.Exists(TempFolder) Then File.Delete(TempFolder)
            If Not Directory.Exists(TempFolder) Then Directory.CreateDirectory(TempFolder)

            Using Sql As New SqlConnection(ConnectionString)
                Sql.Open()
                Dim CsvWrite As New CSV.CSVWriter
                AddHandler CsvWrite.Progress, AddressOf csvWrite_Progress

                'Calls File 
                Dim CmdSql As New SqlCommand(String.Format(SqlCmdCalls.Value, FilterText), Sql)
                ' A timeout of 0 lets the query run with no time limit, so large exports are not
                ' cut off.
                CmdSql.CommandTimeout = 0
                Dim AsyncResult = CmdSql.BeginExecuteReader()
                ' The loop polls every 100 ms and blocks the calling thread until the reader is
                ' ready, so Start returns only when the whole export has finished.
                While Not AsyncResult.IsCompleted
                    Threading.Thread.Sleep(100)
                End While

                Using csvfile = System.IO.File.CreateText(Path.Combine(TempFolder, "calls.csv"))
                    ' The same writer is reused for both files, and its Stream is pointed at each
                    ' new file before writing.
                    CsvWrite.Stream = csvfile
                    RaiseEvent StatusChange(My.Resources.Info.ArchiveWritingFile + " (Calls)")
                    Using result = CmdSql.EndExecuteReader(AsyncResult)
                        CsvWrite.Write(result)
                    End Using
                End Using

                'IPv4Traffic File 
                CmdSql.CommandText = String.Format(SqlCmdIPV4Traffic.Value, FilterText.Replace("CallDateTime", "StartDateTime"))
                AsyncResult = CmdSql.BeginExecuteReader()
                While Not AsyncResult.IsCompleted
                    Threading.Thread.Sleep(100)
                End While
                Using csvfile = System.IO.File.CreateText(Path.Combine(TempFolder, "IPv4Traffic.csv"))
                    CsvWrite.Stream = csvfile
                    RaiseEvent StatusChange(My.Resources.Info.ArchiveWritingFile + " (IPv4)")
                    Using result = CmdSql.EndExecuteReader(AsyncResult)
                        CsvWrite.Write(result)
                    End Using
                End Using
            End Using

            Using Packer = PackerFactory.GetPacker(ArchiveType.TAR)
                Packer.PackFolder(TempFolder, Filename)

            End Using

        Catch ex As Exception
            IsError = True
            ErrorMessage = ex.ToString
        Finally
            Try
                ' Cleanup errors are swallowed so that the Complete event is still raised.
                If TempFolder IsNot Nothing AndAlso Directory.Exists(TempFolder) Then Directory.Delete(TempFolder, True)
            Catch
            End Try
            If Not IsError Then
                RaiseEvent Complete(True, String.Format(My.Resources.Info.Done, ErrorMessage))
            Else
                RaiseEvent Complete(False, ErrorMessage)
            End If
        End Try
        ' The return value matches the flag passed to Complete.
        Return Not IsError
    End Function

    Private Sub WorkerArchive_DoWork(Params As Object)

    End Sub
    Private Sub csvWrite_Progress(sender As Object, e As CSV.CSVWriter.CsvWriterEventHandlerProgress)
        RaiseEvent Progress(e.MaxPosition, e.MaxPosition)
    End Sub
End Class
