''' <summary>
''' String constants used as shared keys. They cover menu commands, dictionary and configuration
''' nodes, logger items, and licensing editions and fields. Several values differ from their
''' constant names: TARISCOPESERVER holds CONNECTIONSTRINGTARISCOPE, STARTITEM holds RUN,
''' INSTALLITEM holds CONNECT and NOTIFICATIONSKEY holds SMTP. Code must therefore compare against
''' the constant, never a spelled-out name. DNPLANESKEY and DNRANGEKEY hold the same value, so a
''' lookup by that value cannot tell them apart. Square brackets around some names only escape the
''' identifier and do not change the value.
''' </summary>
Public Class TariscopeKeys
    'Menu keys
    Public Const CONNECTIONSTRINGNET As String = "CONNECTIONSTRINGNET"
    Public Const TARISCOPESERVER As String = "CONNECTIONSTRINGTARISCOPE"
    Public Const [CONFIGURE] As String = "CONFIGURE"
    Public Const [REFRESHITEM] As String = "REFRESH"
    Public Const [ADDITEM] As String = "ADD"
    Public Const [ADDBUNDLEITEM] As String = "ADDBUNDLE"
    Public Const [ADDLINKEDCOPY] As String = "ADDLINKEDCOPY"
    Public Const [ADDDEPARTMENT] As String = "ADDDEPARTMENT"
    Public Const [EDITITEM] As String = "EDIT"
    Public Const [DELETEITEM] As String = "DELETE"
    Public Const [RENAMEITEM] As String = "RENAME"
    Public Const [SAVEITEM] As String = "SAVE"
    Public Const [ADDCOPYITEM] As String = "ADDCOPY"
    Public Const [COPYFROMPLANE] As String = "COPYFROM"
    Public Const [MOVEITEM] As String = "MOVE"
    Public Const [STARTAllITEM] As String = "STARTALL"
    Public Const [STOPAllITEM] As String = "STOPALL"
    Public Const [STARTITEM] As String = "RUN"
    Public Const [STOPITEM] As String = "VIEWSTOP"
    Public Const [INSTALLITEM] As String = "CONNECT"
    Public Const [CLEARLOGITEM] As String = "CLEARLOG"
    Public Const [SHOWFOLDER] As String = "SHOWFOLDER"
    Public Const IMPORTITEM As String = "IMPORT"
    Public Const IMPORTAD As String = "IMPORTAD"
    Public Const EXPORTITEM As String = "EXPORT"
    Public Const UPLOADITEM As String = "UPLOAD"
    Public Const SETDEFAULTITEM As String = "SETDEFAULT"
    Public Const SHOWALLDATES As String = "SHOWALLDATES"
    Public Const EXPANDALLITEM As String = "EXPANDALL"
    Public Const COLLAPSE As String = "COLLAPSE"
    Public Const QUERYINFOITEM As String = "QUERYINFO"
    Public Const SETCOORDINATESITEM As String = "SETCOORDINATES"
    Public Const UNRESTRICTITEM As String = "UNRESTRICT"
    Public Const AUTOREFRESHITEM As String = "AUTOREFRESH"
    Public Const FILTERALL As String = "FILTERALL"
    Public Const FILTERACTIVE As String = "FILTERACTIVE"
    Public Const FILTERINACTIVE As String = "FILTERINACTIVE"
    Public Const FREEDNS As String = "SHOWFREEDNS"
    Public Const DISPLAYTREE As String = "DISPLAYTREE"
    Public Const SHOWDNS As String = "SHOWDNS"
    Public Const SHOWABONENTS As String = "SHOWABONENTS"
    Public Const SEP As String = "SEP"
    Public Const SEP2 As String = "SEP2"
    Public Const SEP3 As String = "SEP3"
    Public Const SEP4 As String = "SEP4"
    'Common dictionary keys
    Public Const ROOTKEY As String = "ROOT"
    Public Const CATEGORIESKEY As String = "CATEGORIES"
    Public Const DICTIONARYKEY As String = "DICTIONARY"
    Public Const TELEPHONECODESKEY As String = "TELEPHONECODES"
    Public Const TELEPHONESKEY As String = "TELEPHONES"
    Public Const TELEPHONES2KEY As String = "TELEPHONES2"
    Public Const ZONESKEY As String = "ZONES"
    Public Const IPNETWORKSKEY As String = "IPNETWORKS"
    Public Const HOLIDAYSKEY As String = "HOLIDAYS"
    Public Const TARIFSKEY As String = "TARIFS"
    Public Const SERVICESKEY As String = "SERVICES"
    Public Const TAXESKEY As String = "TAXES"
    Public Const OBSERVERKEY As String = "OBSERVER"
    Public Const NOTIFICATIONSKEY As String = "SMTP"
    Public Const DATABASEKEY As String = "DATABASE"
    Public Const BACKUPKEY As String = "BACKUP"
    Public Const FULLBACKUPKEY As String = "FULLBACKUP"
    Public Const DIFFBACKUPKEY As String = "DIFFBACKUP"
    Public Const RESTOREKEY As String = "RESTORE"
    Public Const VARIABLESKEY As String = "VARIABLES"
    Public Const PREFIXESKEY As String = "PREFIXES"
    Public Const RESTRICTIONCLASSESKEY As String = "RESTRICTIONCLASSES"
    Public Const ROUTESKEY As String = "ROUTES"
    Public Const CARDSKEY As String = "CARDS"
    Public Const DNPLANESKEY As String = "DNPLANES"
    Public Const PBXKEY As String = "PBX"
    Public Const PBXSKEY As String = "PBXS"
    Public Const NODEKEY As String = "NODE"
    Public Const NODESKEY As String = "NODES"
    Public Const PROVIDERKEY As String = "PROVIDER"
    Public Const PROVIDERSKEY As String = "PROVIDERS"
    Public Const ABONENTSKEY As String = "ABONENTS"
    Public Const ABONENTSRESTRICTEDKEY As String = "RESTRICTED"
    Public Const NETFLOWKEY As String = "NETFLOW"
    Public Const NETFLOWCONFIGKEY As String = "NETFLOWCONFIG"
    Public Const NETFLOWHISTORYKEY As String = "NETFLOWHISTORY"
    Public Const SHEDULERKEY As String = "SHEDULER"
    Public Const CALLEXPORTKEY As String = "HOMEISCO"
    Public Const CALLEXPORTCONFIGKEY As String = "HOMEISCOCONFIG"
    Public Const CURRENCYKEY As String = "RATES"
    Public Const TARIFFPLANKEY As String = "PLANES"
    Public Const DNRANGEKEY As String = "DNPLANES"
    Public Const USERS As String = "USERS"
    Public Const DATABASEAUDIT As String = "DATABASEAUDIT"
    Public Const [ACTIVECALLS] As String = "ACTIVECALLS"
    'Logger keys
    Public Const [HISTORYITEM] As String = "HISTORY"
    Public Const [DATALOGITEM] As String = "DATALOG"
    Public Const [DATATABLEITEM] As String = "DATATABLE"
    Public Const [CONFIGITEM] As String = "CONFIG"
    'Product licensing details
    Public Const EditionTariscopeProvider As String = "provider"
    Public Const EditionTariscopeEnterprise As String = "enterprise"

    Public Const LicensingEditionKey As String = "edition"
    Public Const LicensingRestrictKey As String = "restrict"
    Public Const LicensingRestrictTypesKey As String = "restricttypes"
    Public Const LicensingRestrictValue_Yes As String = "yes"
    Public Const LicensingAbonentsKey As String = "abonents"
    Public Const LicensingOwnerKey As String = "owner"
    Public Const LicensingSerialKey As String = "serial"
    Public Const LicensingSubscriptionToKey As String = "subscriptionto"
    Public Const LicensingKeyDescription As String = "description"
    Public Const LicensingKeyValidTo As String = "validto"
    Public Const LicensingValid As String = "valid"
End Class
