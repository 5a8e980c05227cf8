' Buffers syslog features grouped by FcId and call records keyed by Id, and appends raw lines to a
' daily dump file. Features and call legs whose ID is already in the saved-calls set go straight
' to the file; other features are buffered. Add(savedCallId) marks a call as saved and drops its
' buffered record. When a buffer reaches its capacity, whole entries are written out and removed
' in dictionary enumeration order until half remain, and Clear writes out and empties both
' buffers. The saved-ID set is itself cut in half when it reaches its limit.
Imports System.IO
Imports System.Linq

Friend Class SyslogBufferManager
    ''' <summary>
    ''' Limits: 20000 saved IDs, 60000 call records, and 4000 feature keys, where a key is an FcId
    ''' rather than a single feature.
    ''' </summary>
    Private ReadOnly _savedCallsBufferSize As Integer = 20000

    Private ReadOnly _syslogCallRecordsBufferSize As Integer = 60000
    Private ReadOnly _syslogFeaturesBufferSize As Integer = 4000

    Private ReadOnly _dumpFileDirPath As String
    Private ReadOnly _dumpFileName As String
    Private ReadOnly Property DumpFilePath As String
        Get
            ' The path has the form dir\yyyyMMdd_name and is rebuilt on every write, so output
            ' moves to a new file when the local date changes.
            Return String.Format("{0}\{1}_{2}", _dumpFileDirPath, DateTime.Now.ToString("yyyyMMdd"), _dumpFileName)
        End Get
    End Property

    ''' <summary>
    ''' Hands out the live dictionary, not a copy, so a caller's changes affect this buffer.
    ''' </summary>
    Public ReadOnly Property GetSyslogFeatures As Dictionary(Of String, List(Of CiscoIosSyslogFeature))
        Get
            Return _syslogFeatures
        End Get
    End Property

    Public ReadOnly Property GetSyslogCallRecords As Dictionary(Of String, CiscoIosSyslogCallRecord)
        Get
            Return _syslogCallRecords
        End Get
    End Property

#Region "AddSyslogData"
    ''' <summary>
    ''' These initializers read the capacity fields, which must stay declared above so that they are
    ''' set first.
    ''' </summary>
    Private _syslogFeatures As New Dictionary(Of String, List(Of CiscoIosSyslogFeature))(_syslogFeaturesBufferSize)
    Private _syslogCallRecords As New Dictionary(Of String, CiscoIosSyslogCallRecord)(_syslogCallRecordsBufferSize)
    Public Function TryGetSyslogCallRecord(key As String, ByRef record As CiscoIosSyslogCallRecord) As Boolean
        Return _syslogCallRecords.TryGetValue(key, record)
    End Function
#End Region

#Region "AddSyslogDataStatus"
    Private _savedCallsIDs As New HashSet(Of String)

#End Region

    Public Sub New(dumpFileDirPath As String, dumpFileName As String)
        _dumpFileDirPath = dumpFileDirPath
        _dumpFileName = dumpFileName

        System.IO.Directory.CreateDirectory(_dumpFileDirPath)
    End Sub

#Region "AddData"
    Public Sub Add(feature As CiscoIosSyslogFeature)
        Dim key As String = feature.FcId

        ' A feature of an already saved call goes to the file only, and the buffer-size check is
        ' skipped.
        If _savedCallsIDs.Contains(key) Then
            SaveToFile(feature.FeatureData)
            Return
        Else
            SaveToBuffer(feature)
        End If

        If _syslogFeatures.Count >= _syslogFeaturesBufferSize Then
            ' At 4000 keys this writes out and removes entries until 2000 keys are left.
            DumpUnsavedSyslogFeatures(_syslogFeaturesBufferSize / 2)
        End If
    End Sub

    Public Sub Add(callRecord As CiscoIosSyslogCallRecord)
        SaveToBuffer(callRecord)

        If _syslogCallRecords.Count >= _syslogCallRecordsBufferSize Then
            DumpUnsavedSyslogCallRecords(_syslogCallRecordsBufferSize / 2)
        End If
    End Sub

    ''' <summary>
    ''' Legs are never buffered here; a leg whose call is not yet saved is not kept by this method.
    ''' </summary>
    Public Sub Add(callLeg As CiscoIosSyslogCallLeg)
        Dim key As String = callLeg.ConnectionID

        If _savedCallsIDs.Contains(key) Then
            SaveToFile(callLeg.LegData)
        End If
    End Sub

    Public Sub Add(savedCallId As String)
        _savedCallsIDs.Add(savedCallId)
        _syslogCallRecords.Remove(savedCallId)

        ' Because the test is equality and the set ignores duplicates, trimming starts exactly
        ' when the 20000th distinct ID arrives.
        If _savedCallsIDs.Count = _savedCallsBufferSize Then
            ClearSavedCallsBuffer()
        End If
    End Sub
