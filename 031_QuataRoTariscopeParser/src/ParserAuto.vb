' Auto-detects which parser matches the incoming data by running every candidate parser on each
' raw block until one of them reports a call. The candidate list is built when the equipment
' changes. The first candidate whose NewCall fires becomes the winner: its PBX type is saved to
' the equipment's database record, the other candidates are disposed, the list shrinks to that one
' parser, and ParserDetected is raised. Every call, including the first, is then re-raised through
' OnNewCall with this object as the sender.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Tariscope.DAL
Imports QuataRo.Tariscope.DatabaseModel

Public Class ParserAuto
    Inherits ParserBase

    Public Event ParserDetected(ByVal sender As Object, ByVal e As ParserDetectedEventArgs)

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ConnectionString As String)
        MyBase.New(ConnectionString)
    End Sub

    Public Sub New(ConnectionString As String, DatabaseWriter As CallsController)
        MyBase.New(ConnectionString, DatabaseWriter)
    End Sub

    Public Overrides ReadOnly Property PBXName As String
        Get
            Return PBX_NAME
        End Get
    End Property

    ''' <summary>
    ''' Routes and Gateways are reported as supported here, and every other feature is left to the
    ''' base class.
    ''' </summary>
    Public Overloads Overrides Function IsSupported(ByVal featureType As PbxParserFeature) As Boolean
        Select Case featureType
            Case PbxParserFeature.Routes, PbxParserFeature.Gateways
                Return True
            Case Else
                Return MyBase.IsSupported(featureType)
        End Select
    End Function

    Public Const PBX_NAME As String = "Auto"
    ''' <summary>
    ''' Parser list for automatic mode; only parsers that doesn't provide an analisys
    ''' engine are used to exclude false positives on parsing and so increasing the possibility of
    ''' correct parsing.
    ''' </summary>
    ''' <remarks></remarks>
    Private _parsers As List(Of ParserBase)

    ''' <summary>
    ''' Closes and unhooks the previous candidates before rebuilding; close errors are only logged
    ''' so one failing parser cannot stop the rebuild.
    ''' </summary>
    Protected Overrides Sub OnEquipmentChanged()
        If _parsers IsNot Nothing Then
            For Each old As ParserBase In _parsers
                RemoveHandler old.NewCall, AddressOf Parser_NewCall
                Try
                    old.Close()
                Catch ex As Exception
                    Logger.Debug(ex.ToString)
                End Try
            Next
        End If
        ' GetParsers(False) leaves out a nested ParserAuto, and parsers supporting CustomFormat
        ' are also dropped from the candidates.
        _parsers = ParsersFactory.GetParsers(False).Where(Function(x) Not x.IsSupported(PbxParserFeature.CustomFormat)).ToList
        For Each p As ParserBase In _parsers
            AddHandler p.NewCall, AddressOf Parser_NewCall
            ' Each candidate gets this parser's connection, equipment id and ReturnCall, so
            ' whichever wins already behaves like it.
            p.ConnectionString = _connectionString
            p.ActivePbxId = _equipmentId
            p.ReturnCall = _returnCall
        Next
    End Sub

    Public Overrides Property ReturnCall As Boolean
        Get
            Return MyBase.ReturnCall
        End Get
        Set(ByVal value As Boolean)
            ' Keeps every candidate's ReturnCall in step with this parser's value after a change.
            MyBase.ReturnCall = value
            If _parsers IsNot Nothing Then
                _parsers.ForEach(Sub(x)
                                     x.ReturnCall = MyBase.ReturnCall
                                 End Sub)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Reserved for internal parser operations.
    ''' </summary>
    ''' <param name="parameters">Commands to execute separated by ';'</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CustomCommand(ByVal parameters() As String) As Object
        ' Only "EQUIPMENT" is answered here; ReadPBXTypes stores that reply as the supported
        ' equipment text.
        Select Case parameters(0)
            Case "EQUIPMENT"
                Return "Automatic equipment selection"
            Case Else
                Return MyBase.CustomCommand(parameters)
        End Select
    End Function

    Public Overrides Sub Close()
        MyBase.Close()
        Try
            _parsers.ToList.ForEach(Sub(x) x.Close())
        Catch ex As Exception
            Logger.Debug(ex.ToString)
        End Try
    End Sub

    Public Overrides Sub ParseBlock(RawData() As Byte)
        ' Enumerates a copy because a candidate's NewCall handler can clear and refill _parsers
        ' while this loop runs.
        For Each p As ParserBase In _parsers.ToList
            p.ParseBlock(RawData)
            ' If the second of five candidates detects a call, the list drops to one and the last
            ' three never see this block.
            If _parsers.Count = 1 Then Exit For
        Next
    End Sub

    Private Sub Parser_NewCall(ByVal sender As Object, ByVal e As NewCallEventArgs)
        ' Serializes detection so only one candidate can be chosen and the list is replaced once.
        SyncLock Me
            Dim p As ParserBase = DirectCast(sender, ParserBase)
            Logger.Info(String.Format("Parser type automatically detected: {0}", p.PBXName))

            ' More than one entry means no parser has been chosen yet; after detection, calls are
            ' only forwarded.
            If _parsers.Count > 1 Then
                ' A database failure is logged but detection still goes ahead in memory.
                Try
                    Using cn As SqlConnection = MSSQL.GetNewConnection(_connectionString)
                        Dim pxbs = DAL.PBXs.Instance(cn)
                        Dim pbxRecord As DAL.PBX = pxbs.Details(_equipmentId)
                        pbxRecord.PBXType = p.PBXName
                        pxbs.Save(pbxRecord)
                    End Using
                Catch ex As Exception
                    Logger.Exception(ex)
                End Try


                ' Disposes every candidate except the winner, then leaves the winner as the only
                ' entry.
                For Each pp As ParserBase In _parsers
                    If pp IsNot p Then
                        pp.Dispose()
                    End If
                Next
                _parsers.Clear()
                _parsers.Add(p)

                RaiseEvent ParserDetected(Me, New ParserDetectedEventArgs(p))
            End If
        End SyncLock

        ' Runs outside the lock and forwards each call as if this parser produced it.
        OnNewCall(Me, e)
    End Sub

End Class
