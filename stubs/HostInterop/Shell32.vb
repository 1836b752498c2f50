' Stand-in for the shell automation library the add-in creates an object of when hosted by the
' mind-mapping host; the add-in calls none of its members.

Namespace Shell32

    Public Class Shell
    End Class

End Namespace
