' Holds one row describing a restricted subscriber or group, with its balance, category,
' department and restriction details. The record constructor hands the row to Read. Read lets the
' base class fill the shared fields first, then works out the object kind from the sign of ID, and
' then copies the remaining columns.
Imports System.Reflection
Imports QuataRo.Shared.Components.DAL

<Obfuscation(Exclude:=True)>
Public Class RestrictedObject
    Inherits EntityBase

    Public Property ObjectID As Integer
    Public Property AbonentName As String
    Public Property DN As String
    Public Property AuxID As String

    Public Property CategoryName As String
    Public Property CategoryID As Integer?
    Public Property Credit As Decimal
    Public Property Debit As Decimal
    Public Property RestrictClass As String
    Public Property LimitingGroupId As Integer
    Public Property LastRestrictDate As Date?
    Public Property ObjectType As LimitingObjectTypeEnum
    Public Property DepartmentName As String
    Public Property DepartmentID As Integer
    Public Property RestrictStatus As RestrictStatus

    Public Sub New()
    End Sub

    Public Sub New(rs As IDataRecord)
        Read(rs)
    End Sub

    Friend Overrides Sub Read(rs As System.Data.IDataRecord)
        MyBase.Read(rs)
        ' The sign of ID encodes the kind. For example, ID -15 yields Group with a stored ID of
        ' 15, while 15 or 0 yields Subscriber. Math.Abs raises OverflowException if ID is
        ' Integer.MinValue.
        If ID < 0 Then
            ObjectType = LimitingObjectTypeEnum.Group
        Else
            ObjectType = LimitingObjectTypeEnum.Subscriber
        End If
        ID = Math.Abs(ID)
        ObjectID = DataReader.GetInt32Value(rs, "ObjectID")
        AbonentName = DataReader.GetStringValue(rs, "AbonentName")
        ' DN and AuxID come from the FirstDN and FirstAuxID columns, not from columns with the
        ' same names.
        DN = DataReader.GetStringValue(rs, "FirstDN")
        AuxID = DataReader.GetStringValue(rs, "FirstAuxID")
        CategoryName = DataReader.GetStringValue(rs, "CategoryName")
        CategoryID = DataReader.GetNullableInt32(rs, "CategoryID")
        Credit = DataReader.GetDecimalValue(rs, "Credit")
        Debit = DataReader.GetDecimalValue(rs, "Debit")
        LastRestrictDate = DataReader.GetNullableDate(rs, "LastRestrictDate")
        RestrictClass = DataReader.GetStringValue(rs, "RestrictClass")
        DepartmentID = DataReader.GetInt32Value(rs, "DepartmentID")
        DepartmentName = DataReader.GetStringValue(rs, "DepartmentName")
        LimitingGroupId = DataReader.GetInt32Value(rs, "LimitingGroupId")
        RestrictStatus = DataReader.GetInt32Value(rs, "RestrictStatus")
    End Sub


End Class
