' Flow sensor record with an address and a description; the reader constructor hands row loading
' to the base class, and ToString shows the address.
Imports System.Reflection
Imports Microsoft.Data.SqlClient


<Serializable, System.Reflection.Obfuscation(Exclude:=True)> Public Class FlowSensor
    Inherits EntityBase
    Public Property Address As String
    Public Property Description As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal rs As SqlDataReader)
        MyBase.New()
        MyBase.Read(rs)
    End Sub

    Public Overrides Function ToString() As String
        Return Address
    End Function
End Class
