' Finds parser implementations by loading DLLs in the executing assembly's folder whose names
' match QuataRo.Tariscope.Parser.*.dll. It creates one instance of each exported concrete class
' that implements iPBXModule, and it can add a ParserAuto to the list. Lookups choose a parser by
' PBX type name, or by reading the PBX type from the equipment's database record. Each call builds
' new instances, so callers get their own parser objects. ReadPBXTypes describes every available
' parser for display.
Imports System.IO
Imports System.Reflection
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Extensions
Imports QuataRo.Tariscope.DAL
Imports QuataRo.Tariscope.DatabaseModel

Public Class ParsersFactory

    ''' <summary>
    ''' Returns the first parser whose PBXName equals PBXType, or Nothing if none does; "Auto"
    ''' resolves to a new ParserAuto.
    ''' </summary>
    Public Shared Function GetParser(ByVal PBXType As String) As ParserBase

        Dim Parsers = GetParsers().Where(Function(x)
                                             Return (x.PBXName = PBXType)
                                         End Function)

        Logger.Debug("Locating parser of type: {0}", PBXType)

        Return Parsers.FirstOrDefault
    End Function

    ''' <summary>
    ''' Reads the PBX type from the database record for PBXID; a found parser is given the
    ''' connection string and that id, and a missing one is logged and returned as Nothing.
    ''' </summary>
    Public Shared Function GetParser(ByVal PBXID As Integer, ByVal ConnectionString As String) As iPBXModule
        Dim PBXType As String = MSSQL.GetNewConnection(ConnectionString).Using(Function(cn) PBXs.Instance(cn).Details(PBXID).PBXType)
        Dim p = GetParser(PBXType)
        If p Is Nothing Then
            Logger.Error("No parser of type: '{0}' loaded", PBXType)
        Else
            p.ConnectionString = ConnectionString
            p.ActivePbxId = PBXID
        End If

        Return p
    End Function

    Private Shared Function GetParserAssemblyNames(ByVal path As String) As List(Of String)
        Return New DirectoryInfo(path) _
                  .GetFiles("QuataRo.Tariscope.Parser.*.dll") _
                  .Select(Of String)(Function(x) x.FullName) _
                  .ToList
    End Function

    Private Shared Function GetParserWinFormsAssemblyNames(ByVal path As String) As List(Of String)
        Return New DirectoryInfo(path) _
                 .GetFiles("QuataRo.Tariscope.ParserWinFormsConfigurator.*.dll") _
                 .Select(Of String)(Function(x) x.FullName) _
                 .ToList
    End Function

    Public Shared Function GetParsers(Optional ByVal includeAuto As Boolean = True) As List(Of ParserBase)
        ' Parser DLLs are looked up in the same folder as this assembly.
        Dim ParsersLocations As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Logger.Debug("Parsers assembly location: {0}", ParsersLocations)

        Dim Parsers As New List(Of iPBXModule)
        For Each ModuleName As String In GetParserAssemblyNames(ParsersLocations)
            Dim p = GetParsers(ModuleName)
            Logger.Debug($"Assembly {Path.GetFileName(ModuleName)}: {p.Count} parsers.")
            Parsers.AddRange(p)
        Next
        ' ParserAuto calls with includeAuto False so that it never ends up among its own
        ' candidates.
        If includeAuto Then
            Parsers.Add(New ParserAuto)
        End If
        Dim parserList As List(Of ParserBase) = Parsers.Cast(Of ParserBase).ToList()
        parserList.ForEach(Sub(x)
                               Logger.Debug(x.PBXName)
                           End Sub)
        Return parserList
    End Function

    ''' <summary>
    ''' Keeps exported concrete classes assignable to iPBXModule and creates each one through
    ''' TryAction with Nothing as the fallback; any Nothing results are dropped.
    ''' </summary>
    Private Shared Function GetParsers(ByVal assemblyLocation As String) As List(Of iPBXModule)
        Return Assembly _
               .LoadFile(assemblyLocation) _
               .GetExportedTypes() _
               .Where(Function(x)
                          Return x.IsClass AndAlso
                                 Not x.IsAbstract AndAlso
                                 GetType(iPBXModule).IsAssignableFrom(x)
                      End Function) _
               .ToList _
               .Select(Of iPBXModule)(Function(x)
                                          Return StringExtension.TryAction(Of iPBXModule)(Function() CType(Activator.CreateInstance(x), iPBXModule), Nothing)
                                      End Function) _
               .Where(Function(x) x IsNot Nothing) _
               .ToList
    End Function

    Public Shared Function GetPreferredSource(PBXType As String) As String
        Return GetParser(PBXType).CustomCommand({"PREFERREDSOURCE"}).ToString
    End Function

    Public Shared Function ReadPBXTypes() As List(Of PBXTypesModel)
        Try
            Dim Parsers = GetParsers

            Dim PBXTypes = New List(Of PBXTypesModel)

            ' A parser that throws is skipped without a trace so the rest are still listed;
            ' Nothing replies become empty strings.
            For Each o As ParserBase In Parsers
                Try
                    Dim preferred = o.CustomCommand({"PREFERREDSOURCE"})
                    Dim supported = o.CustomCommand({"EQUIPMENT"})

                    PBXTypes.Add(
                            New PBXTypesModel With {
                               .ModuleName = o.PBXName,
                               .Name = o.PBXName,
                               .PreferredDatasource = If(preferred, String.Empty).ToString,
                               .SupportedEquipment = If(supported, String.Empty).ToString
                            })
                Catch
                End Try
            Next

            ' Sorted by PBXTypesModel's own comparison.
            PBXTypes.Sort()

            Return PBXTypes
        Catch ex As Exception
            Return New List(Of PBXTypesModel)
        End Try
    End Function
End Class
