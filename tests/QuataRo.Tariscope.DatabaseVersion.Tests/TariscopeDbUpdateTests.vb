Imports System.Reflection
Imports QuataRo.Tariscope.DatabaseVersion

Public Class TariscopeDbUpdateTests

    <Fact>
    Public Sub LastVersionIsTheTargetOfTheLastEmbeddedScript()
        Dim update As New TariscopeDbUpdate()

        Assert.Equal("238", update.GetLastVersion())
    End Sub

    <Fact>
    Public Sub EmbeddedScriptsFormOneUnbrokenChainInOrder()
        Dim update As New TariscopeDbUpdate()
        Dim field = GetType(TariscopeDbUpdate).GetField("lstResources", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim steps = CType(field.GetValue(update), SortedList).Keys.Cast(Of String)().Select(Function(k) k.Split("_"c)).ToList()

        ' Start walks the sorted list once, so each step must start where the one before ended.
        Assert.Equal("001", steps.First()(1))
        For i = 1 To steps.Count - 1
            Assert.Equal(steps(i - 1)(2), steps(i)(1))
        Next
        Assert.Equal(237, steps.Count)
    End Sub
End Class
