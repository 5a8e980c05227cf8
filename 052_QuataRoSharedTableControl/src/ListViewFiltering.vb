' Debounces text filtering of an ObjectListView. Each TimedFilter call replaces any pending
' Windows Forms timer stored in the list's Tag, and only a timer left untouched for one second
' reaches Timer_Tick. Timer_Tick then applies a TextMatchFilter and highlighting renderer. The
' list's Tag serves as the pending-timer slot, so it must hold either Nothing or such a Timer.
' FilterTimerArgs carries one call's list, text and comparison kind through the timer's own Tag.
Imports System.Windows.Forms
Imports BrightIdeasSoftware
Imports ObjectListView = BrightIdeasSoftware.ObjectListView

Public Class ListViewFiltering
    Public Shared Sub TimedFilter(ByVal olv As ObjectListView, ByVal txt As String)
        ' Defaults to case-insensitive matching under the current culture.
        TimedFilter(olv, txt, StringComparison.CurrentCultureIgnoreCase)
    End Sub

    ''' <summary>
    ''' Filtering only starts 1000ms after the user has stopped typing. Every new call
    ''' restarts the delay. The matching text is highlighted in the result.
    ''' </summary>
    ''' <remarks>Normally you will define the columns to include in the filtering</remarks>
    Public Shared Sub TimedFilter(ByVal olv As ObjectListView, ByVal txt As String, ByVal matchKind As StringComparison)

        ' Stopping and disposing the earlier keystroke's timer means its filter never runs, which
        ' is what restarts the one-second delay.
        If (Not olv.Tag Is Nothing) Then
            Dim oldTimer As Timer = CType(olv.Tag, Timer)
            oldTimer.Stop()
            oldTimer.Dispose()
        End If

        Dim timer As Timer = New Timer()
        timer.Interval = 1000
        timer.Tag = New FilterTimerArgs With {.OLV = olv, .matchKind = matchKind, .txt = txt}
        olv.Tag = timer
        AddHandler timer.Tick, AddressOf Timer_Tick
        timer.Start()
    End Sub

    Private Shared Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim timer As Timer = CType(sender, Timer)
            Dim args As FilterTimerArgs = CType(timer.Tag, FilterTimerArgs)
            timer.Stop()
            timer.Dispose()

            With args

                ' Clearing Tag marks the pending filter as consumed, so the next TimedFilter call
                ' finds no old timer to cancel.
                If IsNothing(.OLV.Tag) Then Exit Sub
                .OLV.Tag = Nothing

                Dim filter As TextMatchFilter = Nothing

                ' Null or empty text leaves filter as Nothing, which removes both filtering and
                ' highlighting below.
                If (Not String.IsNullOrEmpty(.txt)) Then filter = New TextMatchFilter(.OLV, .txt, .matchKind)

                If filter Is Nothing Then
                    .OLV.DefaultRenderer = Nothing
                Else
                    .OLV.DefaultRenderer = New HighlightTextRenderer(filter)
                End If

                ' Column 0 may carry its own highlight renderer; it gets the same filter so its
                ' highlights agree with the rows kept.
                Dim renderer As HighlightTextRenderer = TryCast(.OLV.GetColumn(0).Renderer, HighlightTextRenderer)
                If renderer IsNot Nothing Then renderer.Filter = filter

                Dim curSel = .OLV.SelectedObject
                Cursor.Current = Cursors.WaitCursor
                .OLV.ModelFilter = filter

                ' With no prior selection, the first surviving row is selected, e.g. 50 rows
                ' narrowed to 3 selects the first of those 3.
                If curSel Is Nothing AndAlso .OLV.Items.Count > 0 Then .OLV.SelectedIndex = 0
                Cursor.Current = Cursors.Default
            End With

        Catch
            'Nothing
        End Try
    End Sub
End Class

''' <summary>
''' Holds one TimedFilter call's arguments until its timer ticks.
''' </summary>
Friend Class FilterTimerArgs
    Public OLV As ObjectListView
    Public txt As String
    Public matchKind As StringComparison
End Class
