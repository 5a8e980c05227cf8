''' <summary>
''' Holds LDAP attribute names as string constants for lookups by name.
''' </summary>
Public Class LdapEntryProperty
    Public Const ObjectClass As String = "objectClass"
    Public Const ObjectGuid As String = "ObjectGUID"
    Public Const Cn As String = "cn"
    Public Const EntryName As String = "Name"
End Class
