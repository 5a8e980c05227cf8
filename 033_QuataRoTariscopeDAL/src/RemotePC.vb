' Holds the connection settings of one remote computer: name, host, optional port, login data and
' a cached observer count. The row constructor calls Read, which fills each property from named
' columns after the base class reads its own.
Option Strict On
Option Explicit On
Imports System.Data

<System.Reflection.Obfuscation(Exclude:=True)> _
Public Class RemotePC
    Inherits EntityBase


    Public Property Name As String
    Public Property Description As String
    Public Property Host As String
    Public Property Port As Integer?
    Public Property ObserversCached As Integer
    Public Property Login As String
    Public Property Password As String
    Public Property LoginRequest As String
    Public Property PasswordRequest As String


    Public Sub New()
    End Sub

    Public Sub New(rs As System.Data.IDataRecord)
        Read(rs)
    End Sub


    Friend Overrides Sub Read(ByVal rs As IDataRecord)
        MyBase.Read(rs)
        Name = [Shared].Components.DAL.DataReader.GetStringValue(rs, "Name")
        Description = [Shared].Components.DAL.DataReader.GetStringValue(rs, "Description")
        Host = [Shared].Components.DAL.DataReader.GetStringValue(rs, "Host")
        Login = [Shared].Components.DAL.DataReader.GetStringValue(rs, "Login")
        Password = [Shared].Components.DAL.DataReader.GetStringValue(rs, "Password")
        LoginRequest = [Shared].Components.DAL.DataReader.GetStringValue(rs, "LoginRequest")
        PasswordRequest = [Shared].Components.DAL.DataReader.GetStringValue(rs, "PasswordRequest")
        ' Port stays Nothing when the column is null, and RemotePCs.Save turns Nothing back into
        ' DBNull, so an unset port survives a load and save round trip.
        Port = [Shared].Components.DAL.DataReader.GetNullableInt32(rs, "Port")
        ObserversCached = [Shared].Components.DAL.DataReader.GetInt32Value(rs, "ObserversCached")
    End Sub

End Class
