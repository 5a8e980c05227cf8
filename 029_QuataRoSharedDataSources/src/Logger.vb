''' <summary>
''' Inside QuataRo.Shared.* the name Logger means the QuataRo.Shared.Logger namespace; this class
''' lets the connectors call the global Logger by its short name (all members are inherited).
''' </summary>
Friend Class Logger
    Inherits Global.Logger
End Class
