''' <summary>
''' Pairs an ID with display text for either a restriction group or a restriction class item.
''' ClassItem is set only by the class item constructor, so it stays Nothing for views built from a
''' group.
''' </summary>
<Serializable>
    <System.Reflection.Obfuscation(Exclude:=True)> Public Class RestrictionClassView

        Public Property ID As Integer

        Public Property Description As String

        Public Property ClassItem As RestrictionClassItem = Nothing

        Public Sub New()
        End Sub

        Public Sub New(itm As RestrictionGroup)
            ID = itm.ID
            Description = itm.Name
        End Sub

        Public Sub New(itm As RestrictionClassItem)
            ID = itm.ID
            Description = itm.Description
            Me.ClassItem = itm
        End Sub

        Public Overrides Function ToString() As String
            Return Description
        End Function

    End Class
