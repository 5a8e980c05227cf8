' A pass-through parser that reads text rows but never turns them into calls, answers its own
' equipment and preferred-source queries, and leaves every other feature and command to
' ParserTextStream.
Option Compare Text

Imports QuataRo.Tariscope.Common

Public Class ParserEmpty
    Inherits ParserTextStream

    Private Const PBX_NAME As String = "Empty"

    Public Sub New()
    End Sub

    Public Sub New(ByVal ConnectionString As String)
        MyBase.New(ConnectionString)
    End Sub

    Public Sub New(ByVal ConnectionString As String, ByVal DatabaseWriter As CallsController)
        MyBase.New(ConnectionString, DatabaseWriter)
    End Sub

    Public Overrides ReadOnly Property PBXName As String
        Get
            Return PBX_NAME
        End Get

    End Property

    Public Overrides Function IsSupported(featureType As PbxParserFeature) As Boolean
        Return MyBase.IsSupported(featureType)
    End Function

    Public Overrides Function CustomCommand(parameters() As String) As Object
        Dim result As Object

        ' Option Compare Text makes these matches case-insensitive, so "equipment" also matches;
        ' an empty parameters array throws here.
        Select Case parameters(0)
            Case "EQUIPMENT"
                result = "Empty parser (no processing at all)"
            Case "PREFERREDSOURCE"
                result = "File"
            Case Else
                result = MyBase.CustomCommand(parameters)
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Left empty on purpose, so each row is dropped and no call is created or saved.
    ''' </summary>
    Protected Overrides Sub ParseRow(RowText As String)

    End Sub

End Class
