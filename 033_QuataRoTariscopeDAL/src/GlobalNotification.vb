' Global notification record with a type, a resolved flag and a text payload. Rows are mapped
' through Read, and the parameterless constructor starts with an unknown type and empty data.
Imports QuataRo.Shared.Components.DAL

<Serializable, System.Reflection.Obfuscation(Exclude:=True)> Public Class GlobalNotification
    Inherits EntityBase

#Region "Body"

    Public Property Type As GlobalNotificationType
    Public Property Resolved As Boolean
    Public Property Data As String

#End Region

    Public Sub New()
        ID = 0
        Type = GlobalNotificationType.Unknown
        Data = ""
    End Sub


    Public Sub New(ByVal rs As IDataRecord)
        Read(rs)
    End Sub

    Friend Overrides Sub Read(ByVal rs As System.Data.IDataRecord)
        MyBase.Read(rs)
        ' DirectCast needs the column to arrive boxed exactly as Byte, so a column of another
        ' integer type throws rather than converting.
        Type = CType(DirectCast(rs("Type"), Byte), GlobalNotificationType)
        Data = DataReader.GetStringValue(rs, "Data")
        Resolved = Convert.ToBoolean(rs("Resolved"))
    End Sub

End Class
