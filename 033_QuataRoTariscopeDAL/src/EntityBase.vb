' Base entity that holds an integer ID and fills it from a data record's ID column through an
' overridable Read method.
Imports System.Data
Imports QuataRo.Shared.Components.DAL

<Serializable>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class EntityBase
    Property ID As Integer

    Sub New()

    End Sub

    Sub New(rs As IDataRecord)
        Read(rs)
    End Sub

    Friend Overridable Sub Read(rs As IDataRecord)
        ID = DataReader.GetInt32Value(rs, "ID")
    End Sub

End Class
