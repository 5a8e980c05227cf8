' Holds the settings for reading call records from a MySQL table and turns them into XML through
' Serializer.ToXml. RefreshInterval is kept out of the XML. RefreshIntervalTicks writes it as a
' tick count under the element name RefreshInterval.
Imports System.Xml.Serialization
Imports MySql.Data.MySqlClient
Imports QuataRo.Shared.Extensions

<Serializable>
Public Class MySqlClientSourceSettings
  Sub New()

  End Sub
  Public Property ConnectionString As String = "server=hostname;User Id=root;password=;database=asteriskcdrdb"
  Public Property TableName As String = "cdr"
  <XmlIgnore>
  Public Property RefreshInterval As TimeSpan = New TimeSpan(0, 10, 0) ' 10 min
  ''' <summary>
  ''' Ticks are 100 ns each, so the ten-minute default is written as 6000000000 and reads back as
  ''' ten minutes.
  ''' </summary>
  <XmlElement("RefreshInterval")>
  Public Property RefreshIntervalTicks() As Long
    Get
      Return RefreshInterval.Ticks
    End Get
    Set(ByVal value As Long)
      RefreshInterval = New TimeSpan(value)
    End Set
  End Property

  Public Property LastID As Date = New Date(1900, 1, 1)
  Public Property IDFieldName As String = "uniqueid"

  Public Property LastDate As Date = New Date(1900, 1, 1)
  Public Property DateFieldName As String = ""
  Public Property DurationName As String = "duration"
  Public Property Duration As Integer = 0

  Public Overrides Function ToString() As String
    Return Serializer.ToXml(Me)
  End Function
End Class
