' Holds one credit record of an abonent: credit and debit amounts, restriction status, class and
' type, an optional category and the abonent's name. It can be filled from a reader row.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Common
Imports QuataRo.Shared.Components.DAL

<System.Reflection.Obfuscation(Exclude:=True)>
Public Class AbonentCredit
    Public Property ID As Int32
    Public Property AbonentID As Int32
    Public Property DepartmentID As Int32
    Public Property CategoryID As Integer?
    Public Property Credit As Decimal
    Public Property Debit As Decimal
    Public Property RestrictStatus As RestrictStatus
    Public Property RestrictClass As String
    Public Property RestrictType As RestrictType
    Public Property AbonentName As String
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Reads each property by column name. CategoryID is read as a nullable integer, and both
    ''' restriction values are read as integers and converted to their enum types on assignment.
    ''' </summary>
    Public Sub New(rs As SqlDataReader)

        ID = DataReader.GetInt32Value(rs, "ID")
        Me.AbonentID = DataReader.GetInt32Value(rs, "AbonentID")
        Me.DepartmentID = DataReader.GetInt32Value(rs, "DepartmentID")
        Me.CategoryID = DataReader.GetNullableInt32(rs, "CategoryID")
        Me.Credit = DataReader.GetDecimalValue(rs, "Credit")
        Me.Debit = DataReader.GetDecimalValue(rs, "Debit")
        Me.RestrictStatus = DataReader.GetInt32Value(rs, "RestrictStatus")
        Me.RestrictClass = DataReader.GetStringValue(rs, "RestrictClass")
        Me.RestrictType = DataReader.GetInt32Value(rs, "RestrictType")
        Me.AbonentName = DataReader.GetStringValue(rs, "AbonentName")
    End Sub
    ''' <summary>
    ''' For ID 5, credit 100 and debit 20 the text starts "5- Credit: 100 Debit: 20", followed by
    ''' the restriction status.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"{ID}- Credit: {Credit} Debit: {Debit} RestrictStatus: {RestrictStatus}"
    End Function
End Class
