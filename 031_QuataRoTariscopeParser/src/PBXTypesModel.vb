''' <summary>
''' Holds four string descriptors of a PBX type, orders instances by Name when sorted, and uses the
''' Name as its displayed text.
''' </summary>
<Serializable>
Public Class PBXTypesModel
    Implements IComparable(Of PBXTypesModel)

    Public Property Name As String
    Public Property SupportedEquipment As String
    Public Property ModuleName As String
    Public Property PreferredDatasource As String

    ''' <summary>
    ''' Returns Nothing when Name has not been set.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Function CompareTo(obj As PBXTypesModel) As Integer Implements IComparable(Of PBXTypesModel).CompareTo
        ' Culture-sensitive comparison by Name, where a Nothing name sorts first.
        Return String.Compare(Name, obj.Name)
    End Function
End Class
