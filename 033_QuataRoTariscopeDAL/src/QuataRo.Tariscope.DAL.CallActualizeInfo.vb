' Holds plain public fields that carry a call's type and direction, plus the abonent, abonent
' plane, telephone, zone and category IDs of both ends, with no logic of its own.
Imports QuataRo.Shared.Components.DAL
Imports QuataRo.Tariscope.Common


Public Class CallActualizeInfo
    Public [CallType] As EnumCallType
    Public [CallDirection] As CallDirection
    Public [FromAbonentID] As Integer
    Public [FromAbonentPlaneID] As Integer
    Public [ToAbonentID] As Integer
    Public [ToAbonentPlaneID] As Integer
    Public [FromTelephoneID] As Integer
    Public [ToTelephoneID] As Integer
    Public [FromZoneID] As Integer
    Public [ToZoneID] As Integer
    Public [CategoryID] As Integer

End Class
