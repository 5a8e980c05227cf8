' Reads and changes department credit rows through stored procedures, reading each row as an
' AbonentCredit. Load and Details share one procedure, told apart by whether @departmentid or @id
' is passed. Save and Add keep their commands in fields that are built on the first call and
' reused afterwards, so an instance holds them for its whole life. Stats reads a single summary
' row.
Imports Microsoft.Data.SqlClient

Public Class DepartmentCredits
    Private ReadOnly cn As SqlConnection
    Private cmdSave As SqlCommand = Nothing
    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub
    Private cmdAdd As SqlCommand = Nothing
    ''' <summary>
    ''' ParentItem must not be Nothing; the credits of its department are returned.
    ''' </summary>
    Public Function Load(ParentItem As Abonent) As List(Of AbonentCredit)
        Return Load(ParentItem.DepartmentID)
    End Function

    Public Function Load(DepartmentID As Integer) As List(Of AbonentCredit)
        Dim lst = New List(Of AbonentCredit)
        ' The filter goes in through AddWithValue: here it is @departmentid, while Details passes
        ' @id to the same procedure.
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_departmentcreditdetails", False)
        cmd.Parameters.AddWithValue("@departmentid", DepartmentID)
        Using rs As SqlDataReader = cmd.ExecuteReader
            While rs.Read
                lst.Add(New AbonentCredit(rs))
            End While
        End Using
        Return lst
    End Function

    Public Function Details(ID As Integer) As AbonentCredit
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_departmentcreditdetails", False)
        cmd.Parameters.AddWithValue("@id", ID)
        Using rs As SqlDataReader = cmd.ExecuteReader
            If rs.Read Then
                Return New AbonentCredit(rs)
            Else
                Return Nothing
            End If
        End Using
    End Function

    Public Function Save(itm As AbonentCredit) As Boolean
        ' Created on the first save and reused by later saves on the same connection.
        If cmdSave Is Nothing Then
            cmdSave = MSSQL.NewCommand(cn, "ab_mc_departmentcreditsave", True)
        End If
        With cmdSave
            .Parameters("@id").Value = itm.ID
            .Parameters("@categoryid").Value = DALHelper.ValidateParameter(itm.CategoryID)
            .Parameters("@credit").Value = itm.Credit
            .Parameters("@restrictclass").Value = itm.RestrictClass
            .ExecuteNonQuery()
            ' True when the first parameter is anything but zero after execution, unlike Delete,
            ' which needs it above zero.
            Return CInt(.Parameters(0).Value) <> 0
        End With
    End Function

    Public Function Add(AbonentID As Integer, CategoryID As Integer?, Credit As Decimal, RestrictType As RestrictType,
                        RestrictClass As String) As Integer
        If cmdAdd Is Nothing Then
            cmdAdd = MSSQL.NewCommand(cn, "ab_mc_departmentcreditadd", True)
        End If
        With cmdAdd
            ' The AbonentID argument is the value bound to @departmentid. The first parameter
            ' after execution is returned as the result.
            .Parameters("@departmentid").Value = AbonentID
            .Parameters("@categoryid").Value = DALHelper.ValidateParameter(CategoryID)
            .Parameters("@credit").Value = Credit
            .Parameters("@restricttype").Value = RestrictType
            .Parameters("@restrictclass").Value = RestrictClass
            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value)
        End With
    End Function

    Public Function Delete(ID As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_departmentcreditdelete", True)
        cmd.Parameters("@id").Value = ID
        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value) > 0
    End Function

    Public Function Delete(itm As AbonentCredit) As Boolean
        Return Delete(itm.ID)
    End Function
    ''' <summary>
    ''' Each filter, including one left as Nothing, is bound after passing through
    ''' DALHelper.ValidateParameter. The first row read becomes the result, or Nothing if no row
    ''' comes back.
    ''' </summary>
    Public Function Stats(Optional creditid As Integer? = Nothing, Optional id As Integer? = Nothing, Optional CategoryID As Integer? = Nothing) As CreditStats
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_departmentcreditstats", True)
        cmd.Parameters("@creditid").Value = DALHelper.ValidateParameter(creditid)
        cmd.Parameters("@id").Value = DALHelper.ValidateParameter(id)
        cmd.Parameters("@categoryid").Value = DALHelper.ValidateParameter(CategoryID)

        Using rs As SqlDataReader = cmd.ExecuteReader
            If rs.Read Then
                Return New CreditStats(rs)
            Else
                Return Nothing
            End If
        End Using
    End Function
    ''' <summary>
    ''' Each call returns a new instance, so cached commands are never shared between callers.
    ''' </summary>
    Public Shared Function Instance(cn As SqlConnection) As DepartmentCredits
        Return New DepartmentCredits(cn)
    End Function
End Class
