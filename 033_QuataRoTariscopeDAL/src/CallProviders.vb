' Reads and writes call provider records through stored procedures on a connection supplied by the
' caller, and maps the result rows to CallProvider objects. Each method builds its own command on
' that shared connection, so the connection must already be open before any call. Write methods
' take their result from the command's first parameter after execution. For adds that value
' becomes the new ID, and Delete counts a value above zero as success. Reads use only the first
' row, except Load, which maps every row through MSSQL.GetList. A CallProvider fills itself from a
' record by letting EntityBase read the base columns first and then reading its own.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL
Imports System.Reflection

''' <summary>
''' Rekordy połączeń
''' </summary>
''' <remarks></remarks>
Public Class CallProviders
    ''' <summary>
    ''' Only stored here. This class never opens or closes the connection, so its lifetime belongs
    ''' to the caller.
    ''' </summary>
    Private ReadOnly _cn As SqlConnection

    Public Sub New(cn As SqlConnection)
        Me._cn = cn
    End Sub

    ''' <summary>
    ''' Wczytuje listę wszystkich dostawców połączeń
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Load() As List(Of CallProvider)
        ' Calls the same procedure as Details but sets no @id value, and maps every returned row
        ' into the list.
        Return New SqlCommand("ab_mc_callproviderdetails", Me._cn).ExecuteReader().Using(Function(rs) MSSQL.GetList(Of CallProvider)(rs))
    End Function

    ''' <summary>
    ''' Szczegóły dostawcy połączeń
    ''' </summary>
    ''' <param name="ID">ID dostawcy</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Details(ByVal ID As Integer) As CallProvider
        With NewCommand(Me._cn, "ab_mc_callproviderdetails", True)
            .Parameters("@id").Value = ID
            Using rs As SqlDataReader = .ExecuteReader()
                ' Only the first row is mapped. An empty result returns Nothing, so callers must
                ' check for it before use.
                If rs.Read() Then
                    Details = New CallProvider(rs)
                Else
                    Details = Nothing
                End If
            End Using
        End With
    End Function

    ''' <summary>
    ''' Zapisuje zmiany dla określonego dostawcy połączeń
    ''' </summary>
    ''' <param name="itm"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Save(ByVal itm As CallProvider) As Integer
        ' An ID above zero means the record exists and goes to the update procedure; zero or less
        ' goes to the add procedure. For example, ID 5 calls ab_mc_callprovidersave, while a new
        ' object with ID 0 calls ab_mc_callprovideradd.
        If itm.ID > 0 Then
            With NewCommand(Me._cn, "ab_mc_callprovidersave", True)
                With .Parameters
                    .Item("@id").Value = itm.ID
                    .Item("@name").Value = itm.Name
                    .Item("@description").Value = itm.Description
                End With
                .ExecuteNonQuery()
                Return .Parameters(0).Value
            End With
        Else
            With NewCommand(Me._cn, "ab_mc_callprovideradd", True)
                With .Parameters
                    .Item("@name").Value = itm.Name
                    .Item("@description").Value = itm.Description
                End With
                .ExecuteNonQuery()
                ' The new ID is written back onto the passed object, so a later Save of the same
                ' object takes the update branch instead of adding a duplicate.
                itm.ID = .Parameters(0).Value
                Return itm.ID
            End With
        End If
    End Function

    ''' <summary>
    ''' Zapisuje zmiany dla określonego dostawcy połączeń
    ''' </summary>
    ''' <param name="ID"></param>
    ''' <param name="Name"></param>
    ''' <param name="Description"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Save(ByVal ID As Integer, ByVal Name As String, Optional ByVal Description As String = Nothing) As Integer
        ' Unlike the object overload, this always runs the update procedure. A Name or Description
        ' of Nothing skips setting that parameter rather than assigning a null to it.
        With NewCommand(Me._cn, "ab_mc_callprovidersave", True)
            With .Parameters
                .Item("@id").Value = ID
                If Name IsNot Nothing Then .Item("@name").Value = Name
                If Description IsNot Nothing Then .Item("@description").Value = Description
            End With
            .ExecuteNonQuery()
            Return .Parameters(0).Value
        End With
    End Function

    ''' <summary>
    ''' Usuwa określonego dostawcę połączeń
    ''' </summary>
    ''' <param name="ID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Delete(ByVal ID As Integer) As Boolean
        With NewCommand(Me._cn, "ab_mc_callproviderdelete", True)
            .Parameters("@id").Value = ID
            .ExecuteNonQuery()
            ' The first parameter is converted to Integer, and only a value above zero counts as a
            ' delete. For example, 1 returns True, while 0 or -1 returns False.
            Return CInt(.Parameters(0).Value) > 0
        End With
    End Function

    ''' <summary>
    ''' Usuwa określonego dostawcę połączeń
    ''' </summary>
    ''' <param name="itm"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Delete(ByVal itm As CallProvider) As Boolean
        ' Only the object's ID is used; its other fields play no part in the delete.
        Return Delete(itm.ID)
    End Function

    ''' <summary>
    ''' Dodaje nowego dostawcę połączeń
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal Name As String) As Integer
        ' Sends only the name, with no description. The result is whatever the procedure leaves in
        ' the first parameter.
        With NewCommand(Me._cn, "ab_mc_callprovideradd", True)
            .Parameters("@name").Value = Name
            .ExecuteNonQuery()
            Return .Parameters(0).Value
        End With
    End Function

    ''' <summary>
    ''' Tworzy kopię rekordu o określonym ID
    ''' </summary>
    ''' <param name="FromID"></param>
    ''' <param name="Name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddCopy(ByVal FromID As Integer,
                            Optional ByVal Name As String = "New provider") As Integer
        ' Copies the record FromID under the given name, which defaults to "New provider" when the
        ' caller leaves it out.
        With NewCommand(Me._cn, "ab_mc_callprovidercopy", True)
            .CommandTimeout = 0 'no timeout
            .Parameters("@fromid").Value = FromID
            .Parameters("@name").Value = Name
            .ExecuteNonQuery()
            Return .Parameters(0).Value
        End With
    End Function

    ''' <summary>
    ''' Sprawdza czy dostawca to połączenia przychodzące czy wychodzące
    ''' </summary>
    ''' <param name="CallProviderID"></param>
    ''' <returns>True jeżeli to dostawca połączeń przychodzących, false to dostawca wychodzących</returns>
    ''' <remarks></remarks>
    Public Function IsOutgoing(ByVal CallProviderID As Integer) As Boolean
        With NewCommand(Me._cn, "ab_mc_providers_inc", True)
            .Parameters("@id").Value = CallProviderID
            Using rs = .ExecuteReader()
                ' The return value of Read is ignored and HasRows decides the result, so an empty
                ' result gives False. A row whose first column is above zero gives True: 3 returns
                ' True and 0 returns False.
                rs.Read()
                If rs.HasRows Then
                    Return CInt(rs.Item(0)) > 0
                Else
                    Return False
                End If
            End Using
        End With
    End Function

    ''' <summary>
    ''' Pobiera nazwę dostawcy
    ''' </summary>
    ''' <param name="CallProviderID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetName(ByVal CallProviderID As Integer) As String
        With NewCommand(Me._cn, "ab_mc_providers_name", True)
            .CommandTimeout = 0
            .Parameters("@id").Value = CallProviderID
            Using rs = .ExecuteReader()
                rs.Read()

                ' Returns the first column of the first row. When there are no rows it returns
                ' String.Empty rather than Nothing.
                If rs.HasRows Then
                    Return rs.Item(0)
                Else
                    Return String.Empty
                End If
            End Using
        End With
    End Function

    ''' <summary>
    ''' Shared factory that does the same as calling the constructor with this connection.
    ''' </summary>
    Public Shared Function Instance(ByVal cn As SqlConnection) As CallProviders
        Return New CallProviders(cn)
    End Function
