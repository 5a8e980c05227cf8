' Holds one tax record, with short and full names, a code and a percentage. It is filled from a
' reader row after the base class reads its own fields, and its text form is the full name.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL


<System.Reflection.Obfuscation(Exclude:=True)>
Public Class Tax
    Inherits EntityBase
    Public Property ShortName As String
    Public Property FullName As String
    Public Property Code As String
    Public Property Percentage As Double
    Public Sub New()

    End Sub
    Public Sub New(ByVal rs As SqlDataReader)
        ' The base reads first, and then ID is assigned again from the "ID" column.
        MyBase.Read(rs)
        With Me
            .ID = DataReader.GetInt32Value(rs, "ID")
            .FullName = DataReader.GetStringValue(rs, "FullName")
            .ShortName = DataReader.GetStringValue(rs, "ShortName")
            .Code = DataReader.GetStringValue(rs, "Code")
            .Percentage = DataReader.GetDoubleValue(rs, "Percentage")
        End With
    End Sub
    Public Overrides Function ToString() As String
        ' Returns only FullName, leaving out the short name and code.
        Return FullName
    End Function
End Class
