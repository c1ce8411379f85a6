' Stand-in for the maker's Toolbox library: Commons1 and Commons2 activation.
' The stand-in's helpers need no activation, so Activate accepts the key and does nothing.

Namespace Toolbox

    Public Class Commons1
        Public Shared Sub Activate(ByVal key As String)
        End Sub
    End Class

    Public Class Commons2
        Public Shared Sub Activate(ByVal key As String)
        End Sub
    End Class

End Namespace
