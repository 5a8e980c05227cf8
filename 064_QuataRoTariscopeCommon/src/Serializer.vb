' Generic helpers that write an object to a file as UTF-8 XML and read it back, with XmlSerializer
' built for the declared type T.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Module Serializer

    Public Sub ToXMLFile(Of T)(ByVal item As T, xmlFilename As String)

        Dim szer As New XmlSerializer(GetType(T))


        ' Serializing into memory first means the file is written only after serialization has
        ' succeeded.
        Using ms As New MemoryStream
            Using xtw As New XmlTextWriter(ms, System.Text.Encoding.UTF8)
                szer.Serialize(xtw, item)
            End Using
            System.IO.File.WriteAllBytes(xmlFilename, ms.ToArray())
        End Using

    End Sub

    Public Function FromXMLFile(Of T)(ByVal item As T, xmlFilename As String) As T

        Dim szer As New XmlSerializer(GetType(T))

        Dim ms As New MemoryStream(File.ReadAllBytes(xmlFilename))

        Return CType(szer.Deserialize(ms), T)

    End Function

End Module
