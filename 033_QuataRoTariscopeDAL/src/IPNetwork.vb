' IP network entity with text network and mask, a numeric IPFrom/IPTo pair, and provider, category
' and tariff IDs, all filled from one data row by Read.
Imports QuataRo.Shared.Components.DAL

<System.Reflection.Obfuscation(Exclude:=True)> Public Class IPNetwork
    Inherits EntityBase
    Public Property Network As String
    Public Property Mask As String
    Public Property IPFrom As Long
    Public Property IPTo As Long
    Public Property CategoryID As Integer
    Public Property TarifID As Integer
    Public Property ProviderID As Integer
    Public Property Description As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal rs As IDataRecord)
        Read(rs)
    End Sub

    ''' <summary>
    ''' Shared columns go through the base Read first. The IDs are read as 32-bit and the bounds as
    ''' 64-bit values, so the query must return every named column.
    ''' </summary>
    Friend Overrides Sub Read(ByVal rs As IDataRecord)
        MyBase.Read(rs)
        Network = DataReader.GetStringValue(rs, "Network")
        Mask = DataReader.GetStringValue(rs, "Mask")
        IPFrom = DataReader.GetInt64Value(rs, "IPFrom")
        IPTo = DataReader.GetInt64Value(rs, "IPTo")
        Description = DataReader.GetStringValue(rs, "Description")
        ProviderID = DataReader.GetInt32Value(rs, "ProviderID")
        CategoryID = DataReader.GetInt32Value(rs, "CategoryID")
        TarifID = DataReader.GetInt32Value(rs, "TarifID")
    End Sub

End Class
