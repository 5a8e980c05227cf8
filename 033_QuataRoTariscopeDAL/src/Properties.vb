' Reads and writes named key/value settings held in the database, with constants for the keys the
' program uses. Single values go through GetProperty and SetProperty, List returns every row as a
' DbProperty, and Delete removes one key. SetProperty and Delete swallow any exception and report
' it as False. GetProperty and List let errors reach the caller.
Imports QuataRo.Shared.Components.DAL
Imports Microsoft.Data.SqlClient

Public Class Properties

    Public Const LOCKACCOUNTSBEFORE As String = "LOCKACCOUNTSBEFORE"
    Public Const COUNTRYCODE As String = "COUNTRYCODE"
    Public Const REGIONCODE As String = "REGIONCODE"
    Public Const COMPANYNAME As String = "COMPANYNAME"
    Public Const VAT As String = "VAT"
    Public Const UPDATEACCOUNTS As String = "UPDATEACCOUNTS"
    Public Const UPDATEDEBITS As String = "UPDATEDEBITS"
    Public Const TARIFF As String = "TARIFF"
    Public Const FIELDMODIFIERPREFIX As String = "NAME:"
    Public Const DNCOLLISIONS As String = "DNCOLLISIONS"
    Public Const DatabaseVersion As String = "version"
    Public Const AUTOASSIGNEDACCOUNTID As String = "AUTOASSIGNEDACCOUNTID"
    Public Const ACRORD32 As String = "ACRORD32"
    Public Const PRINTERNAME As String = "PRINTERNAME"
    Public Const SHOWACTIVE As String = "SHOWACTIVESERVICEONLY"
    Public Const AIGROUPINDEX As String = "AIGROUPINDEX"
    Public Const AIPREDICITONTRESHOLD As String = "AIPREDICITONTRESHOLD"
    Public Const LASTBUILDDATE As String = "LASTBUILDDATE"
    Public Const USEORIGINALLOCAL As String = "useroriginallocal"
    Public Const DNCOLLISIONWARNING As String = "1"
    Public Const DNCOLLISIONDENY As String = "2"


    Public Shared Function GetProperty(ByVal cn As SqlConnection, ByVal key As String) As String
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_getproperty", True)
        cmd.Parameters("@key").Value = key
        ' @value is seeded before execution and read back afterwards, converted with ToString, as
        ' the setting's value.
        cmd.Parameters("@value").Value = ""
        cmd.ExecuteNonQuery()
        Return cmd.Parameters("@value").Value.ToString
    End Function

    Public Shared Function SetProperty(ByVal cn As SqlConnection, _
                                       ByVal key As String, ByVal value As String, ByVal description As String) As Boolean
        ' Any failure, whether in building or in running the command, yields False instead of an
        ' exception, so callers learn only that the save failed.
        Try
            Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_saveproperty", True)
            cmd.Parameters("@key").Value = key
            cmd.Parameters("@value").Value = value
            cmd.Parameters("@description").Value = description
            cmd.ExecuteNonQuery()
            Return True
        Catch
            Return False
        End Try
    End Function


    Public Shared Function List(ByVal cn As SqlConnection) As List(Of DbProperty)
        Dim lst As New List(Of DbProperty)
        ' Errors are passed on to the caller, so an empty list means there are no settings.
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_propertydetails", True)
        Using rs As SqlDataReader = cmd.ExecuteReader
            While rs.Read
                ' Each row must carry Key, Value and Description columns, which the DbProperty
                ' constructor reads by name.
                lst.Add(New DbProperty(rs))
            End While
        End Using

        Return lst
    End Function


    Public Shared Function Delete(ByVal cn As SqlConnection, ByVal key As String) As Boolean
        ' As in SetProperty, a failure returns False. True only means no exception was raised, not
        ' that the key existed.
        Try
            Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_propertydelete", True)
            cmd.Parameters("@key").Value = key
            cmd.ExecuteNonQuery()
            Return True
        Catch
            Return False
        End Try
    End Function

End Class
