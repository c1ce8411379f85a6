Imports System.Reflection

''' <summary>
''' Folders added to ExtraFolders are searched only after every other location has failed.
''' </summary>
Public Class LoadSharedDlls
    Public Shared ExtraFolders As New List(Of String)()

    ''' <summary>
    ''' This will be called to add an event handler for AssemblyResolve
    ''' </summary>
    Public Shared Sub Patch(ByVal domain As AppDomain, ByVal exe_assembly As Assembly)
        DrawingLinks.AssemblyResolver.RegisterResolver(domain, exe_assembly)
    End Sub

End Class
