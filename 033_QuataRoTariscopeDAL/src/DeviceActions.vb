''' <summary>
''' Holds the numbered kinds of device action: restricting or lifting restrictions on abonents,
''' departments or trunks, either by category or wholly, plus two plan changes, with None as 0.
''' </summary>
Public Class DeviceActions

    Public Enum DeviceActionType
        None = 0
        RestrictAbonentByCategory = 1
        UnRestrictAbonentByCategory = 2
        RestrictAbonent = 3
        UnRestrictAbonent = 4
        RestrictDepartmentByCategory = 5
        UnRestrictDepartmentByCategory = 6
        RestrictDepartment = 7
        UnRestrictDepartment = 8
        RestrictTrunkByCategory = 9
        UnRestrictTrunkByCategory = 10
        RestrictTrunk = 11
        UnRestrictTrunk = 12
        ChangePlanDN = 13
        ChangePlanAbonent = 14
    End Enum

End Class
