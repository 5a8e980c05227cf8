' Holds one service date modifier row, with the same day, yearly flag, day type and description as
' DateModifier but no provider. Read lets EntityBase read its columns first and then reads these
' by name. ToString shows the Description.
Imports System.Reflection
Imports QuataRo.Shared.Components
Imports QuataRo.Shared.Components.DAL
Imports System.Data

<Serializable>
<Obfuscation(Exclude:=True)>
Public Class DateServiceModifier
    Inherits EntityBase

    Public Property DayDate As Date
    Public Property EveryYear As Boolean
    Public Property DayType As Integer
    Public Property Description As String

    Public Sub New()

    End Sub

    Public Sub New(rs As IDataRecord)
        Read(rs)
    End Sub
    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)

        DayDate = DataReader.GetDate(rs, "DayDate")
        EveryYear = DataReader.GetBooleanValue(rs, "EveryYear")
        DayType = DataReader.GetInt32Value(rs, "DayType")
        Description = DataReader.GetStringValue(rs, "Description")
    End Sub

    Public Overrides Function ToString() As String
        Return Description
    End Function

End Class
