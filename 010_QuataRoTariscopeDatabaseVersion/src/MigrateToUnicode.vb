' Converts varchar columns to nvarchar across a database (skipping three named tables), then
' rewrites dbo views and stored procedures so their text uses nvarchar. Start opens its own
' connection, loads column metadata from an embedded query, and issues one ALTER COLUMN per row
' through a single shared SqlCommand. When an ALTER fails with a particular error code,
' BeginCleanupOfColumn parses the blocking default, index or statistics object from the message,
' drops it, retries the column change and recreates defaults and indexes. MigrateObjects then runs
' on the same command, first for views, then for stored procedures.
Imports System.Data
Imports System.Text.RegularExpressions
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Extensions

Friend Class MigrateToUnicode
    ''' <summary>
    ''' Must be set before Start; it opens a connection that Start owns and disposes.
    ''' </summary>
    Public ConnectionString As String

    Public Sub Start()
        Try
            Using cn As New SqlConnection(ConnectionString)
                cn.Open()

                Dim cmd As New SqlCommand("", cn)
                ' Zero means no timeout, so long ALTERs on large tables are not cut off.
                cmd.CommandTimeout = 0
                cmd.CommandText = "SET LANGUAGE us_english"
                cmd.ExecuteNonQuery()

                cmd.CommandText = My.Resources.SQL.GETALLVARCHAR
                ' Loading every row into the DataTable closes the reader before the loop, which
                ' frees the command and connection to run the ALTER statements while iterating.
                Dim dt As New DataTable

                Using rd As SqlDataReader = cmd.ExecuteReader
                    dt.Load(rd)
                End Using

                For Each rw As DataRow In dt.Rows
                    If rw("table_name").ToString <> "dtproperties" AndAlso rw("table_name").ToString <> "CallsCCM" AndAlso rw("table_name").ToString <> "CallsIOS" AndAlso rw("Data_type").ToString = "varchar" Then
                        ' Length mapping: -1 (max) becomes nvarchar(max), anything above 4000 is
                        ' clamped to 4000 (the largest fixed nvarchar length), otherwise kept;
                        ' varchar(8000) gives nvarchar(4000), varchar(50) gives nvarchar(50).
                        ' Nullability follows is_Nullable.
                        cmd.CommandText = $"ALTER TABLE {rw("table_schema")}.{rw("table_name")} ALTER COLUMN [{rw("column_name")}] nvarchar ({If(CInt(rw("character_maximum_length")) = -1, "max", If(CInt(rw("character_maximum_length")) > 4000, 4000, rw("character_maximum_length")))}) {If(rw("is_Nullable").ToString = "YES", " NULL", " NOT NULL")}"
                        Try
                            cmd.ExecuteNonQuery()
                        Catch sqlEx As SqlException
                            ' Only this error code leads to cleanup; a SqlException with any other
                            ' code is swallowed and that column stays varchar.
                            If sqlEx.ErrorCode = -2146232060 Then
                                BeginCleanupOfColumn(rw, sqlEx.Message(), cmd, cn, "")
                            End If
                        End Try
                    End If
                Next

                ' Objects are rewritten only after all column changes, views before procedures.
                MigrateObjects(cmd, "view")
                MigrateObjects(cmd, "stored procedure")
            End Using

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Lists objects with sp_help, reads each matching dbo object's source with sp_helptext, turns
    ''' its CREATE header into ALTER, swaps varchar for nvarchar and executes the result. Read or
    ''' execute failures for one object are ignored so the rest still run.
    ''' </summary>
    Private Sub MigrateObjects(cmd As SqlCommand, ObjectType As String)
        cmd.CommandText = "exec sp_help"
        Dim dtSP As New DataTable

        Using rd As SqlDataReader = cmd.ExecuteReader
            dtSP = New DataTable
            dtSP.Load(rd)
        End Using

        For Each sp As DataRow In dtSP.Rows
            If sp("Object_type").ToString = ObjectType And sp("owner").ToString = "dbo" Then
                Dim dtText As New DataTable
                Dim AlterText As String = ""
                cmd.CommandText = $"sp_helptext {sp("Name")}"

                Try
                    Using rd0 As SqlDataReader = cmd.ExecuteReader
                        dtText.Load(rd0)
                    End Using
                Catch
                    Continue For
                End Try

                ' sp_helptext returns the definition split over rows; rows before the CREATE
                ' header are dropped while AlterText is empty, and every row from the header on is
                ' appended.
                For Each txt As DataRow In dtText.Rows
                    Dim strLine As String = txt(0).ToString
                    If ObjectType = "view" Then
                        ' Collapsing double spaces twice lets headers with up to four spaces
                        ' between the words match; the rewritten line keeps the collapsed spacing.
                        If strLine.Replace("  ", " ").Replace("  ", " ").IndexOf("CREATE VIEW ") >= 0 Then
                            strLine = strLine.Replace("  ", " ").Replace("  ", " ").Replace("CREATE VIEW ", "ALTER VIEW ")
                        ElseIf String.IsNullOrEmpty(AlterText) Then
                            Continue For
                        End If
                    ElseIf ObjectType = "stored procedure" Then
                        Try
                            ' The header test runs on a copy with tabs and repeated spaces reduced
                            ' and upper-cased; the regex then replaces every CREATE on that line,
                            ' ignoring case.
                            If StripSpaces(strLine.Trim()).ToUpper().IsLike("CREATE PROC*") Then
                                strLine = Regex.Replace(strLine, "CREATE ", "ALTER ", RegexOptions.IgnoreCase)
                            ElseIf String.IsNullOrEmpty(AlterText) Then
                                Continue For
                            End If
                        Catch
                        End Try
                    Else
                        Throw New Exception("Object type not supported for conversion")
                    End If
                    AlterText &= strLine
                Next

                ' Replacing varchar also hits existing nvarchar, so the doubled prefix is
                ' collapsed: "nvarchar(10)" becomes "nnvarchar(10)" and then "nvarchar(10)" again.
                AlterText = Regex.Replace(Regex.Replace(AlterText, "varchar", "nvarchar", RegexOptions.IgnoreCase), "nnvarchar", "nvarchar", RegexOptions.IgnoreCase)
                cmd.CommandText = AlterText
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Takes the blocking object's name from the text between the first pair of single quotes in
    ''' the error message. If the retried ColumnCmd fails again with the same code, it recurses,
    ''' passing as FinalizeObject the text the command at this level held when it stopped (normally
    ''' the recreate statement). Each level runs its FinalizeObject after its own work, so dropped
    ''' objects are restored as the recursion unwinds.
    ''' </summary>
    Private Sub BeginCleanupOfColumn(rw As DataRow, ExceptionMessage As String, ColumnCmd As SqlCommand, cn As SqlConnection, FinalizeObject As String)
        Dim failedConstraint As String = ""
        Try
            ' Default constraints are recognised only by the DF_ or DFA_ prefix on the quoted
            ' name.
            If ExceptionMessage.Contains("'DF_") Or ExceptionMessage.Contains("'DFA_") Then
                ' For a message containing "'DF_Users_Name' is dependent", the two substrings
                ' yield DF_Users_Name.
                Dim constraintName As String = ExceptionMessage.Substring(ExceptionMessage.IndexOf("'") + 1)
                constraintName = constraintName.Substring(0, constraintName.IndexOf("'"))
                Dim ConstraintCmd As New SqlCommand($"ALTER TABLE {rw("table_schema")}.{rw("table_name")} DROP CONSTRAINT [{constraintName}]", cn)
                ConstraintCmd.CommandTimeout = 0

                Try
                    ConstraintCmd.ExecuteNonQuery()
                    ' Order is drop, alter column, then re-add the default using column_default
                    ' from the metadata exactly as stored.
                    ConstraintCmd.CommandText = $"ALTER TABLE {rw("table_schema")}.{rw("table_name")} ADD CONSTRAINT [{constraintName}] DEFAULT {rw("column_default")} FOR [{rw("column_name")}]"
                    ColumnCmd.ExecuteNonQuery()
                    ConstraintCmd.ExecuteNonQuery()
                Catch
                    Throw
                Finally
                    failedConstraint = ConstraintCmd.CommandText
                End Try
            ElseIf ExceptionMessage.StartsWith("The index") Then
                Dim IndexName As String = ExceptionMessage.Substring(ExceptionMessage.IndexOf("'") + 1)
                IndexName = IndexName.Substring(0, IndexName.IndexOf("'"))

                Dim IndexText As String = ""
                ' The resource is a format string taking the index name; the first column it
                ' returns is itself a template, filled later with schema, table, index name,
                ' column and default as {0} to {4}.
                Dim TextCmd As New SqlCommand(String.Format(My.Resources.SQL.CREATEINDEXTEXT, IndexName), cn)
                TextCmd.CommandTimeout = 0

                Using tmp As SqlDataReader = TextCmd.ExecuteReader
                    If tmp.Read Then
                        IndexText = tmp(0).ToString
                    End If
                End Using

                Try
                    TextCmd.CommandText = $"DROP INDEX {rw("table_name")}.[{IndexName}]"
                    TextCmd.ExecuteNonQuery()
                    TextCmd.CommandText = String.Format(IndexText, rw("table_schema"), rw("table_name"), IndexName, rw("column_name"), rw("column_default"))
                    ColumnCmd.ExecuteNonQuery()
                    TextCmd.ExecuteNonQuery()
                Catch
                    Throw
                Finally
                    failedConstraint = TextCmd.CommandText
                End Try
            ElseIf ExceptionMessage.StartsWith("The statistics") Then
                Dim StatsName As String = ExceptionMessage.Substring(ExceptionMessage.IndexOf("'") + 1)
                StatsName = StatsName.Substring(0, StatsName.IndexOf("'"))

                Dim StatsCmd As New SqlCommand("", cn)
                StatsCmd.CommandTimeout = 0

                Try
                    ' Statistics are dropped but not recreated, so failedConstraint is cleared and
                    ' nothing is restored for them.
                    StatsCmd.CommandText = $"DROP STATISTICS [{rw("table_name")}].[{StatsName}]"
                    StatsCmd.ExecuteNonQuery()
                    ColumnCmd.ExecuteNonQuery()
                Catch
                    Throw
                Finally
                    failedConstraint = String.Empty
                End Try
            End If
        Catch sqlEx As SqlException
            ' A SqlException with another code is swallowed here; other exception types propagate
            ' to Start.
            If sqlEx.ErrorCode = -2146232060 Then
                BeginCleanupOfColumn(rw, sqlEx.Message(), ColumnCmd, cn, failedConstraint)
            End If
        End Try

        If FinalizeObject <> String.Empty Then
            Dim rtCmd As New SqlCommand(FinalizeObject, cn)
            rtCmd.CommandTimeout = 0
            rtCmd.ExecuteNonQuery()
        End If
    End Sub

    ''' <summary>
    ''' Tabs become spaces and the loop repeats until no double space remains, e.g. "CREATE\t\t
    ''' PROC" becomes "CREATE PROC".
    ''' </summary>
    Private Function StripSpaces(txt As String) As String
        Dim s As String = txt.Replace(ControlChars.Tab, " ")
        While s.IndexOf("  ") >= 0
            s = s.Replace("  ", " ")
        End While

        Return s
    End Function
End Class
