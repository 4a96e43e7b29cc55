' An enumerable ProcState collection whose Basic, Common and IncludingCommon views are themselves
' IProcStates; TryGet looks up a state by name and returns it through its ByRef argument.
Namespace ProcessState
Public Interface IProcStates
    Inherits IEnumerable(Of ProcState)

    ReadOnly Property Basic As IProcStates
    ReadOnly Property Common As IProcStates
    ReadOnly Property IncludingCommon As IProcStates

    Function TryGet(byProcStateName As String, ByRef procState As ProcState) As Boolean
End Interface
End Namespace
