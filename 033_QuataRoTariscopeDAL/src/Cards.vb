' Lists card series and the cards in them, creates and deletes whole series, and changes the block
' flag of a single card, all through stored procedures on a connection supplied by the caller.
' LoadSeries returns CardSerie objects. LoadCards takes one of them and uses only its Serie text
' to fetch the matching Card rows, so a series has to be known before its cards can be loaded.
' Series are created and deleted by their Serie text, while single cards are addressed by ID.
' Write methods return the value left in the command's first parameter.
Imports Microsoft.Data.SqlClient
Imports QuataRo.Shared.Components.DAL
Imports System.Reflection

Public Class Cards
    ''' <summary>
    ''' Shared by every command in this class. It must be open before any method runs.
    ''' </summary>
    Private cn2 As SqlConnection

    Public Sub New(cn As SqlConnection)
        Me.cn2 = cn
    End Sub

    ''' <summary>
    ''' Wczytuje liste serii
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LoadSeries() As List(Of CardSerie)
        ' The list starts empty, so a procedure that returns no rows gives an empty list, not
        ' Nothing.
        LoadSeries = New List(Of CardSerie)
        With NewCommand(Me.cn2, "ab_mc_cardlist", True)
            Using rs = .ExecuteReader()
                While rs.Read()
                    LoadSeries.Add(New CardSerie(rs))
                End While
            End Using
        End With
    End Function

    ''' <summary>
    ''' Dodanie serii
    ''' </summary>
    ''' <param name="Serie"></param>
    ''' <param name="value"></param>
    ''' <param name="ActivateDate"></param>
    ''' <param name="Amount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddSerie(ByVal Serie As String, ByVal value As Decimal, ByVal ActivateDate As Date, ByVal Amount As Integer) As Integer
        ' One call covers a whole series. Amount, the face value and the activation date all go to
        ' the generating procedure, and the method returns the first parameter's value.
        With NewCommand(Me.cn2, "ab_mc_cardgenerate", True)
            .Parameters("@serie").Value = Serie
            .Parameters("@value").Value = value
            .Parameters("@activatedate").Value = ActivateDate
            .Parameters("@amount").Value = Amount
            .ExecuteNonQuery()
            Return .Parameters(0).Value
        End With
    End Function

    ''' <summary>
    ''' usuwa serie
    ''' </summary>
    ''' <param name="itm"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteSerie(ByVal itm As CardSerie) As Boolean
        ' Deletes by the series text, not by the object's ID.
        Return DeleteSerie(itm.Serie)
    End Function

    ''' <summary>
    ''' usuwa serie
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteSerie(ByVal Name As String) As Boolean
        With NewCommand(Me.cn2, "ab_mc_cardseriedelete", True)
            .Parameters("@serie").Value = Name
            .ExecuteNonQuery()
            ' Any nonzero value counts as success here. For example, -1 returns True and only 0
            ' returns False, which differs from the greater-than-zero test in
            ' CallProviders.Delete.
            Return CInt(.Parameters(0).Value) <> 0
        End With
    End Function

    ''' <summary>
    ''' Pozwala na blokowanie pojednczych kart grupowo
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Save(id As Integer, Block As Boolean) As Integer
        ' Sends the card's ID and the wanted Block flag together, so one call serves both blocking
        ' and unblocking.
        With NewCommand(Me.cn2, "ab_mc_cardsave", True)
            .Parameters("@id").Value = id
            .Parameters("@block").Value = Block
            .ExecuteNonQuery()
            Return .Parameters(0).Value
        End With
    End Function

    ''' <summary>
    ''' Wczytuje liste kart przypisanych do sery
    ''' </summary>
    ''' <param name="cardSerie"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LoadCards(ByVal cardSerie As CardSerie) As List(Of Card)
        LoadCards = New List(Of Card)

        With NewCommand(Me.cn2, "ab_mc_carddetails", True)
            ' Only the Serie of the passed object is used. A Nothing argument fails here with a
            ' NullReferenceException, after the command has already been created.
            .Parameters("@serie").Value = cardSerie.Serie
            Using rs = .ExecuteReader()
                While rs.Read()
                    LoadCards.Add(New Card(rs))
                End While
            End Using
        End With
    End Function

    Public Shared Function Instance(cn As SqlConnection) As Cards
        Return New Cards(cn)
    End Function
End Class

''' <summary>
''' A series row as the list procedure returns it. CardCount and UsedCount are copied from columns
''' and never recomputed here.
''' </summary>
<Obfuscation(Exclude:=True)>
Public Class CardSerie
    Public Property ID As Integer
    Public Property Serie As String
    Public Property CardCount As Integer
    Public Property UsedCount As Integer

    Public Sub New()
    End Sub

    Public Sub New(rs As SqlDataReader)
        Me.ID = DataReader.GetInt32Value(rs, "ID")
        Me.Serie = DataReader.GetStringValue(rs, "Serie")
        Me.CardCount = DataReader.GetInt32Value(rs, "CardCount")
        Me.UsedCount = DataReader.GetInt32Value(rs, "UsedCount")
    End Sub
End Class

<Obfuscation(Exclude:=True)>
Public Class Card
    Public Property ID As Integer
    Public Property Serie As String
    Public Property FaceValue As Decimal
    Public Property BuildDate As Date
    Public Property ActivateDate As Date?
    Public Property UseDate As Date?
    Public Property AbonentID As Integer?
    Public Property Block As Boolean
    Public Property PinCode As String

    Public Sub New()
    End Sub

    ''' <summary>
    ''' FaceValue, BuildDate and Block turn a database null into 0, the default Date and False.
    ''' ActivateDate, UseDate and AbonentID keep a null as Nothing, so a card that was never
    ''' activated or used can be told apart.
    ''' </summary>
    Public Sub New(rs As SqlDataReader)
        ID = DataReader.GetInt32Value(rs, "ID")
        Serie = DataReader.GetStringValue(rs, "Serie")
        FaceValue = DataReader.GetNullableDecimal(rs, "FaceValue").GetValueOrDefault()
        BuildDate = DataReader.GetNullableDate(rs, "BuildDate").GetValueOrDefault()
        ActivateDate = DataReader.GetNullableDate(rs, "ActivateDate")
        UseDate = DataReader.GetNullableDate(rs, "UseDate")
        AbonentID = DataReader.GetNullableInt32(rs, "AbonentID")
        Block = DataReader.GetNullableBoolean(rs, "Block").GetValueOrDefault()
        PinCode = DataReader.GetStringValue(rs, "PinCode")
    End Sub
End Class
