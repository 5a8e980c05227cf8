Namespace Model.FixedText
''' <summary>
''' Record layout of a CDR text file, stored as XML in the equipment configuration. Fields lists
''' the columns; SpecialData is free text a parser keeps with the layout; DontProc and
''' DontProcExtension let records of one extension be left out.
''' </summary>
<Serializable>
Public Class FileFormat
    Public Property Name As String = String.Empty
    ''' <summary>
    ''' File name extensions of the CDR files in this layout, as the devices page takes them.
    ''' </summary>
    Public Property FileExtensions As String = String.Empty
    Public Property ColumnDelimiter As String = String.Empty
    Public Property FileType As EnumFileFormat = EnumFileFormat.Custom
    Public Property Encoding As EnumEncodingType = EnumEncodingType.ANSI
    Public Property RowDelimiter As EnumRowDelimiter = EnumRowDelimiter.CRLF
    Public Property FirstRowContent As EnumFirstRowContent = EnumFirstRowContent.Data
    Public Property Fields As New List(Of Field)
    Public Property SpecialData As String = String.Empty
    Public Property DontProc As Boolean
    Public Property DontProcExtension As String = String.Empty

    Public ReadOnly Property FieldsCount As Integer
        Get
            Return Fields.Count
        End Get
    End Property
End Class
End Namespace
