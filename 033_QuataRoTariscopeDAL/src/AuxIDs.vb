' Manages AuxID records for abonents through stored procedures named ab_mc_auxid..., using one
' connection passed in at construction. Load and Details turn reader rows into AuxID objects. Save
' either updates or inserts depending on the item's ID, and Add inserts from loose values. Save
' and Add share one cached insert command, and the procedures that create or delete report their
' result through the command's first parameter.
Imports System.Collections.Generic
Imports Microsoft.Data.SqlClient

Public Class AuxIDs
    Private cn As SqlConnection

    Public Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub

    Public Function Load(ByVal ParentAbonent As Abonent) As List(Of AuxID)
        Return Load(ParentAbonent.ID)
    End Function

    ''' <summary>
    ''' The function name doubles as the result variable, so the list built here is returned even
    ''' when no rows come back.
    ''' </summary>
    Public Function Load(ByVal AbonentID As Integer) As List(Of AuxID)
        Load = New List(Of AuxID)
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_auxidlist", False)
        cmd.Parameters.AddWithValue("@abonentid", AbonentID)
        Using rs As SqlDataReader = cmd.ExecuteReader
            While rs.Read
                Load.Add(New AuxID(rs))
            End While
        End Using
    End Function

    Public Function Details(ByVal ID As Integer) As AuxID
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_auxiddetails", False)
        cmd.Parameters.AddWithValue("@id", ID)

        Using rs As SqlDataReader = cmd.ExecuteReader
            Return If(rs.Read, New AuxID(rs), Nothing)
        End Using
    End Function

    Private cmdSave As SqlCommand = Nothing
    ''' <summary>
    ''' An ID above 0 means the record exists and is updated. Otherwise it is inserted, and the new
    ''' ID from the first parameter is written back to itm. Example: ID 0 with PBXID 0 inserts a
    ''' NULL pbxid, whereas the update path sends PBXID unchanged. Returns True when itm ends with a
    ''' positive ID.
    ''' </summary>
    Public Function Save(ByVal itm As AuxID) As Boolean

        If itm.ID > 0 Then
            If cmdSave Is Nothing Then
                cmdSave = MSSQL.NewCommand(cn, "ab_mc_auxidsave",True)
            End If
            With cmdSave
                .Parameters("@id").Value = itm.ID
                .Parameters("@auxid").Value = itm.fb
                .Parameters("@description").Value = itm.Description
                .Parameters("@teltype").Value = itm.TelephoneType
                .Parameters("@pbxid").Value = itm.PBXID
                .ExecuteNonQuery()
            End With
        Else
            If cmdAdd Is Nothing Then
                cmdAdd = MSSQL.NewCommand(cn, "ab_mc_auxidadd",True)
            End If

            With cmdAdd
                .Parameters("@abonentid").Value = itm.AbonentID
                .Parameters("@auxid").Value = itm.fb
                .Parameters("@description").Value = itm.Description
                .Parameters("@teltype").Value = itm.TelephoneType
                .Parameters("@pbxid").Value = If(itm.PBXID = 0, DBNull.Value, itm.PBXID)

                .ExecuteNonQuery()
                itm.ID = .Parameters(0).Value
            End With
        End If

        Return itm.ID > 0
    End Function

    ''' <summary>
    ''' Shared with the insert branch of Save and created on first use by whichever runs first.
    ''' Every call sets all five parameters again.
    ''' </summary>
    Private cmdAdd As SqlCommand = Nothing
    Public Function Add(ByVal PBXID As Integer?, ByVal AbonentID As Integer, ByVal AuxID As String, ByVal Description As String, ByVal TelephoneType As String) As Integer
        If cmdAdd Is Nothing Then
            cmdAdd = MSSQL.NewCommand(cn, "ab_mc_auxidadd",True)
        End If

        With cmdAdd
            .Parameters("@abonentid").Value = AbonentID
            .Parameters("@auxid").Value = AuxID
            .Parameters("@description").Value = Description
            .Parameters("@teltype").Value = TelephoneType
            .Parameters("@pbxid").Value = DALHelper.ValidateParameter(PBXID)

            .ExecuteNonQuery()
            Return .Parameters(0).Value
        End With
    End Function

    Private cmdFind As SqlCommand = Nothing
    ''' <summary>
    ''' Single quotes in AuxID are doubled so the value stays inside the SQL literal; for example,
    ''' ab'c becomes 'ab''c'. Returns 0 when no row matches.
    ''' </summary>
    Public Function Find(ByVal PBXID As Integer, ByVal AuxID As String) As Integer
        Dim cmd As New SqlCommand(String.Empty, cn)
        cmd.CommandText = String.Format("SELECT ID FROM AuxIDs WHERE AuxID='{0}' AND PBXID={1}", AuxID.Replace("'", "''"), PBXID)

        Using rs As SqlDataReader = cmd.ExecuteReader
            Return If(rs.Read, rs.GetInt32(0), 0)
        End Using
    End Function

    ''' <summary>
    ''' True when the procedure leaves a positive value in the first parameter.
    ''' </summary>
    Public Function Delete(ByVal ID As Integer) As Boolean
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_auxiddelete",True)
        cmd.Parameters("@id").Value = ID
        cmd.ExecuteNonQuery()

        Return CInt(cmd.Parameters(0).Value) > 0
    End Function

    Public Function Delete(ByVal itm As AuxID) As Boolean
        Return Delete(itm.ID)
    End Function

    Public Shared Function Instance(ByVal cn As SqlConnection) As AuxIDs
        Return New AuxIDs(cn)
    End Function
End Class
