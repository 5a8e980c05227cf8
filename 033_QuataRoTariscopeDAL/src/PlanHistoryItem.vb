' Holds one plan history row: which owner had which plan from which date. The two read methods
' fill the same three properties from different column names, one for abonent rows and one for DN
' rows. Each does so after the base class reads its own columns.
Option Explicit On
Imports System.Data

Public Class PlanHistoryItem
    Inherits EntityBase

    Private _OwnerId As Integer
    Private _PlanId As Integer
    Private _FromDate As Date

    Property OwnerId As Integer
        Get
            Return _OwnerId
        End Get
        Set(ByVal value As Integer)
            _OwnerId = value
        End Set
    End Property

    Property PlanId As Integer
        Get
            Return _PlanId
        End Get
        Set(ByVal value As Integer)
            _PlanId = value
        End Set
    End Property

    Property FromDate As Date
        Get
            Return _FromDate
        End Get
        Set(ByVal value As Date)
            _FromDate = value
        End Set
    End Property

    Public Sub ReadForAbonent(ByVal rs As IDataRecord)
        ' Base columns are read first; then FromDate is read, and the abonent id columns are
        ' mapped onto OwnerId and PlanId.
        MyBase.Read(rs)
        FromDate = [Shared].Components.DAL.DataReader.GetDate(rs, "FromDate")
        OwnerId = [Shared].Components.DAL.DataReader.GetInt32Value(rs, "AbonentId")
        PlanId = [Shared].Components.DAL.DataReader.GetInt32Value(rs, "AbonentPlaneID")
    End Sub

    Public Sub ReadForDN(ByVal rs As IDataRecord)
        MyBase.Read(rs)
        FromDate = [Shared].Components.DAL.DataReader.GetDate(rs, "FromDate")
        OwnerId = [Shared].Components.DAL.DataReader.GetInt32Value(rs, "DNID")
        PlanId = [Shared].Components.DAL.DataReader.GetInt32Value(rs, "DNPlaneID")
    End Sub


End Class
