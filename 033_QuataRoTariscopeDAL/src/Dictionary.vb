Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL

''' <summary>
''' Wraps stored procedures that read and write type/value dictionary records over the one
''' SqlConnection supplied at construction. Each method builds a command with MSSQL.NewCommand, sets
''' named parameters and runs it. Load lists the types. Details reads full records, filtered by id
''' or type. Add, both Save overloads and Delete write records. Add and Delete take their result
''' from the command's first parameter after execution.
''' </summary>
Public Class Dictionary
    Public Const BanksSaveKey As String = "Bank"
    Public Const PaymentDescriptionSaveKey As String = "PaymentDescription"
    Private ReadOnly cn As SqlConnection
    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub

    ''' <summary>
    ''' Gives one item per type with only Key set. ID and Value stay at their defaults.
    ''' </summary>
    Public Function Load() As List(Of DictionaryItem)
        Dim lst = New List(Of DictionaryItem)
        Using rs = MSSQL.NewCommand(cn, "ab_mc_dictionarylist", True).ExecuteReader()
            While rs.Read
                lst.Add(New DictionaryItem With {.Key = DataReader.GetStringValue(rs, "Type")})
            End While
        End Using
        Return lst
    End Function

    Public Function Add(RecType As String, Value As String) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_dictionaryadd", True)
        cmd.Parameters("@type").Value = RecType
        cmd.Parameters("@value").Value = Value
        cmd.ExecuteNonQuery()
        ' The first parameter is read only after execution. CInt throws if the procedure leaves it
        ' as DBNull.
        Return CInt(cmd.Parameters(0).Value)
    End Function

    Public Function Details(Optional id As Integer = -1, Optional RecType As String = Nothing) As List(Of DictionaryItem)
        Dim lst As New List(Of DictionaryItem)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_dictionarydetails", True)
        ' The defaults of -1 and Nothing leave a parameter unset, so each filter is optional. An
        ' id of 0 is still sent, because the test is >= 0.
        If id >= 0 Then
            cmd.Parameters("@id").Value = id
        End If
        If RecType IsNot Nothing Then
            cmd.Parameters("@type").Value = RecType
        End If
        Using rs = cmd.ExecuteReader
            While rs.Read
                ' Each item is built from the reader's current row.
                lst.Add(New DictionaryItem(rs))
            End While
        End Using
        Return lst
    End Function

    ''' <summary>
    ''' True only means that no exception occurred, not that a row changed.
    ''' </summary>
    Public Function Save(id As Long, value As String) As Boolean
        Try
            Dim cmd = MSSQL.NewCommand(cn, "ab_mc_dictionarysave", True)
            ' Both overloads call the same procedure. This one sets @id, and the other sets @type
            ' instead.
            cmd.Parameters("@id").Value = id
            cmd.Parameters("@value").Value = value
            cmd.ExecuteNonQuery()
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function Save(RecType As String, value As String) As Boolean
        Try
            Dim cmd = MSSQL.NewCommand(cn, "ab_mc_dictionarysave", True)
            cmd.Parameters("@type").Value = RecType
            cmd.Parameters("@value").Value = value
            cmd.ExecuteNonQuery()
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function Delete(item As DictionaryItem) As Boolean
        ' A Nothing item throws here before any database call.
        Return Delete(item.ID)
    End Function

    ''' <summary>
    ''' IDs of zero or below return False without a database call.
    ''' </summary>
    Public Function Delete(id As Integer) As Boolean
        If id > 0 Then
            Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_dictionarydelete", True)
            cmd.Parameters("@id").Value = id
            cmd.ExecuteNonQuery()
            ' A result of 1 gives True, while 0 or a negative value gives False.
            Return CInt(cmd.Parameters(0).Value) > 0
        Else
            Return False
        End If
    End Function

End Class
