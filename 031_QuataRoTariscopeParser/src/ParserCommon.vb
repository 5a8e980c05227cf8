' Shared helpers for the parsers: cleaning numbers, formatting TN strings, building leg
' identifiers, choosing call direction and converting timestamps. Leg identifiers carry a
' one-letter prefix (L, G, U or C), and IsExternal treats only L and G legs as external, so its
' results can feed GetCallDirection.
Imports QuataRo.Shared.Extensions
Imports QuataRo.Tariscope.Common

''' <summary>
''' Funzioni e costanti comuni ai parser.
''' </summary>
Public Class ParserCommon

#Region "Variabili private"

    ''' <summary>
    ''' Unix epoch start.
    ''' </summary>
    Private Shared ReadOnly UnixStartDateTime As New Date(1970, 1, 1, 0, 0, 0, 0)

    ''' <summary>
    ''' ParserBase matches this against the first CustomCommand parameter and answers with its file
    ''' patterns.
    ''' </summary>
    Public Const PARSERFILEEXTENSIONS As String = "FILEEXTENSIONS"

    'CUSTOM COMMANDS
    Public Const PREFERREDSOURCE As String = "PREFERREDSOURCE"
    Public Const EQUIPMENT As String = "EQUIPMENT"
    Public Const GETDETAILSTABLENAME As String = "GETDETAILSTABLENAME"
    Public Const SETYEAR As String = "SETYEAR"
    Public Const VALIDATEDN As String = "VALIDATEDN"
    Public Const PLAYCALL As String = "PLAYCALL"
    Public Const GETAUXTYPES As String = "GETAUXTYPES"
    Public Const FORMATAUXID As String = "FORMATAUXID"
    Public Const NETFLOW_PBXNAME As String = "NetFlow sensor"
#End Region

#Region "Metodi pubblici"

    ''' <summary>
    ''' Removes every uppercase X wherever it occurs, not only at the end, then trims; a lowercase x
    ''' is kept.
    ''' </summary>
    Public Shared Function ParseCLID(ClidNumber As String) As String

        'Togliamo la X dalla fine dell'indicativo
        Return ClidNumber.Replace("X", String.Empty).Trim()

    End Function

    Public Shared Function DelAllex(txt As String) As String

        'Togliamo * e # dal testo
        Return txt.Replace("*", "").Replace("#", "")

    End Function

    Public Shared Function IsTN(st As String) As Boolean

        Return st.Trim.IsLike("#*.#*.#*.#*")

    End Function

    ''' <summary>
    ''' Right-aligns each part with spaces to widths 3, 1, 2 and 2: (1, 0, 5, 3) gives "  1.0. 5.
    ''' 3".
    ''' </summary>
    Public Shared Function ConvertTN(aloop As Integer, ashelf As Integer, acard As Integer, aunit As Integer) As String

        Return String.Format("{0,3}.{1,1}.{2,2}.{3,2}", aloop, ashelf, acard, aunit)

    End Function

    ''' <summary>
    ''' Checks the arguments in order and returns the first that is not blank; omitted optional
    ''' arguments are empty and skipped, and all-blank input gives an empty string.
    ''' </summary>
    Public Shared Function GetFirstNotEmpty(obj1 As String, obj2 As String, Optional obj3 As String = "", Optional obj4 As String = "") As String

        Dim result = String.Empty

        If Not obj1.IsNullOrWhitespace() Then
            Return obj1
        ElseIf Not obj2.IsNullOrWhitespace() Then
            Return obj2
        ElseIf Not obj3.IsNullOrWhitespace() Then
            Return obj3
        ElseIf Not obj4.IsNullOrWhitespace() Then
            Return obj4
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' An empty route or trunk counts as 0; text that CInt cannot convert is logged and yields
    ''' "L000000". ("12", "5") gives "L012005".
    ''' </summary>
    Public Shared Function FormatTrunkLeg(RecRoute As String, RecTrunk As String) As String

        Try

            If RecRoute.IsNullOrEmpty() Then
                RecRoute = "0"
            End If

            If RecTrunk.IsNullOrEmpty() Then
                RecTrunk = "0"
            End If

            Return FormatTrunkLeg(CInt(RecRoute), CInt(RecTrunk))

        Catch
            Logger.Debug("Invalid route/trunk input")
            Return FormatTrunkLeg(0, 0)
        End Try

    End Function

    Public Shared Function FormatTrunkLeg(RecRoute As Integer, RecTrunk As Integer) As String

        ' Routes of 1000 or more keep only their last three digits, so 1234 with trunk 7 gives
        ' "L234007"; the trunk is not reduced and widens the result when above 999.
        If RecRoute >= 1000 Then
            RecRoute = RecRoute Mod 1000
        End If

        Return String.Format("L{0,3:000}{1,3:000}", RecRoute, RecTrunk)

    End Function

    Public Shared Function FormatTrunkLeg(RecLine As Integer) As String

        ' Zero-pads to six digits, 42 giving "L000042", with the L prefix that IsExternal reads as
        ' external.
        Return String.Format("L{0,6:000000}", RecLine)

    End Function

    Public Shared Function FormatGateway(p1 As String) As String
        Return "G" & p1
    End Function

    Public Shared Function FormatUser(username As String) As String
        Return "U" & username
    End Function

    Public Shared Function FormatConference(confId As String) As String
        Return "C" & confId
    End Function

    Public Shared Function GetCallDirection(IsOriginatorExternal As Boolean, IsTerminatorExternal As Boolean) As CallDirection

        ' External to internal is incoming, internal to external outgoing, external on both sides
        ' transit, anything else internal.
        If IsOriginatorExternal AndAlso Not IsTerminatorExternal Then
            Return CallDirection.Incoming
        ElseIf Not IsOriginatorExternal AndAlso IsTerminatorExternal Then
            Return CallDirection.Outgoing
        ElseIf IsOriginatorExternal AndAlso IsTerminatorExternal Then
            Return CallDirection.Transit
        Else
            Return CallDirection.Internal
        End If

    End Function

    Public Shared Function ConvertUTCToLocalTime(dtmUTC As Date) As Date
        Return dtmUTC.ToLocalTime()
    End Function

    Public Shared Function GetDateFromUnix(UnixTimestamp As Double) As Date

        ' The epoch value has unspecified kind, which ToLocalTime treats as UTC; 86400 gives one
        ' day after the epoch in UTC, returned as local time.
        Dim result = UnixStartDateTime

        result = result.AddSeconds(UnixTimestamp)
        Return result.ToLocalTime()

    End Function

    Public Shared Function MinValue(a As Integer, b As Integer, Optional c_optional As Integer? = Nothing, Optional d_optional As Integer? = Nothing) As Integer

        ' Keeps a running minimum and folds in each optional value only when supplied: (5, 3,
        ' Nothing, 1) gives 1.
        Dim resultato As Integer = a

        If resultato > b Then resultato = b

        If c_optional IsNot Nothing AndAlso resultato > c_optional Then resultato = CType(c_optional, Integer)

        If d_optional IsNot Nothing AndAlso resultato > d_optional Then resultato = CType(d_optional, Integer)

        Return resultato

    End Function

    Public Shared Function IsExternal(leg As String) As Boolean
        ' Null or empty legs count as internal, as do U and C legs; the prefix check is
        ' case-sensitive.
        If leg.IsNullOrEmpty() Then Return False
        Return (leg.StartsWith("L") OrElse leg.StartsWith("G"))
    End Function

#End Region

End Class
