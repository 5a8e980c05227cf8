' Enumerations used across the data layer for filters, scheduled jobs, restrictions, payments,
' notifications, audit events and orders. A member without an explicit value takes the previous
' value plus one, and the first member starts at zero. Inserting a member in the middle therefore
' shifts every later value, and any value saved as a number would then map to a different member.
' Many of these enums carry EnumTypeConverter from EnumLocalizer for their text conversion.
Imports System.ComponentModel
Imports EnumLocalizer

''' <summary>
''' Values run from Auto 0 to List 6. Group is written in brackets because it is a Visual Basic
''' keyword.
''' </summary>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum EnumEndpointFilterType
    Auto
    Extension
    Externalnumber
    Subscriber
    [Group]
    Trunkorgateway
    List
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum EnumFilterPeriod
    NoFilter
    Today
    Yesterday
    ThisWeek
    PreviousWeek
    ThisMonth
    PreviousMonth
    ThisYear
    PreviousYear
    CustomMonth
    CustomYear
    CustomPeriod
End Enum

Public Enum ImportStatus
    General
    Tarifs
    Telephones
    Finished
End Enum

Public Enum RestrictQueueItemType
    ''' <summary>
    ''' The Restrict members are 1 to 3, and each Unrestrict counterpart is exactly 3 higher; for
    ''' example, RestrictLine 2 pairs with UnrestrictLine 5.
    ''' </summary>
    Unknown = 0
    RestrictSubscriber = 1
    RestrictLine = 2
    RestrictDepartment = 3
    UnrestrictSubscriber = 4
    UnrestrictLine = 5
    UnrestrictDepartment = 6
End Enum

''' <summary>
''' The values start at 1, so a default value of 0 matches no named member.
''' </summary>
Public Enum enumPermissionType
    PBXPermission = 1
    DepartmentPermission = 2
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum JobPeriodEnum
    Once
    EveryHour
    EveryDay
    EveryWeek
    EveryMonth
    EveryYear
    EveryMinute
    OnServiceStart
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum ActionTypeEnum
    Report
    FullBackup
    DifferentialBackup
    BackupCalls
    UpdateCurrency
    SynchronizeSubscribersAD
    ChargeServices
    Execute
    [Group]
    Newsletter
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum ChainTypeEnum
    ''' <summary>
    ''' Only Independent is pinned to 0; Dependent through Together take the values 1 to 4.
    ''' </summary>
    Independent = 0
    Dependent
    IndependentFeedback
    DependentFeedback
    Together
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum JobStatusEnum
    NotRunning
    Running
    Queued
End Enum

<System.Reflection.Obfuscation(Exclude:=True)>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum RestrictType
    Money
    Seconds
End Enum

<System.Reflection.Obfuscation(Exclude:=True)>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum RestrictStatus
    NotRestricted
    Restricted
    QueueRestrict
    QueueUnrestrict
End Enum

<System.Reflection.Obfuscation(Exclude:=True)>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum PaymentType
    Unknown
    Cash
    Receipt
    BankAccount
    PinCode
    Web
End Enum

''' <summary>
''' Call Type Category
''' </summary>
''' <remarks>Representing CallTypes.CategoryID</remarks>
<System.Reflection.Obfuscation(Exclude:=True)>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum CategoryType
    Unknown = -1
    System = 0
    Custom = 1
    Fraud = 2
End Enum

<System.Reflection.Obfuscation(Exclude:=True)>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum Gender As Integer
    Unknown = -1
    ''' <summary>
    ''' Female is 0, so a Gender left at its default reads as Female, not Unknown.
    ''' </summary>
    Female = 0
    Male = 1
    Other = 2
End Enum

<System.Reflection.Obfuscation(Exclude:=True)>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum ServicePeriodEnum
    ''' <summary>
    ''' Auto -3 and Unknown -1 leave -2 unused; Manual is 0 and the members after it count up, from
    ''' EveryDay 1 to Hourly 6.
    ''' </summary>
    Auto = -3
    Unknown = -1
    Manual = 0
    EveryDay
    EveryWeek
    EveryMonth
    EveryYear
    Application
    Hourly
End Enum

<System.Reflection.Obfuscation(Exclude:=True)>
Public Enum IssueStatusEnum
    Open
    ClosedByAdmin
    ClosedByAbonent
End Enum

<System.Reflection.Obfuscation(Exclude:=True)>
<TypeConverter(GetType(EnumTypeConverter))>
Public Enum DeliveryType
    NotDefined = 0
    ByMail = 1
    Courier = 2
    SelfPickup = 3
    Email = 4
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum AbonentListEnum
    SQL = 0
    Abonents = 1
    Groups = 2
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum EnumDateType
    Unknown
    Workday
    Saturday
    Sunday
    Holiday
End Enum

<TypeConverter(GetType(EnumTypeConverter))>
Public Enum AuditEventTypeEnum
    Unknown
    Update
    Delete
    Insert
    Other
End Enum

''' <summary>
''' Backed by Byte; the members here use 0 to 10, and values can go up to 255.
''' </summary>
Public Enum GlobalNotificationType As Byte
    Unknown
    Holiday
    Watchdog
    NewUpdate
    SupportExpire
    Issue
    TrialEnds
    Fraud
    ServicesCalendar
    NewYearCongratulation
    NewYearCalendar
End Enum

Public Enum AccountHistoryItemType
    All
    Charges
    Payments
End Enum

Public Enum OrderEndActionEnum
    Empty
    ChargeService
End Enum

Public Enum OrderStateEnum
    NewOrder
    InAction
    Completed
    Canceled
End Enum

''' <summary>
''' The values are Subscriber 0, Group 1 and Trunk 2.
''' </summary>
Public Enum LimitingObjectTypeEnum
    Subscriber
    Group
    Trunk
End Enum
