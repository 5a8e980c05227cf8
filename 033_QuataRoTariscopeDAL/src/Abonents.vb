Imports Microsoft.Data.SqlClient
Imports System.Data.Common
Imports QuataRo.Shared.Components
Imports QuataRo.Shared.Components.DAL
Imports QuataRo.Shared.Extensions
Imports QuataRo.Tariscope.DatabaseModel
Imports System.Collections.Generic
Imports System.Diagnostics.CodeAnalysis

''' <summary>
''' Data-access helper that reads and writes abonent records over one SqlConnection supplied by the
''' caller, mostly through stored procedures and partly through inline SQL against the
''' ab_mc_abonents view and related tables. Write paths (Add, Save, SaveChanges,
''' SaveConnectionDates, MoveTo, SetPassword) and lookups (the IDFor* and Details methods) return
''' IDs or objects read from the first command parameter or the first result row. Several commands
''' are created lazily and cached in fields, so their parameter values survive from one call to the
''' next. Each method assigns the parameters it relies on before executing, and SaveChanges wipes
''' all values first. The connection is never opened or closed here, so it must be open before any
''' method runs.
''' </summary>
Public Class Abonents
    ''' <summary>
    ''' Weight given to each active row whose PersonalCode is '~' by all four CalculateAmount
    ''' methods: such a row counts this many times instead of once.
    ''' </summary>
    Public Const VIRTUAL_ABONENT_WEIGHT As Integer = 100

    ''' <summary>
    ''' Shared by every command the class builds; the class keeps no other connection state.
    ''' </summary>
    Private cn As SqlConnection

    ''' <summary>
    ''' The inline SQL in this class names the same view literally rather than through this
    ''' constant.
    ''' </summary>
    Public Const ViewName As String = "ab_mc_abonents"
    Public Const TableName As String = "Abonents"
    Public Const NodeField As String = "NodeID"
    Public Const DepartmentNameField As String = "DepartmentName"
    Public Const AbonentPlaneIDField As String = "AbonentPlaneID"
    Public Const DepartmentIDField As String = "DepartmentID"
    Public Const PasswordMVCField As String = "PasswordMVC"

    ''' <summary>
    ''' Cached commands, built on first use and then reused; SaveChanges and SaveConnectionDates
    ''' share cmdSaveAbonentConnection, and Save and SaveChanges share cmdSaveAbonent.
    ''' </summary>
    Private cmdAbonentAdd As SqlCommand = Nothing
    Private cmdSaveAbonent As SqlCommand = Nothing
    Private cmdSaveAbonent2 As SqlCommand = Nothing
    Private cmdSaveAbonentConnection As SqlCommand = Nothing

    ''' <summary>
    ''' Three of these four fields hold separate commands for the same ab_mc_abonentbyname
    ''' procedure, so values set by one lookup method never carry over into another.
    ''' </summary>
    Private cmdAbonentByGUID As SqlCommand = Nothing
    Private cmdAbonentSearch As SqlCommand = Nothing
    Private cmdAbonentByFullname As SqlCommand = Nothing
    Private cmdAbonentByFullnameNew As SqlCommand = Nothing

    ''' <summary>
    ''' These bounds equal the ISNULL fallbacks ('19000101', '30000101') in the counting SQL, so a
    ''' missing connect or disconnect date means open-ended.
    ''' </summary>
    Private Shared _MinConnectDate As Date = New Date(1900, 1, 1)
    Private Shared _MaxDisconnectDate As Date = New Date(3000, 1, 1)
    Shared ReadOnly Property MinConnectDate As Date
        Get
            Return _MinConnectDate
        End Get
    End Property

    Shared ReadOnly Property MaxDisconnectDate As Date
        Get
            Return _MaxDisconnectDate
        End Get
    End Property

    Public Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub

    ''' <summary>
    ''' Вызов хранимки ab_mc_abonentmoveto
    ''' </summary>
    ''' <param name="ID">ID абонента</param>
    ''' <param name="NewDepartmentID">ID отдела назначения</param>
    Public Sub MoveTo(ID As Integer, NewDepartmentID As Integer)
        ' Built fresh on each call, with parameters added by hand rather than set by name on a
        ' prepared parameter list.
        Dim cmdAbonentMoveTo As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_abonentmoveto", False)
        cmdAbonentMoveTo.Parameters.AddWithValue("@id", ID)
        cmdAbonentMoveTo.Parameters.AddWithValue("@newparent", NewDepartmentID)
        cmdAbonentMoveTo.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Вызов хранимки для добавления абонента. Возвращает ID добавленного абонента
    ''' </summary>
    ''' <param name="ParentDepartmentID">ID родительского отдела</param>
    ''' <param name="Lastname">Фамилия абонента</param>
    Public Function Add(ParentDepartmentID As Integer, Lastname As String) As Integer

        ' Both two- and three-argument Add overloads share this cached command; each sets all
        ' three parameters so nothing leaks from the previous call.
        If cmdAbonentAdd Is Nothing Then
            cmdAbonentAdd = MSSQL.NewCommand(cn, "ab_mc_abonentadd", True)
        End If
        With cmdAbonentAdd
            .Parameters("@departmentid").Value = ParentDepartmentID
            .Parameters("@lastname").Value = Lastname
            ' DBNull here leaves the choice of ID to the procedure, unlike the overload that
            ' passes an explicit AbonentID.
            .Parameters("@abonentid").Value = DBNull.Value
            .ExecuteNonQuery()
            ' The first parameter of the command is read back after execution as the new abonent's
            ' ID.
            Return CType(.Parameters(0).Value, Integer)
        End With
    End Function

    ''' <summary>
    ''' Вызов хранимки для добавления абонента. Возвращает ID добавленного абонента
    ''' </summary>
    ''' <param name="ParentDepartmentID">ID родительского отдела</param>
    ''' <param name="AbonentID">ID абонента</param>
    ''' <param name="Lastname">Фамилия абонента</param>
    Public Function Add(ParentDepartmentID As Integer, AbonentID As Integer, Lastname As String) As Integer

        If cmdAbonentAdd Is Nothing Then
            cmdAbonentAdd = MSSQL.NewCommand(cn, "ab_mc_abonentadd", True)
        End If
        With cmdAbonentAdd
            .Parameters("@departmentid").Value = ParentDepartmentID
            .Parameters("@lastname").Value = Lastname
            ' Passes the caller's ID instead of DBNull; the returned value still comes from the
            ' procedure's first parameter.
            .Parameters("@abonentid").Value = AbonentID
            .ExecuteNonQuery()
            Return CType(.Parameters(0).Value, Integer)
        End With
    End Function

    ''' <summary>
    ''' Добавиление абонента. Возвращает ID добавленного абонента
    ''' </summary>
    ''' <param name="itm">абонент</param>
    ''' <returns>ID добавленного абонента</returns>
    Public Function Add(itm As Abonent) As Integer
        ' A fresh command per call, local to this method, so only @departmentid and @fullname are
        ' assigned and no cached field is touched.
        Dim cmdAbonentAdd As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_abonentadd", True)
        With cmdAbonentAdd
            .Parameters("@departmentid").Value = itm.DepartmentID
            .Parameters("@fullname").Value = itm.FullName
            .ExecuteNonQuery()
            ' The ID is written back onto the passed object as well as returned.
            itm.ID = CType(.Parameters(0).Value, Integer)
        End With
        Return itm.ID
    End Function

    ''' <summary>
    ''' Вызов хранимки для "копирования" абонента: добавление в журнал абонентских изменений измененной записи
    ''' </summary>
    ''' <param name="itm">Абонент - будет создана копия</param>
    ''' <param name="SrcCloseDate">Дата окончания действия в журнальной записи (относится к журнальной записи и не является состоянием)</param>
    ''' <returns>ID журнальной записи</returns>
    Public Function Copy(itm As Abonent, SrcCloseDate As Date) As Integer
        ' Built per call, so nothing is cached; @usedate takes the close date of the journal copy,
        ' and the first parameter gives the journal record ID.
        Dim cmdCopyAbonent As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_abonentcopy", True)
        With cmdCopyAbonent
            .Parameters("@fromid").Value = itm.ID
            .Parameters("@usedate").Value = SrcCloseDate
            .ExecuteNonQuery()
            Return CType(.Parameters(0).Value, Integer)
        End With
    End Function

    Public Function Save(itm As Abonent) As Boolean
        Logger.Debug("Saving abonent to database")
        ' Every value Save assigns is reassigned on each call; parameters it never touches keep
        ' whatever earlier SaveChanges calls left in them.
        If cmdSaveAbonent Is Nothing Then
            cmdSaveAbonent = MSSQL.NewCommand(cn, "ab_mc_abonentsave", True)
        End If
        Try
            With cmdSaveAbonent.Parameters
                .Item("@id").Value = itm.ID
                .Item("@lastname").Value = DALHelper.ValidateParameter(itm.LastName)
                .Item("@firstname").Value = DALHelper.ValidateParameter(itm.FirstName)
                .Item("@abonentplaneid").Value = DALHelper.ValidateParameter(itm.AbonentPlaneID)
                .Item("@description").Value = DALHelper.ValidateParameter(itm.Description)
                .Item("@information").Value = DALHelper.ValidateParameter(itm.Information)
                .Item("@personalcode").Value = DALHelper.ValidateParameter(itm.PersonalCode)
                .Item("@email").Value = DALHelper.ValidateParameter(itm.EMail)
                ' The @guid parameter is set only if the procedure's parameter list contains it,
                ' so Save works whether or not the procedure has that argument.
                If .Contains("@guid") Then
                    .Item("@guid").Value = DALHelper.ValidateParameter(itm.uid)
                    Logger.Debug("Abonent GUID=" & .Item("@guid").Value.ToString())
                End If

                ' Empty or whitespace-only account IDs are stored as NULL rather than as an empty
                ' string.
                If Not String.IsNullOrWhiteSpace(itm.AccountId) Then
                    .Item("@accountId").Value = itm.AccountId
                Else
                    .Item("@accountId").Value = DBNull.Value
                End If
            End With
            cmdSaveAbonent.ExecuteNonQuery()
            ' Success means the procedure left a nonzero value in the first parameter.
            Return CType(cmdSaveAbonent.Parameters(0).Value, Integer) <> 0
        Catch e As Exception
            Logger.Exception(e)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Saves only the fields named in ChangedFields, keyed by parameter name without '@'; each key
    ''' is matched to whichever of the three procedures has that parameter, and all three procedures
    ''' run once.
    ''' </summary>
    Public Sub SaveChanges(ID As Integer, ChangedFields As Dictionary(Of String, Object))
        If cmdSaveAbonent Is Nothing Then
            cmdSaveAbonent = MSSQL.NewCommand(cn, "ab_mc_abonentsave", True)
        End If
        If cmdSaveAbonent2 Is Nothing Then
            cmdSaveAbonent2 = MSSQL.NewCommand(cn, "ab_mc_abonentsave2", True)
        End If
        If cmdSaveAbonentConnection Is Nothing Then
            cmdSaveAbonentConnection = MSSQL.NewCommand(cn, "ab_mc_abonentconnectionsave", True)
        End If

        ' Clearing first is needed because the commands are cached and Save or SaveConnectionDates
        ' may have left values from another abonent in them.
        ClearParameterValues(cmdSaveAbonent)
        ClearParameterValues(cmdSaveAbonent2)
        ClearParameterValues(cmdSaveAbonentConnection)
        ' All three commands target the same abonent, whatever subset of fields they receive.
        cmdSaveAbonent.Parameters("@ID").Value = ID
        cmdSaveAbonent2.Parameters("@ID").Value = ID
        cmdSaveAbonentConnection.Parameters("@ID").Value = ID
        ' Both dates start as DBNull so a change set without dates still passes explicit NULLs to
        ' the connection procedure.
        cmdSaveAbonentConnection.Parameters("@connectdate").Value = DBNull.Value
        cmdSaveAbonentConnection.Parameters("@disconnectdate").Value = DBNull.Value
        ' The department move and password change run before the three save procedures, each
        ' through its own command.
        If ChangedFields.ContainsKey(DepartmentIDField) Then
            MoveTo(ID, CType(ChangedFields(DepartmentIDField), Integer))
        End If
        If ChangedFields.ContainsKey(PasswordMVCField) Then
            SetPassword(ID, CType(ChangedFields(PasswordMVCField), String))
        End If
        ' Each key is tried against the first command, then the second, then the third; looking up
        ' a missing parameter name throws, which moves on to the next command, and a key matching
        ' none is silently dropped.
        For Each c As KeyValuePair(Of String, Object) In ChangedFields
            Try
                cmdSaveAbonent.Parameters("@" & c.Key).Value = DALHelper.ValidateParameter(c.Value)
            Catch
                Try
                    cmdSaveAbonent2.Parameters("@" & c.Key).Value = DALHelper.ValidateParameter(c.Value)
                Catch
                    Try
                        cmdSaveAbonentConnection.Parameters("@" & c.Key).Value = DALHelper.ValidateParameter(c.Value)
                    Catch e As Exception
                    End Try
                End Try
            End Try
        Next
        ' All three procedures execute even when no changed field was routed to them, so each
        ' receives at least @ID.
        cmdSaveAbonent.ExecuteNonQuery()
        cmdSaveAbonent2.ExecuteNonQuery()
        cmdSaveAbonentConnection.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Sets Value to Nothing, which is distinct from DBNull.Value, on every parameter of the
    ''' command.
    ''' </summary>
    Private Shared Sub ClearParameterValues(cmd As SqlCommand)
        For Each p As SqlParameter In cmd.Parameters
            p.Value = Nothing
        Next
    End Sub

    Public Function SaveConnectionDates(itm As Abonent) As Boolean
        ' Shares the cached command with SaveChanges; all three parameters are reassigned here, so
        ' earlier values do not leak in.
        If cmdSaveAbonentConnection Is Nothing Then
            cmdSaveAbonentConnection = MSSQL.NewCommand(cn, "ab_mc_abonentconnectionsave", True)
        End If
        With cmdSaveAbonentConnection
            .Parameters("@id").Value = itm.ID
            .Parameters("@connectdate").Value = DALHelper.ValidateParameter(itm.ConnectDate)
            .Parameters("@disconnectdate").Value = DALHelper.ValidateParameter(itm.DisconnectDate)
            .ExecuteNonQuery()
            ' Nonzero in the first parameter is treated as success.
            Return CType(.Parameters(0).Value, Integer) <> 0
        End With
    End Function

    Public Function Delete(itm As Abonent) As Boolean
        Dim cmdDeleteAbonent As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_abonentdelete", True)
        With cmdDeleteAbonent
            .Parameters("@id").Value = itm.ID
            .ExecuteNonQuery()
            ' Only a strictly positive value in the first parameter counts as a successful delete.
            Return CType(.Parameters(0).Value, Integer) > 0
        End With
    End Function

    Public Function IDForGuid(guid As Guid, NodeID As Integer) As Integer
        If cmdAbonentByGUID Is Nothing Then
            cmdAbonentByGUID = MSSQL.NewCommand(cn, "ab_mc_abonentbyname", True)
        End If
        cmdAbonentByGUID.Parameters("@guid").Value = guid
        cmdAbonentByGUID.Parameters("@nodeid").Value = NodeID
        cmdAbonentByGUID.ExecuteNonQuery()

        Return CType(cmdAbonentByGUID.Parameters(0).Value, Integer)
    End Function

    Public Function IDForLastName(NodeID As Integer, LastName As String) As Integer
        ' Sets the name parts it does not use to DBNull so only the last name and node drive the
        ' match; @rootdepartment is left unassigned.
        If cmdAbonentSearch Is Nothing Then
            cmdAbonentSearch = MSSQL.NewCommand(cn, "ab_mc_abonentbyname", True)
        End If
        With cmdAbonentSearch
            .Parameters("@nodeid").Value = NodeID
            .Parameters("@lastname").Value = LastName
            .Parameters("@name").Value = DBNull.Value
            .Parameters("@secondname").Value = DBNull.Value

            .ExecuteNonQuery()
            Return CType(.Parameters(0).Value, Integer)
        End With
    End Function

    Public Function IDForFullName(NodeID As Integer, LastName As String, SecondName As String, Firstname As String) As Integer
        ' Explicitly passes DBNull for @rootdepartment so a root department set by the other
        ' overload on the shared command is not reused.
        If cmdAbonentByFullname Is Nothing Then
            cmdAbonentByFullname = MSSQL.NewCommand(cn, "ab_mc_abonentbyname", True)
        End If
        With cmdAbonentByFullname
            .Parameters("@nodeid").Value = NodeID
            .Parameters("@rootdepartment").Value = DBNull.Value
            .Parameters("@lastname").Value = DALHelper.ValidateParameter(LastName)
            .Parameters("@name").Value = DALHelper.ValidateParameter(Firstname)
            .Parameters("@secondname").Value = DALHelper.ValidateParameter(SecondName)

            .ExecuteNonQuery()
            Return CType(.Parameters(0).Value, Integer)
        End With
    End Function


    ''' <summary>
    ''' Same cached command as the overload above, but narrows the search to RootDepartmentID.
    ''' </summary>
    Public Function IDForFullName(NodeID As Integer, RootDepartmentID As Integer, LastName As String, SecondName As String, Firstname As String) As Integer
        If cmdAbonentByFullname Is Nothing Then
            cmdAbonentByFullname = MSSQL.NewCommand(cn, "ab_mc_abonentbyname", True)
        End If
        With cmdAbonentByFullname
            .Parameters("@nodeid").Value = NodeID
            .Parameters("@rootdepartment").Value = RootDepartmentID
            .Parameters("@lastname").Value = DALHelper.ValidateParameter(LastName)
            .Parameters("@name").Value = DALHelper.ValidateParameter(Firstname)
            .Parameters("@secondname").Value = DALHelper.ValidateParameter(SecondName)

            .ExecuteNonQuery()
            Return CType(.Parameters(0).Value, Integer)
        End With
    End Function


    Public Function IDForFullNameNew(NodeID As Integer, Fullname As String) As Integer
        If cmdAbonentByFullnameNew Is Nothing Then
            cmdAbonentByFullnameNew = MSSQL.NewCommand(cn, "ab_mc_abonentbyname_new", True)
        End If
        With cmdAbonentByFullnameNew
            .Parameters("@nodeid").Value = NodeID
            .Parameters("@rootdepartment").Value = DBNull.Value
            .Parameters("@name").Value = DALHelper.ValidateParameter(Fullname)

            .ExecuteNonQuery()
            Return CType(.Parameters(0).Value, Integer)
        End With
    End Function

    ''' <summary>
    ''' Shares the cached command with the overload above, adding the root department filter.
    ''' </summary>
    Public Function IDForFullNameNew(NodeID As Integer, RootDepartment As Integer, Fullname As String) As Integer
        If cmdAbonentByFullnameNew Is Nothing Then
            cmdAbonentByFullnameNew = MSSQL.NewCommand(cn, "ab_mc_abonentbyname_new", True)
        End If
        With cmdAbonentByFullnameNew
            .Parameters("@nodeid").Value = NodeID
            .Parameters("@rootdepartment").Value = RootDepartment
            .Parameters("@name").Value = DALHelper.ValidateParameter(Fullname)

            .ExecuteNonQuery()
            Return CType(.Parameters(0).Value, Integer)
        End With
    End Function

    Public Function IDForDN(NodeID As Integer, DN As String) As Integer
        Dim cmdAbonentByDN As New SqlCommand(String.Empty, cn)
        ' Joins the view to DNs and returns the first matching AbonentID; with several matches the
        ' query has no ORDER BY, so which one comes first is up to the server.
        cmdAbonentByDN.CommandText = "SELECT DNs.AbonentID FROM ab_mc_abonents AS A INNER JOIN DNs ON DNs.AbonentID=A.ID WHERE DNs.DN=@dn AND A.NodeID=@nodeid"
        cmdAbonentByDN.Parameters.AddWithValue("@dn", DN)
        cmdAbonentByDN.Parameters.AddWithValue("@nodeid", NodeID)

        Using rs As SqlDataReader = cmdAbonentByDN.ExecuteReader()
            If rs.Read Then
                Return rs.GetInt32(0)
            End If
        End Using
        ' Zero signals that no abonent on this node has the DN.
        Return 0
    End Function

    Public Function IDForAux(NodeID As Integer, AuxID As String) As Integer
        Dim cmdAbonentByAuxID As New SqlCommand(String.Empty, cn)
        ' Same pattern as IDForDN, but over the AuxIDs table; returns 0 when nothing matches.
        cmdAbonentByAuxID.CommandText = "SELECT AuxIDs.AbonentID FROM ab_mc_abonents AS A INNER JOIN AuxIDs ON AuxIDs.AbonentID=A.ID WHERE AuxIDs.AuxID=@auxid AND A.NodeID=@nodeid"
        cmdAbonentByAuxID.Parameters.AddWithValue("@auxid", AuxID)
        cmdAbonentByAuxID.Parameters.AddWithValue("@nodeid", NodeID)

        Using rs As SqlDataReader = cmdAbonentByAuxID.ExecuteReader()
            If rs.Read Then
                Return rs.GetInt32(0)
            End If
        End Using
        Return 0
    End Function

    Public Function IDForDescription(NodeID As Integer, Description As String) As Integer
        Dim cmdAbonentByDescription As New SqlCommand(String.Empty, cn)
        ' Exact match on Description within the node; first row wins, 0 when none.
        cmdAbonentByDescription.CommandText = "SELECT ID FROM ab_mc_abonents WHERE Description=@description AND NodeID=@nodeid"
        cmdAbonentByDescription.Parameters.AddWithValue("@description", Description)
        cmdAbonentByDescription.Parameters.AddWithValue("@nodeid", NodeID)

        Using rs As SqlDataReader = cmdAbonentByDescription.ExecuteReader()
            If rs.Read Then
                Return rs.GetInt32(0)
            End If
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' A filter value of zero or less leaves the matching parameter unassigned, so the procedure's
    ''' default applies.
    ''' </summary>
    Public Function VirtualAbonents(Optional ByVal PBXID As Integer = 0, Optional NodeID As Integer = 0) As List(Of Abonent)
        Dim cmdAbonents As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_abonentsvirtual", True)
        If PBXID > 0 Then
            cmdAbonents.Parameters("@pbxid").Value = PBXID
        End If
        If NodeID > 0 Then
            cmdAbonents.Parameters("@nodeid").Value = NodeID
        End If
        ' The reader is handed to MSSQL.GetList inside the Using extension from
        ' QuataRo.Shared.Extensions.
        Return cmdAbonents.ExecuteReader().Using(Function(rs) MSSQL.GetList(Of Abonent)(rs))
    End Function

    ''' <summary>
    ''' Each instance Get*Cmd delegates to its shared twin with this object's connection; the shared
    ''' forms let callers build the same commands on another connection.
    ''' </summary>
    Public Function GetAddAbonentCmd() As SqlCommand
        Return Abonents.GetAddAbonentCmd(cn)
    End Function

    Public Shared Function GetAddAbonentCmd(cn2 As SqlConnection) As SqlCommand
        Return MSSQL.NewCommand(cn2, "ab_mc_abonentadd", True)
    End Function

    Public Function GetSaveAbonentCmd() As SqlCommand
        Return Abonents.GetSaveAbonentCmd(cn)
    End Function

    Public Shared Function GetSaveAbonentCmd(cn2 As SqlConnection) As SqlCommand
        Return MSSQL.NewCommand(cn2, "ab_mc_abonentsave", True)
    End Function

    Public Function GetSaveAbonent2Cmd() As SqlCommand
        Return Abonents.GetSaveAbonent2Cmd(cn)
    End Function

    Public Shared Function GetSaveAbonent2Cmd(cn2 As SqlConnection) As SqlCommand
        Return MSSQL.NewCommand(cn2, "ab_mc_abonentsave2", True)
    End Function

    Public Function GetAbonentMoveToCmd() As SqlCommand
        Return Abonents.GetAbonentMoveToCmd(cn)
    End Function

    Public Shared Function GetAbonentMoveToCmd(cn2 As SqlConnection) As SqlCommand
        Return MSSQL.NewCommand(cn2, "ab_mc_abonentmoveto", True)
    End Function

    Public Function GetAbonentDatesCmd() As SqlCommand
        Return Abonents.GetAbonentDatesCmd(cn)
    End Function

    Public Shared Function GetAbonentDatesCmd(cn2 As SqlConnection) As SqlCommand
        ' Both dates are preset to DBNull so a caller that fills in only @id still sends explicit
        ' NULL dates.
        Dim cmdSaveAbonentDates As SqlCommand = MSSQL.NewCommand(cn2, "ab_mc_abonentconnectionsave", True)
        cmdSaveAbonentDates.Parameters("@connectdate").Value = DBNull.Value
        cmdSaveAbonentDates.Parameters("@disconnectdate").Value = DBNull.Value
        Return cmdSaveAbonentDates
    End Function

    Public Function GetAbonentId(EMail As String) As Integer
        ' Returns the ID column of the first row, or 0 when the email matches nothing.
        Dim cmdMailSearch As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_abonentsearch_email", False)
        cmdMailSearch.Parameters.AddWithValue("@email", EMail)
        Using rs As SqlDataReader = cmdMailSearch.ExecuteReader()
            Dim result As Integer = 0
            If rs.Read Then
                result = CType(rs("ID"), Integer)
            End If
            Return result
        End Using
    End Function

    Public Function GetAbonentsCountByPlaneID(id As Integer) As Integer
        ' Reads the AbonentCount column of the first row; 0 when the procedure returns no rows.
        Dim cmdMailSearch As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_abonentcountPlaneID", False)
        cmdMailSearch.Parameters.AddWithValue("@PlaneID", id)
        Using rs As SqlDataReader = cmdMailSearch.ExecuteReader()
            Dim result As Integer = 0
            If rs.Read Then
                result = CType(rs("AbonentCount"), Integer)
            End If
            Return result
        End Using
    End Function

    Public Function Details(EMail As String) As Abonent
        ' Only the first row is turned into an Abonent; Nothing is returned when the email matches
        ' no row.
        Dim cmdMailSearch As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_abonentdetails", False)
        cmdMailSearch.Parameters.AddWithValue("@email", EMail)
        Using rs As SqlDataReader = cmdMailSearch.ExecuteReader()
            If rs.Read Then
                Return New Abonent(rs, False)
            End If
        End Using
        Return Nothing
    End Function

    Public Function Details(ID As Integer) As Abonent
        ' Same procedure as the email overload, selected by @id instead.
        Dim cmdMailSearch As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_abonentdetails", False)
        cmdMailSearch.Parameters.AddWithValue("@id", ID)
        Using rs As SqlDataReader = cmdMailSearch.ExecuteReader()
            If rs.Read Then
                Return New Abonent(rs, False)
            End If
        End Using
        Return Nothing
    End Function

    Public Function AbonentTypesList() As List(Of KeyValuePair(Of Integer, String))
        Dim result As New List(Of KeyValuePair(Of Integer, String))
        Dim cmdAbonentTypes As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_abonenttypelist", True)
        ' Pairs come out in the order the procedure returns rows.
        Using rs As SqlDataReader = cmdAbonentTypes.ExecuteReader()
            While rs.Read()
                result.Add(New KeyValuePair(Of Integer, String)(DataReader.GetInt32Value(rs, "ID"),
                                                                DataReader.GetStringValue(rs, "Name")))
            End While
        End Using
        Return result
    End Function

    Public Function SearchAbonent(searchstring As String) As List(Of Abonent)
        Dim result As New List(Of Abonent)()
        Dim cmdAbonentSearch As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_abonentsearch", True)
        cmdAbonentSearch.Parameters("@searchstring").Value = searchstring
        ' DbEnumerator's second argument closes the reader once enumeration ends; each Current
        ' record becomes one Abonent.
        Dim rs = New DbEnumerator(cmdAbonentSearch.ExecuteReader(), True)
        While rs.MoveNext
            result.Add(New Abonent(rs.Current, False))
        End While
        Return result
    End Function

    Public Function SearchAbonentByDn(pbxId As Integer?, dn As String, searchDate As Date?) As List(Of Abonent)
        Dim result As New List(Of Abonent)()
        Dim cmdAbonentSearch As SqlCommand = MSSQL.NewCommand(cn, "ab_mc_abonentsearch2", True)
        ' pbxId and searchDate are nullable and go through ValidateParameter; dn is passed as
        ' given.
        cmdAbonentSearch.Parameters("@pbxid").Value = DALHelper.ValidateParameter(pbxId)
        cmdAbonentSearch.Parameters("@dn").Value = dn
        cmdAbonentSearch.Parameters("@recdate").Value = DALHelper.ValidateParameter(searchDate)
        Dim rs = New DbEnumerator(cmdAbonentSearch.ExecuteReader(), True)
        While rs.MoveNext
            result.Add(New Abonent(rs.Current, False))
        End While
        Return result
    End Function

    Public Function GetCustomQuery(QueryText As String) As SqlCommand
        ' The command is returned unexecuted on this connection, so running and disposing it is
        ' left to the caller.
        Return New SqlCommand(QueryText, cn)
    End Function

    ''' <summary>
    ''' Посчитать реальное количество абонентов
    ''' </summary>
    Public Function CalculateAmount() As Integer
        Dim cmdCalculateAmount As New SqlCommand(String.Empty, cn)
        ' Counts rows whose connect/disconnect window contains the current server time, with NULL
        ' dates read as 1900-01-01 and 3000-01-01.
        cmdCalculateAmount.CommandText = "SELECT COUNT(ID) FROM ab_mc_abonents WHERE GetDate() BETWEEN ISNULL(ConnectDate,'19000101') AND ISNULL(DisconnectDate,'30000101')"

        Dim result As Integer = 0
        Using rs As SqlDataReader = cmdCalculateAmount.ExecuteReader()
            If rs.Read Then
                result = rs.GetInt32(0)
            End If
        End Using
        Dim VirtCount As Integer = CalculateVirtualAmount()
        ' Rebases virtual rows to the weight: with 50 active rows, 3 of them virtual, the result
        ' is 50 - 3 + 3 * 100 = 347.
        result = result - VirtCount + VirtCount * VIRTUAL_ABONENT_WEIGHT

        Return result
    End Function

    ''' <summary>
    ''' Посчитать реальное количество абонентов
    ''' </summary>
    Public Function CalculateAmount(NodeID As Integer) As Integer
        ' Same count as the parameterless overload but limited to one node; NodeID is an Integer,
        ' so only digits go into the text.
        Dim SQL As String = "SELECT COUNT(ID) FROM ab_mc_abonents WHERE NodeID=" & _
                               NodeID.ToString & " AND GetDate()BETWEEN ISNULL(ConnectDate,'19000101') AND ISNULL(DisconnectDate,'30000101')"
        Dim cmdCalculateAmount As New SqlCommand(String.Empty, cn)
        cmdCalculateAmount.CommandText = SQL

        Dim result As Integer = 0
        Using rs As SqlDataReader = cmdCalculateAmount.ExecuteReader()
            If rs.Read Then
                result = rs.GetInt32(0)
            End If
        End Using
        Dim virtCount As Integer = CalculateVirtualAmount(NodeID)
        result = result - virtCount + virtCount * VIRTUAL_ABONENT_WEIGHT

        Return result

    End Function

    Public Function CalculateAmountPro() As Integer
        Dim cmdCalculateAmount As New SqlCommand(String.Empty, cn)
        ' Sum of two counts: active abonents with DNCount=0, plus active rows in ab_mc_dns by
        ' their FromDate/ToDate window; virtual rows are then weighted as in CalculateAmount.
        cmdCalculateAmount.CommandText = "SELECT (SELECT COUNT(ID) FROM ab_mc_abonents WHERE " & _
            "GetDate() BETWEEN ISNULL(ConnectDate,'19000101') AND ISNULL(DisconnectDate,'30000101') " & _
            "AND DNCount=0)+(SELECT COUNT(ID) FROM ab_mc_dns WHERE GetDate() BETWEEN ISNULL(FromDate,'19000101') AND ISNULL(ToDate,'30000101'))"

        Dim result As Integer = 0
        Using rs As SqlDataReader = cmdCalculateAmount.ExecuteReader()
            If rs.Read Then
                result = rs.GetInt32(0)
            End If
        End Using
        Dim virtCount As Integer = CalculateVirtualAmount()
        result = result - virtCount + virtCount * VIRTUAL_ABONENT_WEIGHT

        Return result
    End Function


    Public Function CalculateAmountPro(NodeID As Integer) As Integer
        ' Node-scoped variant: both subqueries are filtered by the same NodeID before being added.
        Dim SQL = "SELECT (SELECT COUNT(ID) FROM ab_mc_abonents WHERE " & _
                            "NodeID=" & NodeID.ToString() & " AND " & _
                            "GetDate() BETWEEN ISNULL(ConnectDate,'19000101') AND ISNULL(DisconnectDate,'30000101') " & _
                            "AND DNCount=0)+(SELECT COUNT(ID) FROM ab_mc_dns WHERE " & _
                            "NodeID=" & NodeID.ToString() & " AND " & _
                            "GetDate() BETWEEN ISNULL(FromDate,'19000101') AND ISNULL(ToDate,'30000101'))"

        Dim cmdCalculateAmount As New SqlCommand(String.Empty, cn)
        cmdCalculateAmount.CommandText = SQL
        Dim result As Integer = 0

        Using rs As SqlDataReader = cmdCalculateAmount.ExecuteReader()
            If rs.Read Then
                result = rs.GetInt32(0)
            End If
        End Using


        ' The virtual count is also node-scoped, so the weighting uses the same subset as the base
        ' count.
        Dim virtCount As Integer = CalculateVirtualAmount(NodeID)
        result = result - virtCount + virtCount * VIRTUAL_ABONENT_WEIGHT

        Return result
    End Function

    Public Function CalculateVirtualAmount() As Integer
        ' Counts currently active rows whose PersonalCode is exactly '~' across all nodes; feeds
        ' the weighting in CalculateAmount and CalculateAmountPro.
        Dim SQL As String = "SELECT COUNT(ID) FROM ab_mc_abonents WHERE " & _
                            "GetDate() BETWEEN ISNULL(ConnectDate,'19000101') AND ISNULL(DisconnectDate,'30000101') " & _
                            "AND PersonalCode='~'"

        Dim cmdCalculateAmount As New SqlCommand(String.Empty, cn)
        cmdCalculateAmount.CommandText = SQL

        Using rs As SqlDataReader = cmdCalculateAmount.ExecuteReader()
            If rs.Read Then
                Return rs.GetInt32(0)
            End If
        End Using
        Return 0
    End Function

    Public Function CalculateVirtualAmount(NodeID As Integer) As Integer
        ' Same as above restricted to one node; used by the node-scoped count methods.
        Dim SQL As String = "SELECT COUNT(ID) FROM ab_mc_abonents WHERE " & _
                                "NodeID=" & NodeID.ToString() & " AND " & _
                                "GetDate() BETWEEN ISNULL(ConnectDate,'19000101') AND ISNULL(DisconnectDate,'30000101') " & _
                                "AND PersonalCode='~'"

        Dim cmdCalculateAmount As New SqlCommand(String.Empty, cn)
        cmdCalculateAmount.CommandText = SQL
        Using rs As SqlDataReader = cmdCalculateAmount.ExecuteReader()
            If rs.Read Then
                Return rs.GetInt32(0)
            End If
        End Using
        Return 0
    End Function

    Public Shared Function GetPasswordHashString(password As String) As String
        ' Returns the MD5 digest as 32 uppercase hex characters, two per byte via the X2 format.
        Dim md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
        ' Encoding.ASCII turns every non-ASCII character into '?', so passwords differing only in
        ' such characters give the same hash.
        Dim inputBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(password)
        Dim hash() As Byte = md5.ComputeHash(inputBytes)

        Dim sb As New System.Text.StringBuilder()
        For i As Integer = 0 To hash.Length - 1
            sb.AppendFormat("{0:X2}", hash(i))
        Next
        Return sb.ToString()
    End Function

    Public Shared Function GetPasswordHashStringMVC(password As String) As String
        If password Is Nothing Then
            Throw New ArgumentNullException("password")
        End If
        ' PBKDF2 with a fresh random 16-byte salt and 1000 iterations, so the same password gives
        ' a different string on each call.
        Dim provider = New System.Security.Cryptography.Rfc2898DeriveBytes(password, 16, 1000)
        Dim salt As Byte() = provider.Salt
        Dim subkey As Byte() = provider.GetBytes(32)
        ' Byte(48) declares 49 bytes: byte 0 stays at its default, bytes 1-16 hold the salt and
        ' 17-48 the 32-byte subkey; Base64 of 49 bytes is 68 characters.
        Dim outputBytes = New Byte(48) {}
        Buffer.BlockCopy(salt, 0, outputBytes, 1, 16)
        Buffer.BlockCopy(subkey, 0, outputBytes, 17, 32)
        Return System.Convert.ToBase64String(outputBytes)
    End Function


    Public Sub SetPassword(ID As Integer, PasswordHash As String)
        Try
            Dim SQL As System.Xml.Linq.XElement
            ' An XML literal carries the multi-line SQL, and its Value yields the element's text;
            ' it inserts a confirmed membership row with an empty salt when none exists for the
            ' user, otherwise it replaces only Password.
            SQL =
                <a>
                        IF NOT EXISTS (SELECT * FROM dbo.webpages_Membership WHERE UserID = @id)
                        INSERT INTO webpages_Membership(UserId,CreateDate,IsConfirmed,PasswordSalt,Password)
                            Values(@id,GetDate(),1,'',@password)
                        ELSE
                            UPDATE dbo.webpages_Membership
                            SET Password = @password
                            WHERE UserID = @id
                          </a>
            Dim cmdSetPassword As New SqlCommand(String.Empty, cn)
            cmdSetPassword.CommandText = SQL.Value
            cmdSetPassword.Parameters.AddWithValue("@id", ID)
            ' The string is stored exactly as passed, so callers hash it first; SaveChanges
            ' forwards the PasswordMVC value unchanged.
            cmdSetPassword.Parameters.AddWithValue("@password", PasswordHash)
            cmdSetPassword.ExecuteNonQuery()
        Catch ex As Exception
            Logger.Exception(ex)
            Throw
        End Try

    End Sub

    Public Function GetByAuthCode(authCode As String, currentdate As Date, pbxId As Integer) As Abonent
        ' The node comes from the PBX row with the given ID; BETWEEN here has no ISNULL fallback,
        ' so a row with a NULL connect or disconnect date never matches.
        Dim SQL As String = "SELECT * FROM ab_mc_abonents WHERE " & _
                                "NodeID=(SELECT TOP 1 NodeID FROM dbo.PBXs (NOLOCK) WHERE ID=@pbxId) AND AuthCode=@authCode AND @currentdate BETWEEN ConnectDate AND DisconnectDate"
        Dim cmAbonent As New SqlCommand(String.Empty, cn)
        cmAbonent.CommandText = SQL
        cmAbonent.Parameters.AddWithValue("@authCode", authCode)
        cmAbonent.Parameters.AddWithValue("@currentdate", currentdate)
        cmAbonent.Parameters.AddWithValue("@pbxId", pbxId)

        Using rs = cmAbonent.ExecuteReader()
            If rs.Read() Then
                ' Only the first matching row is returned; Nothing when no abonent matches.
                Return New Abonent(rs, False)
            End If
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Equivalent to New; each call gets a fresh instance with an empty command cache.
    ''' </summary>
    Public Shared Function Instance(cn As SqlConnection) As Abonents
        Return New Abonents(cn)
    End Function
End Class
