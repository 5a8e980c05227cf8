' Reads and writes notification rows through a connection given at construction: a plain query for
' the full list and stored procedures for single rows, typed lists, existence checks and saves.
' The read methods let errors reach the caller, while the existence checks turn any error into
' False and Save turns it into -1. So those two results cannot tell a failure from a real answer.
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Data.SqlClient

Imports QuataRo.Shared.Components.DAL

''' <summary>
''' Represents Global Notifications data
''' </summary>
''' <remarks></remarks>
Public Class GlobalNotifications

  Private ReadOnly cn As SqlConnection

  Public Sub New(ByVal cn As SqlConnection)
    Me.cn = cn
  End Sub

  Public Shared Function Instance(ByVal cn As SqlConnection) As GlobalNotifications
    Return New GlobalNotifications(cn)
  End Function

  ''' <summary>
  ''' Any error is passed on to the caller, so a returned list always holds every row that was
  ''' read.
  ''' </summary>
  Public Function Load() As List(Of GlobalNotification)
    Dim List As New List(Of GlobalNotification)
    With MSSQL.NewQuery(cn, "select * from GlobalNotifications", 30)
      Using rs As SqlDataReader = .ExecuteReader
        While rs.Read
          List.Add(New GlobalNotification(CType(rs, IDataRecord)))
        End While
      End Using
    End With
    Return List
  End Function

  Public Function Details(ByVal ID As Integer) As GlobalNotification
    ' Returns the first row only. Nothing stands for a missing ID, and any error is passed on to
    ' the caller.
    With MSSQL.NewCommand(cn, "ab_mc_notificationdetails", True)
      .Parameters("@id").Value = ID
      Using rs As SqlDataReader = .ExecuteReader
        While rs.Read
          Return New GlobalNotification(CType(rs, IDataRecord))
        End While
      End Using
    End With
    Return Nothing
  End Function

  Public Function FirstUnresolved(ByVal Type As GlobalNotificationType) As GlobalNotification
    ' Returns the first row the procedure yields, or Nothing when there is none. Any error is
    ' passed on to the caller.
    With MSSQL.NewCommand(cn, "ab_mc_notificationdetailswithtype", True)
      .Parameters("@type").Value = Type
      Using rs As SqlDataReader = .ExecuteReader
        While rs.Read
          Return New GlobalNotification(CType(rs, IDataRecord))
        End While
      End Using
    End With
    Return Nothing
  End Function

  ''' <summary>
  ''' Collects every row the procedure returns for the type; an empty list means none, and errors
  ''' reach the caller.
  ''' </summary>
  Public Function AllUnresolved(ByVal Type As GlobalNotificationType) As List(Of GlobalNotification)
    Dim List As New List(Of GlobalNotification)
    With MSSQL.NewCommand(cn, "ab_mc_notificationswithtype", True)
      .Parameters("@type").Value = Type
      Using rs As SqlDataReader = .ExecuteReader
        While rs.Read
          List.Add(New GlobalNotification(CType(rs, IDataRecord)))
        End While
      End Using
    End With
    Return List
  End Function

  Public Function IsExistResolved(ByVal Type As GlobalNotificationType) As Boolean
    Try
      With MSSQL.NewCommand(cn, "ab_mc_notificationexist", True)
        ' CByte narrows the type to a byte, so a value above 255 throws an OverflowException,
        ' which the Catch turns into False like any other error.
        .Parameters("@type").Value = CByte(Type)
        .Parameters("@resolved").Value = CInt(1)
        ' A scalar of Nothing converts to 0 and gives False; a DBNull scalar cannot convert and
        ' ends in the Catch, also False.
        Return Convert.ToInt32(.ExecuteScalar()) > 0
      End With
    Catch
      Return False
    End Try
  End Function

  Public Function IsExistResolved(ByVal Type As GlobalNotificationType, ByVal Data As String) As Boolean
    Try
      With MSSQL.NewCommand(cn, "ab_mc_notificationexist", True)
        .Parameters("@type").Value = CByte(Type)
        .Parameters("@resolved").Value = CInt(1)
        .Parameters("@data").Value = Data
        Return Convert.ToInt32(.ExecuteScalar()) > 0
      End With
    Catch
      Return False
    End Try
  End Function

  Public Function IsExistUnresolved(ByVal Type As GlobalNotificationType) As Boolean
    Try
      With MSSQL.NewCommand(cn, "ab_mc_notificationexist", True)
        .Parameters("@type").Value = CByte(Type)
        .Parameters("@resolved").Value = CInt(0)
        Return Convert.ToInt32(.ExecuteScalar()) > 0
      End With
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function IsExistUnresolved(ByVal Type As GlobalNotificationType, ByVal Data As String) As Boolean
    Try
      With MSSQL.NewCommand(cn, "ab_mc_notificationexist", True)
        .Parameters("@type").Value = CByte(Type)
        .Parameters("@resolved").Value = CInt(0)
        .Parameters("@data").Value = Data
        Return Convert.ToInt32(.ExecuteScalar()) > 0
      End With
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Resolved is sent as 1 or 0. An ID of 0 calls the add procedure and any other ID, negative
  ''' included, the save procedure; both return the first parameter's value after execution, and any
  ''' exception gives -1.
  ''' </summary>
  Public Function Save(ByVal notification As GlobalNotification) As Integer
    Try
      Dim resolved As Integer = 0
      If notification.Resolved Then resolved = 1
      If notification.ID = 0 Then
        With MSSQL.NewCommand(cn, "ab_mc_notificatioadd", True)
          .Parameters("@type").Value = notification.Type
          .Parameters("@resolved").Value = resolved
          .Parameters("@data").Value = notification.Data
          .ExecuteNonQuery()
          Return CInt(.Parameters(0).Value)
        End With
      Else
        With MSSQL.NewCommand(cn, "ab_mc_notificatiosave", True)
          .Parameters("@id").Value = notification.ID
          .Parameters("@type").Value = notification.Type
          .Parameters("@resolved").Value = resolved
          .Parameters("@data").Value = notification.Data
          .ExecuteNonQuery()
          Return CInt(.Parameters(0).Value)
        End With
      End If
    Catch
      Return -1
    End Try
  End Function

End Class
