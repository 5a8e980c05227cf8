' Manages abonent documents and their type list through stored procedures on one SqlConnection
' supplied by the caller. Record methods follow the same pattern as the contact and credit
' classes: Load and Details share a details procedure, Save and Add reuse commands cached in
' fields, and the other methods build a new command per call. File content moves separately from
' the record. UploadBlob writes a local file's bytes for a given ID, and DownloadBlob streams that
' content back into a new file under the temp folder and returns its path.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL
Imports QuataRo.Common

Public Class AbonentDocuments
    Public Const DefaultType = 1
    Private ReadOnly cn As SqlConnection
    Sub New(cn As SqlConnection)
        Me.cn = cn
    End Sub
    Public Function Load(ParentAbonent As Abonent) As List(Of AbonentDocument)
        Return Load(ParentAbonent.ID)
    End Function
    ''' <summary>
    ''' One AbonentDocument per row; an abonent with no documents gives an empty list.
    ''' </summary>
    Public Function Load(AbonentID As Integer) As List(Of AbonentDocument)

        Dim Items As New List(Of AbonentDocument)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentdocumentdetails", False)
        cmd.Parameters.AddWithValue("@abonentid", AbonentID)

        Using rs = cmd.ExecuteReader
            While (rs.Read)
                Dim itm As New AbonentDocument(rs)
                Items.Add(itm)
            End While
        End Using

        Return Items

    End Function
    Public Function Details(ID As Integer) As AbonentDocument
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentdocumentdetails", False)
        cmd.Parameters.AddWithValue("@id", ID)
        Using rs = cmd.ExecuteReader
            If rs.Read Then
                Dim itm As New AbonentDocument(rs)
                Return itm
            Else
                Return Nothing
            End If
        End Using
    End Function
    Private cmdSave As SqlCommand = Nothing
    Public Sub Save(itm As AbonentDocument)
        ' Cached on first use and then reused. Unlike Add, Save also sends FromDate and ToDate,
        ' but it doesn't send AbonentID.
        If cmdSave Is Nothing Then cmdSave = MSSQL.NewCommand(cn, "ab_mc_abonentdocumentsave", True)
        With cmdSave
            .Parameters("@id").Value = itm.ID
            .Parameters("@typeid").Value = itm.DocumentType
            .Parameters("@number").Value = itm.Number
            .Parameters("@name").Value = itm.Name
            .Parameters("@description").Value = itm.Description
            .Parameters("@attributes").Value = itm.Attributes

            .Parameters("@createdate").Value = itm.CreateDate
            ' CObj boxes the nullable date so that If can fall back to DBNull.Value, which sends
            ' SQL NULL when the date is Nothing.
            .Parameters("@fromdate").Value = If(CObj(itm.FromDate), CObj(DBNull.Value))
            .Parameters("@todate").Value = If(CObj(itm.ToDate), CObj(DBNull.Value))
            .Parameters("@visibletoabonent").Value = itm.VisibleToAbonent

            .ExecuteNonQuery()

        End With
    End Sub
    Private cmditemadd As SqlCommand = Nothing
    Public Function Add(itm As AbonentDocument) As Integer
        If cmditemadd Is Nothing Then cmditemadd = MSSQL.NewCommand(cn, "ab_mc_abonentdocumentadd", True)
        With cmditemadd
            .Parameters("@abonentid").Value = itm.AbonentID
            .Parameters("@typeid").Value = itm.DocumentType
            .Parameters("@number").Value = itm.Number
            .Parameters("@name").Value = itm.Name
            .Parameters("@description").Value = itm.Description
            .Parameters("@attributes").Value = itm.Attributes
            .Parameters("@createdate").Value = itm.CreateDate
            .Parameters("@visibletoabonent").Value = itm.VisibleToAbonent
            .ExecuteNonQuery()
            ' The new ID is written back into itm as well as returned, so the same object can go
            ' straight to Save or UploadBlob.
            itm.ID = CInt(.Parameters(0).Value)
            Return itm.ID
        End With
    End Function
    Public Function Delete(ID As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentdocumentdelete", True)

        cmd.Parameters("@id").Value = ID
        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value) > 0
    End Function
    Public Function Delete(itm As AbonentDocument) As Boolean
        Return Delete(itm.ID)
    End Function
    Public Sub UploadBlob(ID As Integer, FileName As String)
        Dim cmdupload = MSSQL.NewCommand(cn, "ab_mc_abonentdocumentwrite", True)
        cmdupload.Parameters("@id").Value = ID
        cmdupload.Parameters("@content").Value = IO.File.ReadAllBytes(FileName)
        cmdupload.ExecuteNonQuery()
    End Sub
    Public Function DownloadBlob(ID As Integer, FileName As String) As String
        Dim cmdupload = MSSQL.NewCommand(cn, "ab_mc_abonentdocumentcontent", True)
        ' Picks an unused name in the temp folder by appending a counter that starts at 0: for
        ' report.pdf it tries report0.pdf, then report1.pdf, and so on.
        Dim fullname As String = IO.Path.GetTempPath()
        Dim index As Integer
        While IO.File.Exists(IO.Path.Combine(fullname, IO.Path.GetFileNameWithoutExtension(FileName) & index & IO.Path.GetExtension(FileName)))
            index += 1
        End While
        fullname = IO.Path.Combine(fullname, IO.Path.GetFileNameWithoutExtension(FileName) & index & IO.Path.GetExtension(FileName))

        With cmdupload
            .Parameters("@id").Value = ID

            ' SequentialAccess lets column 0 be read in chunks through GetBytes instead of loading
            ' the whole value with the row.
            Using rs = .ExecuteReader(Data.CommandBehavior.SequentialAccess)
                ' When no row comes back, no file is created, yet the chosen path is still
                ' returned.
                If rs.Read() Then
                    Dim offset As Long = 0
                    Dim iLen As Long
                    Dim buf() As Byte
                    Using fs As IO.FileStream = IO.File.OpenWrite(fullname)
                        ' Each pass reads up to 1048576 bytes (buf has that many elements) at
                        ' offset and appends them to the file, and a shorter read ends the loop.
                        ' For 2.5 MiB of content it reads 1, 1 and 0.5 MiB. For exactly 2 MiB, a
                        ' third pass returns 0 bytes and then the loop stops.
                        Do
                            ReDim buf(1048575)
                            iLen = rs.GetBytes(0, offset, buf, 0, 1024 * 1024)
                            fs.Write(buf, 0, CInt(iLen))
                            offset += iLen
                        Loop While iLen >= (1024 * 1024)

                    End Using
                End If
            End Using

        End With
        Return fullname
    End Function

    ''' <summary>
    ''' Maps type ID to name and sends EditableOnly as 1 or 0; Dictionary.Add throws if the same ID
    ''' appears twice.
    ''' </summary>
    Public Function DocumentTypes(EditableOnly As Boolean) As Dictionary(Of Int32, String)
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentdocumenttypes", True)
        Dim dic As New Dictionary(Of Int32, String)
        cmd.Parameters("@editableOnly").Value = If(EditableOnly, 1, 0)
        Using rs = cmd.ExecuteReader
            While rs.Read()
                dic.Add(DataReader.GetInt32Value(rs, "ID"), DataReader.GetStringValue(rs, "Name"))
            End While
        End Using
        Return dic
    End Function
    Public Function DocumentTypeAdd(Name As String) As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentdocumenttypeadd", True)
        cmd.Parameters("@name").Value = Name
        cmd.ExecuteNonQuery()
        ' The new type's ID comes from the first parameter after execution.
        Return CInt(cmd.Parameters(0).Value)
    End Function
    Public Function DocumentTypeDelete(ID As Integer) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentdocumenttypedelete", True)
        cmd.Parameters("@id").Value = ID
        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters(0).Value) > 0
    End Function
    Public Function DocumentTypeSave(ID As Integer, Name As String) As Boolean
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentdocumenttypesave", True)
        cmd.Parameters("@id").Value = ID
        cmd.Parameters("@name").Value = Name
        cmd.ExecuteNonQuery()
        ' No output is read, so the result is True whenever execution doesn't throw.
        Return True
    End Function

    Public Function GetDefaultDocumentType() As Integer
        Dim cmd = MSSQL.NewCommand(cn, "ab_mc_abonentdocumenttypedefault", True)
        cmd.Parameters("@id").Value = DefaultType
        cmd.ExecuteNonQuery()
        Return CInt(cmd.Parameters("@id").Value)
    End Function

    ''' <summary>
    ''' Shared factory equal to New(cn).
    ''' </summary>
    Public Shared Function Instance(cn As SqlConnection) As AbonentDocuments
        Return New AbonentDocuments(cn)
    End Function
End Class
