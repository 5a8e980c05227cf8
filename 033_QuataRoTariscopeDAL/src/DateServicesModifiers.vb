' Reads rows of the DateModifiersServices table with text queries and writes them through
' ab_mc_servicedatemodifier procedures on the constructor's connection. Every method catches all
' errors and returns an empty or partial list, -1, False or Nothing instead of throwing.
Imports Microsoft.Data.SqlClient

Public Class DateServicesModifiers
    Private cn As SqlConnection
    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub

    Public Function Load(Year As Integer) As List(Of DateServiceModifier)
        Dim l As New List(Of DateServiceModifier)
        Try
            ' Year is formatted into yyyyMMdd text, so a four-digit Year selects the first through
            ' the last day of that year. Rows dated in year 3000 or later are added to every
            ' result.
            Dim q As SqlCommand = New SqlCommand(String.Format("select * from DateModifiersServices where DayDate between '{0}0101' and '{0}1231' OR DayDate >= '30000101'", Year), cn) With {.CommandType = CommandType.Text}
            Using rs = q.ExecuteReader()
                While rs.Read
                    l.Add(New DateServiceModifier(rs))
                End While
            End Using
        Catch
        End Try

        Return l
    End Function

    Public Function Add(DayDate As Date, EveryYear As Boolean, DayType As Integer, Description As String) As Integer
        Try
            Dim q As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_servicedatemodifieradd", True)
            q.Parameters("@daydate").Value = DayDate
            q.Parameters("@everyyear").Value = EveryYear
            q.Parameters("@daytype").Value = DayType
            q.Parameters("@description").Value = Description

            q.ExecuteNonQuery()
            Return CInt(q.Parameters(0).Value)
        Catch ex As Exception
            Return -1
        End Try

    End Function

    Public Function Save(itm As DateServiceModifier) As Boolean
        Try
            Dim q As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_servicedatemodifiersave", True)
            q.Parameters("@id").Value = itm.ID
            q.Parameters("@daydate").Value = itm.DayDate
            q.Parameters("@everyyear").Value = itm.EveryYear
            q.Parameters("@daytype").Value = itm.DayType
            q.Parameters("@description").Value = itm.Description
            q.ExecuteNonQuery()
            ' Success is a first-parameter value above 0, and any exception returns False.
            Return CInt(q.Parameters(0).Value) > 0
        Catch
            Return False
        End Try
    End Function

    Public Function Details(id As Integer) As DateServiceModifier
        Try
            ' The ID is formatted into the query text as an integer. A missing row or any error
            ' returns Nothing.
            Dim q = MSSQL.NewQuery(cn, String.Format("SELECT * FROM DateModifiersServices WHERE ID={0}", id), 30)
            Using rs = q.ExecuteReader
                If rs.Read Then
                    Return New DateServiceModifier(rs)
                End If
            End Using
        Catch
        End Try
        Return Nothing
    End Function

    Public Function Delete(id As Integer) As Boolean
        Try
            Dim q = MSSQL.NewCommand(cn, "ab_mc_servicedatemodifierdelete", True)
            q.Parameters("@id").Value = id
            q.ExecuteNonQuery()
            ' Uses the same success rule as Save.
            Return CInt(q.Parameters(0).Value) > 0
        Catch
            Return False
        End Try
    End Function

End Class
