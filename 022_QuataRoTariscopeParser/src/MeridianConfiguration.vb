''' <summary>
''' Settings of the Meridian parser, stored as XML with the equipment.
''' </summary>
<Serializable()>
Public Class MeridianConfiguration
    Property SaveAllFields As Boolean
    Property SkipDRecords As Boolean
    ''' <summary>
    ''' A call that ends on a trunk side starting with "T" is taken as unanswered and its
    ''' duration as ring time.
    ''' </summary>
    Property AgressiveUnanswered As Boolean
End Class