#End Region

#Region "SaveToFeaturesCallsBuffer"
    Private Sub SaveToFile(data As String)
        If data.IsNullOrEmpty Then Return

        ' Opens and closes the file once per line. The overload below keeps one writer open for a
        ' whole batch.
        System.IO.File.AppendAllText(DumpFilePath, String.Format("{0}{1}", data, Environment.NewLine))
    End Sub

    Public Sub SaveToFile(data As IEnumerable(Of String))
        Using writer As StreamWriter = System.IO.File.AppendText(DumpFilePath)
            For Each line In data
                writer.WriteLine(line)
            Next
        End Using
    End Sub

#End Region

#Region "SaveToBuffer"
    Private Sub SaveToBuffer(feature As CiscoIosSyslogFeature)
        Dim key As String = feature.FcId

        If _syslogFeatures.ContainsKey(key) Then
            _syslogFeatures(key).Add(feature)
        Else
            Dim list As New List(Of CiscoIosSyslogFeature) From {feature}
            _syslogFeatures.Add(key, list)
        End If
    End Sub

    Private Sub SaveToBuffer(callRecord As CiscoIosSyslogCallRecord)
        Dim key As String = callRecord.Id

        If _syslogCallRecords.ContainsKey(key) Then
            _syslogCallRecords(key) = callRecord
        Else
            _syslogCallRecords.Add(key, callRecord)
        End If
    End Sub
#End Region

#Region "Clear"
    Public Sub Clear()
        DumpUnsavedSyslogFeatures()
        DumpUnsavedSyslogCallRecords()
    End Sub

    Private Sub ClearSavedCallsBuffer()
        ' Keeps only the IDs after the first 10000 in the set's enumeration order, leaving 10000.
        _savedCallsIDs = New HashSet(Of String)(_savedCallsIDs.Skip(_savedCallsBufferSize / 2))
    End Sub

    Private Sub RemoveSyslogFeature(ByVal key As String)
        _syslogFeatures.Remove(key)
    End Sub

    Private Sub DumpUnsavedSyslogFeatures(Optional limit As Integer = 0)
        ' Each pass takes the current first key, writes all its lines and removes it. A limit of 0
        ' empties the buffer.
        While _syslogFeatures.Count > limit
            Dim feature As KeyValuePair(Of String, List(Of CiscoIosSyslogFeature)) = _syslogFeatures.First()
            For Each logItem As CiscoIosSyslogFeature In feature.Value
                SaveToFile(logItem.FeatureData)
            Next
            RemoveSyslogFeature(feature.Key)
        End While
    End Sub

    Private Sub DumpUnsavedSyslogCallRecords(Optional limit As Integer = 0)
        While _syslogCallRecords.Count > limit
            Dim callRecord = _syslogCallRecords.First()
            For Each Leg As CiscoIosSyslogCallLeg In callRecord.Value.Legs
                SaveToFile(Leg.LegData)
            Next
            RemoveSyslogCallRecord(callRecord.Key)
        End While
    End Sub

    Private Sub RemoveSyslogCallRecord(ByVal key As String)
        _syslogCallRecords.Remove(key)
    End Sub

    Public Sub RemoveSyslogFeatures(ByVal key As String, ByVal features As IEnumerable(Of CiscoIosSyslogFeature))
        Dim featuresCount = features.Count
        ' The key must be present, or the indexer throws. When the counts match, the key is
        ' dropped outright; otherwise Except keeps the features not passed in and also merges
        ' equal duplicates.
        If featuresCount = _syslogFeatures(key).Count Then
            RemoveSyslogFeature(key)
        Else
            _syslogFeatures(key) = _syslogFeatures(key).Except(features).ToList
        End If
    End Sub

    Public Function IsCallAlreadySaved(ByVal key As String) As Boolean
        Return _savedCallsIDs.Contains(key)
    End Function
#End Region
End Class
