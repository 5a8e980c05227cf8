''' <summary>
''' Field identifiers numbered implicitly from DepartmentToken at 0 to Other at 22, so inserting a
''' member shifts every later value.
''' </summary>
Public Enum SyncDatabaseField
    DepartmentToken
    DepartmentName
    AbonentName
    ZipCode
    City
    Street
    Flat
    Email
    CreateDate
    DisconnectDate
    TelephoneNumber
    IPNumber
    MobileNumber
    HomeNumber
    OtherNumber
    IPAddress
    AuxiliaryId
    Description
    Info
    TariffPlan
    ManagedBy
    employeeNumber
    Other
End Enum