End Class

''' <summary>
''' Informacje o dostawcy połączeń
''' </summary>
''' <remarks></remarks>
<Obfuscation(Exclude:=True)>
Public Class CallProvider
    Inherits EntityBase

    Public Const BaseProviderId As Integer = 0
    Public Const DefaultProviderId As Integer = 1

    Public Property Description As String
    Public Property Name As String
    Public Property IncomingProviderID As Integer
    Public Property OutgoingProviderID As Integer

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The reader must already sit on a row (Read returned True), as it does in Details. This
    ''' constructor does not advance the reader.
    ''' </summary>
    Public Sub New(ByVal rs As IDataRecord)
        MyBase.New()
        Read(rs)
    End Sub

    ''' <summary>
    ''' The base columns are read first, then the four provider columns by name. A result set used
    ''' here must contain all of these columns.
    ''' </summary>
    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)
        Me.Name = DataReader.GetStringValue(rs, "Name")
        Me.Description = DataReader.GetStringValue(rs, "Description")
        Me.IncomingProviderID = DataReader.GetInt32Value(rs, "IncomingProviderID")
        Me.OutgoingProviderID = DataReader.GetInt32Value(rs, "OutgoingProviderID")
    End Sub

    ''' <summary>
    ''' Returns Name so that lists and bound controls display the provider's name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.Name
    End Function
End Class
