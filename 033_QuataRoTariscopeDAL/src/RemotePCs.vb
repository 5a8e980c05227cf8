' Loads, reads, deletes and saves remote computer records through stored procedures on a
' connection fixed at construction. Using blocks dispose every command and reader. Delete and Save
' read their result from the command's first parameter once the reader is closed.
Option Explicit On
Imports Microsoft.Data.SqlClient

Public Class RemotePCs

    Private ReadOnly cn As SqlConnection

    Public Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub

    Public Shared Function Instance(ByVal cn As SqlConnection) As RemotePCs
        Return New RemotePCs(cn)
    End Function


    Public Function Load() As Generic.List(Of RemotePC)
        Dim lst As New Generic.List(Of RemotePC)
        Using cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_remotepc_load", True)
            Using rs As SqlDataReader = cmd.ExecuteReader
                While rs.Read
                    lst.Add(New RemotePC(rs))
                End While
            End Using
        End Using
        Return lst
    End Function


    Public Function Details(ByVal ID As Integer) As RemotePC
        Using cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_remotepc_details", True)
            cmd.Parameters("@id").Value = ID
            Using rs As SqlDataReader = cmd.ExecuteReader
                If rs.Read Then
                    Return New RemotePC(rs)
                End If
            End Using
        End Using
        ' An unknown id returns an empty RemotePC instead of Nothing, so callers cannot test for
        ' Nothing to detect a missing record.
        Return New RemotePC
    End Function

    Public Function Delete(ByVal ID As Integer) As Boolean
        Using cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_remotepc_delete", True)
            cmd.Parameters("@id").Value = ID
            Using rs As SqlDataReader = cmd.ExecuteReader
                ' SqlClient fills output parameter values only after the reader is closed, so the
                ' reader is closed before the first parameter is read.
                rs.Close()
                Return CInt(cmd.Parameters(0).Value) > 0
            End Using
        End Using
    End Function

    Public Function Save(ByVal PC As RemotePC) As Integer
        Using cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_remotepc_save", True)
            cmd.Parameters("@id").Value = PC.ID
            cmd.Parameters("@name").Value = PC.Name
            cmd.Parameters("@description").Value = PC.Description
            ' If needs CObj so both branches are Object; a missing port is sent as DBNull, not as
            ' zero.
            cmd.Parameters("@port").Value = If(PC.Port Is Nothing, DBNull.Value, CObj(PC.Port))
            cmd.Parameters("@observers").Value = PC.ObserversCached
            cmd.Parameters("@host").Value = PC.Host
            cmd.Parameters("@login").Value = PC.Login
            cmd.Parameters("@pass").Value = PC.Password
            cmd.Parameters("@loginreq").Value = PC.LoginRequest
            cmd.Parameters("@passreq").Value = PC.PasswordRequest
            Using rs As SqlDataReader = cmd.ExecuteReader
                ' Closed before reading the first parameter for the same reason as in Delete; the
                ' value is returned as the save result.
                rs.Close()
                Return CInt(cmd.Parameters(0).Value)
            End Using

        End Using
    End Function

End Class
