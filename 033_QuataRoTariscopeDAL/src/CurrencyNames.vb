''' <summary>
''' Reads and writes currency records through stored procedures on a connection supplied by the
''' caller, turning each result row into a CurrencyName. Each write method reads the first entry of
''' its command's parameter collection after execution and uses it as its result.
''' GetMainCurrencyName chains GetMainCurrency and Details, so a failed lookup of the main currency
''' id flows on as 0 into Details. The connection is only stored, never opened or closed here, so it
''' must already be open when a method runs. Instance is a shortcut for the constructor.
''' </summary>
Public Class CurrencyNames
    Private cn As Microsoft.Data.SqlClient.SqlConnection
    Public Sub New(cn As Microsoft.Data.SqlClient.SqlConnection)
        Me.cn = cn
    End Sub

    Public Function Load() As List(Of CurrencyName)
        Dim retval As New List(Of CurrencyName)
        ' The @id parameter is left unassigned here, unlike in Details; each row the procedure
        ' returns is added in reader order.
        Dim cmd As Microsoft.Data.SqlClient.SqlCommand = QuataRo.Tariscope.MSSQL.NewCommand(cn, "ab_mc_currencydetails", True)
        Using rs As Microsoft.Data.SqlClient.SqlDataReader = cmd.ExecuteReader
            While rs.Read
                Dim itm As New CurrencyName(rs)
                retval.Add(itm)
            End While
        End Using
        Return retval
    End Function

    Public Function Details(ID As Integer) As CurrencyName
        Dim cmd As Microsoft.Data.SqlClient.SqlCommand = QuataRo.Tariscope.MSSQL.NewCommand(cn, "ab_mc_currencydetails", True)
        cmd.Parameters("@id").Value = ID
        Using rs As Microsoft.Data.SqlClient.SqlDataReader = cmd.ExecuteReader
            ' Only the first row is used; with no row the reader is disposed and Nothing is
            ' returned.
            If rs.Read Then
                Return New CurrencyName(rs)
            End If
        End Using
        Return Nothing
    End Function

    Public Function GetMainCurrency() As Integer
        Try
            ' Runs the scalar function as plain text instead of going through NewCommand.
            Dim cmd As New Microsoft.Data.SqlClient.SqlCommand("SELECT dbo.ab_mc_maincurrencyid()", cn) With {.CommandType = CommandType.Text}
            Return CInt(cmd.ExecuteScalar)
        Catch
            Return 0
        End Try
    End Function

    Public Function GetMainCurrencyName() As String
        ' Details returns Nothing when no row matches, so this returns Nothing when there is no
        ' such currency, including when GetMainCurrency returned 0.
        Return Details(GetMainCurrency)?.Name
    End Function

    Public Function SetMainCurrency(ID As Integer) As Integer
        Try
            Dim cmd As Microsoft.Data.SqlClient.SqlCommand = QuataRo.Tariscope.MSSQL.NewCommand(cn, "ab_mc_setmaincurrency", True)
            cmd.Parameters("@id").Value = ID
            cmd.ExecuteNonQuery()
            Return CInt(cmd.Parameters(0).Value)
        Catch
            Return 0
        End Try
    End Function
    Public Function Add(Name As String, Description As String, Code As String) As Integer
        Dim cmd As Microsoft.Data.SqlClient.SqlCommand = QuataRo.Tariscope.MSSQL.NewCommand(cn, "ab_mc_currencyadd", True)
        cmd.Parameters("@name").Value = Name
        cmd.Parameters("@description").Value = Description
        cmd.Parameters("@code").Value = Code
        cmd.ExecuteNonQuery()
        ' The first parameter's value after execution is returned; CInt throws if it is DBNull.
        Return CInt(cmd.Parameters(0).Value)
    End Function

    Public Function Save(itm As CurrencyName) As Integer
        ' Only records with a positive ID can be saved; new currencies go through Add, which takes
        ' plain values instead of an entity.
        If itm.ID > 0 Then
            Dim cmd As Microsoft.Data.SqlClient.SqlCommand = QuataRo.Tariscope.MSSQL.NewCommand(cn, "ab_mc_currencysave", True)
            With cmd.Parameters
                .Item("@id").Value = itm.ID
                .Item("@name").Value = itm.Name
                .Item("@description").Value = itm.Description
                .Item("@code").Value = itm.Code
            End With
            cmd.ExecuteNonQuery()
            Return CInt(cmd.Parameters(0).Value)
        Else
            Throw New Exception("Cannot update nonexisting currency")
        End If
    End Function

    Public Function Delete(item As CurrencyName) As Boolean
        ' Passing Nothing raises a NullReferenceException when item.ID is read.
        Return Delete(item.ID)
    End Function

    Public Function Delete(id As Integer) As Boolean
        ' An id of 0 or below returns False without touching the database.
        If id > 0 Then
            Dim cmd As Microsoft.Data.SqlClient.SqlCommand = QuataRo.Tariscope.MSSQL.NewCommand(cn, "ab_mc_currencydelete", True)
            cmd.Parameters("@id").Value = id
            cmd.ExecuteNonQuery()
            ' True only when the procedure reports a positive value, e.g. 1 gives True, while 0 or
            ' -1 gives False.
            Return CInt(cmd.Parameters(0).Value) > 0
        Else
            Return False
        End If
    End Function

    Public Shared Function Instance(cn As Microsoft.Data.SqlClient.SqlConnection) As CurrencyNames
        Return New CurrencyNames(cn)
    End Function
End Class

''' <summary>
''' Currency entity built from one reader row; its ID and other base fields come from EntityBase.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class CurrencyName
    Inherits EntityBase
    Private _Name As String
    Private _Code As String
    Private _Description As String
    ''' <summary>
    ''' Nullable, so a currency can be held without a current rate.
    ''' </summary>
    Private _CurrentRate As Decimal?
    Public Property Name As String
        Get
            Return Me._Name
        End Get
        Set(value As String)
            Me._Name = value
        End Set
    End Property

    Public Property Code As String
        Get
            Return Me._Code
        End Get
        Set(value As String)
            Me._Code = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return Me._Description
        End Get
        Set(value As String)
            Me._Description = value
        End Set
    End Property

    Public Property CurrentRate As Decimal?
        Get
            Return Me._CurrentRate
        End Get
        Set(value As Decimal?)
            Me._CurrentRate = value
        End Set
    End Property

    Public ReadOnly Property DisplayText As String
        Get
            ' Appends the description in parentheses only when it is non-empty, e.g. Name "Euro"
            ' with Description "EU" gives "Euro (EU)", and with "" gives "Euro".
            Return Name & If(Description.Length > 0, String.Format(" ({0})", Description), String.Empty)
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(rs As Microsoft.Data.SqlClient.SqlDataReader)
        ' The base class reads its part of the current row first; the reader must already be
        ' positioned on a row.
        MyBase.Read(rs)
        Me.Name = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "Name")
        Me.Code = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "Code")
        Me.Description = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "Description")
        Me.CurrentRate = QuataRo.Shared.Components.DAL.DataReader.GetNullableDecimal(rs, "CurrentRate")
    End Sub

    Public Overrides Function ToString() As String
        ' Name alone, without the description that DisplayText adds.
        Return Name
    End Function
End Class
