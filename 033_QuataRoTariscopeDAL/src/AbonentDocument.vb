' Holds one abonent document record, built either empty for a new record or from the current row
' of a SQL Server data reader. The reader constructor copies each column by name through shared
' reader helpers and assigns every property, so the property defaults below only matter for the
' parameterless constructor.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components

<System.Reflection.Obfuscation(Exclude:=True)> _
Public Class AbonentDocument

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The reader must already be positioned on a row by a prior Read; the property DocumentType
    ''' comes from the differently named column DocumentTypeID.
    ''' </summary>
    Public Sub New(rs As SqlDataReader)
        With rs
            Me.ID = [Shared].Components.DAL.DataReader.GetInt32Value(rs, "ID")
            Me.AbonentID = [Shared].Components.DAL.DataReader.GetInt32Value(rs, "AbonentID")
            Me.DocumentType = [Shared].Components.DAL.DataReader.GetInt32Value(rs, "DocumentTypeID")
            Me.Number = [Shared].Components.DAL.DataReader.GetStringValue(rs, "Number")
            Me.Description = [Shared].Components.DAL.DataReader.GetStringValue(rs, "Description")
            Me.Attributes = [Shared].Components.DAL.DataReader.GetStringValue(rs, "Attributes")

            Me.CreateDate = [Shared].Components.DAL.DataReader.GetDate(rs, "CreateDate")
            ' These three dates go through the nullable helper, while CreateDate is read as a
            ' plain Date.
            Me.UpdateDate = [Shared].Components.DAL.DataReader.GetNullableDate(rs, "UpdateDate")
            Me.FromDate = [Shared].Components.DAL.DataReader.GetNullableDate(rs, "FromDate")
            Me.ToDate = [Shared].Components.DAL.DataReader.GetNullableDate(rs, "ToDate")

            Me.Name = [Shared].Components.DAL.DataReader.GetStringValue(rs, "Name")
            Me.UserCreated = [Shared].Components.DAL.DataReader.GetStringValue(rs, "UserCreated")
            Me.AssignTo = [Shared].Components.DAL.DataReader.GetStringValue(rs, "AssignTo")
            Me.HasContent = [Shared].Components.DAL.DataReader.GetBooleanValue(rs, "HasContent")
            Me.ContentSize = [Shared].Components.DAL.DataReader.GetInt64Value(rs, "ContentSize")
            Me.VisibleToAbonent = [Shared].Components.DAL.DataReader.GetBooleanValue(rs, "VisibleToAbonent")
        End With
    End Sub

    Public Property ID As Integer

    Public Property AbonentID As Integer

    ''' <summary>
    ''' New documents start with type 1 unless the caller sets another.
    ''' </summary>
    Public Property DocumentType As Integer = 1


    Public Property Number As String

    ''' <summary>
    ''' Captures local time when the object is constructed, not when it is saved.
    ''' </summary>
    Public Property CreateDate As Date = Date.Now

    Public Property UpdateDate As Date?

    Public Property Name As String

    Public Property Description As String = String.Empty
    Public Property Attributes As String = String.Empty

    Public Property UserCreated As String

    Public Property AssignTo As String = String.Empty

    Public Property FromDate As Date?

    Public Property ToDate As Date?

    Public Property HasContent As Boolean

    Public Property ContentSize As Long

    Public Property VisibleToAbonent As Boolean

End Class
