' Pairs a database field with a directory field string, which in the standard mapping may list
' several comma-separated attribute names or be empty.
Imports System.Reflection

<Serializable>
<Obfuscation(Exclude:=True)>
Public Class MappingItem

    Sub New()
    End Sub
    Sub New(ByVal DatabaseField As SyncDatabaseField, ByVal DirectoryField As String)
        Me.DatabaseField = DatabaseField
        Me.DirectoryField = DirectoryField
    End Sub
    Public Property DatabaseField As SyncDatabaseField

    Public Property DirectoryField As String

    Public Overrides Function ToString() As String
        Return $"{DatabaseField}-{DirectoryField}"
    End Function
End Class
