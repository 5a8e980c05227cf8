Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to select calltype.name as period, count(*) as count from calltype_view as calltype left join CallHistoryView as calls on calls.calltype = calltype.IDNUMBER where StartDateTime &gt; &apos;{StartPeriod:yyyy-MM-dd}&apos; and StartDateTime &lt; &apos;{EndPeriod:yyyy-MM-dd}&apos; group by calltype;.
        '''</summary>
        Friend ReadOnly Property Query_GetTarif() As String
            Get
                Return ResourceManager.GetString("Query_GetTarif", resourceCulture)
            End Get
        End Property
    End Module
End Namespace

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class EnumsDescriptions
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("EnumsDescriptions", GetType(EnumsDescriptions).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Backup call&apos;s to external database..
        '''</summary>
        Friend Shared ReadOnly Property Enum_ActionType_BackupCalls() As String
            Get
                Return ResourceManager.GetString("Enum_ActionType_BackupCalls", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Charge services for current period.
        '''</summary>
        Friend Shared ReadOnly Property Enum_ActionType_ChargeServices() As String
            Get
                Return ResourceManager.GetString("Enum_ActionType_ChargeServices", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Make differential backup on external database..
        '''</summary>
        Friend Shared ReadOnly Property Enum_ActionType_DifferentialBackup() As String
            Get
                Return ResourceManager.GetString("Enum_ActionType_DifferentialBackup", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Execute file or executing Internal Subroutine..
        '''</summary>
        Friend Shared ReadOnly Property Enum_ActionType_Execute() As String
            Get
                Return ResourceManager.GetString("Enum_ActionType_Execute", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Make full backup on external database..
        '''</summary>
        Friend Shared ReadOnly Property Enum_ActionType_FullBackup() As String
            Get
                Return ResourceManager.GetString("Enum_ActionType_FullBackup", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export report to file..
        '''</summary>
        Friend Shared ReadOnly Property Enum_ActionType_Report() As String
            Get
                Return ResourceManager.GetString("Enum_ActionType_Report", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Synchronizing Subscribers with Active Directory..
        '''</summary>
        Friend Shared ReadOnly Property Enum_ActionType_SynchronizeSubscribersAD() As String
            Get
                Return ResourceManager.GetString("Enum_ActionType_SynchronizeSubscribersAD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Update currency change rates..
        '''</summary>
        Friend Shared ReadOnly Property Enum_ActionType_UpdateCurrency() As String
            Get
                Return ResourceManager.GetString("Enum_ActionType_UpdateCurrency", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Deleted.
        '''</summary>
        Friend Shared ReadOnly Property Enum_AuditEventType_Delete() As String
            Get
                Return ResourceManager.GetString("Enum_AuditEventType_Delete", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Inserted.
        '''</summary>
        Friend Shared ReadOnly Property Enum_AuditEventType_Insert() As String
            Get
                Return ResourceManager.GetString("Enum_AuditEventType_Insert", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unknown.
        '''</summary>
        Friend Shared ReadOnly Property Enum_AuditEventType_Unknown() As String
            Get
                Return ResourceManager.GetString("Enum_AuditEventType_Unknown", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Updated.
        '''</summary>
        Friend Shared ReadOnly Property Enum_AuditEventType_Update() As String
            Get
                Return ResourceManager.GetString("Enum_AuditEventType_Update", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Don&apos;t create any log.
        '''</summary>
        Friend Shared ReadOnly Property Enum_AutoCreatePeriod_DontCreate() As String
            Get
                Return ResourceManager.GetString("Enum_AutoCreatePeriod_DontCreate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Every Day.
        '''</summary>
        Friend Shared ReadOnly Property Enum_AutoCreatePeriod_EveryDay() As String
            Get
                Return ResourceManager.GetString("Enum_AutoCreatePeriod_EveryDay", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Every Month.
        '''</summary>
        Friend Shared ReadOnly Property Enum_AutoCreatePeriod_EveryMonth() As String
            Get
                Return ResourceManager.GetString("Enum_AutoCreatePeriod_EveryMonth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Every Week.
        '''</summary>
        Friend Shared ReadOnly Property Enum_AutoCreatePeriod_EveryWeek() As String
            Get
                Return ResourceManager.GetString("Enum_AutoCreatePeriod_EveryWeek", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Every Year.
        '''</summary>
        Friend Shared ReadOnly Property Enum_AutoCreatePeriod_EveryYear() As String
            Get
                Return ResourceManager.GetString("Enum_AutoCreatePeriod_EveryYear", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Never.
        '''</summary>
        Friend Shared ReadOnly Property Enum_AutoCreatePeriod_Never() As String
            Get
                Return ResourceManager.GetString("Enum_AutoCreatePeriod_Never", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Call awarded and delivered in an established channel (16).
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallAwardedAndDeliveredInAnEstablishedChannel() As String
            Get
                Return ResourceManager.GetString("Enum_CallAwardedAndDeliveredInAnEstablishedChannel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Incoming.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallDirection_Incoming() As String
            Get
                Return ResourceManager.GetString("Enum_CallDirection_Incoming", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Internal.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallDirection_Internal() As String
            Get
                Return ResourceManager.GetString("Enum_CallDirection_Internal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Outgoing.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallDirection_Outgoing() As String
            Get
                Return ResourceManager.GetString("Enum_CallDirection_Outgoing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Transit.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallDirection_Transit() As String
            Get
                Return ResourceManager.GetString("Enum_CallDirection_Transit", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Call is rejected for any other unspecified reason (27).
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallRejected() As String
            Get
                Return ResourceManager.GetString("Enum_CallRejected", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Call was splitted by Manager..
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallSplit() As String
            Get
                Return ResourceManager.GetString("Enum_CallSplit", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Call was splitted by Cisco System..
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallSplitCisco() As String
            Get
                Return ResourceManager.GetString("Enum_CallSplitCisco", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Call Start.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_CallStart() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_CallStart", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Corporate.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_Corporate() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_Corporate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Data Transfer Duration.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_DataTransferDuration() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_DataTransferDuration", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Data Transfer Traffic.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_DataTransferTraffic() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_DataTransferTraffic", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Incoming.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_Incoming() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_Incoming", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Internal.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_Internal() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_Internal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to International.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_International() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_International", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Local.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_Local() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_Local", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to MMS.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_MMS() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_MMS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Mobile.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_Mobile() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_Mobile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to National.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_National() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_National", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Not Override.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_NotOverride() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_NotOverride", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SMS.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_SMS() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_SMS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Transit.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_Transit() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_Transit", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unknown.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_Unknown() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_Unknown", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to VoIP.
        '''</summary>
        Friend Shared ReadOnly Property Enum_CallType_VoIP() As String
            Get
                Return ResourceManager.GetString("Enum_CallType_VoIP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Channel not available (6).
        '''</summary>
        Friend Shared ReadOnly Property Enum_ChannelNotAvailable() As String
            Get
                Return ResourceManager.GetString("Enum_ChannelNotAvailable", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Channel unacceptable (34).
        '''</summary>
        Friend Shared ReadOnly Property Enum_ChannelUnacceptable() As String
            Get
                Return ResourceManager.GetString("Enum_ChannelUnacceptable", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Holiday.
        '''</summary>
        Friend Shared ReadOnly Property Enum_DateType_Holiday() As String
            Get
                Return ResourceManager.GetString("Enum_DateType_Holiday", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Saturday.
        '''</summary>
        Friend Shared ReadOnly Property Enum_DateType_Saturday() As String
            Get
                Return ResourceManager.GetString("Enum_DateType_Saturday", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sunday.
        '''</summary>
        Friend Shared ReadOnly Property Enum_DateType_Sunday() As String
            Get
                Return ResourceManager.GetString("Enum_DateType_Sunday", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unknown.
        '''</summary>
        Friend Shared ReadOnly Property Enum_DateType_Unknown() As String
            Get
                Return ResourceManager.GetString("Enum_DateType_Unknown", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Work Day.
        '''</summary>
        Friend Shared ReadOnly Property Enum_DateType_Workday() As String
            Get
                Return ResourceManager.GetString("Enum_DateType_Workday", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to By Mail.
        '''</summary>
        Friend Shared ReadOnly Property Enum_DeliveryType_ByMail() As String
            Get
                Return ResourceManager.GetString("Enum_DeliveryType_ByMail", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Courier.
        '''</summary>
        Friend Shared ReadOnly Property Enum_DeliveryType_Courier() As String
            Get
                Return ResourceManager.GetString("Enum_DeliveryType_Courier", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to eMail.
        '''</summary>
        Friend Shared ReadOnly Property Enum_DeliveryType_Email() As String
            Get
                Return ResourceManager.GetString("Enum_DeliveryType_Email", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Not Defined.
        '''</summary>
        Friend Shared ReadOnly Property Enum_DeliveryType_NotDefined() As String
            Get
                Return ResourceManager.GetString("Enum_DeliveryType_NotDefined", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SelfPickUp.
        '''</summary>
        Friend Shared ReadOnly Property Enum_DeliveryType_SelfPickup() As String
            Get
                Return ResourceManager.GetString("Enum_DeliveryType_SelfPickup", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Destination out of order (27).
        '''</summary>
        Friend Shared ReadOnly Property Enum_Destinationoutoforder() As String
            Get
                Return ResourceManager.GetString("Enum_Destinationoutoforder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Automatic.
        '''</summary>
        Friend Shared ReadOnly Property Enum_EndpointFilterType_Auto() As String
            Get
                Return ResourceManager.GetString("Enum_EndpointFilterType_Auto", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Extension.
        '''</summary>
        Friend Shared ReadOnly Property Enum_EndpointFilterType_Extension() As String
            Get
                Return ResourceManager.GetString("Enum_EndpointFilterType_Extension", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to External Number.
        '''</summary>
        Friend Shared ReadOnly Property Enum_EndpointFilterType_Externalnumber() As String
            Get
                Return ResourceManager.GetString("Enum_EndpointFilterType_Externalnumber", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Group.
        '''</summary>
        Friend Shared ReadOnly Property Enum_EndpointFilterType_Group() As String
            Get
                Return ResourceManager.GetString("Enum_EndpointFilterType_Group", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to List.
        '''</summary>
        Friend Shared ReadOnly Property Enum_EndpointFilterType_List() As String
            Get
                Return ResourceManager.GetString("Enum_EndpointFilterType_List", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Subscriber.
        '''</summary>
        Friend Shared ReadOnly Property Enum_EndpointFilterType_Subscriber() As String
            Get
                Return ResourceManager.GetString("Enum_EndpointFilterType_Subscriber", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Trunk/Gateway.
        '''</summary>
        Friend Shared ReadOnly Property Enum_EndpointFilterType_Trunkorgateway() As String
            Get
                Return ResourceManager.GetString("Enum_EndpointFilterType_Trunkorgateway", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Facilities rejected (29).
        '''</summary>
        Friend Shared ReadOnly Property Enum_FacilitiesRejected() As String
            Get
                Return ResourceManager.GetString("Enum_FacilitiesRejected", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Month.
        '''</summary>
        Friend Shared ReadOnly Property Enum_FilterPeriod_CustomMonth() As String
            Get
                Return ResourceManager.GetString("Enum_FilterPeriod_CustomMonth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Period.
        '''</summary>
        Friend Shared ReadOnly Property Enum_FilterPeriod_CustomPeriod() As String
            Get
                Return ResourceManager.GetString("Enum_FilterPeriod_CustomPeriod", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Year.
        '''</summary>
        Friend Shared ReadOnly Property Enum_FilterPeriod_CustomYear() As String
            Get
                Return ResourceManager.GetString("Enum_FilterPeriod_CustomYear", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No Filter.
        '''</summary>
        Friend Shared ReadOnly Property Enum_FilterPeriod_NoFilter() As String
            Get
                Return ResourceManager.GetString("Enum_FilterPeriod_NoFilter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Previous Month.
        '''</summary>
        Friend Shared ReadOnly Property Enum_FilterPeriod_PreviousMonth() As String
            Get
                Return ResourceManager.GetString("Enum_FilterPeriod_PreviousMonth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Previous Week.
        '''</summary>
        Friend Shared ReadOnly Property Enum_FilterPeriod_PreviousWeek() As String
            Get
                Return ResourceManager.GetString("Enum_FilterPeriod_PreviousWeek", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Previous Year.
        '''</summary>
        Friend Shared ReadOnly Property Enum_FilterPeriod_PreviousYear() As String
            Get
                Return ResourceManager.GetString("Enum_FilterPeriod_PreviousYear", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This Month.
        '''</summary>
        Friend Shared ReadOnly Property Enum_FilterPeriod_ThisMonth() As String
            Get
                Return ResourceManager.GetString("Enum_FilterPeriod_ThisMonth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This Week.
        '''</summary>
        Friend Shared ReadOnly Property Enum_FilterPeriod_ThisWeek() As String
            Get
                Return ResourceManager.GetString("Enum_FilterPeriod_ThisWeek", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This Year.
        '''</summary>
        Friend Shared ReadOnly Property Enum_FilterPeriod_ThisYear() As String
            Get
                Return ResourceManager.GetString("Enum_FilterPeriod_ThisYear", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Today.
        '''</summary>
        Friend Shared ReadOnly Property Enum_FilterPeriod_Today() As String
            Get
                Return ResourceManager.GetString("Enum_FilterPeriod_Today", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Yesterday.
        '''</summary>
        Friend Shared ReadOnly Property Enum_FilterPeriod_Yesterday() As String
            Get
                Return ResourceManager.GetString("Enum_FilterPeriod_Yesterday", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid number format (28).
        '''</summary>
        Friend Shared ReadOnly Property Enum_InvalidNumberFormat() As String
            Get
                Return ResourceManager.GetString("Enum_InvalidNumberFormat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Every Day.
        '''</summary>
        Friend Shared ReadOnly Property Enum_JobPeriod_EveryDay() As String
            Get
                Return ResourceManager.GetString("Enum_JobPeriod_EveryDay", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Every Hour.
        '''</summary>
        Friend Shared ReadOnly Property Enum_JobPeriod_EveryHour() As String
            Get
                Return ResourceManager.GetString("Enum_JobPeriod_EveryHour", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Every Minute.
        '''</summary>
        Friend Shared ReadOnly Property Enum_JobPeriod_EveryMinute() As String
            Get
                Return ResourceManager.GetString("Enum_JobPeriod_EveryMinute", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Every Month.
        '''</summary>
        Friend Shared ReadOnly Property Enum_JobPeriod_EveryMonth() As String
            Get
                Return ResourceManager.GetString("Enum_JobPeriod_EveryMonth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Every Week.
        '''</summary>
        Friend Shared ReadOnly Property Enum_JobPeriod_EveryWeek() As String
            Get
                Return ResourceManager.GetString("Enum_JobPeriod_EveryWeek", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Every Year.
        '''</summary>
        Friend Shared ReadOnly Property Enum_JobPeriod_EveryYear() As String
            Get
                Return ResourceManager.GetString("Enum_JobPeriod_EveryYear", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Once.
        '''</summary>
        Friend Shared ReadOnly Property Enum_JobPeriod_Once() As String
            Get
                Return ResourceManager.GetString("Enum_JobPeriod_Once", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to On Service Start.
        '''</summary>
        Friend Shared ReadOnly Property Enum_JobPeriod_OnServiceStart() As String
            Get
                Return ResourceManager.GetString("Enum_JobPeriod_OnServiceStart", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Not Running.
        '''</summary>
        Friend Shared ReadOnly Property Enum_JobStatus_NotRunning() As String
            Get
                Return ResourceManager.GetString("Enum_JobStatus_NotRunning", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Queued.
        '''</summary>
        Friend Shared ReadOnly Property Enum_JobStatus_Queued() As String
            Get
                Return ResourceManager.GetString("Enum_JobStatus_Queued", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Running.
        '''</summary>
        Friend Shared ReadOnly Property Enum_JobStatus_Running() As String
            Get
                Return ResourceManager.GetString("Enum_JobStatus_Running", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Misdialed Trunk Prefix (3).
        '''</summary>
        Friend Shared ReadOnly Property Enum_MisdialedTrunkPrefix() As String
            Get
                Return ResourceManager.GetString("Enum_MisdialedTrunkPrefix", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Network out of order (38).
        '''</summary>
        Friend Shared ReadOnly Property Enum_NetworkOutOfOrder() As String
            Get
                Return ResourceManager.GetString("Enum_NetworkOutOfOrder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Each day.
        '''</summary>
        Friend Shared ReadOnly Property Enum_NewLogPeriod_EveryDay() As String
            Get
                Return ResourceManager.GetString("Enum_NewLogPeriod_EveryDay", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Each hour.
        '''</summary>
        Friend Shared ReadOnly Property Enum_NewLogPeriod_EveryHour() As String
            Get
                Return ResourceManager.GetString("Enum_NewLogPeriod_EveryHour", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Each month.
        '''</summary>
        Friend Shared ReadOnly Property Enum_NewLogPeriod_EveryMonth() As String
            Get
                Return ResourceManager.GetString("Enum_NewLogPeriod_EveryMonth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to None.
        '''</summary>
        Friend Shared ReadOnly Property Enum_NewLogPeriod_None() As String
            Get
                Return ResourceManager.GetString("Enum_NewLogPeriod_None", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No answer from user (user alterted) (19).
        '''</summary>
        Friend Shared ReadOnly Property Enum_NoAnswerUserAlterted() As String
            Get
                Return ResourceManager.GetString("Enum_NoAnswerUserAlterted", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No channel available (34).
        '''</summary>
        Friend Shared ReadOnly Property Enum_NoChannelAvailable() As String
            Get
                Return ResourceManager.GetString("Enum_NoChannelAvailable", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Non selected user clearing (26).
        '''</summary>
        Friend Shared ReadOnly Property Enum_NonSelectedUserClearing() As String
            Get
                Return ResourceManager.GetString("Enum_NonSelectedUserClearing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Normal call clearing (16).
        '''</summary>
        Friend Shared ReadOnly Property Enum_NormalCallClearing() As String
            Get
                Return ResourceManager.GetString("Enum_NormalCallClearing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Normal, unspecified (31).
        '''</summary>
        Friend Shared ReadOnly Property Enum_NormalUnspecified() As String
            Get
                Return ResourceManager.GetString("Enum_NormalUnspecified", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No route to destination (3).
        '''</summary>
        Friend Shared ReadOnly Property Enum_NoRouteToDestination() As String
            Get
                Return ResourceManager.GetString("Enum_NoRouteToDestination", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No route to specified Transit Network (2).
        '''</summary>
        Friend Shared ReadOnly Property Enum_NoRouteToSpecifiedTransitNetwork() As String
            Get
                Return ResourceManager.GetString("Enum_NoRouteToSpecifiedTransitNetwork", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No user responding (18).
        '''</summary>
        Friend Shared ReadOnly Property Enum_NoUserResponding() As String
            Get
                Return ResourceManager.GetString("Enum_NoUserResponding", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Number Changed (22).
        '''</summary>
        Friend Shared ReadOnly Property Enum_NumberChanged() As String
            Get
                Return ResourceManager.GetString("Enum_NumberChanged", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Number ported (14).
        '''</summary>
        Friend Shared ReadOnly Property Enum_NumberPorted() As String
            Get
                Return ResourceManager.GetString("Enum_NumberPorted", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Bank Account.
        '''</summary>
        Friend Shared ReadOnly Property Enum_PaymentType_BankAccount() As String
            Get
                Return ResourceManager.GetString("Enum_PaymentType_BankAccount", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cash.
        '''</summary>
        Friend Shared ReadOnly Property Enum_PaymentType_Cash() As String
            Get
                Return ResourceManager.GetString("Enum_PaymentType_Cash", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Pin Code.
        '''</summary>
        Friend Shared ReadOnly Property Enum_PaymentType_PinCode() As String
            Get
                Return ResourceManager.GetString("Enum_PaymentType_PinCode", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Receipt.
        '''</summary>
        Friend Shared ReadOnly Property Enum_PaymentType_Receipt() As String
            Get
                Return ResourceManager.GetString("Enum_PaymentType_Receipt", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unknown.
        '''</summary>
        Friend Shared ReadOnly Property Enum_PaymentType_Unknown() As String
            Get
                Return ResourceManager.GetString("Enum_PaymentType_Unknown", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Web.
        '''</summary>
        Friend Shared ReadOnly Property Enum_PaymentType_Web() As String
            Get
                Return ResourceManager.GetString("Enum_PaymentType_Web", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to ACD.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RecordType_ACD() As String
            Get
                Return ResourceManager.GetString("Enum_RecordType_ACD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to ACD Conference.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RecordType_ACDConference() As String
            Get
                Return ResourceManager.GetString("Enum_RecordType_ACDConference", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to ACD Transfer.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RecordType_ACDTransfer() As String
            Get
                Return ResourceManager.GetString("Enum_RecordType_ACDTransfer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Conference.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RecordType_Conference() As String
            Get
                Return ResourceManager.GetString("Enum_RecordType_Conference", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Data Flow.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RecordType_DataFlow() As String
            Get
                Return ResourceManager.GetString("Enum_RecordType_DataFlow", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Imported.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RecordType_Imported() As String
            Get
                Return ResourceManager.GetString("Enum_RecordType_Imported", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unanswered.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RecordType_NotAnswered() As String
            Get
                Return ResourceManager.GetString("Enum_RecordType_NotAnswered", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Realtime.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RecordType_Realtime() As String
            Get
                Return ResourceManager.GetString("Enum_RecordType_Realtime", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Regular.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RecordType_Regular() As String
            Get
                Return ResourceManager.GetString("Enum_RecordType_Regular", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Text Message.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RecordType_TextMessage() As String
            Get
                Return ResourceManager.GetString("Enum_RecordType_TextMessage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Transfer.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RecordType_Transfer() As String
            Get
                Return ResourceManager.GetString("Enum_RecordType_Transfer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to VoIP.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RecordType_VoIP() As String
            Get
                Return ResourceManager.GetString("Enum_RecordType_VoIP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Not Restricted.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RestrictStatus_NotRestricted() As String
            Get
                Return ResourceManager.GetString("Enum_RestrictStatus_NotRestricted", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Restrict is Queued.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RestrictStatus_QueueRestrict() As String
            Get
                Return ResourceManager.GetString("Enum_RestrictStatus_QueueRestrict", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unrestrict is Queued.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RestrictStatus_QueueUnrestrict() As String
            Get
                Return ResourceManager.GetString("Enum_RestrictStatus_QueueUnrestrict", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Restricted.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RestrictStatus_Restricted() As String
            Get
                Return ResourceManager.GetString("Enum_RestrictStatus_Restricted", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Money.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RestrictType_Money() As String
            Get
                Return ResourceManager.GetString("Enum_RestrictType_Money", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Seconds.
        '''</summary>
        Friend Shared ReadOnly Property Enum_RestrictType_Seconds() As String
            Get
                Return ResourceManager.GetString("Enum_RestrictType_Seconds", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Routing Error (25).
        '''</summary>
        Friend Shared ReadOnly Property Enum_RoutingError() As String
            Get
                Return ResourceManager.GetString("Enum_RoutingError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Send special information tone (35).
        '''</summary>
        Friend Shared ReadOnly Property Enum_SendSpecialInformationTone() As String
            Get
                Return ResourceManager.GetString("Enum_SendSpecialInformationTone", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Aplication.
        '''</summary>
        Friend Shared ReadOnly Property Enum_ServicePeriod_Application() As String
            Get
                Return ResourceManager.GetString("Enum_ServicePeriod_Application", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Auto.
        '''</summary>
        Friend Shared ReadOnly Property Enum_ServicePeriod_Auto() As String
            Get
                Return ResourceManager.GetString("Enum_ServicePeriod_Auto", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Every Day.
        '''</summary>
        Friend Shared ReadOnly Property Enum_ServicePeriod_EveryDay() As String
            Get
                Return ResourceManager.GetString("Enum_ServicePeriod_EveryDay", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Every Month.
        '''</summary>
        Friend Shared ReadOnly Property Enum_ServicePeriod_EveryMonth() As String
            Get
                Return ResourceManager.GetString("Enum_ServicePeriod_EveryMonth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Every Week.
        '''</summary>
        Friend Shared ReadOnly Property Enum_ServicePeriod_EveryWeek() As String
            Get
                Return ResourceManager.GetString("Enum_ServicePeriod_EveryWeek", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Every Year.
        '''</summary>
        Friend Shared ReadOnly Property Enum_ServicePeriod_EveryYear() As String
            Get
                Return ResourceManager.GetString("Enum_ServicePeriod_EveryYear", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Manual.
        '''</summary>
        Friend Shared ReadOnly Property Enum_ServicePeriod_Manual() As String
            Get
                Return ResourceManager.GetString("Enum_ServicePeriod_Manual", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Subscriber absent (50).
        '''</summary>
        Friend Shared ReadOnly Property Enum_SubscriberAbsent() As String
            Get
                Return ResourceManager.GetString("Enum_SubscriberAbsent", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Temporary failure (41).
        '''</summary>
        Friend Shared ReadOnly Property Enum_TemporaryFailure() As String
            Get
                Return ResourceManager.GetString("Enum_TemporaryFailure", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unassigned number (1).
        '''</summary>
        Friend Shared ReadOnly Property Enum_UnassignedNumber() As String
            Get
                Return ResourceManager.GetString("Enum_UnassignedNumber", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unknown.
        '''</summary>
        Friend Shared ReadOnly Property Enum_Unknown() As String
            Get
                Return ResourceManager.GetString("Enum_Unknown", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to User busy (17).
        '''</summary>
        Friend Shared ReadOnly Property Enum_UserBusy() As String
            Get
                Return ResourceManager.GetString("Enum_UserBusy", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Data Transfer Time.
        '''</summary>
        Friend Shared ReadOnly Property Enum_ZoneType_DataTransferTime() As String
            Get
                Return ResourceManager.GetString("Enum_ZoneType_DataTransferTime", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Data Transfer Traffic.
        '''</summary>
        Friend Shared ReadOnly Property Enum_ZoneType_DataTransferTraffic() As String
            Get
                Return ResourceManager.GetString("Enum_ZoneType_DataTransferTraffic", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Incoming.
        '''</summary>
        Friend Shared ReadOnly Property Enum_ZoneType_Incoming() As String
            Get
                Return ResourceManager.GetString("Enum_ZoneType_Incoming", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to National.
        '''</summary>
        Friend Shared ReadOnly Property Enum_ZoneType_National() As String
            Get
                Return ResourceManager.GetString("Enum_ZoneType_National", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Regional.
        '''</summary>
        Friend Shared ReadOnly Property Enum_ZoneType_Regional() As String
            Get
                Return ResourceManager.GetString("Enum_ZoneType_Regional", resourceCulture)
            End Get
        End Property
    End Class
End Namespace

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class ModelInfo
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ModelInfo", GetType(ModelInfo).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to All.
        '''</summary>
        Friend Shared ReadOnly Property All() As String
            Get
                Return ResourceManager.GetString("All", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to All Gateways.
        '''</summary>
        Friend Shared ReadOnly Property AllGateways() As String
            Get
                Return ResourceManager.GetString("AllGateways", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to All Routes.
        '''</summary>
        Friend Shared ReadOnly Property AllRoutes() As String
            Get
                Return ResourceManager.GetString("AllRoutes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Gateway.
        '''</summary>
        Friend Shared ReadOnly Property Gateway() As String
            Get
                Return ResourceManager.GetString("Gateway", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Restricted.
        '''</summary>
        Friend Shared ReadOnly Property Restricted() As String
            Get
                Return ResourceManager.GetString("Restricted", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Database Owner.
        '''</summary>
        Friend Shared ReadOnly Property RoleDatabaseOwner() As String
            Get
                Return ResourceManager.GetString("RoleDatabaseOwner", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Deny Any Data Removal.
        '''</summary>
        Friend Shared ReadOnly Property RoleDenyAnyDataRemoval() As String
            Get
                Return ResourceManager.GetString("RoleDenyAnyDataRemoval", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Full Access.
        '''</summary>
        Friend Shared ReadOnly Property RoleFullAccess() As String
            Get
                Return ResourceManager.GetString("RoleFullAccess", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Parse and Recharge Calls.
        '''</summary>
        Friend Shared ReadOnly Property RoleParseAndRechargeCalls() As String
            Get
                Return ResourceManager.GetString("RoleParseAndRechargeCalls", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to View and Edit Subscribers.
        '''</summary>
        Friend Shared ReadOnly Property RoleViewAndEditSubscribers() As String
            Get
                Return ResourceManager.GetString("RoleViewAndEditSubscribers", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to View and Edit Subscribers and Accounts.
        '''</summary>
        Friend Shared ReadOnly Property RoleViewAndEditSubscribersAccounts() As String
            Get
                Return ResourceManager.GetString("RoleViewAndEditSubscribersAccounts", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to View Calls, Reports and Configuration.
        '''</summary>
        Friend Shared ReadOnly Property RoleViewCallsReportsAndConfiguration() As String
            Get
                Return ResourceManager.GetString("RoleViewCallsReportsAndConfiguration", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Route.
        '''</summary>
        Friend Shared ReadOnly Property Route() As String
            Get
                Return ResourceManager.GetString("Route", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Trunk.
        '''</summary>
        Friend Shared ReadOnly Property Trunk() As String
            Get
                Return ResourceManager.GetString("Trunk", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
