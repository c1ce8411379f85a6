' Stand-in for the CAD system's Autodesk.AutoCAD.Runtime namespace: command attribute and start interface.

Namespace Autodesk.AutoCAD.Runtime

    Public Enum CommandFlags
        Modal = 0
        Session = 1
    End Enum

    ''' <summary>Marks a Shared method as a command; the host runs it by its GlobalName.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly Property GlobalName As String

        ''' <summary>The group and the flags change nothing here.</summary>
        Public Sub New(group As String, globalName As String, flags As CommandFlags)
            Me.GlobalName = globalName
        End Sub
    End Class

    ''' <summary>The host creates every implementing class of a loaded plug-in and calls Initialize.</summary>
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

End Namespace
