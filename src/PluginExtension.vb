Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' The start class: the host calls Initialize when it loads the plug-in.
''' </summary>
Public Class PluginExtension
    Implements IExtensionApplication

    Public Sub Initialize() Implements IExtensionApplication.Initialize
        LoadSharedDlls.Patch(AppDomain.CurrentDomain, System.Reflection.Assembly.GetExecutingAssembly())
        LicenseManager.RunStartup()
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
    End Sub

End Class
