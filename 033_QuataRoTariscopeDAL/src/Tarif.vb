' Holds tariff settings and runs stored-procedure access for tariff stages and tariff-to-telephone
' links on SQL Server. TarifSetting, TarifStage and TarifTelephone are each filled from the
' current row of a SqlDataReader, reading columns by name through the DataReader helpers.
' TarifStages and TarifTelephones keep the SqlConnection passed to their constructor. Each of
' their operations builds a named procedure command with MSSQL.NewCommand, fills its parameters by
' name, runs it, and reads its outcome from the first parameter. TarifSetting also gives each
' signed connection cost two derived views, a magnitude and a sign index, and builds a string key
' from tariff, plane and day. TarifSettingMulti keeps most of the same settings as nullable values
' and has no database loading of its own.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL
Imports QuataRo.Shared.Components

''' <summary>
''' Class for holding tarif settings
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class TarifSetting
#Region "Private members"

    Private _ID As Integer
    Private _TarifID As Integer
    Private _PlaneID As Integer
    ''' <summary>
    ''' Nullable, so a setting may carry no record date. GetKey takes a plain Date, so callers must
    ''' supply a real date to it separately.
    ''' </summary>
    Private _RecDate As Date?
    Private _CurrencyID As Integer
    Private _Tarif As Decimal
    ''' <summary>
    ''' Stored as Short although the reader constructor reads an Int32 column. VB's implicit
    ''' narrowing therefore throws OverflowException on load for any value outside -32768 to 32767.
    ''' </summary>
    Private _RoundTo As Short
    Private _FreeSeconds As Long
    Private _SubstractSeconds As Long
    ''' <summary>
    ''' Stored as Byte although loaded from an Int32 column, so a stored value outside 0 to 255
    ''' throws OverflowException in the reader constructor.
    ''' </summary>
    Private _RoundCostTo As Byte
    ''' <summary>
    ''' These three costs are signed. The Abs properties expose their magnitude and the Idx
    ''' properties their sign, and both sets of properties write back into these same fields.
    ''' </summary>
    Private _ConnectionCostBefore As Decimal
    Private _ConnectionCostAfter As Decimal
    Private _ConnectionCostBound As Decimal
    Private _RoundDurationDown As Boolean
    Private _RoundCostDown As Boolean
    ''' <summary>
    ''' The only storage for the account mode. UseAccounts reads and writes this same field
    ''' inverted.
    ''' </summary>
    Private _NoAccounts As Boolean
    Private _AccountsDescription As String
    Private _AccountsDNs As Boolean
    Private _MinimumDuration As Integer
    Private _MinimumCost As Decimal
    ''' <summary>
    ''' Read by IsSingleCallStages, which treats only the value 1 as single-stage.
    ''' </summary>
    Private _Stages As Integer

#End Region

    ''' <summary>
    ''' ID of tarif
    ''' </summary>
    ''' <returns></returns>
    Public Property ID As Integer
        Set(value As Integer)
            _ID = value
        End Set
        Get
            Return _ID
        End Get
    End Property

    ''' <summary>
    ''' Id of main tarif
    ''' </summary>
    ''' <returns></returns>
    Public Property TarifID() As Integer
        Set(ByVal value As Integer)
            _TarifID = value
        End Set
        Get
            Return _TarifID
        End Get
    End Property

    ''' <summary>
    ''' ID of plane, according to <see>TarifPlanes</see> table
    ''' </summary>
    ''' <returns></returns>
    Public Property PlaneID() As Integer
        Set(value As Integer)
            _PlaneID = value
        End Set
        Get
            Return _PlaneID
        End Get
    End Property

    ''' <summary>
    ''' Record date
    ''' </summary>
    ''' <returns></returns>
    Public Property RecDate() As Date?
        Set(ByVal value As Date?)
            _RecDate = value
        End Set
        Get
            Return _RecDate
        End Get
    End Property

    ''' <summary>
    ''' Id of currency, according to <see>Currencies</see> table
    ''' </summary>
    ''' <returns></returns>
    Public Property CurrencyID() As Integer
        Set(ByVal value As Integer)
            _CurrencyID = value
        End Set
        Get
            Return _CurrencyID
        End Get
    End Property

    ''' <summary>
    ''' Tarif amount
    ''' </summary>
    ''' <returns></returns>
    Public Property Tarif() As Decimal
        Set(ByVal value As Decimal)
            _Tarif = value
        End Set
        Get
            Return _Tarif
        End Get
    End Property

    ''' <summary>
    ''' Round call duration after X seconds
    ''' </summary>
    ''' <returns></returns>
    Public Property RoundTo() As Short
        Set(ByVal value As Short)
            _RoundTo = value
        End Set
        Get
            Return _RoundTo
        End Get
    End Property

    ''' <summary>
    ''' Number of free seconds
    ''' </summary>
    ''' <returns></returns>
    Public Property FreeSeconds() As Long
        Set(ByVal value As Long)
            _FreeSeconds = value
        End Set
        Get
            Return _FreeSeconds
        End Get
    End Property

    ''' <summary>
    ''' Substract number of seconds, before call cost calculation
    ''' </summary>
    ''' <returns></returns>
    Public Property SubstractSeconds() As Long
        Set(ByVal value As Long)
            _SubstractSeconds = value
        End Set
        Get
            Return _SubstractSeconds
        End Get
    End Property

    ''' <summary>
    ''' Round cost after so many decimal places
    ''' </summary>
    ''' <returns></returns>
    Public Property RoundCostTo() As Byte
        Set(ByVal value As Byte)
            _RoundCostTo = value
        End Set
        Get
            Return _RoundCostTo
        End Get
    End Property

    ''' <summary>
    ''' Connection cost before call
    ''' </summary>
    ''' <returns></returns>
    Public Property ConnectionCostBefore() As Decimal
        Set(ByVal value As Decimal)
            _ConnectionCostBefore = value
        End Set
        Get
            Return _ConnectionCostBefore
        End Get
    End Property

    ''' <summary>
    ''' Connection cost after call
    ''' </summary>
    ''' <returns></returns>
    Public Property ConnectionCostAfter() As Decimal
        Set(ByVal value As Decimal)
            _ConnectionCostAfter = value
        End Set
        Get
            Return _ConnectionCostAfter
        End Get
    End Property

    ''' <summary>
    ''' Connection cost within bound calculation
    ''' </summary>
    ''' <returns></returns>
    Public Property ConnectionCostBound() As Decimal
        Set(ByVal value As Decimal)
            _ConnectionCostBound = value
        End Set
        Get
            Return _ConnectionCostBound
        End Get
    End Property

    ''' <summary>
    ''' Round call duration down
    ''' </summary>
    ''' <returns></returns>
    Public Property RoundDurationDown() As Boolean
        Set(ByVal value As Boolean)
            _RoundDurationDown = value
        End Set
        Get
            Return _RoundDurationDown
        End Get
    End Property

    ''' <summary>
    ''' Round cost down
    ''' </summary>
    ''' <returns></returns>
    Public Property RoundCostDown() As Boolean
        Set(ByVal value As Boolean)
            _RoundCostDown = value
        End Set
        Get
            Return _RoundCostDown
        End Get
    End Property

    ''' <summary>
    ''' If true calls will be associated to planes according to phone numbers only
    ''' </summary>
    ''' <returns></returns>
    Public Property NoAccounts() As Boolean
        Set(ByVal value As Boolean)
            _NoAccounts = value
        End Set
        Get
            Return _NoAccounts
        End Get
    End Property

    ''' <summary>
    ''' If true calls will be associated to accounts, otherwise to planes
    ''' </summary>
    ''' <returns></returns>
    Public Property UseAccounts As Boolean
        Get
            ' Has no field of its own. Setting UseAccounts True stores NoAccounts False, so the
            ' two can never disagree.
            Return Not NoAccounts
        End Get
        Set(value As Boolean)
            NoAccounts = Not value
        End Set
    End Property

    ''' <summary>
    ''' Array of account descriptions
    ''' </summary>
    ''' <returns></returns>
    Public Property AccountsDescription() As String
        Set(ByVal value As String)
            _AccountsDescription = value
        End Set
        Get
            Return _AccountsDescription
        End Get
    End Property

    ''' <summary>
    ''' If true calls will be associated to accounts by directory numbers
    ''' </summary>
    ''' <returns></returns>
    Public Property AccountsDNs() As Boolean
        Set(ByVal value As Boolean)
            _AccountsDNs = value
        End Set
        Get
            Return _AccountsDNs
        End Get
    End Property

    ''' <summary>
    ''' Minimum call duration
    ''' </summary>
    ''' <returns></returns>
    Public Property MinimumDuration() As Integer
        Set(ByVal value As Integer)
            _MinimumDuration = value
        End Set
        Get
            Return _MinimumDuration
        End Get
    End Property

    ''' <summary>
    ''' Minimum amount
    ''' </summary>
    ''' <returns></returns>
    Public Property MinimumCost() As Decimal
        Set(ByVal value As Decimal)
            _MinimumCost = value
        End Set
        Get
            Return _MinimumCost
        End Get
    End Property

    ''' <summary>
    ''' Stages for call
    ''' </summary>
    ''' <returns></returns>
    Public Property Stages As Integer
        Set(value As Integer)
            _Stages = value
        End Set
        Get
            Return _Stages
        End Get
    End Property

    ''' <summary>
    ''' Single call stages
    ''' </summary>
    ''' <returns></returns>
    Public Property IsSingleCallStages As Boolean
        Get
            ' Only Stages = 1 reads True, so a Stages of 3 reads False. Setting False writes 0 and
            ' so replaces a 3 with 0.
            Return Stages = 1
        End Get
        Set(value As Boolean)
            Stages = If(value, 1, 0)
        End Set
    End Property


    ''' <summary>
    ''' Absolute value of ConnectionCostBefore
    ''' </summary>
    ''' <returns></returns>
    Public Property ConnectionCostBeforeAbs As Decimal
        Get
            ' Drops the sign, so -2.5 and 2.5 both read as 2.5.
            Return Math.Abs(ConnectionCostBefore)
        End Get
        Set(ByVal value As Decimal)
            ' Keeps the current sign and replaces the magnitude: a current -2.5 set to 3 becomes
            ' -3, and a current 2.5 set to 3 becomes 3.
            ConnectionCostBefore = Math.Sign(ConnectionCostBefore) * value
            ' When the current value is 0, Math.Sign gives 0 and the product is 0, so the given
            ' value is stored as is, sign included. Setting 5 on a zero cost gives 5.
            If ConnectionCostBefore = 0 Then
                ConnectionCostBefore = value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Absolute value of ConnectionCostAfter
    ''' </summary>
    ''' <returns></returns>
    Public Property ConnectionCostAfterAbs As Decimal
        Get
            ' Same rule as ConnectionCostBeforeAbs, applied to ConnectionCostAfter.
            Return Math.Abs(ConnectionCostAfter)
        End Get
        Set(ByVal value As Decimal)
            ' Keeps the existing sign. A zero current value falls through to the plain assignment
            ' below.
            ConnectionCostAfter = Math.Sign(ConnectionCostAfter) * value
            If ConnectionCostAfter = 0 Then
                ConnectionCostAfter = value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Absolute value of ConnectionCostBound
    ''' </summary>
    ''' <returns></returns>
    Public Property ConnectionCostBoundAbs As Decimal
        Get
            ' Same rule as ConnectionCostBeforeAbs, applied to ConnectionCostBound.
            Return Math.Abs(ConnectionCostBound)
        End Get
        Set(ByVal value As Decimal)
            ' Keeps the existing sign. A zero current value falls through to the plain assignment
            ' below.
            ConnectionCostBound = Math.Sign(ConnectionCostBound) * value
            If ConnectionCostBound = 0 Then
                ConnectionCostBound = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Array's index of the sign of ConnectionCostBefore
    ''' </summary>
    ''' <returns></returns>
    Public Property ConnectionCostBeforeIdx As Byte
        Get
            ' Returns 1 for a negative cost and 0 for zero or positive, so it can select between
            ' two sign entries.
            Return If(ConnectionCostBefore < 0, 1, 0)
        End Get
        Set(ByVal value As Byte)
            ' Index 0 makes the magnitude positive and any other index makes it negative, so -4
            ' with index 0 becomes 4. A zero cost cannot hold a sign: index 1 on 0 still stores 0
            ' and reads back as 0. Set the Abs property before the Idx property, or a sign chosen
            ' while the cost is 0 is lost.
            ConnectionCostBefore = Math.Abs(ConnectionCostBefore) * If(value = 0, 1, -1)
        End Set
    End Property


    ''' <summary>
    ''' Array's index of the sign of ConnectionCostAfter
    ''' </summary>
    ''' <returns></returns>
    Public Property ConnectionCostAfterIdx As Byte
        Get
            ' Same mapping as ConnectionCostBeforeIdx: 1 for negative, 0 otherwise.
            Return If(ConnectionCostAfter < 0, 1, 0)
        End Get
        Set(ByVal value As Byte)
            ' Any nonzero index negates the magnitude. As with ConnectionCostBeforeIdx, the sign
            ' is lost while the cost is 0.
            ConnectionCostAfter = Math.Abs(ConnectionCostAfter) * If(value = 0, 1, -1)
        End Set
    End Property

    ''' <summary>
    ''' Array's index of the sign of ConnectionCostBound
    ''' </summary>
    ''' <returns></returns>
    Public Property ConnectionCostBoundIdx As Byte
        Get
            ' Same mapping as ConnectionCostBeforeIdx: 1 for negative, 0 otherwise.
            Return If(ConnectionCostBound < 0, 1, 0)
        End Get
        Set(ByVal value As Byte)
            ' Any nonzero index negates the magnitude. As with ConnectionCostBeforeIdx, the sign
            ' is lost while the cost is 0.
            ConnectionCostBound = Math.Abs(ConnectionCostBound) * If(value = 0, 1, -1)
        End Set
    End Property

    ''' <summary>
    ''' Leaves every field at its default: zeros, False, and Nothing for RecDate and
    ''' AccountsDescription. IsSingleCallStages therefore reads False until Stages is set.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Reads only the row the reader is already positioned on. The caller must have called Read,
    ''' and the result set must contain every column name used below.
    ''' </summary>
    Public Sub New(ByVal rs As SqlDataReader)
        With rs
            ID = DataReader.GetInt32Value(rs, "ID")
            Me.TarifID = DataReader.GetInt32Value(rs, "TarifID")
            Me.PlaneID = DataReader.GetInt32Value(rs, "PlaneID")
            Me.RecDate = DataReader.GetDate(rs, "RecDate")
            Me.CurrencyID = DataReader.GetInt32Value(rs, "CurrencyID")
            Me.Tarif = DataReader.GetDecimalValue(rs, "Tarif")
            ' Narrowed into Short by VB's implicit conversion. Values outside the Short range
            ' throw here.
            Me.RoundTo = DataReader.GetInt32Value(rs, "RoundTo")
            Me.FreeSeconds = DataReader.GetInt64Value(rs, "FreeSeconds")
            Me.SubstractSeconds = DataReader.GetInt64Value(rs, "SubstractSeconds")
            ' Narrowed into Byte. Values outside 0 to 255 throw here.
            Me.RoundCostTo = DataReader.GetInt32Value(rs, "RoundCostTo")
            ' Assigned to the signed properties directly rather than through the Abs or Idx
            ' properties, so the stored sign is kept exactly as read.
            Me.ConnectionCostBefore = DataReader.GetDecimalValue(rs, "ConnectionCostBefore")
            Me.ConnectionCostAfter = DataReader.GetDecimalValue(rs, "ConnectionCostAfter")
            Me.ConnectionCostBound = DataReader.GetDecimalValue(rs, "ConnectionCostBound")
            Me.RoundDurationDown = DataReader.GetBooleanValue(rs, "RoundDurationDown")
            Me.RoundCostDown = DataReader.GetBooleanValue(rs, "RoundCostDown")
            ' This also determines UseAccounts, which is derived from NoAccounts.
            Me.NoAccounts = DataReader.GetBooleanValue(rs, "NoAccounts")
            Me.AccountsDescription = DataReader.GetStringValue(rs, "AccountsDescription")
            Me.AccountsDNs = DataReader.GetBooleanValue(rs, "AccountsDNs")
            Me.MinimumDuration = DataReader.GetInt32Value(rs, "MinimumDuration")
            Me.MinimumCost = DataReader.GetDecimalValue(rs, "MinimumCost")
            ' Determines IsSingleCallStages: 1 reads as single-stage and any other number does
            ' not.
            Me.Stages = DataReader.GetInt32Value(rs, "Stages")
        End With
    End Sub

    ''' <summary>
    ''' Get identification key of this instance
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
        ' Uses the default date text of the current culture, unlike the fixed yyyyMMdd in GetKey.
        ' This text is therefore not interchangeable with the indexing key.
        Return RecDate.ToString
    End Function

    ''' <summary>
    ''' Get unique key for indexing
    ''' </summary>
    ''' <param name="TarifID"></param>
    ''' <param name="PlaneID"></param>
    ''' <param name="RecDate"></param>
    ''' <returns></returns>
    Public Shared Function GetKey(ByVal TarifID As Integer, ByVal PlaneID As Integer, ByVal RecDate As Date) As String
        ' Only the day is kept. TarifID 5 and PlaneID 2 give "5;2;" followed by eight date digits,
        ' so two settings on the same day with the same ids share one key.
        Return String.Format("{0};{1};{2}", TarifID, PlaneID, RecDate.ToString("yyyyMMdd"))
    End Function
End Class

''' <summary>
''' Class for holding multi tarif settings
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class TarifSettingMulti
    ''' <summary>
    ''' Every value starts as Nothing, so an unset setting can be told apart from one set to zero or
    ''' False.
    ''' </summary>
    Public Sub New()
    End Sub

    Private _ID As Integer
    ''' <summary>
    ''' ID of tarif
    ''' </summary>
    ''' <returns></returns>
    Public Property ID As Integer
        Set(value As Integer)
            _ID = value
        End Set
        Get
            Return _ID
        End Get
    End Property


    Private _RecDate As Date?
    ''' <summary>
    ''' Record date
    ''' </summary>
    ''' <returns></returns>
    Public Property RecDate() As Date?
        Set(ByVal value As Date?)
            _RecDate = value
        End Set
        Get
            Return _RecDate
        End Get
    End Property

    ''' <summary>
    ''' Nullable here, unlike the Integer in TarifSetting, as are all the other value settings in
    ''' this class.
    ''' </summary>
    Private _CurrencyID As Integer?
    ''' <summary>
    ''' Id of currency, according to <see>Currencies</see> table
    ''' </summary>
    ''' <returns></returns>
    Public Property CurrencyID() As Integer?
        Set(ByVal value As Integer?)
            _CurrencyID = value
        End Set
        Get
            Return _CurrencyID
        End Get
    End Property

    Private _Tarif As Decimal?
    ''' <summary>
    ''' Tarif amount
    ''' </summary>
    ''' <returns></returns>
    Public Property Tarif() As Decimal?
        Set(ByVal value As Decimal?)
            _Tarif = value
        End Set
        Get
            Return _Tarif
        End Get
    End Property

    Private _RoundTo As Short?
    ''' <summary>
    ''' Round call duration after X seconds
    ''' </summary>
    ''' <returns></returns>
    Public Property RoundTo() As Short?
        Set(ByVal value As Short?)
            _RoundTo = value
        End Set
        Get
            Return _RoundTo
        End Get
    End Property

    Private _FreeSeconds As Long?
    ''' <summary>
    ''' Number of free seconds
    ''' </summary>
    ''' <returns></returns>
    Public Property FreeSeconds() As Long?
        Set(ByVal value As Long?)
            _FreeSeconds = value
        End Set
        Get
            Return _FreeSeconds
        End Get
    End Property

    Private _SubstractSeconds As Long?
    ''' <summary>
    ''' Substract number of seconds, before call cost calculation
    ''' </summary>
    ''' <returns></returns>
    Public Property SubstractSeconds() As Long?
        Set(ByVal value As Long?)
            _SubstractSeconds = value
        End Set
        Get
            Return _SubstractSeconds
        End Get
    End Property


    Private _RoundCostTo As Byte?
    ''' <summary>
    ''' Round cost after so many decimal places
    ''' </summary>
    ''' <returns></returns>
    Public Property RoundCostTo() As Byte?
        Set(ByVal value As Byte?)
            _RoundCostTo = value
        End Set
        Get
            Return _RoundCostTo
        End Get
    End Property


    Private _ConnectionCostBefore As Decimal?
    ''' <summary>
    ''' Connection cost before call
    ''' </summary>
    ''' <returns></returns>
    Public Property ConnectionCostBefore() As Decimal?
        Set(ByVal value As Decimal?)
            _ConnectionCostBefore = value
        End Set
        Get
            Return _ConnectionCostBefore
        End Get
    End Property


    Private _ConnectionCostAfter As Decimal?
    ''' <summary>
    ''' Connection cost after call
    ''' </summary>
    ''' <returns></returns>
    Public Property ConnectionCostAfter() As Decimal?
        Set(ByVal value As Decimal?)
            _ConnectionCostAfter = value
        End Set
        Get
            Return _ConnectionCostAfter
        End Get
    End Property


    Private _ConnectionCostBound As Decimal?
    ''' <summary>
    ''' Connection cost within bound calculation
    ''' </summary>
    ''' <returns></returns>
    Public Property ConnectionCostBound() As Decimal?
        Set(ByVal value As Decimal?)
            _ConnectionCostBound = value
        End Set
        Get
            Return _ConnectionCostBound
        End Get
    End Property

    Private _RoundDurationDown As Boolean?
    ''' <summary>
    ''' Round call duration down
    ''' </summary>
    ''' <returns></returns>
    Public Property RoundDurationDown() As Boolean?
        Set(ByVal value As Boolean?)
            _RoundDurationDown = value
        End Set
        Get
            Return _RoundDurationDown
        End Get
    End Property

    Private _RoundCostDown As Boolean?
    ''' <summary>
    ''' Round cost down
    ''' </summary>
    ''' <returns></returns>
    Public Property RoundCostDown() As Boolean?
        Set(ByVal value As Boolean?)
            _RoundCostDown = value
        End Set
        Get
            Return _RoundCostDown
        End Get
    End Property

    Private _NoAccounts As Boolean?
    ''' <summary>
    ''' If true calls will be associated to planes according to phone numbers only
    ''' </summary>
    ''' <returns></returns>
    Public Property NoAccounts() As Boolean?
        Set(ByVal value As Boolean?)
            _NoAccounts = value
        End Set
        Get
            Return _NoAccounts
        End Get
    End Property

    Private _AccountsDescription As String
    ''' <summary>
    ''' Array of account descriptions
    ''' </summary>
    ''' <returns></returns>
    Public Property AccountsDescription() As String
        Set(ByVal value As String)
            _AccountsDescription = value
        End Set
        Get
            Return _AccountsDescription
        End Get
    End Property

    Private _AccountsDNs As Boolean?
    ''' <summary>
    ''' If true calls will be associated to accounts by directory numbers
    ''' </summary>
    ''' <returns></returns>
    Public Property AccountsDNs() As Boolean?
        Set(ByVal value As Boolean?)
            _AccountsDNs = value
        End Set
        Get
            Return _AccountsDNs
        End Get
    End Property

    Private _MinimumDuration As Integer?
    ''' <summary>
    ''' Minimum call duration
    ''' </summary>
    ''' <returns></returns>
    Public Property MinimumDuration() As Integer?
        Set(ByVal value As Integer?)
            _MinimumDuration = value
        End Set
        Get
            Return _MinimumDuration
        End Get
    End Property

    Private _MinimumCost As Decimal?
    ''' <summary>
    ''' Minimum amount
    ''' </summary>
    ''' <returns></returns>
    Public Property MinimumCost() As Decimal?
        Set(ByVal value As Decimal?)
            _MinimumCost = value
        End Set
        Get
            Return _MinimumCost
        End Get
    End Property
End Class


''' <summary>
''' Runs the tariff stage procedures against one connection and converts reader rows into TarifStage
''' objects.
''' </summary>
Public Class TarifStages
    ''' <summary>
    ''' Set once at construction and shared by every command. Details and Load throw when it is
    ''' Nothing; the other methods pass it to MSSQL.NewCommand without checking.
    ''' </summary>
    Private cn As SqlConnection

    Public Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub

    ''' <summary>
    ''' Inserts a stage and returns the new id, and also stores that id in the item passed in.
    ''' </summary>
    Public Function Add(ByVal Item As TarifStage) As Integer
        Dim rv As Integer

        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_tarifstageadd", True)
        ' Parameters are looked up by name, so the procedure must declare @tarifid, @maxamount and
        ' @scalefactor. A missing name makes the collection indexer throw.
        cmd.Parameters("@tarifid").Value = Item.TarifID
        cmd.Parameters("@maxamount").Value = Item.MaxAmount
        cmd.Parameters("@scalefactor").Value = Item.ScaleFactor
        cmd.ExecuteNonQuery()

        ' The result comes from the first parameter after execution, and CInt throws if it holds
        ' DBNull. Writing it into Item.ID lets that same object be passed to Save or Delete
        ' afterwards.
        rv = CInt(cmd.Parameters(0).Value)
        Item.ID = rv

        Return rv
    End Function

    ''' <summary>
    ''' Returns the stage with the given id, or Nothing when the procedure returns no row.
    ''' </summary>
    Public Function Details(ByVal id As Integer) As TarifStage
        If Not cn Is Nothing Then
            Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_tarifstagedetails", True)
            cmd.Parameters("@id").Value = id

            ' Using closes the reader even when the Return inside the block is taken.
            Using rs As SqlDataReader = cmd.ExecuteReader
                If rs.Read Then
                    Return New TarifStage(rs)
                End If
            End Using
        Else
            Throw New Exception("Please set valid connection")
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns every stage row the procedure yields for the tariff, in the order the reader
    ''' delivers them, or an empty list when there are none.
    ''' </summary>
    Public Function Load(ByVal TarifID As Integer) As List(Of TarifStage)
        Dim ls As New List(Of TarifStage)

        If Not cn Is Nothing Then
            ' Uses the same procedure as Details but fills @tarifid instead of @id, so that
            ' procedure must declare both parameters.
            Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_tarifstagedetails", True)
            cmd.Parameters("@tarifid").Value = TarifID

            Using rs As SqlDataReader = cmd.ExecuteReader
                While rs.Read
                    ls.Add(New TarifStage(rs))
                End While
            End Using

            Return ls
        Else
            Throw New Exception("Please set valid connection")
        End If
    End Function

    ''' <summary>
    ''' Updates MaxAmount and ScaleFactor of an existing stage. TarifID is not sent, so a stage
    ''' cannot be moved to another tariff here.
    ''' </summary>
    Public Function Save(ByVal itm As TarifStage) As Boolean
        Dim rv As Boolean

        ' A stage that was never added keeps the default ID 0. It is rejected with an exception
        ' rather than a False result.
        If itm.ID > 0 Then
            Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_tarifstagesave", True)
            cmd.Parameters("@id").Value = itm.ID
            cmd.Parameters("@maxamount").Value = itm.MaxAmount
            ' Rounded to 10 decimal places before sending, so 0.123456789012 is sent as
            ' 0.1234567890.
            cmd.Parameters("@scalefactor").Value = Math.Round(itm.ScaleFactor, 10)
            cmd.ExecuteNonQuery()

            ' True only when the first parameter holds a number above zero after execution.
            rv = CInt(cmd.Parameters(0).Value) > 0
        Else
            Throw New Exception("Cannot update nonexisting item")
        End If

        Return rv
    End Function

    ''' <summary>
    ''' Delegates to the id overload, so only the item's ID is used.
    ''' </summary>
    Public Function Delete(ByVal item As TarifStage) As Boolean
        Return Delete(item.ID)
    End Function

    Public Function Delete(ByVal id As Integer) As Boolean
        Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_tarifstagedelete", True)
        cmd.Parameters("@id").Value = id
        cmd.ExecuteNonQuery()
        ' True only when the first parameter comes back positive. CInt throws if it holds DBNull.
        Return CInt(cmd.Parameters(0).Value) > 0
    End Function
