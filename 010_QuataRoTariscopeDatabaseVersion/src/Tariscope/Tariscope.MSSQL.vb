' Builds a stored-procedure command; with ReadParams set, DeriveParameters fetches the parameter
' list from the server, which needs an open connection.
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace Tariscope
Friend Class MSSQL
    Public Shared Function NewCommand(cn As SqlConnection, ProcName As String, Optional ReadParams As Boolean = True) As SqlCommand
        Dim cmd As New SqlCommand(ProcName, cn)
        cmd.CommandType = CommandType.StoredProcedure
        If ReadParams Then
            SqlCommandBuilder.DeriveParameters(cmd)
        End If

        Return cmd
    End Function
End Class
End Namespace
