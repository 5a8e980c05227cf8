' Holds a key and value read from a data record. Key comes from the "Type" column and Value from
' "Value", and ToString shows only Value.
Imports System.Reflection
Imports QuataRo.Shared.Components.DAL

<Obfuscation(Exclude:=True)>
Public Class DictionaryItem
    Inherits EntityBase
    Public Property Key As String
    Public Property Value As String

    Public Sub New()
    End Sub
    Public Sub New(rs As IDataRecord)
        Read(rs)
    End Sub
    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)

        Key = DataReader.GetStringValue(rs, "Type")
        Value = DataReader.GetStringValue(rs, "Value")
    End Sub

    Public Overrides Function ToString() As String
        Return Value
    End Function
End Class
