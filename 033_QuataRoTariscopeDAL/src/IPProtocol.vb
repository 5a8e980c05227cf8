' Loads every IP protocol with a plain SELECT on the given connection and maps each row to an
' IPProtocol entity through the shared list helper.
Imports QuataRo.Shared.Components.DAL
Imports Microsoft.Data.SqlClient

Public Class IPProtocols
    Private cn As SqlConnection


    Public Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub

    Public Function Load() As List(Of IPProtocol)
        Dim protocols As List(Of IPProtocol)
        ' The command runs directly on cn, so the connection must already be open; the Using
        ' closes the reader once mapping is done.
        Using rs = New SqlCommand("SELECT ID, Description, About FROM dbo.IPProtocols", cn).ExecuteReader
            protocols = MSSQL.GetList(Of IPProtocol)(rs)
        End Using
        Return protocols
    End Function

End Class

<System.Reflection.Obfuscation(Exclude:=True)> Public Class IPProtocol
    Inherits EntityBase

    Public Property Description As String
    Public Property About As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal rs As IDataRecord)
        Read(rs)
    End Sub

    ''' <summary>
    ''' Shared columns come from the base Read; Description and About match the columns named in the
    ''' SELECT above.
    ''' </summary>
    Friend Overrides Sub Read(ByVal rs As IDataRecord)
        MyBase.Read(rs)
        Description = DataReader.GetStringValue(rs, "Description")
        About = DataReader.GetStringValue(rs, "About")
    End Sub
End Class
