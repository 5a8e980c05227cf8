' Keeps damaged days, each identified by year, month, day and a PBX id, in the DamagedDays table,
' and maps rows to DamagedDay objects. Reads and deletes use plain SQL text, while adding and
' updating use stored procedures. Every method catches all exceptions: Load then returns whatever
' it read before the failure, and the write methods return False, so True means only that no
' exception was raised. A DamagedDay whose PBXID is Nothing makes the write methods fail at
' PBXID.Value and so return False.
Imports Microsoft.Data.SqlClient

Public Class DamagedDays
    Private ReadOnly cn As SqlConnection

    Public Shared Function Instance(cn As SqlConnection) As DamagedDays
        Return New DamagedDays(cn)
    End Function

    Public Function Load() As List(Of DamagedDay)
        Dim retval As New List(Of DamagedDay)
        Try
            ' Reads every row of the table, without filtering or ordering.
            Using rs = MSSQL.NewQuery(cn, "select * from DamagedDays", 30).ExecuteReader
                While rs.Read
                    retval.Add(New DamagedDay(rs))
                End While
            End Using
        Catch
        End Try

        Return retval
    End Function

    Public Function Add(itm As DamagedDay) As Boolean
        Try
            With MSSQL.NewCommand(cn, "ab_mc_damagedday_add", True)
                .Parameters("@year").Value = itm.Year
                .Parameters("@month").Value = itm.Month
                .Parameters("@day").Value = itm.Day
                With .Parameters
                    .Item("@pbxid").Value = itm.PBXID.Value
                    .Item("@description").Value = itm.Description
                End With
                .ExecuteNonQuery()
            End With
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' oldDay supplies the key of the row to change, and newDay supplies its new key and
    ''' description; oldDay's description is not used.
    ''' </summary>
    Public Function Update(oldDay As DamagedDay, newDay As DamagedDay) As Boolean
        Try
            With MSSQL.NewCommand(cn, "ab_mc_damagedday_update", True)
                .Parameters("@year").Value = oldDay.Year
                .Parameters("@month").Value = oldDay.Month
                .Parameters("@day").Value = oldDay.Day
                With .Parameters
                    .Item("@pbxid").Value = oldDay.PBXID.Value
                    .Item("@nyear").Value = newDay.Year
                    .Item("@nmonth").Value = newDay.Month
                    .Item("@nday").Value = newDay.Day
                    .Item("@npbxid").Value = newDay.PBXID.Value
                    .Item("@description").Value = newDay.Description
                End With
                .ExecuteNonQuery()
            End With
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function Delete(itm As DamagedDay) As Boolean
        Try
            With MSSQL.NewQuery(cn, "delete from DamagedDays where [Year] = @year and [Month] = @month and [Day] = @day and PBXID_KEY = @pbxid", 30)
                .Parameters.AddWithValue("@year", itm.Year)
                .Parameters.AddWithValue("@month", itm.Month)
                .Parameters.AddWithValue("@day", itm.Day)
                .Parameters.AddWithValue("@pbxid", itm.PBXID.Value)
                ' Deletes by the full four-part key; when no row matches, no exception is raised
                ' and True is still returned.
                .ExecuteNonQuery()
            End With
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function DeleteAll() As Boolean
        Try
            ' Removes every damaged day for every PBX.
            MSSQL.NewQuery(cn, "delete from DamagedDays", 30).ExecuteNonQuery()
            Return True
        Catch
            Return False
        End Try
    End Function


    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub
End Class

''' <summary>
''' Serializable damaged-day record; both constructors leave PBXID at -1 instead of Nothing.
''' </summary>
<Serializable>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class DamagedDay
    Private _Year As Integer
    ''' <summary>
    ''' Month and Day are bytes, wide enough for 1 to 12 and 1 to 31, but nothing here checks those
    ''' ranges.
    ''' </summary>
    Private _Month As Byte
    Private _Day As Byte
    Private _PBXID As Integer?
    Private _Description As String

    Public Property Year() As Integer
        Get
            Return Me._Year
        End Get
        Set(ByVal value As Integer)
            Me._Year = value
        End Set
    End Property
    Public Property Month() As Byte
        Get
            Return Me._Month
        End Get
        Set(ByVal value As Byte)
            Me._Month = value
        End Set
    End Property
    Public Property Day() As Byte
        Get
            Return Me._Day
        End Get
        Set(ByVal value As Byte)
            Me._Day = value
        End Set
    End Property
    Public Property PBXID() As Integer?
        Get
            Return Me._PBXID
        End Get
        Set(ByVal value As Integer?)
            Me._PBXID = value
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
    Public Sub New()
        PBXID = -1
    End Sub

    Public Sub New(rs As IDataRecord)
        Call Read(rs)
    End Sub

    Public Sub Read(rs As IDataRecord)
        Year = QuataRo.Shared.Components.DAL.DataReader.GetInt32Value(rs, "Year")
        PBXID = QuataRo.Shared.Components.DAL.DataReader.GetNullableInt32(rs, "PBXID")
        ' DirectCast needs the column to come back as a Byte, that is SQL tinyint; any other
        ' numeric type or NULL raises InvalidCastException.
        Month = DirectCast(rs("Month"), Byte)
        Day = DirectCast(rs("Day"), Byte)
        Description = QuataRo.Shared.Components.DAL.DataReader.GetStringValue(rs, "Description")
        ' A NULL PBXID is stored as -1, so after Read PBXID always has a value.
        If Not PBXID.HasValue Then
            PBXID = -1
        End If
    End Sub
End Class
