' Route turns one row of route data into an entity and classifies it using three values: fd, which
' is read from the Route column, Trunk and Gateway. An fd of -1 means all routes. An fd of -2
' means a single gateway, or all gateways when Gateway is empty. Any other fd is a whole route
' when Trunk is -1 and a single trunk otherwise. ItemName, ItemTemplate and ItemType each repeat
' this test on their own, and ItemTypeDescription builds on ItemType, so a change to the rule must
' be made in all three. GetRoute and GetTrunk read the route and trunk numbers back out of a trunk
' template string.
Imports Microsoft.Data.SqlClient
Imports QuataRo.[Shared].Components.DAL

<System.Reflection.Obfuscation(Exclude:=True)>
Public Class Route
    Inherits EntityBase

    ''' <summary>
    ''' The -2 and -1 values here are the same numbers that the Item properties compare against fd
    ''' and Trunk as literals, and ItemTemplate also writes the L and G prefixes as literals.
    ''' </summary>
    Public Const AllGatewaysRouteID As Integer = -2
    Public Const AllRoutesRouteID As Integer = -1
    Public Const AllTrunksTrunkID As Integer = -1
    Public Const TrunkPrefix As String = "L"
    Public Const GatewayPrefix As String = "G"

	Public Sub New()

	End Sub

    ''' <summary>
    ''' Fills the object from the reader's current row, so the caller must already have called Read
    ''' on the reader and got True.
    ''' </summary>
    Public Sub New(rs As SqlDataReader)
        Me.Read(rs)
    End Sub

    Public Enum RouteTypeEnum
        Unknown = 0
        AllRoutes = 1
        AllGateways = 2
        Route = 3
        Trunk = 4
        Gateway = 5
    End Enum

    Public Property PBXID As Integer
    Public Property Name As String
    Public Property fd As Integer
    Public Property Trunk As Integer
    Public Property Gateway As String
    Public Property AccessCode As String
    Public Property CallProviderID As Integer
    Public Property CallProviderID2 As Integer
    Public Property AbonentID As Integer
    Public Property HardwareID As String
    Public Property CreditType As Integer
    Public Property Credit As Decimal
    Public Property Debit As Decimal
    Public Property LastRestrictDate As Date?
    Public Property RestrictStatus As Integer
    Public Property IsRemoteCabinet As Boolean
    Public Property RemoteCode As String

    ''' <summary>
    ''' Unlike its neighbours this is a public field rather than a property, and Read sets it from
    ''' the ChildsCount column.
    ''' </summary>
    Public ChildsCount As Integer

    Public Property LinkedPBXID As Integer?
    Public Property CallType As Integer

    ''' <summary>
    ''' Base columns are read first, then this class's columns; the nullable columns
    ''' LastRestrictDate and LinkedPBXID keep a database NULL as Nothing instead of a default value.
    ''' </summary>
    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)

        Me.PBXID = DataReader.GetInt32Value(rs, "PBXID")
        Me.Name = DataReader.GetStringValue(rs, "Name")
        Me.fd = DataReader.GetInt32Value(rs, "Route")
        Me.Trunk = DataReader.GetInt32Value(rs, "Trunk")
        Me.Gateway = DataReader.GetStringValue(rs, "Gateway")
        Me.AccessCode = DataReader.GetStringValue(rs, "AccessCode")
        Me.CallProviderID = DataReader.GetInt32Value(rs, "CallProviderID")
        Me.CallProviderID2 = DataReader.GetInt32Value(rs, "CallProviderID2")
        Me.AbonentID = DataReader.GetInt32Value(rs, "AbonentID")
        Me.HardwareID = DataReader.GetStringValue(rs, "HardwareID")
        Me.CreditType = DataReader.GetInt32Value(rs, "CreditType")
        Me.Credit = DataReader.GetDecimalValue(rs, "Credit")
        Me.Debit = DataReader.GetDecimalValue(rs, "Debit")
        Me.LastRestrictDate = DataReader.GetNullableDate(rs, "LastRestrictDate")
        Me.RestrictStatus = DataReader.GetInt32Value(rs, "RestrictStatus")

        Me.IsRemoteCabinet = DataReader.GetBooleanValue(rs, "IsRemoteCabinet")
        Me.RemoteCode = DataReader.GetStringValue(rs, "RemoteCode")
        Me.ChildsCount = DataReader.GetInt32Value(rs, "ChildsCount")
        Me.LinkedPBXID = DataReader.GetNullableInt32(rs, "LinkedPBXID")

        Me.CallType = DataReader.GetInt32Value(rs, "CallType")
    End Sub

    Public Overrides Function ToString() As String
        Return Me.Name
    End Function

    ''' <summary>
    ''' Builds the display text from resource strings. For example, fd 5 with Trunk -1 gives the
    ''' Route text followed by " 5", and fd -2 with Gateway "7" gives the Gateway text followed by "
    ''' 7".
    ''' </summary>
    Public ReadOnly Property ItemName As String
        Get
            If Me.fd = -1 Then
                Return My.Resources.ModelInfo.AllRoutes
            ElseIf Me.fd = -2 Then
                If StringExtension.IsNullOrEmpty(Me.Gateway) Then
                    Return My.Resources.ModelInfo.AllGateways
                Else
                    Return My.Resources.ModelInfo.Gateway & " " & Me.Gateway
                End If
            Else
                If Me.Trunk = -1 Then
                    Return My.Resources.ModelInfo.Route & " " & Me.fd
                Else
                    Return My.Resources.ModelInfo.Trunk & " " & Me.Trunk
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds a code string from fd and Trunk, padded to three digits. For example, fd 5 with Trunk
    ''' -1 gives "L005%", fd 5 with Trunk 12 gives "L005012", and fd -2 with an empty Gateway gives
    ''' "G%".
    ''' </summary>
    Public ReadOnly Property ItemTemplate As String
        Get
            If Me.fd = -1 Then
                Return "L%"
            ElseIf Me.fd = -2 Then
                If String.IsNullOrEmpty(Me.Gateway) Then
                    Return "G%"
                Else
                    Return "G" & Me.Gateway
                End If
            Else
                If Me.Trunk = -1 Then
                    Return String.Format("L{0:000}%", Me.fd)
                Else
                    Return String.Format("L{0:000}{1:000}", Me.fd, Me.Trunk)
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the localized label for the value of ItemType, and an empty string for Unknown.
    ''' </summary>
    Public ReadOnly Property ItemTypeDescription As String
        Get
            Select Case Me.ItemType
                Case RouteTypeEnum.AllRoutes : Return My.Resources.ModelInfo.AllRoutes
                Case RouteTypeEnum.AllGateways : Return My.Resources.ModelInfo.AllGateways
                Case RouteTypeEnum.Route : Return My.Resources.ModelInfo.Route
                Case RouteTypeEnum.Trunk : Return My.Resources.ModelInfo.Trunk
                Case RouteTypeEnum.Gateway : Return My.Resources.ModelInfo.Gateway
                Case Else : Return String.Empty
            End Select
        End Get
    End Property

    Public ReadOnly Property ItemType As RouteTypeEnum
        Get
            If Me.fd = -1 Then
                Return RouteTypeEnum.AllRoutes
            ElseIf Me.fd = -2 Then
                If String.IsNullOrEmpty(Me.Gateway) Then
                    Return RouteTypeEnum.AllGateways
                Else
                    Return RouteTypeEnum.Gateway
                End If
            Else
                If Me.Trunk = -1 Then
                    Return RouteTypeEnum.Route
                Else
                    Return RouteTypeEnum.Trunk
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Takes the three characters after the L prefix. For example, "L005012" gives 5. A string
    ''' without the prefix throws ArgumentException, and a string shorter than four characters or
    ''' with non-digits there fails in Substring or CInt.
    ''' </summary>
    Public Shared Function GetRoute(Line As String) As Integer
        If Not Line.StartsWith(TrunkPrefix) Then
            Throw New ArgumentException
        Else
            Return CInt(Line.Substring(1, 3))
        End If
    End Function

    ''' <summary>
    ''' Takes everything after the first four characters. For example, "L005012" gives 12, while
    ''' "L005%" fails in CInt because "%" is not a number.
    ''' </summary>
    Public Shared Function GetTrunk(Line As String) As Integer
        If Not Line.StartsWith(TrunkPrefix) Then
            Throw New ArgumentException
        Else
            Return CInt(Line.Substring(4))
        End If
    End Function

End Class
