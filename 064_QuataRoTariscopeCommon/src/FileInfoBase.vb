' Serializable descriptors that name a saved filter, folder or view by Name and relative Path. The
' filter and view kinds also carry the loaded ViewFilter or FilterGridView, and XmlInclude lets
' XmlSerializer write the Standard subclasses.
Imports System.Xml.Serialization

<Serializable()>
Public MustInherit Class FileInfoBase
    Public Name As String
    Public Path As String
End Class

<Serializable()>
<XmlInclude(GetType(StandardFilterInfo))>
Public Class FilterInfo
    Inherits FileInfoBase
    Public Filter As ViewFilter
End Class

<Serializable()>
<XmlInclude(GetType(StandardFolderInfo))>
Public Class FolderInfo
    Inherits FileInfoBase
End Class

<Serializable()>
Public Class StandardFilterInfo
    Inherits FilterInfo
End Class

<Serializable()>
Public Class StandardFolderInfo
    Inherits FileInfoBase
End Class

<Serializable()>
Public Class StandardViewInfo
    Inherits ViewInfo
End Class

<Serializable()>
<XmlInclude(GetType(StandardViewInfo))>
Public Class ViewInfo
    Inherits FileInfoBase
    Public View As FilterGridView
End Class
