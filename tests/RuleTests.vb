Imports System.IO
Imports App.Text
Imports Autodesk.AutoCAD.DatabaseServices
Imports Mode = DrawingLinks.ExternalReference.ReferenceMode
Imports Format = DrawingLinks.FilePathTool.RelativePathFormat

''' <summary>
''' The rules that scanning, the form and saving rest on. Paths are a temp folder plus Windows parts:
''' under MONO_IOMAP `\` is a separator and GetDirectoryName hands back the folder with `/`, so the temp
''' folder is written that way.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub FixPath2Relative_CountsTheFoldersClimbed()
        Dim root As String = NewFolder()
        Dim a As String = Path.Combine(root, "a")
        Dim base As String = Path.Combine(a, "y")
        Directory.CreateDirectory(base)

        ' From a\y, a\x\b.dwg is one folder up, which gives ..\x\b.dwg. Both formats give the same
        ' string here.
        Assert.Equal("..\x\b.dwg", FilePathTool.FixPath2Relative(a & "\x\b.dwg", base, Format.DotDotSlash))
        Assert.Equal("..\x\b.dwg", FilePathTool.FixPath2Relative(a & "\x\b.dwg", base, Format.Dot))
        ' From a\y, root is two folders up, so there are two ..\ parts.
        Assert.Equal("..\..\x\b.dwg", FilePathTool.FixPath2Relative(root & "\x\b.dwg", base, Format.DotDotSlash))
        Assert.Equal(".\c.dwg", FilePathTool.FixPath2Relative(base & "\c.dwg", base, Format.DotDotSlash))
        ' A drawing's own path as the base counts from its folder.
        Assert.Equal(".\c.dwg", FilePathTool.FixPath2Relative(base & "\c.dwg", Path.Combine(base, "plan.dwg"), Format.Dot))
        ' A sibling folder whose name starts with the folder's name is no part of it.
        Assert.Equal("..\y2\c.dwg", FilePathTool.FixPath2Relative(a & "\y2\c.dwg", a & "\y", Format.Dot))
        ' No common root, or already relative: unchanged.
        Assert.Equal("\\srv\share\b.dwg", FilePathTool.FixPath2Relative("\\srv\share\b.dwg", base, Format.DotDotSlash))
        ' An input that is already relative comes back as it is, whatever base is given.
        Assert.Equal("..\x\b.dwg", FilePathTool.FixPath2Relative("..\x\b.dwg", base, Format.Dot))
    End Sub

    <Fact>
    Public Sub FixRelativePath2Abs_And_FixPath2Abs_ResolveAgainstTheFolder()
        Dim root As String = NewFolder()
        Dim a As String = Path.Combine(root, "a")
        Dim base As String = Path.Combine(a, "y")
        Directory.CreateDirectory(base)
        Drawing(Path.Combine(a, "x", "b.dwg"), "AC1015")

        ' used is an output: whatever it holds before the call, it is overwritten with the format
        ' the relative path was written in.
        Dim used As Format = Format.Dot
        Assert.Equal(a & "\x\b.dwg", FilePathTool.FixRelativePath2Abs("..\x\b.dwg", base, used))
        Assert.Equal(Format.DotDotSlash, used)
        ' A leading .\ before ..\ resolves the same way as ..\ alone.
        Assert.Equal(a & "\x\b.dwg", FilePathTool.FixRelativePath2Abs(".\..\x\b.dwg", base))
        Assert.Equal(base & "\c.dwg", FilePathTool.FixRelativePath2Abs(".\c.dwg", base))
        ' A bare file name resolves inside the base folder, the same as .\c.dwg.
        Assert.Equal(base & "\c.dwg", FilePathTool.FixRelativePath2Abs("c.dwg", base))
        ' Resolving a relative path and making it relative again gives back the same string.
        Assert.Equal("..\x\b.dwg", FilePathTool.FixPath2Relative(FilePathTool.FixRelativePath2Abs("..\x\b.dwg", base), base, Format.DotDotSlash))

        Assert.Equal(a & "\x\b.dwg", FilePathTool.FixPath2Abs("..\x\b.dwg", base))
        ' A path elsewhere moves to the same tail in the folder's tree when that exists; else it stays.
        Dim other As String = NewFolder()
        ' other\q\x\b.dwg keeps its tail x\b.dwg, which exists under a (written above), so the
        ' path moves to a\x\b.dwg.
        Assert.Equal(a & "\x\b.dwg", FilePathTool.FixPath2Abs(other & "\q\x\b.dwg", a))
        ' No zz folder exists under a, so the path is left as it was.
        Assert.Equal(other & "\q\zz\b.dwg", FilePathTool.FixPath2Abs(other & "\q\zz\b.dwg", a))
    End Sub

    <Fact>
    Public Sub PathIsRelative_RootedIsAbsolute_AndARelativeXrefLoadsUnchanged()
        Dim root As String = NewFolder()
        Assert.False(FilePathTool.PathIsRelative(root))
        Assert.False(FilePathTool.PathIsRelative("\\srv\share\b.dwg"))
        ' "b", which has no extension, is not taken as relative, while "b.dwg" is.
        Assert.False(FilePathTool.PathIsRelative("b"))
        Assert.True(FilePathTool.PathIsRelative("..\xrefs\b.dwg"))
        Assert.True(FilePathTool.PathIsRelative("b.dwg"))

        Drawing(Path.Combine(root, "xrefs", "b.dwg"), "AC1015")
        Dim plan As String = Drawing(Path.Combine(root, "main", "plan.dwg"), "AC1015", "XREF 1A b ..\xrefs\b.dwg 0 0", "INSERT 1B 1A")
        ' _xrefRefs is keyed by the xref's handle.
        Dim xref As ExternalReference = New ReferenceManager(plan)._xrefRefs("1A")
        Assert.Equal("..\xrefs\b.dwg", xref.FullPath)
        ' Loading a relative xref keeps its stored path, and loading alone leaves nothing to
        ' update.
        Assert.False(xref.NeedsUpdate())
    End Sub

    <Fact>
    Public Sub ResolveDestinationPath_ClimbsOneFolderForEachParentToken()
        Dim root As String = NewFolder()
        Dim base As String = Path.Combine(root, "a", "b")
        Directory.CreateDirectory(base)
        ' Each ..\ climbs one folder from root\a\b, so two climbs land in root, which gives
        ' root\ab.
        Assert.Equal(root & "\ab", FileOperations.ResolveDestinationPath("..\..\ab", base))
    End Sub

    ''' <summary>Whether a reference of that kind (attached; loaded unless unloaded is set) needs an update after the change.</summary>
    Private Shared Function Needs(kind As Mode, change As Action(Of ExternalReference), Optional unloaded As Boolean = False) As Boolean
        ' "a.png" and "a" are the path and name that the changes below are compared with. The last
        ' argument sets whether the reference is already unloaded.
        Dim item As New ExternalReference("a.png", "a", False, False, "1", kind, Nothing, Format.Dot, True, True, unloaded)
        change(item)
        Return item.NeedsUpdate()
    End Function

    <Fact>
    Public Sub NeedsUpdate_CountsFlagsByKind()
        ' Kinds that have a load state. The three added in the loop below have none.
        Dim loadKinds As Mode() = {Mode.Xref, Mode.RasterImage, Mode.PdfUnderlay, Mode.DgnUnderlay, Mode.DwfUnderlay, Mode.OtherUnderlay}
        For Each kind As Mode In loadKinds.Concat({Mode.DataLink, Mode.ExtractionFile, Mode.ExtractionFolder})
            Dim loads As Boolean = loadKinds.Contains(kind)
            Dim xref As Boolean = kind = Mode.Xref
            Assert.False(Needs(kind, Sub(r)
                                     End Sub), kind.ToString())
            ' A pending erase needs an update for every kind.
            Assert.True(Needs(kind, Sub(r) r.ShouldErase = True), kind.ToString())
            Assert.Equal(loads, Needs(kind, Sub(r) r.ShouldReload = True))
            Assert.Equal(loads, Needs(kind, Sub(r) r.ShouldUnload = True))
            ' Unloading a reference that is already unloaded needs no update.
            Assert.False(Needs(kind, Sub(r) r.ShouldUnload = True, True), kind.ToString())
            ' Setting ShouldAttach to False, and binding in either way, only counts for xrefs.
            Assert.Equal(xref, Needs(kind, Sub(r) r.ShouldAttach = False))
            Assert.Equal(xref, Needs(kind, Sub(r) r.ShouldBind = True))
            Assert.Equal(xref, Needs(kind, Sub(r) r.ShouldBindInsert = True))
        Next
        ' Path and name: case does not count; an empty target falls back to the original.
        Assert.False(Needs(Mode.RasterImage, Sub(r) r.FullPath = "A.PNG"))
        Assert.True(Needs(Mode.RasterImage, Sub(r) r.FullPath = "b.png"))
        Assert.True(Needs(Mode.RasterImage, Sub(r) r.ReferenceName = "b"))
        ' When both the path and the name are empty, the originals are used, so nothing has
        ' changed.
        Assert.False(Needs(Mode.RasterImage, Sub(r)
                                                 r.FullPath = ""
                                                 r.ReferenceName = ""
                                             End Sub))
    End Sub

    <Fact>
    Public Sub GetVersionName_GroupsReleases_AndSplitsUnknownOnesByAge()
        Assert.Equal(TextResources.LoadText23(), ReferenceManager.GetVersionName(DwgVersion.AC1002))
        Assert.Equal(TextResources.LoadText30(), ReferenceManager.GetVersionName(DwgVersion.AC1015))
        Assert.Equal(TextResources.LoadText31(), ReferenceManager.GetVersionName(DwgVersion.AC1800a))
        Assert.Equal(TextResources.LoadText32(), ReferenceManager.GetVersionName(DwgVersion.AC2100a))
        Assert.Equal(TextResources.LoadText33(), ReferenceManager.GetVersionName(DwgVersion.AC1024))
        Assert.Equal(TextResources.LoadText34(), ReferenceManager.GetVersionName(DwgVersion.AC1027))
        Assert.Equal(TextResources.LoadText35(), ReferenceManager.GetVersionName(DwgVersion.AC1032))
        ' The undefined value 40 gets the same text as AC1032.
        Assert.Equal(TextResources.LoadText35(), ReferenceManager.GetVersionName(CType(40, DwgVersion)))
        ' The undefined value 25 and MC0To0 share one text, a different one.
        Assert.Equal(TextResources.LoadText36(), ReferenceManager.GetVersionName(CType(25, DwgVersion)))
        Assert.Equal(TextResources.LoadText36(), ReferenceManager.GetVersionName(DwgVersion.MC0To0))
    End Sub

End Class
