Imports QuataRo.Shared.Extensions
Imports QuataRo.Tariscope.Common

''' <summary>
''' Class that defines PBX system types readed from the database.
''' </summary>
Public Class DataSourceTypes

    ''' <summary>
    ''' TCP Data source type in the database.
    ''' </summary>
    Public Const Tcp As String = "TCP"

    ''' <summary>
    ''' TCP client data source type in the database.
    ''' </summary>
    Public Const TcpClient As String = "TCP Client"

    ''' <summary>
    ''' File Data source type in the database.
    ''' </summary>
    Public Const FileClient As String = "File"

    ''' <summary>
    ''' FTP service (files or command executions)
    ''' </summary>
    Public Const FtpServer As String = "FTP Server"

    ''' <summary>
    ''' FTP client
    ''' </summary>
    Public Const FtpClient As String = "FTP Client"

    ''' <summary>
    ''' Microsoft Lync data source type.
    ''' </summary>
    Public Const MsLync As String = "Microsoft Lync"

    ''' <summary>
    ''' Microsoft SQL data source type.
    ''' </summary>
    Public Const MsSql As String = "MsSql"

    ''' <summary>
    ''' Asterisk management port data source type.
    ''' </summary>
    Public Const AsteriskAmi As String = "Asterisk AMI"

    ''' <summary>
    ''' Serial port data source type.
    ''' </summary>
    Public Const SerialPort As String = "Serial port"

    ''' <summary>
    ''' SFTP Server
    ''' </summary>
    Public Const SftpServer As String = "SFTP Server"

    ''' <summary>
    ''' SFTP Client
    ''' </summary>
    Public Const SftpClient As String = "SFTP Client"

    ''' <summary>
    ''' Radius accounting protocol
    ''' </summary>
    Public Const Radius As String = "Radius"

End Class
