' Stores periods in which a DN is recorded as damaged, each with a from date, to date and
' description, and maps rows to DamagedDN objects. Listing for an abonent runs ad hoc SQL that
' selects rows whose DN belongs to that abonent, while single-row reads and writes go through
' stored procedures. The save and add commands are built on first use and kept in fields, so later
' calls on the same instance overwrite their parameter values and run them again on the connection
' given to the constructor. Save, Add and Delete read the first parameter after execution as their
' result.
Imports Microsoft.Data.SqlClient

Public Class DamagedDNs
    Private cn As SqlConnection
    ''' <summary>
    ''' Created on the first Add call and reused by each later Add on this instance.
    ''' </summary>
    Private cmdAdd As SqlCommand = Nothing
    ''' <summary>
    ''' Created on the first Save call and reused by each later Save on this instance.
    ''' </summary>
    Private cmdSave As SqlCommand = Nothing

    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub

    Public Function Load(ParentAbonent As Abonent) As List(Of DamagedDN)
        ' Uses only the abonent's ID; passing Nothing raises a NullReferenceException.
        Return Load(ParentAbonent.ID)
    End Function

    Public Function Load(AbonentID As Integer) As List(Of DamagedDN)
        Dim retval As New List(Of DamagedDN)
        ' Rows are matched by DNID against the DNs of the abonent, so an abonent with no DNs gives
        ' an empty list.
        Dim cmd As New SqlCommand("SELECT * FROM dbo.ab_mc_brokendns WHERE DNID IN (SELECT ID FROM DNs WHERE AbonentID=@abonentid)", cn)
        cmd.Parameters.AddWithValue("@abonentid", AbonentID)
        Using rs As SqlDataReader = cmd.ExecuteReader()
            While rs.Read
                retval.Add(New DamagedDN(rs))
            End While
        End Using
        Return retval
    End Function

    Public Function Details(ID As Integer) As DamagedDN
        ' Unlike the other calls, this one passes False and adds @id itself with AddWithValue
        ' instead of setting an existing parameter.
        With MSSQL.NewCommand(cn, "ab_mc_brokendndetails", False)
            .Parameters.AddWithValue("@id", ID)
            Using rs As SqlDataReader = .ExecuteReader()
                Return If(rs.Read, New DamagedDN(rs), Nothing)
            End Using
        End With
    End Function

    Public Function Save(itm As DamagedDN) As Boolean
        ' The command is built once; every parameter is reassigned on each call, so no value from
        ' an earlier save carries over.
        If cmdSave Is Nothing Then
            cmdSave = MSSQL.NewCommand(cn, "ab_mc_brokendnsave", True)
        End If
        With cmdSave
            ' DNID is not sent, so saving cannot move a period to another DN; PBXID and DN are not
            ' sent either.
            .Parameters("@id").Value = itm.ID
            .Parameters("@fromdate").Value = itm.FromDate
            .Parameters("@todate").Value = itm.ToDate
            .Parameters("@description").Value = itm.Description
            .ExecuteNonQuery()
            Return CInt(.Parameters(0).Value) > 0
        End With
    End Function

    Public Function Add(DNID As Integer, FromDate As Date, ToDate As Date, Description As String) As Integer
        If cmdAdd Is Nothing Then
            cmdAdd = MSSQL.NewCommand(cn, "ab_mc_brokendnadd", True)
        End If
        With cmdAdd
            .Parameters("@dnid").Value = DNID
            .Parameters("@fromdate").Value = FromDate
            .Parameters("@todate").Value = ToDate
            .Parameters("@description").Value = Description
            .ExecuteNonQuery()
            ' The first parameter's value after execution is returned as an Integer.
            Return CInt(.Parameters(0).Value)
        End With
    End Function

    Public Function Delete(ID As Integer) As Boolean
        With MSSQL.NewCommand(cn, "ab_mc_brokendndelete", True)
            .Parameters("@id").Value = ID
            .ExecuteNonQuery()
            ' True only for a positive value reported by the procedure.
            Return CInt(.Parameters(0).Value) > 0
        End With
    End Function

    Public Function Delete(itm As DamagedDN) As Boolean
        Return Delete(itm.ID)
    End Function

End Class

<System.Reflection.Obfuscation(Exclude:=True)>
Public Class DamagedDN
    Private _ID As Integer
    Private _DNID As Integer
    Private _FromDate As Date
    Private _ToDate As Date
    Private _Description As String
    Private _PBXID As Integer
    Private _DN As String
    Public Property ID() As Integer
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Integer)
            Me._ID = value
        End Set
    End Property
    Public Property DNID() As Integer
        Get
            Return Me._DNID
        End Get
        Set(ByVal value As Integer)
            Me._DNID = value
        End Set
    End Property
    Public Property FromDate() As Date
        Get
            Return Me._FromDate
        End Get
        Set(ByVal value As Date)
            Me._FromDate = value
        End Set
    End Property
    Public Property ToDate() As Date
        Get
            Return Me._ToDate
        End Get
        Set(ByVal value As Date)
            Me._ToDate = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set(ByVal value As String)
            Me._Description = value
        End Set
    End Property
    Public Property PBXID() As Integer
        Get
            Return Me._PBXID
        End Get
        Set(ByVal value As Integer)
            Me._PBXID = value
        End Set
    End Property
    Public Property DN() As String
        Get
            Return Me._DN
        End Get
        Set(ByVal value As String)
            Me._DN = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(rs As SqlDataReader)
        ' A Nothing reader leaves every field at its default: 0, Date.MinValue or Nothing.
        If rs IsNot Nothing Then
            ID = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(rs, "ID")
            DNID = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(rs, "DNID")
            FromDate = QuataRo.Shared.Components.DAL.DataReader.GetDate(rs, "FromDate")
            ToDate = QuataRo.Shared.Components.DAL.DataReader.GetDate(rs, "ToDate")
            Description = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "Description")
            PBXID = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(rs, "PBXID")
            DN = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "DN")
        End If
    End Sub
End Class
