' Reads and writes abonent credit records through stored procedures on one SqlConnection supplied
' by the caller, and returns aggregate credit figures as a CreditStats. Load and Details share the
' details procedure, filtering by @abonentid or by @id. Save and Add reuse commands cached in
' fields, while Delete and Stats build a new one per call. Nullable arguments pass through
' DALHelper.ValidateParameter before being assigned to a parameter.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Common
Imports QuataRo.Shared.Components.DAL

Public Class AbonentCredits
    Private cn As SqlConnection
    Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub
    Public Function Load(ParentAbonent As Abonent) As List(Of AbonentCredit)
        Return Load(ParentAbonent.ID)
    End Function
    ''' <summary>
    ''' One AbonentCredit per row; an abonent with no credits gives an empty list.
    ''' </summary>
    Public Function Load(AbonentID As Integer) As List(Of AbonentCredit)

        Dim Items As New List(Of AbonentCredit)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentcreditdetails", False)
        cmd.Parameters.AddWithValue("@abonentid", AbonentID)

        Using rs = cmd.ExecuteReader
            While (rs.Read)
                Dim itm As New AbonentCredit(rs)
                Items.Add(itm)
            End While
        End Using

        Return Items

    End Function
    Public Function Details(ID As Integer) As AbonentCredit
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentcreditdetails", False)
        cmd.Parameters.AddWithValue("@id", ID)
        Using rs = cmd.ExecuteReader
            If rs.Read Then
                Dim itm As New AbonentCredit(rs)
                Return itm
            Else
                Return Nothing
            End If
        End Using
    End Function
    Private cmdSave As SqlCommand = Nothing
    ''' <summary>
    ''' Only category, credit and restriction class are sent along with the ID, so changes to Debit,
    ''' RestrictType or RestrictStatus on itm aren't written by this call.
    ''' </summary>
    Public Function Save(itm As AbonentCredit) As Boolean
        If cmdSave Is Nothing Then cmdSave = MSSQL.NewCommand(cn, "ab_mc_abonentcreditsave", True)
        With cmdSave
            .Parameters("@id").Value = itm.ID
            .Parameters("@categoryid").Value = DALHelper.ValidateParameter(itm.CategoryID)
            .Parameters("@credit").Value = itm.Credit
            .Parameters("@restrictclass").Value = itm.RestrictClass

            .ExecuteNonQuery()
            ' Any nonzero value in the first parameter after execution means success.
            Return CInt(.Parameters(0).Value) <> 0
        End With
    End Function
    Private cmdAdd As SqlCommand = Nothing
    ''' <summary>
    ''' Returns the integer from the first parameter after execution; no AbonentCredit object is
    ''' created or updated.
    ''' </summary>
    Public Function Add(AbonentID As Integer, CategoryID As Integer?, Credit As Decimal, RestrictType As RestrictType, RestrictClass As String) As Integer
        If cmdAdd Is Nothing Then cmdAdd = MSSQL.NewCommand(cn, "ab_mc_abonentcreditadd", True)
        With cmdAdd
            .Parameters("@abonentid").Value = AbonentID
            .Parameters("@categoryid").Value = DALHelper.ValidateParameter(CategoryID)
            .Parameters("@credit").Value = Credit
            .Parameters("@restricttype").Value = RestrictType
            .Parameters("@restrictclass").Value = RestrictClass

            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value)
        End With
    End Function
    Public Function Delete(ID As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentcreditdelete", True)

        cmd.Parameters("@id").Value = ID
        cmd.ExecuteNonQuery()
        ' Only a positive value counts as success.
        Return CInt(cmd.Parameters(0).Value) > 0
    End Function
    Public Function Delete(itm As AbonentCredit) As Boolean
        Return Delete(itm.ID)
    End Function

    ''' <summary>
    ''' Each filter is optional, and any left as Nothing goes through ValidateParameter, so callers
    ''' can give one, several or none. Only the first result row is used, and Nothing comes back
    ''' when there is none.
    ''' </summary>
    Public Function Stats(Optional creditid As Integer? = Nothing, Optional id As Integer? = Nothing, Optional CategoryID As Integer? = Nothing) As CreditStats
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentcreditstats", True)
        cmd.Parameters("@creditid").Value = DALHelper.ValidateParameter(creditid)
        cmd.Parameters("@id").Value = DALHelper.ValidateParameter(id)
        cmd.Parameters("@categoryid").Value = DALHelper.ValidateParameter(CategoryID)
        Using rs = cmd.ExecuteReader
            If rs.Read Then Return New CreditStats(rs)
        End Using
        Return Nothing
    End Function
    ''' <summary>
    ''' Shared factory equal to New(cn); each call gives a fresh instance with its own cached
    ''' commands.
    ''' </summary>
    Public Shared Function Instance(cn As SqlConnection) As AbonentCredits
        Return New AbonentCredits(cn)
    End Function
End Class

''' <summary>
''' Credit totals read from one stats row, where the two child totals may be absent.
''' </summary>
Public Class CreditStats
    Public Property AllCredit() As Decimal
    Public Property ParentDepartmentsCredit() As Decimal
    Public Property ParentAbonentsCredit() As Decimal
    Public Property ChildDepartmentsCredit() As Decimal
    Public Property ChildAbonentsCredit() As Decimal
    Public Sub New(rs As SqlDataReader)
        Me.AllCredit = DataReader.GetDecimalValue(rs, "AllCredit")
        Me.ParentDepartmentsCredit = DataReader.GetDecimalValue(rs, "ParentDepartmentsCredit")
        Me.ParentAbonentsCredit = DataReader.GetDecimalValue(rs, "ParentAbonentsCredit")
        ' The Catch swallows any error from these two reads. If the first read fails, both child
        ' totals stay 0; if only the second fails, the first keeps its value.
        Try
            Me.ChildDepartmentsCredit = DataReader.GetDecimalValue(rs, "ChildDepartmentsCredit")
            Me.ChildAbonentsCredit = DataReader.GetDecimalValue(rs, "ChildAbonentsCredit")

        Catch
        End Try
    End Sub
End Class
