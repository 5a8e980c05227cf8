' Imports rows of a DataTable into the subscriber database, creating or updating one subscriber
' per row over a single connection. Start loads departments, plans, PBXs and number ranges into
' caches, then converts each row to a field dictionary and resolves the subscriber through
' GetAbonentId, which creates one when no match is found. Each non-empty field is routed to its
' target: extension and auxiliary number tables, plan history, department moves, payments,
' credits, an address, or parameters of per-row cloned save commands that run once the row's
' fields are gathered. Counters shared between Start and GetAbonentId feed the throttled Progress
' and Status events and the final Complete event.
Option Explicit On
Option Strict Off
Imports QuataRo.[Shared].Extensions
Imports QuataRo.Tariscope.Common
Imports Microsoft.Data.SqlClient
Imports System.DirectoryServices
Imports QuataRo.Tariscope.DAL
Imports System.IO
Imports System.Threading
Imports QuataRo.[Shared].Logger


Public Class SubscribersImportEngine
    ''' <summary>
    ''' Prepared insert command kept as a field so GetAbonentId can clone it; it is created from
    ''' Start's connection and only usable while that connection is open.
    ''' </summary>
    Private cmdAddAbonent As SqlCommand

    ''' <summary>
    ''' Keys of the per-row field dictionary; Start reads several of them directly from each
    ''' converted record, and the Bank and Tax keys and the date keys, lowercased, double as SQL
    ''' parameter names.
    ''' </summary>
    Public Const SrcFieldDNDescription As String = "DNDescription"
    Public Const SrcFieldTelephoneType As String = "TelephoneType"
    Public Const SrcFieldEquipmentName As String = "EquipmentName"
    Public Const SrcFieldConnectDate As String = "ConnectDate"
    Public Const SrcFieldDisconnectDate As String = "DisconnectDate"
    Public Const SrcFieldPlaneID As String = "PlaneID"
    Public Const SrcFieldDepartment As String = "Department"
    Public Const SrcFieldBankCode As String = "BankMFO"
    Public Const SrcFieldTaxCode As String = "TaxCode"
    Public Const SrcFieldBankName As String = "BankName"
    Public Const SrcFieldBankAccount As String = "BankAccount"
    Public Const SrcFieldLastName As String = "LastName"
    Public Const SrcFieldDescription As String = "Description"
    Public Const SrcFieldSecondName As String = "SecondName"
    Public Const SrcFieldFirstName As String = "FirstName"
    Public Const SrcFieldFullName As String = "Fullname"
    Public Const SrcFieldNumber As String = "Number"
    Public Const SrcFieldAuxID As String = "AuxID"
    Public Const SrcFieldIsFirm As String = "IsFirm"
    Public Const SrcFieldInitialBalance As String = "InitialBalance"
    Public Const SrcFieldPassword As String = "Password"
    Public Const SrcFieldCredit As String = "Credit"

    Public Property ConnectionString As String

    ''' <summary>
    ''' Passed to ConvertRow to map the source table's columns onto the field keys above.
    ''' </summary>
    Public Property MatchFields As Dictionary(Of String, FieldMatch)
    ''' <summary>
    ''' Chooses which field GetAbonentId uses to look up an existing subscriber.
    ''' </summary>
    Public Property ProcessingPKField As AbonentsPrimaryKey = AbonentsPrimaryKey.FullName
    Public Property RootDepartment As Integer
    Public Property NodeID As Integer

    ''' <summary>
    ''' When 0, the PBX for each numeric extension is chosen per number from equipment name, number
    ''' ranges or a default; otherwise every number goes to this PBX.
    ''' </summary>
    Public Property PbxId As Integer


    Public Event [Error] As EventHandler(Of ErrorEventArgs)
    Public Event [Status] As EventHandler(Of ImportStatusEventArgs)
    Public Event [Complete] As EventHandler(Of ImportCompleteEventArgs)
    Public Event Progress As EventHandler(Of SyncronizationProgressEventArgs)

    ''' <summary>
    ''' Counters reset at the start of each Start call; GetAbonentId also changes addedCount and
    ''' updatedCount.
    ''' </summary>
    Dim totalCount As Integer
    Dim processedCount As Integer = 0
    Dim addedCount = 0
    Dim updatedCount = 0
    Dim addedExtensions = 0
    Dim addedAuxIDs = 0

    Public Sub New(ByVal connectionString As String)
        Me.ConnectionString = connectionString
    End Sub

    ''' <summary>
    ''' Holds the root department; filled in Start before any call to GetAbonentId, which puts new
    ''' subscribers under its first entry.
    ''' </summary>
    Dim rootDepartments As List(Of Department)
    Public Sub Start(fileName As String, importTable As DataTable)
        Try
            Dim lastProgressUpdate As DateTime = DateTime.Now

            ' Reset all counters so a second import on the same instance reports only its own
            ' totals.
            totalCount = importTable.Rows.Count
            processedCount = 0
            addedCount = 0
            updatedCount = 0
            addedExtensions = 0
            addedAuxIDs = 0

            Using dbConnection = MSSQL.GetNewConnection(Me.ConnectionString)
                cmdAddAbonent = Abonents.GetAddAbonentCmd(dbConnection)
                Dim cmdSaveAbonent = Abonents.GetSaveAbonentCmd(dbConnection)
                Dim cmdSaveAbonent2 = Abonents.GetSaveAbonent2Cmd(dbConnection)
                Dim cmdAbonentMoveTo = Abonents.GetAbonentMoveToCmd(dbConnection)
                Dim cmdAbonentDates = Abonents.GetAbonentDatesCmd(dbConnection)
                Dim abonentsContext = Abonents.Instance(dbConnection)
                Dim dnsContext = DNs.Instance(dbConnection)
                Dim auxIDContext = AuxIDs.Instance(dbConnection)
                Dim departmentsContext = Departments.Instance(dbConnection)
                Dim planesContext = Planes.Instance(dbConnection)
                Dim planInfoContext = PlanHistory.Instance(dbConnection)
                Dim pbxContext = PBXs.Instance(dbConnection)

                rootDepartments = New List(Of Department) From {departmentsContext.Details(RootDepartment)}

                ' Departments keyed by name; grouping keeps the first of any duplicate names,
                ' since ToDictionary would throw on a repeated key.
                Dim departmentsCache = departmentsContext.
                    LoadAll(NodeID, RootDepartment).
                    GroupBy(Function(x) x.Name).
                    Select(Function(x) x.First).
                    ToDictionary(Function(x) x.Name)

                Dim plansCache = planesContext.
                    Load.
                    GroupBy(Function(x) x.Name).
                    Select(Function(x) x.First).
                    ToDictionary(Function(x) x.Name)

                ' PbxId is an Integer, so comparing it with Nothing tests for 0: with no fixed
                ' PBX, all ranges of the node are loaded, otherwise only those of that PBX.
                Dim dnRangesList = If(Me.PbxId = Nothing,
                                 DNRanges.Instance(dbConnection).LoadAll(Me.NodeID),
                                 DNRanges.Instance(dbConnection).Load(Me.PbxId))

                Dim pbxCache = pbxContext.
                    Load(Me.NodeID).
                    GroupBy(Function(x) x.Name).
                    Select(Function(x) x.First).
                    ToDictionary(Function(x) x.Name)

                ' Fallback PBX when none is fixed: the first entry the PBX dictionary enumerates,
                ' or 0 when the node has no PBXs.
                Dim defaultPbxId = Me.PbxId
                If defaultPbxId = 0 AndAlso pbxCache.Any Then
                    Dim val = pbxCache.First()
                    defaultPbxId = val.Value.ID
                End If

                ' Reports zero progress up front so listeners know the total row count before any
                ' work.
                RaiseEvent Progress(Me, New SyncronizationProgressEventArgs(0, String.Empty, totalCount))

                For Each row As DataRow In importTable.Rows
                    processedCount += 1

                    Dim abonentAddress = New Address()

                    Dim recordData = modImportHelpers.ConvertRow(row, Me.MatchFields)

                    ' Always yields an ID, since GetAbonentId inserts a subscriber when no match
                    ' is found.
                    Dim foundedAbonent = GetAbonentId(abonentsContext, recordData)

                    ' The password is stored hashed, and before other fields, so it applies
                    ' whether or not any save command later runs.
                    If recordData(SrcFieldPassword).IsNotEmpty Then
                        abonentsContext.SetPassword(foundedAbonent.id, Abonents.GetPasswordHashStringMVC(recordData(SrcFieldPassword)))
                    End If

                    ' Working copies are cloned per row so each row starts from the template's
                    ' parameters instead of values set by the previous row.
                    Dim cmdSaveAbonent_ = cmdSaveAbonent.Clone()
                    Dim cmdSaveAbonent2_ = cmdSaveAbonent2.Clone()
                    Dim cmdAbonentDates_ = cmdAbonentDates.Clone()

                    cmdSaveAbonent_.Parameters("@id").Value = foundedAbonent.id
                    cmdSaveAbonent2_.Parameters("@id").Value = foundedAbonent.id

                    ' Flags record which of the three deferred commands received a value and must
                    ' run after the field loop.
                    Dim savedRecord As Boolean = False, savedRecord2 = False, savedRecord5 = False

                    For Each pair In recordData
                        ' Empty values are skipped, so a blank cell never overwrites existing
                        ' data.
                        If pair.Value.Length = 0 Then
                            Continue For
                        End If

                        ' Every key matching the Number* pattern holds an extension list, which
                        ' may contain several numbers and ranges.
                        If pair.Key.IsLike("Number*") Then
                            Dim numbersList = ParseDnList(recordData(pair.Key))

                            For Each dnValue In numbersList
                                Dim currentPbxId = Me.PbxId

                                ' Only numeric extensions get a computed PBX; non-numeric ones
                                ' keep PbxId, which is 0 here.
                                If Me.PbxId = 0 AndAlso DatabaseModelExtensions.IsNumeric(dnValue) Then
                                    currentPbxId = defaultPbxId

                                    'search extension in equipment list
                                    If recordData(SrcFieldEquipmentName).Length > 0 Then
                                        Try
                                            ' A missing equipment name in the PBX cache throws; it
                                            ' is logged and the default PBX stays in effect.
                                            currentPbxId = pbxCache(recordData(SrcFieldEquipmentName).Trim()).ID
                                        Catch ex As Exception
                                            Logger.Debug(ex.ToString())
                                        End Try
                                    Else
                                        ' No break follows a match, so when ranges overlap the
                                        ' last matching range wins; for example 2105 with a range
                                        ' 2100 to 2199 on PBX 3 selects PBX 3.
                                        For Each rng In dnRangesList
                                            Try
                                                If Convert.ToInt64(dnValue) >= rng.FromDN And Convert.ToInt64(dnValue) <= rng.ToDN Then
                                                    currentPbxId = rng.PBXID
                                                End If
                                            Catch ex As Exception
                                                Logger.Debug(ex.ToString())
                                            End Try
                                        Next
                                    End If
                                End If

                                ' A result of 0 means the number is not yet registered on that PBX
                                ' for this subscriber.
                                Dim dnId = dnsContext.Find(currentPbxId, dnValue, foundedAbonent.Id)

                                If dnId = 0 Then
                                    Try
                                        ' With a connect date the extension is stored through
                                        ' Save1 with that date as its start; a date CDate cannot
                                        ' convert is caught and logged, and the extension is not
                                        ' added.
                                        If recordData(SrcFieldConnectDate) Is Nothing OrElse recordData(SrcFieldConnectDate) = "" Then
                                            dnsContext.Save(New DN(Nothing) With {
                                                .fc = dnValue,
                                                .AbonentID = foundedAbonent.Id,
                                                .Description = recordData(SrcFieldDNDescription),
                                                .PbxId = currentPbxId
                                            })
                                        Else
                                            DNs.Instance(dbConnection).Save1(New DN(Nothing) With {
                                                .fc = dnValue,
                                                .AbonentID = foundedAbonent.Id,
                                                .Description = recordData(SrcFieldDNDescription),
                                                .PbxId = currentPbxId,
                                                .FromDate = CDate(recordData(SrcFieldConnectDate))
                                            })
                                        End If

                                        addedExtensions += 1
                                    Catch ex As Exception
                                        Logger.Debug(ex.ToString())
                                    End Try
                                Else
                                    Try
                                        ' An existing extension only has its description replaced,
                                        ' and it is saved and counted only when that description
                                        ' is non-empty.
                                        Dim oldDn = dnsContext.Details(dnId)
                                        oldDn.Description = recordData(SrcFieldDNDescription)

                                        If oldDn.Description.Length > 0 Then
                                            dnsContext.Save(oldDn)
                                            addedExtensions += 1
                                        End If
                                    Catch ex As Exception
                                        Logger.Debug(ex.ToString())
                                    End Try
                                End If

                                dnId = 0
                            Next
                            ' Extension keys are fully handled here, so the remaining branches are
                            ' skipped.
                            Continue For
                        End If
                        If pair.Key = SrcFieldAuxID Then
                            Dim currentPbxId = Me.PbxId
                            ' Nothing for an Integer is 0, so an unset PbxId falls back to the
                            ' default PBX.
                            If currentPbxId = Nothing Then
                                currentPbxId = defaultPbxId
                            End If

                            ' An auxiliary number already present on the PBX is left as is; only
                            ' new ones are created for this subscriber.
                            If auxIDContext.Find(currentPbxId, recordData(pair.Key)) = 0 Then
                                Try
                                    auxIDContext.Save(
                                    New AuxID(Nothing) With {
                                        .fb = recordData(pair.Key),
                                        .TelephoneType = recordData(SrcFieldTelephoneType),
                                        .AbonentID = foundedAbonent.Id,
                                        .PBXID = currentPbxId
                                    })

                                    addedAuxIDs += 1
                                Catch ex As Exception
                                    Logger.Debug(ex.ToString())
                                End Try
                            End If
                        ElseIf pair.Key = SrcFieldPlaneID And Not String.IsNullOrWhiteSpace(pair.Value) Then
                            'timestamp
                            Try
                                Dim dt = DateTime.Now

                                ' A new subscriber's plan is dated from the start of 2000 so it
                                ' covers all earlier history, while an existing subscriber's plan
                                ' change takes effect now.
                                If foundedAbonent.IsNew Then
                                    dt = New DateTime(2000, 1, 1)
                                End If

                                ' A numeric value is taken as a plan ID and ignored when no cached
                                ' plan has it; any other value is a plan name, created and cached
                                ' on first use.
                                If DatabaseModelExtensions.IsNumeric(pair.Value) Then
                                    ' When nothing matches, FirstOrDefault returns the default
                                    ' pair, whose Value is Nothing.
                                    Dim plan = plansCache.FirstOrDefault(Function(x) x.Value.ID = CInt(pair.Value))
                                    If plan.Value IsNot Nothing Then
                                        planInfoContext.Add(foundedAbonent.Id, plan.Value.ID, dt, True)
                                    End If
                                Else
                                    If Not plansCache.ContainsKey(pair.Value) Then
                                        Dim planId = planesContext.Add(pair.Value)
                                        Dim plane = planesContext.Details(planId)
                                        plansCache.Add(plane.Name, plane)
                                    End If
                                    planInfoContext.Add(foundedAbonent.Id, plansCache(pair.Value).ID, dt, True)
                                End If

                            Catch ex As Exception
                                Logger.Debug(ex.ToString())
                            End Try

                        ElseIf pair.Key = SrcFieldEquipmentName Then

                        ElseIf pair.Key = SrcFieldDepartment Then
                            'department

                            Try
                                ' Unknown department names are created under the root department
                                ' and cached, so later rows with the same name reuse it.
                                If Not departmentsCache.ContainsKey(pair.Value) Then
                                    departmentsCache.Add(pair.Value, departmentsContext.Add(rootDepartments(0).ID, pair.Value))
                                End If

                                ' The move runs right away, unlike the deferred save commands;
                                ' this shared command is not cloned, so its parameters are simply
                                ' overwritten each time.
                                With cmdAbonentMoveTo
                                    .Parameters("@id").Value = foundedAbonent.ID
                                    .Parameters("@newparent").Value = departmentsCache(pair.Value).ID
                                    .ExecuteNonQuery()
                                End With

                            Catch ex As Exception
                                Logger.Debug(ex.ToString())
                            End Try
                        ElseIf pair.Key = SrcFieldIsFirm Then
                            ' Any non-empty IsFirm value marks the subscriber as type 1, whatever
                            ' the text is.
                            cmdSaveAbonent_.Parameters("@abonenttype").Value = 1
                            savedRecord = True
                        ElseIf pair.Key = "FirmName" Then
                            ' FirmName writes the same full name parameter, so it replaces a
                            ' FullName value placed in the command earlier in the loop.
                            cmdSaveAbonent_.Parameters("@fullname").Value = pair.Value
                            savedRecord = True
                        ElseIf pair.Key = SrcFieldConnectDate OrElse pair.Key = SrcFieldDisconnectDate Then
                            cmdAbonentDates_.Parameters("@id").Value = foundedAbonent.Id

                            Dim dt As Date = Nothing

                            If Date.TryParse(pair.Value, dt) Then
                                ' The key lowercased names the parameter, @connectdate or
                                ' @disconnectdate; a value that does not parse as a date is
                                ' skipped.
                                cmdAbonentDates_.Parameters("@" & pair.Key.ToLowerInvariant).Value = dt
                                savedRecord5 = True
                            End If
                        ElseIf pair.Key = SrcFieldInitialBalance Then
                            ' The initial balance is booked as a payment dated at the start of
                            ' 2000; no local Try surrounds this, so a value that does not convert
                            ' to Decimal ends the whole import through the outer handler.
                            Dim accountsService = New Accounts(dbConnection)

                            accountsService.AddPayment(foundedAbonent.Id, New Date(2000, 1, 1), CType(pair.Value, Decimal), "Balance", "", 0)


                        ElseIf pair.Key = SrcFieldCredit Then

                            Try
                                Dim credService = New AbonentCredits(dbConnection)
                                ' A credit is added as a money restriction; a conversion or
                                ' database error is logged and the row goes on.
                                credService.Add(foundedAbonent.Id, Nothing, CType(pair.Value, Decimal), RestrictType.Money, String.Empty)
                                Continue For

                            Catch ex As Exception
                                Logger.Exception(ex)

                            End Try

                        ElseIf pair.Key = SrcFieldBankName OrElse pair.Key = SrcFieldBankAccount OrElse _
                                pair.Key = SrcFieldBankCode OrElse pair.Key = SrcFieldTaxCode Then
                            If pair.Value.Length > 0 Then

                                Try
                                    ' Bank and tax keys map to lowercased parameters of the second
                                    ' save command, which holds the subscriber's banking details.
                                    cmdSaveAbonent2_.Parameters("@" & pair.Key.ToLowerInvariant).Value = pair.Value
                                    savedRecord2 = True
                                Catch ex As Exception
                                    Logger.Exception(ex)
                                End Try

                            End If
                        Else
                            ' Address parts are collected into one Address and written after the
                            ' loop; any other key is assumed to be a parameter of the main save
                            ' command.
                            Select Case pair.Key
                                Case "City"
                                    abonentAddress.City = pair.Value
                                Case "Street"
                                    abonentAddress.Street = pair.Value
                                Case "House"
                                    abonentAddress.House = pair.Value
                                Case "Flat"
                                    abonentAddress.Flat = pair.Value
                                Case "ZipCode"
                                    abonentAddress.ZipCode = pair.Value
                                Case "Area"
                                    abonentAddress.Area = pair.Value
                                Case "Building"
                                    abonentAddress.Building = pair.Value
                                Case "FloorNumber"
                                    abonentAddress.FloorNumber = pair.Value
                                Case Else
                                    Try
                                        ' A key with no matching parameter throws on lookup and is
                                        ' only logged, so unmapped columns are ignored.
                                        cmdSaveAbonent_.Parameters("@" & pair.Key.ToLowerInvariant).Value = pair.Value
                                        savedRecord = True
                                    Catch ex As Exception
                                        Logger.Exception(ex)
                                    End Try
                            End Select
                        End If
                    Next

                    ' The main save runs once per row with every collected field, and the row is
                    ' counted as updated.
                    If savedRecord Then
                        Try
                            cmdSaveAbonent_.ExecuteNonQuery()
                        Catch ex As Exception
                            Logger.Exception(ex)
                        End Try
                        updatedCount += 1
                    End If

                    ' An address is written only when City is present; missing Street, House and
                    ' Flat become empty strings so none of them is Nothing when saved.
                    If Not abonentAddress.City = Nothing AndAlso abonentAddress.City.Length > 0 Then
                        If abonentAddress.Street Is Nothing Then
                            abonentAddress.Street = ""
                        End If
                        If abonentAddress.House Is Nothing Then
                            abonentAddress.House = ""
                        End If
                        If abonentAddress.Flat Is Nothing Then
                            abonentAddress.Flat = ""
                        End If

                        Dim ab = New Abonent()
                        ab = Abonents.Instance(dbConnection).Details(foundedAbonent.Id)
                        Dim oldAddress As Address = Addresses.Instance(dbConnection).First(foundedAbonent.Id)

                        ' The address takes its name from the subscriber's stored full name, which
                        ' the earlier save may already have changed.
                        abonentAddress.Name = ab.FullName

                        If foundedAbonent.IsNew Then
                            Try
                                Addresses.Instance(dbConnection).AddAbonentAddress(foundedAbonent.Id, abonentAddress)
                            Catch ex As Exception
                                Logger.Exception(ex)
                            End Try
                        Else
                            ' For an existing subscriber the first stored address is overwritten
                            ' by reusing its ID.
                            abonentAddress.ID = oldAddress.ID
                            Try
                                Addresses.Instance(dbConnection).Update(abonentAddress)
                            Catch ex As Exception
                                Logger.Exception(ex)
                            End Try
                        End If
                    End If


                    If savedRecord2 Then
                        Try
                            cmdSaveAbonent2_.ExecuteNonQuery()
                        Catch ex As Exception
                            Logger.Exception(ex)
                        End Try
                        ' A row already counted through the main save is not counted again, so
                        ' each row adds at most one to the updated total.
                        If savedRecord = False Then
                            updatedCount += 1
                        End If
                    End If


                    If savedRecord5 Then
                        Try
                            cmdAbonentDates_.ExecuteNonQuery()
                        Catch ex As Exception
                            Logger.Exception(ex)
                        End Try

                    End If

                    ' Events are throttled to at most one per second: after an update at 10:00:00
                    ' the next is allowed only once the clock passes 10:00:01.
                    If lastProgressUpdate < DateTime.Now Then
                        lastProgressUpdate = DateTime.Now.AddSeconds(1)
                        RaiseEvent Progress(Me, New SyncronizationProgressEventArgs(Me.processedCount, String.Empty, totalCount))
                        ' Status carries the current row's last name with running totals of added
                        ' and updated subscribers.
                        RaiseEvent Status(Me, New ImportStatusEventArgs(recordData(SrcFieldLastName), New Dictionary(Of ImportStatusType, Object) From {
                            {ImportStatusType.ElementsAdded, addedCount},
                            {ImportStatusType.ElementsUpdated, updatedCount}
                            }))
                    End If
                Next

                ' Success is reported once after every row, with all counters and the imported
                ' file name.
                RaiseEvent [Complete](Me, New ImportCompleteEventArgs(True, New Dictionary(Of ImportStatusType, Object) From {
                    {ImportStatusType.ElementsAdded, addedCount},
                    {ImportStatusType.ElementsUpdated, updatedCount},
                    {ImportStatusType.AddedExtensions, addedExtensions},
                    {ImportStatusType.AddedAuxIDs, addedAuxIDs},
                    {ImportStatusType.Filename, fileName}
                    }))
            End Using

        Catch ex As ThreadAbortException

        Catch ex As Exception
            ' A thread abort is swallowed with no event, but any other exception raises Error and
            ' then Complete with a failure flag and the exception, stopping the import at the
            ' failing point.
            RaiseEvent [Error](Me, New ErrorEventArgs(ex))
            RaiseEvent [Complete](Me, New ImportCompleteEventArgs(False, New Dictionary(Of ImportStatusType, Object) From {
                {ImportStatusType.Exception, ex}
            }))
        End Try
    End Sub

    ''' <summary>
    ''' Expands a comma-separated list of numbers and ranges into single numbers; for example
    ''' "100-102, 205" gives 100, 101, 102, 205.
    ''' </summary>
    Public Function ParseDnList(input As String) As List(Of String)
        Dim result As New List(Of String)()

        Dim numbersArray As String() = input.Split(","c)

        For Each num As String In numbersArray
            Dim number As String = num.Trim()

            ' A leading minus also lands here: "-5" splits into an empty part and 5, the empty
            ' part fails to parse, and the entry is dropped.
            If number.Contains("-"c) Then
                Dim rangeArray As String() = number.Split("-"c)

                ' Parts with more than one hyphen are ignored.
                If rangeArray.Length = 2 Then
                    Dim startRange As Long
                    Dim endRange As Long

                    If Long.TryParse(rangeArray(0).Trim(), startRange) AndAlso Long.TryParse(rangeArray(1).Trim(), endRange) Then
                        If startRange <= endRange Then
                            For j As Long = startRange To endRange
                                ' Numbers are rebuilt from parsed Long values, so leading zeros
                                ' are lost: "007" becomes "7".
                                result.Add(j.ToString())
                            Next
                        Else
                            ' A reversed range such as 20-10 yields no numbers and is only written
                            ' to the console.
                            Console.WriteLine($"Invalid range: {number}")
                        End If
                    End If
                End If
            Else
                Dim singleNumber As Long
                ' Non-numeric entries are dropped without notice.
                If Long.TryParse(number, singleNumber) Then
                    result.Add(singleNumber.ToString())
                End If
            End If
        Next

        Return result
    End Function


    ''' <summary>
    ''' Looks up a subscriber by the field chosen in ProcessingPKField within NodeID and inserts one
    ''' when no ID is found; None and SingleRow leave the ID at 0, so every row creates a new
    ''' subscriber.
    ''' </summary>
    Private Function GetAbonentId(ByVal abonentsContext As Abonents, ByVal recordData As Dictionary(Of String, String)) As FindedAbonent
        Dim foundedAbonent = New FindedAbonent()

        Select Case Me.ProcessingPKField
            Case AbonentsPrimaryKey.LastName
                foundedAbonent.Id = abonentsContext.IDForLastName(Me.NodeID, recordData(SrcFieldLastName))
            Case AbonentsPrimaryKey.FullName
                foundedAbonent.Id = abonentsContext.IDForFullNameNew(Me.NodeID, recordData(SrcFieldFullName))
            Case AbonentsPrimaryKey.DN
                foundedAbonent.Id = abonentsContext.IDForDN(Me.NodeID, recordData(SrcFieldNumber))
            Case AbonentsPrimaryKey.TN
                foundedAbonent.Id = abonentsContext.IDForAux(Me.NodeID, recordData(SrcFieldAuxID))
            Case AbonentsPrimaryKey.Description
                foundedAbonent.Id = abonentsContext.IDForDescription(Me.NodeID, recordData(SrcFieldDescription))
            Case AbonentsPrimaryKey.None
            Case AbonentsPrimaryKey.SingleRow
        End Select

        If foundedAbonent.Id = 0 Then
            ' The add command is cloned so each insert gets fresh parameters; the new subscriber
            ' is placed in the root department with only its last name.
            With cmdAddAbonent.Clone()
                'add abonent
                .Parameters("@departmentid").Value = rootDepartments(0).ID
                .Parameters("@lastname").Value = recordData(SrcFieldLastName)

                .ExecuteNonQuery()

                ' The new ID is read after execution from the command's first parameter.
                foundedAbonent.Id = CInt(.Parameters(0).Value)

                foundedAbonent.IsNew = True
                addedCount += 1
                ' Offsets the later updated count for this row when its main fields are saved, so
                ' a new subscriber is reported as added rather than also as updated.
                updatedCount -= 1

            End With
        End If

        Return foundedAbonent
    End Function
End Class
