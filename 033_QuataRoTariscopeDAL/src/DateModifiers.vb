' Loads, adds, saves and deletes DateModifier rows through ab_mc_datemodifier stored procedures on
' the connection given to the constructor. One details procedure serves three lookups: by ID, by
' provider, and by provider and year, depending on which named parameter is set. Each write method
' returns the value held in the command's first parameter after execution.
Imports Microsoft.Data.SqlClient

Public Class DateModifiers
    Private cn As SqlConnection

    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub

    Public Function Load() As List(Of DateModifier)
        Dim l As New List(Of DateModifier)
        Dim q As New SqlCommand("ab_mc_datemodifierlist", cn)
        q.CommandType = CommandType.StoredProcedure
        Using rs = q.ExecuteReader()
            While rs.Read
                l.Add(New DateModifier(rs))
            End While
        End Using
        Return l
    End Function

    Public Function Details(id As Integer) As DateModifier
        Dim q = MSSQL.NewCommand(cn, "ab_mc_datemodifierdetails", True)
        ' Parameters are set by name, so they must already exist on the command returned by
        ' MSSQL.NewCommand.
        q.Parameters("@id").Value = id
        Using rs = q.ExecuteReader()
            If rs.Read() Then
                Return New DateModifier(rs)
            End If
        End Using
        Return Nothing
    End Function

    Public Function Load(ProviderId As Integer) As List(Of DateModifier)
        Dim l As New List(Of DateModifier)
        Dim q As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_datemodifierdetails", True)
        q.Parameters("@providerid").Value = ProviderId
        Using rs = q.ExecuteReader()
            While rs.Read
                l.Add(New DateModifier(rs))
            End While
        End Using
        Return l
    End Function

    Public Function Load(ProviderId As Integer, Year As Integer) As List(Of DateModifier)
        Dim l As New List(Of DateModifier)
        ' Any error is swallowed, so the result may be empty or may hold only the rows read before
        ' the failure.
        Try
            Dim q As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_datemodifierdetails", True)
            q.Parameters("@providerid").Value = ProviderId
            q.Parameters("@year").Value = Year
            Using rs = q.ExecuteReader()
                While rs.Read
                    l.Add(New DateModifier(rs))
                End While
            End Using
        Catch
        End Try
        Return l
    End Function

    Public Function Add(DayDate As Date, EveryYear As Boolean, DayType As Integer, Description As String, ProviderID As Integer) As Integer
        Dim q As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_datemodifieradd", True)
        q.Parameters("@daydate").Value = DayDate
        q.Parameters("@everyyear").Value = EveryYear
        q.Parameters("@daytype").Value = DayType
        q.Parameters("@description").Value = Description
        q.Parameters("@providerid").Value = ProviderID

        q.ExecuteNonQuery()
        ' Errors propagate here, unlike in the year-filtered Load. The result is the first
        ' parameter's value converted with CInt.
        Return CInt(q.Parameters(0).Value)
    End Function

    Public Function Delete(item As DateModifier) As Boolean
        Return Delete(item.ID)
    End Function

    Public Function Delete(id As Integer) As Boolean
        Dim q As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_datemodifierdelete", True)
        q.Parameters("@id").Value = id
        q.ExecuteNonQuery()
        ' A first-parameter value above 0 counts as success, and 0 or a negative value gives
        ' False.
        Return CInt(q.Parameters(0).Value) > 0
    End Function

    Public Function Save(itm As DateModifier) As Boolean
        Dim q As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_datemodifiersave", True)
        ' The ID selects the row, the four editable fields are sent, and a first-parameter value
        ' above 0 counts as success.
        q.Parameters("@id").Value = itm.ID
        q.Parameters("@daydate").Value = itm.DayDate
        q.Parameters("@everyyear").Value = itm.EveryYear
        q.Parameters("@daytype").Value = itm.DayType
        q.Parameters("@description").Value = itm.Description

        q.ExecuteNonQuery()
        Return CInt(q.Parameters(0).Value) > 0
    End Function

End Class
