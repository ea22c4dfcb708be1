' Stand-in for the licence check Mac2 that FileRoutines.GetInquiry calls, compiled into the bridge. No licence
' service can be had here, so it always refuses: it answers 3, the value the bridge treats as not licensed.
Public Module Mac2

    Public Function Status(ByVal version As String, ByVal flag As Boolean) As Integer
        Return 3
    End Function

End Module
