Imports QuataRo.Tariscope.DAL
Imports QuataRo.Shared.Extensions

#If _VARIANT <> "galberen" Then
''' <summary>
''' Loads rows from ImportTable into a tree of destinations under RootCode. Along the way it creates
''' missing categories, rates and groups, and reports its progress through events.
''' </summary>
Public Class DestinationsImportEngine
    ''' <summary>
    ''' Chooses how an existing destination is found for each code. None and SingleRow have no case
    ''' in the lookup, so under either of them every code is inserted as a new record.
    ''' </summary>
    Public Enum enumCodesPrimaryKey
        None = -1
        Code
        DescriptionExact
        DescriptionSimilar
        SingleRow
    End Enum

    ''' <summary>
    ''' Raised when the RootCode record is missing, when saving an existing record fails (the import
    ''' then goes on with the next code), and for any other exception, which ends the run.
    ''' </summary>
    Public Event [Error] (ByVal ex As Exception)

#Region "Propertes"
    Public Property ConnectionString As String
    Public Property ImportTable As DataTable
    Public Property Filename As String
    ''' <summary>
    ''' Passed to modImportHelpers.ConvertRow for each row, which turns it into the named fields
    ''' read below (Category, Rate, Code, Group and so on).
    ''' </summary>
    Public Property MatchFields As Dictionary(Of String, FieldMatch)
    Public Property ProcessingPKField As enumCodesPrimaryKey
    ''' <summary>
    ''' Every lookup and every insert of destinations, groups and rates is scoped to this provider.
    ''' </summary>
    Public Property ProviderID As Integer
    ''' <summary>
    ''' The plan under which each newly created rate gets its tariff setting.
    ''' </summary>
    Public Property PlanID As Integer
    ''' <summary>
    ''' Must name an existing record. Groups are looked up and created under it, and rows without a
    ''' Group use it as the parent.
    ''' </summary>
    Public Property RootCode As Integer
#End Region

    Public Event Status (sender As Object, e As ImportStatusEventArgs)
    Public Event Complete (sender As Object, e As ImportCompleteEventArgs)
    Public Event Progress (ByVal ProcessedCount As Integer, ByVal TotalCount As Integer)

    ''' <summary>
    ''' Runs the whole import on the calling thread. All events are raised before Start returns.
    ''' </summary>
    Public Sub Start ()
        ThreadProcessing ()
    End Sub

    Private Sub ThreadProcessing ()
        Try
            Dim LastProgressEventDate = DateTime.Now
            Using cn = MSSQL.GetNewConnection (ConnectionString)
                Dim AbonentsManager As New Telephones (cn)
                Dim TarifsManager As New Tarifs (cn)
                Dim TarifsSettingsManager As New TarifSettings (cn)
                Dim CategoriesManager As New Categories (cn)
                Dim TarifsRateManager As New TarifTelephones (cn)

                ' Confirms that the root record exists. If Details returns Nothing, Error is
                ' raised and the method returns without raising Complete.
                Dim CallOfType = (From t In {
                                      AbonentsManager.Details (RootCode)
                                }).ToList

                If CallOfType.Count = 0 OrElse CallOfType (0) Is Nothing Then
                    RaiseEvent [Error] (New InvalidExpressionException)
                    Return
                End If

                ' The category and rate caches are keyed by name. TryAdd keeps the first ID when
                ' two stored names are equal, and the caches grow as rows create new entries.
                Dim CategoriesCodes = New Dictionary (Of String, Integer)
                For Each itm In CategoriesManager.Load
                    CategoriesCodes.TryAdd (itm.Name, itm.ID)
                Next

                Dim RatesCodes = New Dictionary (Of String, Integer)
                For Each itm In TarifsManager.Load
                    RatesCodes.TryAdd (itm.Name, itm.ID)
                Next

                ' Groups start empty on each run and fill as rows name them, so each group is
                ' looked up or created at most once per run.
                Dim GroupCodes = New Dictionary (Of String, Integer)

                Dim ProgressTotalCount = ImportTable.Rows.Count
                Dim ProgressProcessedCount = 0
                Dim ProgressAddedCount = 0
                Dim ProgressUpdatedCount = 0
                Dim ProgressAddedRates = 0

                RaiseEvent Progress (0, ProgressTotalCount)

                For Each Row As DataRow In ImportTable.Rows
                    ProgressProcessedCount += 1

                    ' Defaults reset for each row: category 1 and parent RootCode apply unless the
                    ' row names a category or group.
                    Dim PrntCategoryID = 1
                    Dim PrntParentID = RootCode

                    Dim CurrentObject = modImportHelpers.ConvertRow (Row, Me.MatchFields)
                    Dim CategoryCode = CurrentObject ("Category")
                    Dim RateDate = CurrentObject ("Date")
                    Dim RateValue = CurrentObject ("Rate")
                    Dim RateName = CurrentObject ("RateName")
                    Dim DestDescription = CurrentObject ("Description")
                    Dim TelCode = CurrentObject ("Code")
                    Dim RateGroup = CurrentObject ("Group")
                    Dim DestLatitude = CurrentObject ("Latitude")
                    Dim DestLongitude = CurrentObject ("Longitude")
                    Dim DestFromDate = CurrentObject ("FromDate")
                    Dim DestToDate = CurrentObject ("ToDate")

                    Try
                        ' Normalises the rate to decimal text. An empty or unparseable value
                        ' becomes "0", so later checks always see a non-empty string.
                        If RateValue.IsNotEmpty Then
                            Dim RateValueDecimal = modImportHelpers.CDecTolerant (RateValue)
                            RateValue = RateValueDecimal.ToString
                        Else
                            RateValue = "0"
                        End If
                    Catch
                        RateValue = "0"
                    End Try

                    ' An unknown category name is created as a Custom category and cached, so
                    ' later rows with the same name reuse its ID.
                    If (CategoryCode.Length > 0) AndAlso Not CategoriesCodes.TryGetValue (CategoryCode, PrntCategoryID) Then
                        PrntCategoryID = CategoriesManager.Add (CategoryCode, String.Empty, CategoryType.Custom)
                        CategoriesCodes.Add (CategoryCode, PrntCategoryID)
                    End If

                    Dim RateId = 1
                    ' A rate is created only the first time its name appears. For example, with
                    ' rows ("Local", 0.5) then ("Local", 0.7), only 0.5 is stored and the second
                    ' row just reuses the ID. With no RateName, RateId stays 1.
                    If (RateName.Length > 0) AndAlso (RateValue.Length > 0) AndAlso (RateValue.IsNumeric) AndAlso Not RatesCodes.TryGetValue (RateName, RateId) Then
                        RateId = TarifsManager.Add (RateName, Me.ProviderID)
                        RatesCodes.Add (RateName, RateId)

                        ' The tariff takes effect from the row's Date when that parses, otherwise
                        ' from the current time.
                        Dim RateTelCodeDateDateTime = DateTime.Now
                        If (RateDate.Length > 0) AndAlso RateDate.IsDate Then
                            RateTelCodeDateDateTime = CDate (RateDate)
                        End If

                        ' The setting is created first, then reloaded so its Tarif value can be
                        ' set and saved.
                        Dim RateTelCodeID = TarifsSettingsManager.Add (Me.PlanID, RateId, RateTelCodeDateDateTime)

                        Dim RateTelCode = TarifsSettingsManager.Details (RateTelCodeID)
                        RateTelCode.Tarif = CDec (RateValue)
                        TarifsSettingsManager.Save (RateTelCode)
                        ProgressAddedRates += 1
                    End If

                    ' Groups are found by name under RootCode or created there with an empty code
                    ' and category 1. The group then becomes the parent of this row's
                    ' destinations.
                    If (RateGroup.Length > 0) AndAlso Not GroupCodes.TryGetValue (RateGroup, PrntParentID) Then
                        Dim Fnd = AbonentsManager.IDForName (Me.RootCode, RateGroup, Me.ProviderID)
                        If Fnd <= 0 Then
                            Fnd = AbonentsManager.Add (Me.ProviderID, String.Empty, Me.RootCode, RateGroup, 1, Nothing, 0.0, 0.0, Nothing, Nothing)
                        End If
                        GroupCodes.Add (RateGroup, Fnd)
                        PrntParentID = Fnd
                    End If

                    Dim CurrentID As Integer = 0
                    ' One destination is matched or created per code expanded from the Code field.
                    ' An empty Code gives no codes, so the row changes nothing.
                    For Each CurrentCodeString In GetCodesListForString (TelCode)
                        CurrentID = 0
                        ' Lookups pass 0 as the parent. In both description modes every code of a
                        ' row resolves to the same ID, so each pass rewrites that record's Code.
                        Select Case Me.ProcessingPKField
                            Case enumCodesPrimaryKey.Code
                                CurrentID = AbonentsManager.IDForCode (0, CurrentCodeString, Me.ProviderID)
                            Case enumCodesPrimaryKey.DescriptionSimilar
                                CurrentID = AbonentsManager.IDForName (0, DestDescription, Me.ProviderID)
                            Case enumCodesPrimaryKey.DescriptionExact
                                CurrentID = AbonentsManager.IDForName (0, DestDescription, Me.ProviderID)
                        End Select

                        ' Insert path. Coordinates default to 0 and dates to the Abonents min/max
                        ' bounds, unless the row has parsable values. The new record is then
                        ' linked to RateId.
                        If CurrentID = 0 Then
                            Dim NewElementLatitude As Double = 0.0
                            Dim NewElementLongitude As Double = 0.0
                            Dim NewElementDateBegin As Date = Abonents.MinConnectDate
                            Dim NewElementDateEnd As Date = Abonents.MaxDisconnectDate

                            If DestLatitude.IsNumeric Then NewElementLatitude = CDbl (DestLatitude)
                            If DestLongitude.IsNumeric Then NewElementLongitude = CDbl (DestLongitude)
                            If DestFromDate.IsDate Then NewElementDateBegin = CDate (DestFromDate)
                            If DestToDate.IsDate Then NewElementDateEnd = CDate (DestToDate)

                            CurrentID = AbonentsManager.Add (Me.ProviderID,
                                                            CurrentCodeString,
                                                            PrntParentID,
                                                            DestDescription,
                                                            PrntCategoryID,
                                                            Nothing,
                                                            NewElementLatitude,
                                                            NewElementLongitude,
                                                            NewElementDateBegin,
                                                            NewElementDateEnd
                                                            )
                            TarifsRateManager.Add (RateId, CurrentID)
                            ProgressAddedCount += 1
                        Else
                            ' Update path. Code is always replaced, and other fields only when the
                            ' row supplies usable values. The parent and the rate link are left
                            ' unchanged.
                            Dim CurrentItem = AbonentsManager.Details (CurrentID)
                            CurrentItem.Code = CurrentCodeString
                            If DestDescription.Length > 0 Then CurrentItem.Description = DestDescription
                            If CategoryCode.Length > 0 Then CurrentItem.CategoryID = PrntCategoryID
                            If DestLatitude.IsNumeric Then CurrentItem.Latitude = CDbl (DestLatitude)
                            If DestLongitude.IsNumeric Then CurrentItem.Longitude = CDbl (DestLongitude)
                            If DestFromDate.IsDate Then CurrentItem.FromDate = CDate (DestFromDate)
                            If DestToDate.IsDate Then CurrentItem.ToDate = CDate (DestToDate)
                            Try
                                AbonentsManager.Save (CurrentItem)
                                ProgressUpdatedCount += 1
                            Catch ex As Exception
                                RaiseEvent [Error] (ex)
                            End Try
                        End If
                    Next

                    ' Throttles reporting to at most once a second. The first row always reports,
                    ' but the last row may not, so final totals come only from Complete.
                    If (LastProgressEventDate < DateTime.Now) Then
                        LastProgressEventDate = DateTime.Now.AddSeconds (1)
                        RaiseEvent Progress (ProgressProcessedCount, ProgressTotalCount)
                        RaiseEvent Status (Me, New ImportStatusEventArgs (DestDescription, DirectCast (New Dictionary (Of ImportStatusType, Object) From {
                                                                                                              {ImportStatusType.ElementsAdded, ProgressAddedCount},
                                                                                                              {ImportStatusType.ElementsUpdated, ProgressUpdatedCount}
                                                                                                          }, Dictionary(Of ImportStatusType, Object))
                                    ))
                    End If
                Next

                ' Success result carrying the added and updated destination counts, the number of
                ' rates created and the source Filename.
                RaiseEvent Complete (Me, New ImportCompleteEventArgs (True,
                           DirectCast (New Dictionary (Of ImportStatusType, Object) From {
                                      {ImportStatusType.ElementsAdded, ProgressAddedCount},
                                      {ImportStatusType.ElementsUpdated, ProgressUpdatedCount},
                                      {ImportStatusType.AddedRates, ProgressAddedRates},
                                      {ImportStatusType.Filename, Filename}
                                      }, Dictionary (Of ImportStatusType, Object))
                    ))
            End Using
        Catch ex As Threading.ThreadAbortException
        Catch ex As Exception
            ' Any other failure ends the run: Error is raised and then Complete with IsSuccess
            ' False and the exception. A ThreadAbortException above raises neither.
            RaiseEvent [Error] (ex)
            RaiseEvent Complete (Me, New ImportCompleteEventArgs (False,
                           DirectCast (New Dictionary (Of ImportStatusType, Object) From {
                                      {ImportStatusType.Exception, ex}
                                      }, Dictionary (Of ImportStatusType, Object))
                    ))
        End Try
    End Sub

    Private Sub ParseImportTable ()
    End Sub

    ''' <summary>
    ''' Expands a code field into individual codes. Spaces are removed, text before "|" is a prefix
    ''' for every comma-separated part, and "a-b" gives the zero-padded range. For example,
    ''' "7|495-497,812" gives 7495, 7496, 7497 and 7812. Full decades are then merged by
    ''' JoinPrefixes.
    ''' </summary>
    Private Shared Function GetCodesListForString (SourceCodeValue As String) As List (Of String)
        Dim ret As New HashSet (Of String)

        If SourceCodeValue.IsNullOrWhitespace Then Return New List (Of String)

        SourceCodeValue = SourceCodeValue.Replace (" ", String.Empty)
        If SourceCodeValue.IndexOfAny ({"|"c, ","c}) < 0 Then
            ret.Add (SourceCodeValue)
        Else
            Dim SplitCode = SourceCodeValue.IndexOf ("|", StringComparison.Ordinal)
            Dim CodePrefix As String = String.Empty

            If SplitCode >= 0 Then
                CodePrefix = SourceCodeValue.Substring (0, SplitCode)
                SourceCodeValue = SourceCodeValue.Substring (SplitCode + 1)
            End If

            For Each CurrentCode In SourceCodeValue.Split ({","c})
                ' A dash at position 0 is not a range. Range parts that are not numeric are
                ' dropped silently.
                If CurrentCode.IndexOf ("-"c) > 0 Then
                    Dim Range = CurrentCode.Split ({"-"c})
                    Dim RangeStart = Range (0)
                    Dim RangeStop = Range (1)
                    If RangeStart.IsNumeric AndAlso RangeStop.IsNumeric Then
                        ' Both ends are padded to the longer length, so "5-12" yields 05 to 12 and
                        ' keeps a uniform code width.
                        Dim RangeLen = Math.Max (RangeStart.Length, RangeStop.Length)
                        RangeStart = RangeStart.PadLeft (RangeLen, "0"c)
                        RangeStop = RangeStop.PadLeft (RangeLen, "0"c)
                        For nm = Math.Min (CDec (RangeStart), CDec (RangeStop)) To Math.Max (CDec (RangeStart), CDec (RangeStop))
                            ret.Add (CodePrefix.Trim & CStr (nm).PadLeft (RangeLen, "0"c))
                        Next
                    End If
                Else
                    ' Empty parts are skipped unless nothing has been added yet, so "7|" still
                    ' yields the bare prefix "7".
                    If CurrentCode.Trim.Length > 0 OrElse ret.Count = 0 Then
                        ret.Add (CodePrefix.Trim & CurrentCode.Trim)
                    End If
                End If
            Next

            ' Each pass can shorten codes by one digit. Seven passes let merges cascade, for
            ' example from 38100 to 38199 down to 381 over two passes.
            Const PrefixJoinCount = 1
            JoinPrefixes (ret, PrefixJoinCount)
            JoinPrefixes (ret, PrefixJoinCount)
            JoinPrefixes (ret, PrefixJoinCount)
            JoinPrefixes (ret, PrefixJoinCount)
            JoinPrefixes (ret, PrefixJoinCount)
            JoinPrefixes (ret, PrefixJoinCount)
            JoinPrefixes (ret, PrefixJoinCount)
        End If

        Return ret.ToList
    End Function

    ''' <summary>
    ''' Replaces any ten codes X0 to X9 that are all present with X. For example, 4950 to 4959
    ''' become 495. Padding to the item's length keeps leading zeros, so 0490 steps to 0491.
    ''' </summary>
    Private Shared Sub JoinPrefixes (ByVal Items As HashSet (Of String), ByVal Depth As Integer)
        ' The snapshot taken by ToList means codes produced in this pass are only considered on
        ' the next call.
        For Each itm In Items.Where (
            Function (x)
                Return x.EndsWith (CStr ("").PadLeft (Depth, "0"c))
            End Function).ToList
            Dim FullList = True
            For i = 0 To Depth * 10 - 1
                If Not Items.Contains ((CDec (itm) + i).ToString.PadLeft (itm.Length, "0"c)) Then
                    FullList = False
                    Exit For
                End If
            Next
            If Not FullList Then Continue For

            ' Full list found
            ' Clear number elements
            For i = 0 To Depth * 10 - 1
                Items.Remove ((CDec (itm) + i).ToString.PadLeft (itm.Length, "0"c))
            Next
            ' Clear prefix elements
            Items.Add (itm.Substring (0, itm.Length - 1))
        Next
    End Sub
End Class
#End If
