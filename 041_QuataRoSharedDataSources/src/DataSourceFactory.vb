''' <summary>
''' Factory d'interfaces du système
''' </summary>
Public Class DataSourceFactory
    ''' <summary>
    ''' Liste l'ensemble des interfaces disponibles
    ''' </summary>
    Public Shared Function GetAll() As IEnumerable(Of StreamDataSource)
        ' Resolves the folder holding the running assembly, so each data source DLL is looked up
        ' beside it whatever the process working directory is.
        Dim CurrentPath = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
        ' The basic library is loaded outside any Try. If it is missing or fails to load, the
        ' exception propagates and GetAll returns no list at all.
        Dim Types = Reflection.Assembly.LoadFile(IO.Path.Combine(CurrentPath, "QuataRo.Shared.DataSources.Basic.dll")).GetExportedTypes()
        ' Keeps only concrete classes assignable to StreamDataSource and creates each one through
        ' its public parameterless constructor. ToList materialises the result so the optional
        ' libraries can be appended below. A matching class without such a constructor makes
        ' Activator throw here.
        Dim DataSources = (From x In Types Where Not x.IsAbstract AndAlso x.IsClass AndAlso GetType(StreamDataSource).IsAssignableFrom(x) Select DirectCast([Activator].CreateInstance(x), StreamDataSource)).ToList()

        Try
            'Add more features if Asterisk is installed
            Dim AsteriskTypes = Reflection.Assembly.LoadFile(IO.Path.Combine(CurrentPath, "QuataRo.Tariscope.DataSources.Asterisk.dll")).GetExportedTypes()
            ' The query is deferred, so instances are created inside AddRange. A missing DLL or
            ' any constructor failure ends in the empty Catch, and that optional library is
            ' skipped.
            Dim AsteriskDataSources = From x In AsteriskTypes Where Not x.IsAbstract AndAlso x.IsClass AndAlso GetType(StreamDataSource).IsAssignableFrom(x) Select DirectCast([Activator].CreateInstance(x), StreamDataSource)
            DataSources.AddRange(AsteriskDataSources)
        Catch ex As Exception
        End Try

        Try
            'Add more features if OXO is installed
            Dim OxoTypes = Reflection.Assembly.LoadFile(IO.Path.Combine(CurrentPath, "QuataRo.Tariscope.DataSource.WebServicesOXO.dll")).GetExportedTypes()
            ' Same filter and creation as for the basic library. Errors are silently ignored, as
            ' above.
            Dim OxoDataSources = From x In OxoTypes Where Not x.IsAbstract AndAlso x.IsClass AndAlso GetType(StreamDataSource).IsAssignableFrom(x) Select DirectCast([Activator].CreateInstance(x), StreamDataSource)
            DataSources.AddRange(OxoDataSources)
        Catch ex As Exception
        End Try

        Try
            'Add more features if Radius is installed
            Dim RadiusTypes = Reflection.Assembly.LoadFile(IO.Path.Combine(CurrentPath, "QuataRo.Tariscope.DataSource.Radius.dll")).GetExportedTypes()
            ' Same pattern again. Results are appended in load order: basic first, then Asterisk,
            ' OXO and Radius.
            Dim RadiusDataSources = From x In RadiusTypes Where Not x.IsAbstract AndAlso x.IsClass AndAlso GetType(StreamDataSource).IsAssignableFrom(x) Select DirectCast([Activator].CreateInstance(x), StreamDataSource)
            DataSources.AddRange(RadiusDataSources)
        Catch ex As Exception
        End Try

        Return DataSources
    End Function

    Public Shared Function [Get](Name As String) As StreamDataSource
        ' Rebuilds the whole list on every call, so each call returns a fresh instance. First
        ' throws InvalidOperationException when no source has that InterfaceName, and returns the
        ' first in load order when several match.
        Return GetAll().First(Function(x) x.InterfaceName = Name)
    End Function
End Class
