' Mirrors a directory tree read over LDAP into the Tariscope department and subscriber tables.
' SyncronizeRootEntries walks each configured root entry depth-first: SyncronizeDepartment sorts
' each child into a department (ProcessDepartment, which recurses) or a subscriber
' (ProcessSubscriber). ProcessSubscriber matches or creates the subscriber, then rewrites its
' fields, rate plan, address, numbers and aux ids. All attribute reads go through the configured
' mapping, which turns a database field into LDAP property names or masks. Department managers are
' only collected during the walk and linked afterwards, once every subscriber exists.
Imports System.DirectoryServices
Imports QuataRo.Shared.Extensions
Imports QuataRo.Tariscope.DAL

Public Class SyncronizeEngine

    ''' <summary>
    ''' Names of the built-in directory containers; when SQLSkipStandardFolders is on, a department
    ''' with one of these names is flattened into its parent or skipped.
    ''' </summary>
    Private Const STANDARD_FOLDER_WORKSTATIONS = "Workstations"
    Private Const STANDARD_FOLDER_COMPUTERS = "Computers"
    Private Const STANDARD_FOLDER_GROUPS = "Groups"
    Private Const STANDARD_FOLDER_USERS = "Users"

    ''' <summary>
    ''' Data contexts for the Tariscope tables, all bound to the single connection opened in the
    ''' constructor.
    ''' </summary>
    Private _auxIdContext As AuxIDs
    Private _cancel As Boolean
    Private ReadOnly _cn As Microsoft.Data.SqlClient.SqlConnection
    Private ReadOnly _configuration As SyncronizeConfiguration
    Private _departmentContext As Departments
    ''' <summary>
    ''' Department id mapped to the distinguished name of its manager, filled during the walk and
    ''' read by SyncronizeDepartmentHeads; a later entry for the same id overwrites the earlier one.
    ''' </summary>
    Private _departmentHeads As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
    Private _dnContext As DNs
    Private _dnPlanContext As DNRanges

    ''' <summary>
    ''' Each database field mapped to its LDAP property names or masks; a field missing from the
    ''' configuration raises KeyNotFoundException wherever it is looked up.
    ''' </summary>
    Private ReadOnly _mappingItems As Dictionary(Of SyncDatabaseField, List(Of String))
    ''' <summary>
    ''' Number plans under the root node, loaded once at start-up and used both to filter collected
    ''' numbers and to pick the plan for a newly added number.
    ''' </summary>
    Private ReadOnly _nodeDnPlans As List(Of DNRange) = New List(Of DNRange)
    ''' <summary>
    ''' Tree node of the configured root department; subscriber lookups by GUID and full name are
    ''' scoped to it.
    ''' </summary>
    Private _rootNodeId As Integer
    Private _subscriberContext As Abonents
    Private planesHistoryContext As PlanHistory
    Private addresses As Addresses



    Public Sub New(ConnectionString As String, syncronizeConfiguration As SyncronizeConfiguration)

        Logger.Debug("SyncronizeEngine:Initialize")
        _cn = MSSQL.GetNewConnection(ConnectionString)
        _configuration = syncronizeConfiguration

        ' ToDictionary throws if the configuration maps the same database field twice, so a
        ' duplicate stops construction.
        _mappingItems = _configuration.Mapping.
               ToDictionary(Function(x) x.DatabaseField, Function(x) SyncronizationHelpers.GetAdMappedPropertyNames(x.DirectoryField).ToList)

        ' Loads the contexts, the root node and its number plans; everything else in the class
        ' depends on these.
        InitializeTariscopeContext()
    End Sub

    ''' <summary>
    ''' Raised once for each department or subscriber whose processing threw, carrying its name and
    ''' the exception text; the walk continues afterwards.
    ''' </summary>
    Public Event ProcessError As EventHandler(Of SyncronizationProgressEventArgs)

    ''' <summary>
    ''' Raised with a container's Name each time SyncronizeDepartment starts on it.
    ''' </summary>
    Public Event Progress As EventHandler(Of SyncronizationProgressEventArgs)

    Public Sub SyncronizeRootEntries()
        ' Cleared on each run so heads collected by an earlier run are not linked again.
        _departmentHeads = New Dictionary(Of Integer, String)
        For Each rootEntry In _configuration.RootEntries
            ' With more than one root entry, each root becomes its own department under the
            ' configured root department. With one root, its children go straight into the
            ' configured root department. For example, two roots give two new departments, while a
            ' single root adds nothing for the root itself.
            SyncronizeDepartment(New DirectoryEntry(rootEntry, _configuration.LDAPLogin, _configuration.LDAPPassword, _configuration.ADAuthType), createRootOU:=_configuration.RootEntries.Count > 1)
        Next

        ' Runs last because a manager may be a subscriber created later in the walk than the
        ' department that names them.
        SyncronizeDepartmentHeads()
    End Sub

    Protected Sub OnProcessError(e As SyncronizationProgressEventArgs)
        RaiseEvent ProcessError(Me, e)
    End Sub

    Protected Sub OnProgress(e As SyncronizationProgressEventArgs)
        RaiseEvent Progress(Me, e)
    End Sub

    ''' <summary>
    ''' Reads every property whose name matches an AuxiliaryId mask, trims each value and drops
    ''' blank ones; duplicates are kept.
    ''' </summary>
    Private Function GetAuxIdsFromLdap(de As DirectoryEntry) As List(Of String)
        Dim result As New List(Of String)
        For Each auxID In GetPropertyValues(de, SyncDatabaseField.AuxiliaryId, True)
            Logger.Debug(String.Format("AuxID: {0}", auxID))
            If Not auxID.IsNullOrWhitespace Then
                result.Add(auxID.Trim())
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Fallback name taken from the entry's cn attribute; any failure yields an empty string, which
    ''' makes ProcessSubscriber skip the entry.
    ''' </summary>
    Private Function GetCommonUsedLastname(de As DirectoryEntry) As String
        Dim result As String = String.Empty
        Try
            result = de.Properties("cn").Value.ToString
        Catch
            Logger.Debug("Last name is empty and cannot get 'cn' attribute")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Parses the first value found for the field with CDate, so the current culture decides the
    ''' format; no value or an unparseable one gives Nothing.
    ''' </summary>
    Private Function GetDatePropertyValue(de As DirectoryEntry, contentType As SyncDatabaseField) As Date?
        Dim retVal As Date?
        Dim contentList As List(Of String) = GetPropertyValues(de, contentType)

        If contentList.Count > 0 Then
            Try
                retVal = CDate(contentList(0))
            Catch
                retVal = Nothing
            End Try
        Else
            retVal = Nothing
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Collects numbers from the phone, IP phone, mobile, home and other-number fields in that
    ''' order; OtherNumber is matched by mask. A number already taken from an earlier field is not
    ''' added twice, so if telephoneNumber and mobile both yield "100", the list holds one "100".
    ''' </summary>
    Private Function GetNumbersFromLdap(de As DirectoryEntry) As List(Of String)
        Dim result As New List(Of String)
        For Each phoneNumber As String In GetPropertyValues(de, SyncDatabaseField.TelephoneNumber)
            Logger.Debug(String.Format("Phone number: {0}", phoneNumber))
            result.AddRange(SyncronizationHelpers.ExtractNumbers(phoneNumber, _configuration.RemoveCharactersFromNumber).Select(Function(DnCandidateRaw) DnCandidateRaw.Trim).
                            Where(Function(DnCandidate) DnCandidate.IsNotEmpty() And Not result.Contains(DnCandidate)))
        Next

        For Each phoneNumber As String In GetPropertyValues(de, SyncDatabaseField.IPNumber)
            Logger.Debug(String.Format("Phone number: {0}", phoneNumber))
            result.AddRange(SyncronizationHelpers.ExtractNumbers(phoneNumber, _configuration.RemoveCharactersFromNumber).Select(Function(DnCandidateRaw) DnCandidateRaw.Trim).
                            Where(Function(DnCandidate) DnCandidate.IsNotEmpty() And Not result.Contains(DnCandidate)))
        Next

        For Each phoneNumber As String In GetPropertyValues(de, SyncDatabaseField.MobileNumber)
            Logger.Debug(String.Format("Phone number: {0}", phoneNumber))
            result.AddRange(SyncronizationHelpers.ExtractNumbers(phoneNumber, _configuration.RemoveCharactersFromNumber).Select(Function(DnCandidateRaw) DnCandidateRaw.Trim).
                            Where(Function(DnCandidate) DnCandidate.IsNotEmpty() And Not result.Contains(DnCandidate)))
        Next

        For Each phoneNumber As String In GetPropertyValues(de, SyncDatabaseField.HomeNumber)
            Logger.Debug(String.Format("Phone number: {0}", phoneNumber))
            result.AddRange(SyncronizationHelpers.ExtractNumbers(phoneNumber, _configuration.RemoveCharactersFromNumber).Select(Function(DnCandidateRaw) DnCandidateRaw.Trim).
                            Where(Function(DnCandidate) DnCandidate.IsNotEmpty() And Not result.Contains(DnCandidate)))
        Next

        For Each phoneNumber As String In GetPropertyValues(de, SyncDatabaseField.OtherNumber, True)
            Logger.Debug(String.Format("Phone number: {0}", phoneNumber))
            result.AddRange(SyncronizationHelpers.ExtractNumbers(phoneNumber, _configuration.RemoveCharactersFromNumber).Select(Function(DnCandidateRaw) DnCandidateRaw.Trim).
                            Where(Function(DnCandidate) DnCandidate.IsNotEmpty() And Not result.Contains(DnCandidate)))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Reads the raw object of the first mapped property and converts it with Int8Date. A null
    ''' value, an empty mapping list or a failed conversion all give Nothing, but an unmapped field
    ''' still throws from the dictionary lookup.
    ''' </summary>
    Private Function GetObjectDatePropertyValue(de As DirectoryEntry, contentType As SyncDatabaseField) As Date?
        Dim retVal As Date?
        Dim contentList As List(Of String) = _mappingItems(contentType)
        Dim oValue As Object
        Try
            oValue = de.Properties(contentList(0)).Value
            If oValue Is Nothing Then
                Return Nothing
            Else
                retVal = ADFormatConverters.Int8Date(oValue)
            End If
        Catch ex As Exception
            retVal = Nothing
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' In mask mode, every property present on the entry is tested against every mapped pattern,
    ''' and all values of a matching property are taken. Otherwise, each mapped name gives its
    ''' single Value, and a name that throws is skipped silently. Null results are dropped in both
    ''' modes.
    ''' </summary>
    Private Function GetPropertyValues(de As DirectoryEntry, contentType As SyncDatabaseField, Optional findByMask As Boolean = False) As List(Of String)
        Dim result As New List(Of String)
        Dim contentList As List(Of String) = _mappingItems(contentType)
        If findByMask Then
            For Each item As String In de.Properties.PropertyNames
                For Each mt In contentList
                    If item.IsLike(mt) Then
                        For Each v In de.Properties(item.ToString())
                            result.Add(v)
                        Next
                    End If
                Next

            Next
        Else
            For Each item In contentList
                Try
                    result.Add(de.Properties(item).Value)
                Catch
                End Try
            Next
        End If
        Return result.Where(Function(x) x IsNot Nothing).ToList
    End Function

    ''' <summary>
    ''' Returns the first value found for the field, or Nothing when the entry has none, so callers
    ''' tell "absent" apart from an empty string.
    ''' </summary>
    Private Function GetStringPropertyValue(de As DirectoryEntry, contentType As SyncDatabaseField) As String
        Dim retVal As String
        Dim contentList As List(Of String) = GetPropertyValues(de, contentType)
        If contentList.Count > 0 Then
            Try
                retVal = If(contentList(0), String.Empty)
            Catch
                retVal = Nothing
            End Try
        Else
            retVal = Nothing
        End If

        Return retVal
    End Function

    Private Sub InitializeTariscopeContext()
        _departmentContext = Departments.Instance(_cn)
        _subscriberContext = Abonents.Instance(_cn)
        planesHistoryContext = PlanHistory.Instance(_cn)
        addresses = Addresses.Instance(_cn)
        _dnContext = DNs.Instance(_cn)
        _auxIdContext = AuxIDs.Instance(_cn)
        _dnPlanContext = DNRanges.Instance(_cn)
        ' The root department's node scopes subscriber lookups and number plans for the whole run.
        _rootNodeId = _departmentContext.Details(_configuration.SQLRootDepartment).NodeID
        _nodeDnPlans.AddRange(_dnPlanContext.LoadAll(_rootNodeId))
        Logger.Debug(($"Initialized with {_nodeDnPlans.Count} number plans with root: {_configuration.SQLRootDepartment}"))
    End Sub

    ''' <summary>
    ''' Uses the mapped entries of the field as values to look for in one named property; here it
    ''' tests whether objectClass holds any value mapped to DepartmentToken.
    ''' </summary>
    Private Function IsPropertyContainsValue(de As DirectoryEntry, ldapPropertyName As String, contentType As SyncDatabaseField) As Boolean
        Return _mappingItems(contentType).Any(Function(itm) de.Properties(ldapPropertyName).Contains(itm))
    End Function

    ''' <summary>
    ''' Maps one directory container onto a department under rootDepartment, then recurses into it.
    ''' Failures are logged and reported through ProcessError under the department name.
    ''' </summary>
    Private Sub ProcessDepartment(rootDepartment As Integer, de As DirectoryEntry)
        Logger.Debug("Process entry as department")
        Dim DepartmentName As String = String.Empty
        Try
            Dim departmentHeadDistinguishedName As String

            DepartmentName = GetStringPropertyValue(de, SyncDatabaseField.DepartmentName)
            ' The manager's distinguished name is kept only for departments that are actually
            ' created or found below.
            departmentHeadDistinguishedName = GetStringPropertyValue(de, SyncDatabaseField.ManagedBy)
            Logger.Debug((($"Department name: {DepartmentName}")))

            Dim subnodeId As Integer
            If DepartmentName = STANDARD_FOLDER_USERS AndAlso _configuration.SQLSkipStandardFolders Then
                ' Do not create folder for users. Process it as root
                Logger.Debug("Skipping 'Users'")
                ' The Users container's members land directly in the parent department, and its
                ' subtree is still walked.
                subnodeId = rootDepartment
            ElseIf DepartmentName = STANDARD_FOLDER_COMPUTERS AndAlso _configuration.SQLSkipStandardFolders Then
                Logger.Debug("Skipping 'Computers'")
                ' Do not create folder for computers. So skip its tree
                Return
            ElseIf DepartmentName = STANDARD_FOLDER_GROUPS AndAlso _configuration.SQLSkipStandardFolders Then
                Logger.Debug("Skipping 'Groups'")
                Return
            ElseIf DepartmentName = STANDARD_FOLDER_WORKSTATIONS AndAlso _configuration.SQLSkipStandardFolders Then
                Logger.Debug("Skipping 'Workstations'")
                Return
            Else
                ' With an empty name, subnodeId stays 0, and SyncronizeDepartment then swaps 0 for
                ' SQLRootDepartment, so those children land in the configured root department
                ' rather than in rootDepartment.
                If Not String.IsNullOrEmpty(DepartmentName) Then
                    ' A department is matched by name within its parent only, so two departments
                    ' with the same name under different parents stay separate.
                    subnodeId = _departmentContext.Find(DepartmentName, rootDepartment)
                    If subnodeId <= 0 Then
                        Logger.Debug("Add new department")
                        subnodeId = _departmentContext.Add(rootDepartment, DepartmentName).ID
                        Logger.Debug((($"ID: {subnodeId}")))
                    End If
                    If Not departmentHeadDistinguishedName Is Nothing Then
                        _departmentHeads(subnodeId) = departmentHeadDistinguishedName
                    End If
                End If
            End If
            SyncronizeDepartment(rootEntry:=de, rootDepartment:=subnodeId)
        Catch ex As Exception
            Logger.Exception(ex)
            OnProcessError((New SyncronizationProgressEventArgs(0, DepartmentName, 0) With {.Message = ex.Message}))
        End Try
    End Sub

    ''' <summary>
    ''' Matches the entry to a subscriber, creates it unless UpdateOnly, then brings all of its data
    ''' in line with the directory. Any exception is reported with the last name, which may still be
    ''' empty when the failure comes early.
    ''' </summary>
    Private Sub ProcessSubscriber(rootDepartment As Integer, de As DirectoryEntry)
        Logger.Debug("Process entry as subscriber")
        Dim AbonentId As Integer = 0
        Dim SubscriberLastname As String = ""
        Try
            ' First of all - find out if required user exists among known users.
            Dim uid As Guid = New Guid(CType(de.Properties("ObjectGUID").Value, Byte()))
            Logger.Debug((($"Ldap entry name: {de.Name}")))
            Logger.Debug((($"Guid: {uid}")))
            Dim subscriberDns As List(Of String) = GetNumbersFromLdap(de)
            If _configuration.SkipItemsWithoutNumberingPlan Then
                ' Remove not found numbers
                Logger.Debug(("Removing phone numbers without plan"))
                ' With SkipItemsWithoutNumberingPlan, only numbers the loaded plans accept are
                ' kept, which can empty the list and trigger the skip below.
                subscriberDns = SyncronizationHelpers.FilterNumbers(subscriberDns, _nodeDnPlans).ToList
            End If
            Logger.Debug((($"Total numbers collected: {subscriberDns.Count}")))
            If _configuration.SkipItemsWithoutExtensions AndAlso subscriberDns.Count = 0 Then
                ' If no numbers - skip
                Logger.Debug(("No subscriber numbers known, exiting"))
                Return
            End If

            Dim auxIds As List(Of String) = GetAuxIdsFromLdap(de)
            SubscriberLastname = GetStringPropertyValue(de, SyncDatabaseField.AbonentName)
            If SubscriberLastname.IsNullOrWhitespace Then
                ' User may be without full name set
                SubscriberLastname = GetCommonUsedLastname(de)
            End If
            ' If still no luck - we need to skip this user
            SubscriberLastname = SubscriberLastname.Trim
            ' Entries with neither a full name nor a cn are not synchronized at all.
            If SubscriberLastname.IsNullOrWhitespace Then
                Return
            End If

            Logger.Debug(($"Last name: {SubscriberLastname}"))
            Logger.Debug("Try to find existing subscriber with ldap ID: {0}", uid)
            AbonentId = _subscriberContext.IDForGuid(uid, _rootNodeId)
            If AbonentId <= 0 Then
                Logger.Debug("Not found, now using full name to search: {0}, {1}", SubscriberLastname, GetStringPropertyValue(de, SyncDatabaseField.AbonentName))
                ' The second lookup uses the raw AbonentName value rather than the trimmed or
                ' cn-derived last name, and is scoped to the current department.
                AbonentId = _subscriberContext.IDForFullNameNew(_rootNodeId, rootDepartment, GetStringPropertyValue(de, SyncDatabaseField.AbonentName))
            End If

            If AbonentId <= 0 Then
                ' Third match key: a numeric employeeNumber is treated as an existing subscriber
                ' id and looked up directly; a non-numeric or absent value skips this step.
                Dim employeeNumber = GetStringPropertyValue(de, SyncDatabaseField.employeeNumber)
                Dim employeeId As Integer
                If employeeNumber IsNot Nothing AndAlso Integer.TryParse(employeeNumber, employeeId) Then
                    ' The id is passed as a bound parameter, and only the first returned row is
                    ' used.
                    Dim sqlCmd = _subscriberContext.GetCustomQuery("Select * From ab_mc_Abonents where AbonentId = @AbonentId")
                    sqlCmd.Parameters.AddWithValue("@AbonentId", employeeId)
                    Using dr = sqlCmd.ExecuteReader
                        Dim foundAbonent = MSSQL.GetList(Of Abonent)(dr).FirstOrDefault
                        If foundAbonent IsNot Nothing Then
                            AbonentId = foundAbonent.ID
                        End If
                    End Using
                End If
            End If

            Dim abonent As Abonent
            If AbonentId <= 0 Then
                ' Not found. Create it
                If Not _configuration.UpdateOnly Then
                    Logger.Debug("Need to create subscriber")
                    AbonentId = _subscriberContext.Add(New Abonent With {.DepartmentID = rootDepartment, .FullName = SubscriberLastname})
                    abonent = _subscriberContext.Details(AbonentId)
                Else
                    Return
                End If
            Else
                ' Found, so we need to check if user has been moved to other group
                abonent = _subscriberContext.Details(AbonentId)
                Logger.Debug("Loaded existing subscriber")
                ' A subscriber found in another department is moved only when ChangeDepartment is
                ' set; otherwise they stay where they are and are still updated.
                If abonent.DepartmentID <> rootDepartment Then
                    ' Subscriber is located in other group
                    If _configuration.ChangeDepartment Then
                        Logger.Debug("Moving subscriber to other group")
                        _subscriberContext.MoveTo(abonent.ID, rootDepartment)
                    End If
                End If
            End If
            ' Stamping the GUID before saving means the next run matches this subscriber by GUID
            ' even if it was found by name or employee number.
            abonent.uid = uid
            ' We have to make sure that user is updated with everything what we have.
            UpdateSubscriberFields(de, SubscriberLastname, abonent)
            ' The remaining updates need a saved subscriber id, so they follow
            ' UpdateSubscriberFields.
            UpdateRatePlan(abonent)
            UpdateAddress(de, abonent)
            UpdateSubscriberDns(subscriberDns, abonent)
            UpdateSubscriberAux(auxIds, abonent)
        Catch ex As Exception
            Logger.Exception(ex)
            OnProcessError((New SyncronizationProgressEventArgs(0, SubscriberLastname, 0) With {.Message = ex.ToString}))
        End Try
    End Sub

    ''' <summary>
    ''' Processes one container: with createRootOU, the container itself is handled as a department;
    ''' otherwise each child is disposed after handling. Errors here are only logged, not raised as
    ''' ProcessError.
    ''' </summary>
    Private Sub SyncronizeDepartment(rootEntry As DirectoryEntry, Optional rootDepartment As Integer = -1, Optional createRootOU As Boolean = False)
        Logger.Debug(String.Format("SyncronizeDepartment. Root: {0}", rootDepartment))
        ' The cancel flag is checked here and again before each child, so a stop takes effect
        ' between entries, never in the middle of one.
        If _cancel Then
            Return
        End If

        Try
            Dim sName As String = CStr(rootEntry.Properties("Name").Value)
            OnProgress(New SyncronizationProgressEventArgs(0, sName, 0))
            Logger.Debug(String.Format("Root entry name: {0}", sName))

            ' Zero or negative means "no department yet", for example a top-level call or an
            ' unnamed container, and falls back to SQLRootDepartment.
            If rootDepartment <= 0 Then
                rootDepartment = _configuration.SQLRootDepartment
            End If

            If createRootOU Then
                ' Selected "create root OU" option. So we need to create root entry first
                Logger.Debug("CreateRootOU selected")
                ' A root entry that is not a department is ignored entirely in this mode,
                ' including its children.
                If IsPropertyContainsValue(rootEntry, "objectClass", SyncDatabaseField.DepartmentToken) Then
                    Logger.Debug("DepartmentToken exists")
                    ' It is Department. So process it.
                    ProcessDepartment(rootDepartment, rootEntry)
                End If
            Else
                Logger.Debug("CreateRootOU selected")
                For Each item As DirectoryEntry In rootEntry.Children
                    Using item
                        If _cancel Then
                            Return
                        End If
                        ' Anything whose objectClass lacks the department token is treated as a
                        ' subscriber, including entries such as computers or groups outside the
                        ' skipped standard folders.
                        If IsPropertyContainsValue(item, "objectClass", SyncDatabaseField.DepartmentToken) Then
                            ' It is Department. So process it.
                            ProcessDepartment(rootDepartment, item)
                        Else
                            ' It is subscriber. We need to process it this way.
                            ProcessSubscriber(rootDepartment, item)
                        End If
                    End Using
                Next
            End If
        Catch ex As Exception
            Logger.Exception(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Links each recorded manager to their department. Failures for one department are logged at
    ''' debug level and do not stop the rest.
    ''' </summary>
    Private Sub SyncronizeDepartmentHeads()
        For Each dep In _departmentHeads
            Try
                ' The manager's path is built on the first root entry's server, and its DN
                ' replaces the URI path.
                Dim uri1 As New Uri(_configuration.RootEntries.First)
                Dim builder As New UriBuilder(uri1)
                builder.Path = dep.Value

                Dim uid As Guid
                ' System.Uri lower-cases the scheme, so the upper-case LDAP provider prefix used
                ' by DirectoryEntry paths is restored before binding.
                Using de As New DirectoryEntry(builder.Uri.ToString.Replace("ldap:", "LDAP:"), _configuration.LDAPLogin, _configuration.LDAPPassword, _configuration.ADAuthType)
                    uid = de.Guid
                End Using
                Dim department = _departmentContext.Details(dep.Key)
                Dim subscriberId = _subscriberContext.IDForGuid(uid, _rootNodeId)
                ' A manager who has no synchronized subscriber with that GUID is silently left
                ' unlinked.
                If subscriberId > 0 Then
                    _departmentContext.AddHeadSubscriber(department.ID, subscriberId)
                End If
            Catch ex As Exception
                Logger.Debug(ex.Message)
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Reconciles stored aux ids with the directory: missing ones are added and stored ones absent
    ''' from the directory are deleted. The comparison is exact, so "A1" and "a1" count as
    ''' different.
    ''' </summary>
    Private Sub UpdateSubscriberAux(ldapAuxIds As IEnumerable(Of String), abonent As Abonent)
        Logger.Debug("Updating subscriber Aux ids")
        Dim auxList = _auxIdContext.Load(abonent.ID)
        Dim usedAuxIds As New List(Of String)
        For Each ldapAuxID In ldapAuxIds
            If auxList.Any(Function(x) x.fb = ldapAuxID) Then
                ' Number is still present.
                usedAuxIds.Add(ldapAuxID)
            Else
                ' Number must be added
                Logger.Debug((($"Add aux id: {ldapAuxID}")))
                _auxIdContext.Add(Nothing, abonent.ID, ldapAuxID, String.Empty, String.Empty)
                usedAuxIds.Add(ldapAuxID)
            End If
        Next

        For Each auxId In auxList
            If Not usedAuxIds.Contains(auxId.fb) Then
                Logger.Debug((($"Remove aux id: {auxId}")))
                _auxIdContext.Delete(auxId.ID)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reconciles stored numbers with the directory list. Presence is checked through FindByDN for
    ''' each number, while the list loaded here is used only for deletion.
    ''' </summary>
    Private Sub UpdateSubscriberDns(ldapSubscriberDns As IEnumerable(Of String), abonent As Abonent)
        Logger.Debug("Updating subscriber numbers")
        Dim dnList = _dnContext.Load(abonent.ID, True)
        Dim usedNumbers As New List(Of String)
        For Each dn In ldapSubscriberDns
            If _dnContext.FindByDN(abonent.ID, dn) > 0 Then
                ' Number is still present.
                usedNumbers.Add(dn)
            Else
                ' Number must be added
                Dim PlanID As Integer? = Nothing
                For Each dnPlan In _nodeDnPlans
                    ' Plan ranges are compared as numbers, as FilterNumbers does. The first
                    ' matching plan wins; if none matches, the number is added with no plan.
                    If DatabaseModelExtensions.IsNumeric(dn) AndAlso CLng(dn) >= dnPlan.FromDN AndAlso CLng(dn) <= dnPlan.ToDN Then
                        PlanID = dnPlan.PBXID
                        Exit For
                    End If
                Next
                Logger.Debug((($"Add number: {dn}")))
                _dnContext.Add(PlanID, abonent.ID, dn)
                usedNumbers.Add(dn)
            End If
        Next

        For Each number In dnList
            ' Stored numbers matching the dotted pattern are never deleted here, even when the
            ' directory no longer lists them; all others absent from the directory are removed.
            If Not number.fc.IsLike("#*.#*.#*.#*") AndAlso Not usedNumbers.Contains(number.fc) Then
                Logger.Debug((($"Remove number: {number.fc}")))
                _dnContext.Delete(number.ID)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Overwrites every mapped field from the directory, so an attribute that is absent sets the
    ''' field to Nothing. Saves the general data first, then the connection dates.
    ''' </summary>
    Private Sub UpdateSubscriberFields(itm As DirectoryEntry, lastName As String, abonent As Abonent)
        Logger.Debug("Updating subscriber fields")
        abonent.FullName = lastName
        abonent.PersonalCode = GetStringPropertyValue(itm, SyncDatabaseField.employeeNumber)
        abonent.EMail = GetStringPropertyValue(itm, SyncDatabaseField.Email)
        abonent.ConnectDate = GetDatePropertyValue(itm, SyncDatabaseField.CreateDate)
        abonent.Information = GetStringPropertyValue(itm, SyncDatabaseField.Info)
        abonent.Description = GetStringPropertyValue(itm, SyncDatabaseField.Description)
        ' The disconnect date comes from the raw date conversion first, falling back to parsing
        ' the same field as text.
        abonent.DisconnectDate = If(GetObjectDatePropertyValue(itm, SyncDatabaseField.DisconnectDate), GetDatePropertyValue(itm, SyncDatabaseField.DisconnectDate))
        _subscriberContext.Save(abonent)
        Logger.Debug("Saved generic info, uid={0}", abonent.uid)

        _subscriberContext.SaveConnectionDates(abonent)
        Logger.Debug("Saved Connection dates")
    End Sub


    ''' <summary>
    ''' Each run deletes the whole plan history and leaves one entry with the configured SQLPlaneID,
    ''' effective from the fixed date below.
    ''' </summary>
    Private Sub UpdateRatePlan(abonent As Abonent)
        Logger.Debug("Updating subscriber rate plan")
        Dim planHistory = planesHistoryContext.Load(abonent.ID, True)
        For Each pi In planHistory
            planesHistoryContext.Delete(pi.ID, True)
        Next
        planesHistoryContext.Add(abonent.ID, _configuration.SQLPlaneID, New Date(2000, 1, 1), True)
    End Sub

    ''' <summary>
    ''' Only the first stored address is kept in sync. When none exists, one named "AD" is created
    ''' from the mapped postal fields.
    ''' </summary>
    Private Sub UpdateAddress(itm As DirectoryEntry, abonent As Abonent)
        Logger.Debug("Updating subscriber address")
        Dim addr = addresses.Load(abonent.ID).FirstOrDefault
        If addr Is Nothing Then
            addresses.AddAbonentAddress(abonent.ID, New Address() With {.Name = "AD", .ZipCode = GetStringPropertyValue(itm, SyncDatabaseField.ZipCode), .City = GetStringPropertyValue(itm, SyncDatabaseField.City), .Street = GetStringPropertyValue(itm, SyncDatabaseField.Street), .Flat = GetStringPropertyValue(itm, SyncDatabaseField.Flat)})
        Else
            addr.ZipCode = GetStringPropertyValue(itm, SyncDatabaseField.ZipCode)
            addr.City = GetStringPropertyValue(itm, SyncDatabaseField.City)
            addr.Street = GetStringPropertyValue(itm, SyncDatabaseField.Street)
            addr.Flat = GetStringPropertyValue(itm, SyncDatabaseField.Flat)
            addresses.Update(addr)
        End If
    End Sub

End Class
