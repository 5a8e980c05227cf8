' Holds one prefix rule for a PBX: its code, replacement, provider, number length, validity dates
' and direction. The row-reading constructor calls Read, which fills every property from named
' columns after the base class reads its own. Prefixes builds instances this way when loading.
Option Explicit On
Imports System.Data

<System.Serializable()> _
<System.Reflection.Obfuscation(Exclude:=True)> _
Public Class Prefix
    Inherits EntityBase

    Public Property PBXID As Integer
    Public Property Name As String
    Public Property ProviderName As String
    Public Property Code As String
    Public Property ReplaceTo As String
    Public Property ProviderID As Integer
    Public Property NumberLength As Integer
    Public Property IsMask As Boolean
    Public Property FromDate As Date
    Public Property ToDate As Date
    Public Property Type As Integer
    Public Property IsSaved As Boolean
    ''' <summary>
    ''' Derived from Type rather than stored. Only Type = 1 reads as True, so a Type of 2 reads as
    ''' False. Setting the property overwrites Type with 1 or 0.
    ''' </summary>
    Public Property IsIncoming As Boolean
        Get
            Return Type = 1
        End Get
        Set(value As Boolean)
            If value Then
                Type = 1
            Else
                Type = 0
            End If
        End Set
    End Property


    Public Sub New()
    End Sub

    Public Sub New(rs As IDataRecord)
        Read(rs)
    End Sub


    Friend Overrides Sub Read(rs As IDataRecord)
        MyBase.Read(rs)
        PBXID = [Shared].Components.DAL.DataReader.GetInt32Value(rs, "PBXID")
        Name = [Shared].Components.DAL.DataReader.GetStringValue(rs, "Name")
        Code = [Shared].Components.DAL.DataReader.GetStringValue(rs, "Code")
        ReplaceTo = [Shared].Components.DAL.DataReader.GetStringValue(rs, "ReplaceTo")
        ProviderID = [Shared].Components.DAL.DataReader.GetInt32Value(rs, "ProviderID")
        NumberLength = [Shared].Components.DAL.DataReader.GetInt32Value(rs, "NumberLength")
        IsMask = [Shared].Components.DAL.DataReader.GetBooleanValue(rs, "IsMask")

        FromDate = [Shared].Components.DAL.DataReader.GetDate(rs, "FromDate")
        ToDate = [Shared].Components.DAL.DataReader.GetDate(rs, "ToDate")
        Type = [Shared].Components.DAL.DataReader.GetInt32Value(rs, "Type")
        IsSaved = [Shared].Components.DAL.DataReader.GetBooleanValue(rs, "IsSaved")
        ' ProviderName is read here and sent by Prefixes.Save, but Prefixes.Add does not pass it.
        ProviderName = [Shared].Components.DAL.DataReader.GetStringValue(rs, "ProviderName")
    End Sub


    ''' <summary>
    ''' Returns Name, so a prefix shown as text displays its name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
