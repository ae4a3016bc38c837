Namespace Global.PNMLUtilities

    ''' <summary>Called on a simulation's start or halt, or a reporter's change.</summary>
    Public Delegate Sub ObserverDelegate()

    ''' <summary>Asked, for example, whether a run's stop criterion is met.</summary>
    Public Delegate Function Predicate() As Boolean

End Namespace