End Class

''' <summary>
''' Holds one stage row belonging to a tariff through TarifID. TarifStages creates these from reader
''' rows and writes MaxAmount and ScaleFactor back.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class TarifStage
    Private _ID As Integer
    Private _TarifID As Integer
    Private _MaxAmount As Long
    Private _ScaleFactor As Double

    Public Property ID As Integer
        Set(value As Integer)
            _ID = value
        End Set
        Get
            Return _ID
        End Get
    End Property

    Public Property TarifID As Integer
        Set(value As Integer)
            _TarifID = value
        End Set
        Get
            Return _TarifID
        End Get
    End Property


    Public Property MaxAmount As Long
        Set(value As Long)
            _MaxAmount = value
        End Set
        Get
            Return _MaxAmount
        End Get
    End Property

    Public Property ScaleFactor As Double
        Set(value As Double)
            _ScaleFactor = value
        End Set
        Get
            Return _ScaleFactor
        End Get
    End Property

    ''' <summary>
    ''' ID stays 0 until TarifStages.Add assigns it, and TarifStages.Save refuses an ID of 0.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Reads the current row by column name, so the caller must already have called Read.
    ''' </summary>
    Public Sub New(ByVal rs As SqlDataReader)
        ID = DataReader.GetInt32Value(rs, "ID")
        TarifID = DataReader.GetInt32Value(rs, "TarifID")
        MaxAmount = DataReader.GetInt64Value(rs, "MaxAmount")
        ScaleFactor = DataReader.GetDoubleValue(rs, "ScaleFactor")
    End Sub

