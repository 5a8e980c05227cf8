' Stores up to a fixed number of key/value pairs and drops the earliest-inserted key when full.
' The queue records insertion order, and the default capacity is 500.
Imports System.Collections.Generic

Public Class DictionaryCache(Of TKey, TValue)
    Private ReadOnly _cache As Dictionary(Of TKey, TValue)
    Private ReadOnly _keys As Queue(Of TKey)
    Private _capacity As Integer

    Public Sub New()
        Me.New(500)
    End Sub

    Public Sub New(ByVal maxCapacity As Integer)
        _cache = New Dictionary(Of TKey, TValue)(maxCapacity)
        _keys = New Queue(Of TKey)(maxCapacity)
        _capacity = maxCapacity
    End Sub

    Public Sub Add(ByVal key As TKey, ByVal value As TValue)
        ' Eviction runs before the key check. So with capacity 2 holding A and B, Add(A) evicts A
        ' and then re-adds it at the back of the queue.
        If _cache.Count >= _capacity Then
            _cache.Remove(_keys.Dequeue())
        End If
        If Not _cache.ContainsKey(key) Then
            _cache.Add(key, value)
            _keys.Enqueue(key)
        End If
    End Sub

    Public Sub AddOrRewrite(ByVal key As TKey, ByVal value As TValue)
        If _cache.Count >= _capacity Then
            _cache.Remove(_keys.Dequeue())
        End If
        If _cache.ContainsKey(key) Then
            ' A rewrite keeps the key's original queue position, so its age for eviction does not
            ' change.
            _cache(key) = value
        Else
            _cache.Add(key, value)
            _keys.Enqueue(key)
        End If
    End Sub

    Default Public ReadOnly Property Item(ByVal key As TKey) As TValue
        Get
            Dim value As TValue
            ' A missing key yields the type's default (Nothing or 0), which looks the same as a
            ' stored default.
            _cache.TryGetValue(key, value)
            Return value
        End Get
    End Property
End Class
