Imports System.IO
Imports System.Reflection

Public Class StartTests

    <Fact>
    Public Sub Start_RegistersResolverInitialisesLicenceAndWritesStartupLine()
        ' A drawing is opened first so Initialize runs with a document open, as StartPlugin also
        ' does.
        OpenDocument(Drawing(Path.Combine(NewFolder(), "open.dwg"), "AC1015"))
        Dim output As String = CommandLine(Sub() Call New PluginExtension().Initialize())

        Assert.Contains("DrawingLinks", output)
        Assert.NotNull(LicenseManager.License)
        Dim extra As String = NewFolder()
        MakeDll(extra, "DlStartProbe")
        ' The folder is added after Initialize, so this load passes only if the resolver reads
        ' ExtraFolders at resolve time.
        LoadSharedDlls.ExtraFolders.Add(extra)
        Assert.Equal(Path.Combine(extra, "DlStartProbe.dll"), Assembly.Load("DlStartProbe, Version=0.0.0.0").Location)
    End Sub

End Class