End Class

''' <summary>
''' Runs the tariff-to-telephone link procedures against one connection and converts rows into
''' TarifTelephone objects.
''' </summary>
Public Class TarifTelephones
    Private cn As SqlConnection
    Public Sub New(ByVal cn As SqlConnection)
        Me.cn = cn
    End Sub

    Public Function Load(ByVal TarifID As Integer) As List(Of TarifTelephone)
        Dim ls As New List(Of TarifTelephone)

        If Not cn Is Nothing Then
            ' Same procedure as Details, filled with @tarifid instead of @id. It returns all links
            ' of the tariff, or an empty list when there are none.
            Dim cmd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_tariftelephonedetails", True)
            cmd.Parameters("@tarifid").Value = TarifID

            Using rs As SqlDataReader = cmd.ExecuteReader
                While rs.Read
                    ls.Add(New TarifTelephone(rs))
                End While
            End Using

            Return ls
        Else
            Throw New Exception("Please set valid connection")
        End If
    End Function

    ''' <summary>
    ''' Passes only the two ids, so the id returned from the first parameter is handed back to the
    ''' caller and is not stored in any object.
    ''' </summary>
    Public Function Add(ByVal TarifID As Integer, ByVal TelephoneID As Integer) As Integer
        Dim cmd As SqlCommand

        cmd = MSSQL.NewCommand(cn, "ab_mc_tariftelephoneadd", True)
        cmd.Parameters("@tarifid").Value = TarifID
        cmd.Parameters("@telephoneid").Value = TelephoneID
        cmd.ExecuteNonQuery()

        Return CInt(cmd.Parameters(0).Value)
    End Function

    ''' <summary>
    ''' Unlike Load, this method does not check cn for Nothing; it passes the connection straight to
    ''' MSSQL.NewCommand.
    ''' </summary>
    Public Function Details(ByVal Id As Integer) As TarifTelephone
        Dim cmd As SqlCommand

        cmd = MSSQL.NewCommand(cn, "ab_mc_tariftelephonedetails", True)
        cmd.Parameters("@id").Value = Id

        Using rs As SqlDataReader = cmd.ExecuteReader
            If rs.Read Then
                Return New TarifTelephone(rs)
            End If
        End Using
        ' Reached when no row matches the id.
        Return Nothing
    End Function

    Public Function Delete(item As TarifTelephone) As Boolean
        ' Uses the ID inherited from EntityBase. That ID is the only value sent to the procedure.
        Return Delete(item.ID)
    End Function

    Public Function Delete(ByVal id As Integer) As Boolean
        Dim cmd As SqlCommand

        cmd = MSSQL.NewCommand(cn, "ab_mc_tariftelephonedelete", True)
        cmd.Parameters("@id").Value = id
        cmd.ExecuteNonQuery()

        Return CInt(cmd.Parameters(0).Value) > 0
    End Function

    ''' <summary>
    ''' Sends the link's ID, telephone and tariff even when the ID is 0. The result is True only
    ''' when the first parameter comes back positive.
    ''' </summary>
    Public Function Save(ByVal itm As TarifTelephone) As Boolean
        Dim cmd As SqlCommand

        cmd = MSSQL.NewCommand(cn, "ab_mc_tariftelephonesave", True)
        cmd.Parameters("@id").Value = itm.ID
        cmd.Parameters("@telephoneid").Value = itm.TelephoneID
        cmd.Parameters("@tarifid").Value = itm.TarifID
        cmd.ExecuteNonQuery()

        Return CInt(cmd.Parameters(0).Value) > 0
    End Function

    ''' <summary>
    ''' Same as calling New with cn. Each call creates a separate repository over the given
    ''' connection.
    ''' </summary>
    Public Shared Function Instance(ByVal cn As SqlConnection) As TarifTelephones
        Return New TarifTelephones(cn)
    End Function
End Class


''' <summary>
''' Links one telephone to one tariff. ID is not declared here, so the ID used by
''' TarifTelephones.Delete and Save comes from EntityBase.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True)>
Public Class TarifTelephone
    Inherits EntityBase

    Private _TarifID As Integer
    Private _TelephoneID As Integer

    Public Property TarifID As Integer
        Set(value As Integer)
            _TarifID = value
        End Set
        Get
            Return _TarifID
        End Get
    End Property

    Public Property TelephoneID As Integer
        Set(value As Integer)
            _TelephoneID = value
        End Set
        Get
            Return _TelephoneID
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(rs As SqlDataReader)
        ' The base class reads from the same current row first, so the reader must already be
        ' positioned with Read before this constructor runs.
        MyBase.Read(rs)
        TarifID = DataReader.GetInt32Value(rs, "TarifID")
        TelephoneID = DataReader.GetInt32Value(rs, "TelephoneID")
    End Sub

End Class
