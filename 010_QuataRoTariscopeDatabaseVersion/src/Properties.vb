' Reads and writes named string properties through the stored procedures ab_getproperty and
' ab_saveproperty, with parameter lists discovered from the server by MSSQL.NewCommand.
Imports Microsoft.Data.SqlClient

Friend Class Properties
    Public Shared Function GetProperty(cn As SqlConnection, key As String) As String
        Dim cmd As SqlCommand = Tariscope.MSSQL.NewCommand(cn, "ab_getproperty", True)
        cmd.Parameters("@key").Value = key
        ' @value is seeded before execution and read back afterwards, so the procedure must return
        ' the value through this parameter.
        cmd.Parameters("@value").Value = ""
        cmd.ExecuteNonQuery()
        Return CStr(cmd.Parameters("@value").Value)
    End Function

    Public Shared Function SetProperty(cn As SqlConnection, key As String, value As String, description As String) As Boolean
        Try
            Dim cmd As SqlCommand = Tariscope.MSSQL.NewCommand(cn, "ab_saveproperty", True)
            cmd.Parameters("@key").Value = key
            cmd.Parameters("@value").Value = value
            cmd.Parameters("@description").Value = description
            cmd.ExecuteNonQuery()
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
