' Reads and writes address rows over one SqlConnection that the caller passes to Instance. Each
' method builds its own command, and disposes the command and reader with Using before returning.
' Most calls go through stored procedures, while Details and Delete run parameterized SQL text.
' The read methods swallow errors and return an empty or partial list, or Nothing. Update and
' Delete report errors as False, and AddAbonentAddress rethrows them.
Imports Microsoft.Data
Imports QuataRo.Shared.Components.DAL

Public Class Addresses
    ''' <summary>
    ''' All methods share this connection. It is never opened, closed or disposed here, so the
    ''' caller owns it and must open it before any call.
    ''' </summary>
    Private ReadOnly cn As SqlClient.SqlConnection

    Private Sub New(ByVal cn As SqlClient.SqlConnection)
        MyBase.New()

        Me.cn = cn
    End Sub

    ''' <summary>
    ''' This is the only way to get an object, since the constructor is private. Each call returns a
    ''' new instance, and nothing is cached.
    ''' </summary>
    Public Shared Function Instance(ByVal cn As SqlClient.SqlConnection) As Addresses
        Return New Addresses(cn)
    End Function

    ''' <summary>
    ''' Returns one Address for each row the procedure returns. On any exception the list built so
    ''' far is returned, which may be partial or empty, and the caller cannot tell it apart from a
    ''' complete result.
    ''' </summary>
    Public Function Load(ByVal AbonentID As Integer) As List(Of Address)
        Dim ret As New List(Of Address)
        Try
            Using c As SqlClient.SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_address_load", True)
                ' The indexer expects NewCommand to have already created a parameter with this
                ' name. A missing name throws, and the Catch below swallows that error.
                c.Parameters("@abonentid").Value = AbonentID
                Using rs As SqlClient.SqlDataReader = c.ExecuteReader
                    While rs.Read
                        ret.Add(New Address(rs))
                    End While
                End Using
            End Using
        Catch
        End Try
        Return ret
    End Function


    ''' <summary>
    ''' Runs the same procedure as Load but keeps only the Name column. It has the same partial-list
    ''' result on error.
    ''' </summary>
    Public Function LoadNames(ByVal AbonentID As Integer) As List(Of String)
        Dim ret As New List(Of String)
        Try
            Using c As SqlClient.SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_address_load", True)
                c.Parameters("@abonentid").Value = AbonentID
                Using rs As SqlClient.SqlDataReader = c.ExecuteReader
                    While rs.Read
                        ret.Add(DataReader.GetStringValue(rs, "Name"))
                    End While
                End Using
            End Using
        Catch
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Returns only the first row, or Nothing when there are no rows or an error occurs.
    ''' </summary>
    Public Function First(ByVal AbonentID As Integer) As Address
        Try
            Using c As SqlClient.SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_address_load", True)
                c.Parameters("@abonentid").Value = AbonentID
                Using rs As SqlClient.SqlDataReader = c.ExecuteReader
                    ' VB's And evaluates both operands, so Read is called even when HasRows is
                    ' False. Read then returns False, and the method falls through to Nothing.
                    If rs.HasRows And rs.Read() Then
                        Return New Address(rs)
                    End If
                End Using
            End Using
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up the address linked to a DN record instead of an abonent. It follows the same
    ''' first-row, Nothing-on-error rule.
    ''' </summary>
    Public Function GetDNAddress(ByVal DNID As Integer) As Address
        Try
            Using c As SqlClient.SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_address_dn", True)
                c.Parameters("@dnid").Value = DNID
                Using rs As SqlClient.SqlDataReader = c.ExecuteReader
                    If rs.HasRows And rs.Read() Then
                        Return New Address(rs)
                    End If
                End Using
            End Using
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up the abonent's bank address through its own procedure. Empty results and errors both
    ''' give Nothing.
    ''' </summary>
    Public Function GetBankAddresss(ByVal AbonentID As Integer) As Address
        Try
            Using c As SqlClient.SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_address_bank", True)
                c.Parameters("@abonentid").Value = AbonentID
                Using rs As SqlClient.SqlDataReader = c.ExecuteReader
                    If rs.HasRows And rs.Read() Then
                        Return New Address(rs)
                    End If
                End Using
            End Using
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' An error is passed on to the caller, as the row was not added.
    ''' </summary>
    Public Sub AddAbonentAddress(ByVal AbonentID As Integer, ByVal itm As Address)
        Try
            Using c As SqlClient.SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_address_add", True)
                With c
                    .Parameters("@abonentid").Value = AbonentID
                    .Parameters("@name").Value = itm.Name
                    .Parameters("@city").Value = itm.City
                    .Parameters("@street").Value = itm.Street
                    .Parameters("@house").Value = itm.House
                    .Parameters("@flat").Value = itm.Flat
                    .Parameters("@area").Value = itm.Area
                    .Parameters("@zipcode").Value = itm.ZipCode
                    .Parameters("@building").Value = itm.Building
                    .Parameters("@floornumber").Value = itm.FloorNumber
                    ' The ID is only sent to the procedure. No output value is read back, so
                    ' itm.ID stays as the caller set it.
                    .Parameters("@id").Value = itm.ID
                    .ExecuteNonQuery()
                End With
            End Using
        Catch
            Throw
        End Try
    End Sub

    Public Function Details(ByVal ID As Integer) As Address
        Try
            Using c As SqlClient.SqlCommand = MSSQL.NewQuery(Me.cn, "select * from Addresses where ID=@id", 30)
                c.Parameters.AddWithValue("@id", ID)
                Using rs As SqlClient.SqlDataReader = c.ExecuteReader
                    While rs.Read
                        Return New Address(rs)
                    End While
                End Using
            End Using
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True whenever ExecuteNonQuery finishes without an exception. The affected row count
    ''' is not checked, so an ID that matches no row still gives True.
    ''' </summary>
    Public Function Update(ByVal itm As Address) As Boolean
        Try
            Using c As SqlClient.SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_address_update", True)
                With c
                    .Parameters("@id").Value = itm.ID
                    .Parameters("@name").Value = itm.Name
                    .Parameters("@city").Value = itm.City
                    .Parameters("@street").Value = itm.Street
                    .Parameters("@house").Value = itm.House
                    .Parameters("@flat").Value = itm.Flat
                    .Parameters("@area").Value = itm.Area
                    .Parameters("@zipcode").Value = itm.ZipCode
                    .Parameters("@building").Value = itm.Building
                    .Parameters("@floornumber").Value = itm.FloorNumber
                    .ExecuteNonQuery()
                End With
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True even if no row had this ID, because the row count is ignored. Only an exception
    ''' gives False.
    ''' </summary>
    Public Function Delete(ByVal ID As Integer) As Boolean
        Try
            Using c As SqlClient.SqlCommand = MSSQL.NewQuery(Me.cn, "delete from Addresses where ID=@id", 30)
                c.Parameters.AddWithValue("@id", ID)
                c.ExecuteNonQuery()
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
