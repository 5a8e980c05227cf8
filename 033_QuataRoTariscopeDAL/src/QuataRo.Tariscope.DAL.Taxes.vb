' Wraps the tax stored procedures on a single connection. Each method builds a new command, sets
' its named parameters, and runs it. Add, Save and Delete take their result from the first
' parameter of the command after it runs. Load returns every row as a Tax, and Details returns the
' first row or Nothing.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL
Imports QuataRo.Tariscope.Common


Public Class Taxes
    Private ReadOnly cn As SqlConnection

    Public Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub
    Public Function Load() As List(Of Tax)
        Dim res As New List(Of Tax)
        ' The Using block closes the reader before the list is returned. A procedure that yields
        ' no rows gives an empty list, not Nothing.
        Using drLoad As SqlDataReader = MSSQL.NewCommand(cn, "ab_mc_taxlist", True).ExecuteReader
            While drLoad.Read
                res.Add(New Tax(drLoad))
            End While
        End Using
        Return res
    End Function
    Public Function Add(ByVal shortName As String) As Integer
        Dim ds As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_taxadd", True)
        ds.Parameters("@shortname").Value = shortName
        ds.ExecuteNonQuery()
        ' The result is read from parameter index 0 after execution, not from a named parameter.
        Return CInt(ds.Parameters(0).Value)
    End Function
    Public Function Save(ByVal tax As Tax) As Integer
        Dim ds As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_taxsave", True)
        ds.Parameters("@id").Value = tax.ID
        ds.Parameters("@shortname").Value = tax.ShortName
        ds.Parameters("@fullname").Value = tax.FullName
        ds.Parameters("@code").Value = tax.Code
        ds.Parameters("@percentage").Value = tax.Percentage
        ds.ExecuteNonQuery()
        ' Same pattern as Add, with the result taken from the first parameter.
        Return CInt(ds.Parameters(0).Value)
    End Function
    Public Function Details(ByVal taxId As Integer) As Tax
        Dim cmdSelectTaxID As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_taxdetails", True)
        cmdSelectTaxID.Parameters("@id").Value = taxId
        Using rs As SqlDataReader = cmdSelectTaxID.ExecuteReader
            ' Only the first row is used, and no row means Nothing is returned.
            If rs.Read Then Return New Tax(rs)
        End Using
        Return Nothing
    End Function
    Public Function Delete(ByVal id As Integer) As Boolean
        Dim ds As SqlCommand = MSSQL.NewCommand(Me.cn, "ab_mc_taxdelete", True)
        ds.Parameters("@id").Value = id
        ds.ExecuteNonQuery()
        ' The first parameter's value, converted to an integer, must be above zero for this to
        ' report True.
        Return CInt(ds.Parameters(0).Value) > 0
    End Function
    ''' <summary>
    ''' Returns a new object each time, with no caching.
    ''' </summary>
    Public Shared Function Instance(ByVal cn As SqlConnection) As Taxes
        Return New Taxes(cn)
    End Function
End Class
