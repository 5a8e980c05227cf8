' Wraps the contact-entry stored procedures on one SqlConnection supplied by the caller: loading
' an abonent's entries or one entry, saving, adding and deleting. Load and Details run the same
' details procedure and differ only in supplying @abonentid or @id. When the last NewCommand
' argument is False, the parameters are added here by hand. When it is True, they are indexed by
' name without being added, so they already exist on the returned command.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Common
Public Class AbonentContacts
    Private cn As SqlConnection
    Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub
    Public Function Load(ParentAbonent As Abonent) As List(Of AbonentContact)
        Return Load(ParentAbonent.ID)
    End Function
    ''' <summary>
    ''' Each row read becomes one AbonentContact; an abonent with no rows gives an empty list, not
    ''' Nothing.
    ''' </summary>
    Public Function Load(AbonentID As Integer) As List(Of AbonentContact)

        Dim Items As New List(Of AbonentContact)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentcontactdetails", False)
        cmd.Parameters.AddWithValue("@abonentid", AbonentID)

        Using rs = cmd.ExecuteReader
            While (rs.Read)
                Dim itm As New AbonentContact(rs)
                Items.Add(itm)
            End While
        End Using

        Return Items

    End Function
    ''' <summary>
    ''' Reads only the first row and returns Nothing when no row matches.
    ''' </summary>
    Public Function Details(ID As Integer) As AbonentContact
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentcontactdetails", False)
        cmd.Parameters.AddWithValue("@id", ID)
        Using rs = cmd.ExecuteReader
            If rs.Read Then
                Dim itm As New AbonentContact(rs)
                Return itm
            Else
                Return Nothing
            End If
        End Using
    End Function
    ''' <summary>
    ''' Built on the first Save and then reused, so each later call just overwrites the parameter
    ''' values.
    ''' </summary>
    Private cmdSave As SqlCommand = Nothing
    Public Function Save(itm As AbonentContact) As Boolean
        If cmdSave Is Nothing Then cmdSave = MSSQL.NewCommand(cn, "ab_mc_abonentcontactsave", True)
        With cmdSave
            .Parameters("@id").Value = itm.ID
            .Parameters("@type").Value = itm.Type
            .Parameters("@value").Value = itm.Value
            .Parameters("@description").Value = itm.Description

            .ExecuteNonQuery()
            ' The first parameter, read after execution, gives the result: any nonzero value is
            ' True.
            Return CInt(.Parameters(0).Value) <> 0
        End With
    End Function
    Private cmdAdd As SqlCommand = Nothing
    ''' <summary>
    ''' Value comes before ItemType in the argument list; the result is the integer left in the
    ''' first parameter after execution.
    ''' </summary>
    Public Function Add(AbonentID As Integer, Value As String, ItemType As String, Description As String) As Integer
        If cmdAdd Is Nothing Then cmdAdd = MSSQL.NewCommand(cn, "ab_mc_abonentcontactadd", True)
        With cmdAdd
            .Parameters("@abonentid").Value = AbonentID
            .Parameters("@type").Value = ItemType
            .Parameters("@value").Value = Value
            .Parameters("@description").Value = Description

            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value)
        End With
    End Function
    Public Function Delete(ID As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentcontactdelete", True)

        cmd.Parameters("@id").Value = ID
        cmd.ExecuteNonQuery()
        ' Only a positive value counts as success here, unlike Save, which accepts any nonzero
        ' one.
        Return CInt(cmd.Parameters(0).Value) > 0
    End Function
    Public Function Delete(itm As AbonentContact) As Boolean
        Return Delete(itm.ID)
    End Function

End Class
