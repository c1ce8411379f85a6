Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Reflection
Imports App.Text
Imports Core = Autodesk.AutoCAD.ApplicationServices.Core
Imports Mode = DrawingLinks.ExternalReference.ReferenceMode

''' <summary>
''' Drives the plugin's commands through reflection: shared members of md_Commands are called with
''' CallShared, set with SetShared, and their results are read back from shared fields such as
''' dwgfiles, dwgfixinfo and lasttargetfolder. Each window that opens meanwhile goes to the handler
''' given to Answers, which clicks or closes it, so no dialog blocks the test. Drawings are written
''' as text descriptions by Drawing under a fresh folder from NewFolder, then picked with Pick or
''' scanned with Scan. The settings object and the shared fields of md_Commands live across tests,
''' so a test that changes them either sets them first itself or restores them in Finally.
''' </summary>
Public Class CommandTests

    ''' <summary>
    ''' The default settings instance is shared by every test and by the plugin, so a value written
    ''' here stays for later tests unless it is reset.
    ''' </summary>
    Private Shared ReadOnly Settings As Global.DrawingLinks.My.MySettings = Global.DrawingLinks.My.MySettings.Default

    ''' <summary>Runs SelectFiles: the options dialog gets options (then the button picked, Nothing for
    ''' Cancel); Mono's folder dialog gets OK, its file dialog the typed names and Open.</summary>
    Private Shared Function Pick(pickButton As Func(Of CopyOptionsForm, Button), Optional typed As String = Nothing,
                                 Optional options As Action(Of CopyOptionsForm) = Nothing) As ReadOnlyCollection(Of String)
        ' The handler sorts each window by its content: the options form, then any window with an
        ' Open button (the file dialog), then a window titled "Browse For Folder", then any other
        ' modal window.
        Using New Answers(
            Sub(f)
                Dim o As CopyOptionsForm = TryCast(f, CopyOptionsForm)
                If o IsNot Nothing Then
                    If options IsNot Nothing Then options(o)
                    Dim b As Button = pickButton(o)
                    ' A pickButton result of Nothing means Cancel, after which dwgfiles is read as
                    ' SelectFiles leaves it; the last Pick of the folder test expects Nothing.
                    If b Is Nothing Then Click(o, "Cancel") Else b.PerformClick()
                ElseIf FindControl(Of Button)(f, Function(b) b.Text = "Open") IsNot Nothing Then
                    ' Only a plain ComboBox with an editable drop-down gets the typed names, for
                    ' example two quoted paths separated by a space.
                    FindControl(Of ComboBox)(f, Function(c) c.GetType() Is GetType(ComboBox) AndAlso
                                                  c.DropDownStyle = ComboBoxStyle.DropDown).Text = typed
                    ' Clicked later, so that a message it may open is answered too.
                    f.BeginInvoke(Sub()
                                      Click(f, "Open")
                                      ' A DialogResult still at None means the dialog stayed open
                                      ' because the names were refused, and Cancel is clicked so
                                      ' the run cannot hang.
                                      If f.DialogResult = DialogResult.None Then Click(f, "Cancel") ' names refused
                                  End Sub)
                ElseIf f.Text = "Browse For Folder" Then
                    Click(f, "OK")
                ElseIf f.Modal Then
                    f.Close() ' an unexpected message, so that nothing hangs
                End If
            End Sub)
            ' SelectFiles returns nothing to the test; its picks are read from the shared dwgfiles
            ' field.
            CallShared(GetType(md_Commands), "SelectFiles")
        End Using
        Return CType(GetShared(GetType(md_Commands), "dwgfiles"), ReadOnlyCollection(Of String))
    End Function

    ''' <summary>Runs FixFiles on the files and returns dwgfixinfo.</summary>
    Private Shared Function Scan(ParamArray files As String()) As List(Of ReferenceManager)
        ' The files go in as a ReadOnlyCollection, the same type that Pick reads from dwgfiles;
        ' the results are read back from dwgfixinfo.
        CallShared(GetType(md_Commands), "FixFiles", New ReadOnlyCollection(Of String)(files))
        Return CType(GetShared(GetType(md_Commands), "dwgfixinfo"), List(Of ReferenceManager))
    End Function

    Private Shared Function Unix(file As String) As String
        ' Paths are compared with forward slashes, so "C:\x\a.dwg" and "C:/x/a.dwg" count as
        ' equal.
        Return file.Replace("\"c, "/"c)
    End Function

    <Fact>
    Public Sub SharedDlls_EarliestPlaceWinsAndSatelliteNamesAreSkipped()
        StartPlugin()
        Dim appFolder As String = Path.GetDirectoryName(GetType(LoadSharedDlls).Assembly.Location)
        ' Six characters of a new GUID make the assembly and folder names unique, so no earlier
        ' run or already loaded assembly can answer a load.
        Dim tag As String = Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim listed As String = NewFolder()
        Dim sub1 As String = "dl-" & tag
        Dim appData As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), sub1)
        Dim beside As String = Path.Combine(Path.GetDirectoryName(appFolder), TextResources.LoadText246())
        Dim own As String = Path.Combine(appFolder, TextResources.LoadText246())
        Dim extra As String = NewFolder()
        ' The list file holds a missing folder, listed, and a line built from a resource text and
        ' sub1; sub1 is random, so appData can only be found through that line.
        Dim listFile As String = Path.Combine(appFolder, TextResources.LoadText241())
        ' The places in the order searched; name i is put in place i and every later one.
        Dim places As String() = {listed, appData, beside, own, extra}
        ' Each name is "Dl" plus the tag plus "P" plus its index, giving the names P0 to P4.
        Dim names As String() = places.Select(Function(p, i) "Dl" & tag & "P" & i).ToArray()
        Dim made As New List(Of String)
        Try
            File.WriteAllLines(listFile, {Path.Combine(NewFolder(), "none"), listed, TextResources.LoadText244().ToUpper() & "\" & sub1})
            For i As Integer = 0 To places.Length - 1
                ' Name i is copied to place i and to every later place. Name 2, for example, lies
                ' in beside, own and extra, so loading it from beside shows that the earliest
                ' place wins.
                For j As Integer = i To places.Length - 1
                    MakeDll(places(j), names(i))
                    made.Add(Path.Combine(places(j), names(i) & ".dll"))
                Next
            Next
            ' Names ending in ".resources" or ".XmlSerializers" are put in both listed and extra,
            ' yet their loads must throw an IOException.
            For Each skipped As String In {".resources", ".XmlSerializers"}
                MakeDll(listed, "Dl" & tag & skipped)
                MakeDll(extra, "Dl" & tag & skipped)
            Next
            ' extra is the last place searched, so it is added only after every file is in place.
            LoadSharedDlls.ExtraFolders.Add(extra)

            For i As Integer = 0 To places.Length - 1
                Dim loaded As Assembly = Assembly.Load(names(i) & ", Version=0.0.0.0")
                Assert.Equal(Unix(Path.Combine(places(i), names(i) & ".dll")), Unix(loaded.Location))
            Next
            For Each skipped As String In {".resources", ".XmlSerializers"}
                Assert.ThrowsAny(Of IOException)(Function() Assembly.Load("Dl" & tag & skipped & ", Version=0.0.0.0"))
            Next
            ' A request by the simple name alone, without the separator, is found too.
            MakeDll(extra, "Dl" & tag & "Simple")
            Assert.Equal(Unix(Path.Combine(extra, "Dl" & tag & "Simple.dll")), Unix(Assembly.Load("Dl" & tag & "Simple").Location))
        Finally
            ' Cleanup deletes only the DLLs put in appFolder or beside, deletes appData as a
            ' whole, and removes own and beside only when they are empty.
            File.Delete(listFile)
            LoadSharedDlls.ExtraFolders.Remove(extra)
            For Each f As String In made.Where(Function(m) m.StartsWith(appFolder) OrElse m.StartsWith(beside))
                File.Delete(f)
            Next
            Directory.Delete(appData, True)
            For Each dir As String In {own, beside}
                If Not Directory.EnumerateFileSystemEntries(dir).Any() Then Directory.Delete(dir)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub Gate_NewerCadVersionGivesMessageAndLicenceStopsTheCommand()
        StartPlugin()
        Dim vars As Dictionary(Of String, Object) = Core.Application.SystemVariables
        ' The CAD version is kept and put back in Finally, because the other tests need the real
        ' value.
        Dim saved As Object = vars("ACADVER")
        Try
            ' Above 25.1, and a value whose first four characters are no number: the message, then stop.
            For Each version As String In {"25.5s", "V25.1"}
                vars("ACADVER") = version
                Using answers As New Answers(Sub(f) f.Close())
                    md_Commands.BatchFixRefs()
                    ' Closing every window, exactly one message must appear, with the text of
                    ' resource 148 and not the options form.
                    Assert.Equal(1, answers.Seen.Count)
                    Assert.IsNotType(Of CopyOptionsForm)(answers.Seen(0))
                    Assert.Equal(TextResources.LoadText148(), answers.Seen(0).Text)
                End Using
            Next
            ' 25.1 passes the version check; the licence stand-in refuses, so no dialog opens.
            vars("ACADVER") = "25.1s"
            Using answers As New Answers(Sub(f) f.Close())
                md_Commands.BatchFixRefs()
                ' No window at all may open, which shows the command stopped before the options
                ' form.
                Assert.Empty(answers.Seen)
            End Using
        Finally
            vars("ACADVER") = saved
        End Try
    End Sub

    <Fact>
    Public Sub Picking_OptionsAreSavedAndFolderWithSubfoldersFindsDrawings()
        Dim root As String = NewFolder()
        Dim expected As String() = {Drawing(Path.Combine(root, "a.dwg"), "AC1015"),
                                    Drawing(Path.Combine(root, "sub", "b.dwg"), "AC1015"),
                                    Drawing(Path.Combine(root, "sub", "deeper", "c.dwg"), "AC1015")}
        File.WriteAllText(Path.Combine(root, "notes.txt"), "")
        ' The folder dialog is answered with OK, so the remembered root is the folder that gets
        ' searched.
        SetShared(GetType(md_Commands), "lasttargetfolder", root)
        Settings.OpenDrawingIncludingXrefs = True
        Settings.RetainDate = False
        Dim shown As Boolean() = Nothing

        Dim found = Pick(Function(o) o.GetSelectSubFoldersButton(), options:=
            Sub(o)
                ' The check boxes are read as the form opens, to show they start from the
                ' settings, and are then flipped to show they are saved.
                shown = {o.GetXrefsCheckBox().Checked, o.GetKeepDateCheckBox().Checked}
                o.GetXrefsCheckBox().Checked = False
                o.GetKeepDateCheckBox().Checked = True
            End Sub)

        Assert.Equal({True, False}, shown)
        Assert.False(Settings.OpenDrawingIncludingXrefs)
        Assert.True(Settings.RetainDate)
        ' notes.txt must not appear. Both lists are sorted, so the order of the search does not
        ' matter.
        Assert.Equal(expected.OrderBy(Function(f) f), found.Select(AddressOf Unix).OrderBy(Function(f) f))
    End Sub

    <Fact>
    Public Sub Picking_FolderDrawingsDxeOpenFilesAndCancel()
        Dim root As String = NewFolder()
        ' c lies in a subfolder, so the plain folder pick below returns only a and b.
        Dim a As String = Drawing(Path.Combine(root, "a.dwg"), "AC1015")
        Dim b As String = Drawing(Path.Combine(root, "b.dwg"), "AC1015")
        Drawing(Path.Combine(root, "sub", "c.dwg"), "AC1015")
        Dim dxe As String = Path.Combine(root, "list.dxe")
        File.WriteAllText(dxe, "FILE" & vbTab & a)
        ' A remembered folder that is gone: the dialog starts at the active drawing's folder.
        SetShared(GetType(md_Commands), "lasttargetfolder", Path.Combine(root, "gone"))
        ' The open document makes the active drawing's folder root, the folder the dialog starts
        ' in once the remembered folder is gone.
        OpenDocument(a)

        Assert.Equal({a, b}, Pick(Function(o) o.GetSelectFolderButton()).Select(AddressOf Unix).OrderBy(Function(f) f))
        Assert.Equal(root, GetShared(GetType(md_Commands), "lasttargetfolder"))
        ' The typed names come back in the order typed, so this result is not sorted.
        Assert.Equal({a, b}, Pick(Function(o) o.GetSelectDrawingsButton(), """" & a & """ """ & b & """"))
        Assert.Equal({dxe}, Pick(Function(o) o.GetSelectDxesButton(), dxe))
        Dim open = Pick(Function(o) o.GetSelectAllOpenButton())
        Assert.Equal(Core.Application.DocumentManager.Select(Function(d) d.Name), open)
        Assert.Contains(a, open)
        Assert.Null(Pick(Function(o) Nothing))
    End Sub

    <Fact>
    Public Sub Scanning_DrawingGivesEachKindAndDxeGivesFoldersAndFiles()
        Dim root As String = NewFolder()
        Dim dwg As String = Drawing(Path.Combine(root, "plan.dwg"), "AC1015",
            "XREF 1A site xrefs\site.dwg 0 0", "INSERT 1B 1A", "IMAGE 20 logo logo.png 1", "REF 21 20",
            "PDF 22 sheet sheet.pdf 1", "DWF 23 model model.dwf 1", "DGN 24 map map.dgn 1",
            "DATALINK 30 Costs costs.xlsx!Sheet1!A1:B4 AcExcel 0", "TABLE 31 30")
        Dim dxe As String = Path.Combine(root, "set.dxe")
        File.WriteAllLines(dxe, {"FOLDER" & vbTab & root & "\xrefs", "FILE" & vbTab & dwg})

        Dim info As List(Of ReferenceManager) = Scan(dwg, dxe)

        Assert.Equal(2, info.Count)
        Dim plan As ReferenceManager = info(0)
        Assert.Null(plan._loadError)
        ' The dictionaries are joined in the order data links, xrefs, raster, underlays, which is
        ' why DataLink comes first though it is written last.
        Dim refs = {plan._dataLinkRefs, plan._xrefRefs, plan._rasterRefs, plan._underlayRefs}.SelectMany(Function(r) r.Values).ToArray()
        Assert.Equal(New Mode() {Mode.DataLink, Mode.Xref, Mode.RasterImage, Mode.PdfUnderlay, Mode.DwfUnderlay, Mode.DgnUnderlay},
                     refs.Select(Function(r) r.GetMode).ToArray())
        ' There are six references, one per definition line; the INSERT, REF and TABLE lines point
        ' at definitions and add none.
        Assert.Equal({"Costs", "site", "logo", "sheet", "model", "map"}, refs.Select(Function(r) r.OriginalName))
        Dim extraction As ReferenceManager = info(1)
        Assert.True(extraction.IsDxExtraction)
        ' The keys are the paths as written in the dxe, FOLDER first, then FILE.
        Assert.Equal({root & "\xrefs", dwg}, extraction._extractionRefs.Keys)
        Assert.Equal(New Mode() {Mode.ExtractionFolder, Mode.ExtractionFile}, extraction._extractionRefs.Values.Select(Function(r) r.GetMode).ToArray())
    End Sub

    <Fact>
    Public Sub Scanning_LockedFileAndReadOnlyDocumentGiveLoadError()
        Dim root As String = NewFolder()
        Dim locked As String = Drawing(Path.Combine(root, "locked.dwg"), "AC1015", "IMAGE 20 logo logo.png 1")
        Dim readOnlyDoc As String = Drawing(Path.Combine(root, "readonly.dwg"), "AC1015", "IMAGE 20 logo logo.png 1")
        Dim free As String = Drawing(Path.Combine(root, "free.dwg"), "AC1015", "IMAGE 20 logo logo.png 1")
        OpenDocument(readOnlyDoc, True)

        Dim info As List(Of ReferenceManager)
        ' The stream is open for writing and shares only reading while the scan runs, so the scan
        ' cannot open locked.dwg for writing.
        Using New FileStream(locked, FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
            info = Scan(locked, readOnlyDoc, free)
        End Using

        ' The locked file and the read-only document give the same load error and no references;
        ' free.dwg loads.
        Assert.Equal({TextResources.LoadText37(), TextResources.LoadText37(), Nothing}, info.Select(Function(m) m._loadError))
        Assert.Equal({0, 0, 1}, info.Select(Function(m) m.TotalReferenceCount()))
    End Sub

    <Fact>
    Public Sub Scanning_XrefsAreScannedInFurtherPassesOnlyWhenOn()
        Dim root As String = NewFolder()
        ' a -> b -> c (nested) -> back to a; d is referenced by a and c; gone is missing.
        Drawing(Path.Combine(root, "a.dwg"), "AC1015", "XREF 1A b .\xrefs\b.dwg 0 0", "XREF 1B d .\xrefs\d.dwg 0 0", "XREF 1C gone gone.dwg 0 0")
        Drawing(Path.Combine(root, "xrefs", "b.dwg"), "AC1015", "XREF 1A c ..\nested\c.dwg 0 0")
        Drawing(Path.Combine(root, "nested", "c.dwg"), "AC1015", "XREF 1A a ..\a.dwg 0 0", "XREF 1B d ..\xrefs\d.dwg 1 0")
        Drawing(Path.Combine(root, "xrefs", "d.dwg"), "AC1015")
        ' Given Windows-style, as the paths found in the xrefs are.
        Dim a As String = root & "\a.dwg"
        Try
            Settings.OpenDrawingIncludingXrefs = True
            ' The order follows the passes: a, then its xrefs b and d, then c found in b. The
            ' links back to a and d from c add no entries, and the missing gone.dwg gives none.
            Assert.Equal({"a.dwg", "xrefs/b.dwg", "xrefs/d.dwg", "nested/c.dwg"},
                         Scan(a).Select(Function(m) Unix(m._filePath).Substring(root.Length + 1)))
            Settings.OpenDrawingIncludingXrefs = False
            ' With the option off, only the given drawing is scanned.
            Assert.Equal({a}, Scan(a).Select(Function(m) m._filePath))
        Finally
            Settings.OpenDrawingIncludingXrefs = False
        End Try
    End Sub

    <Fact>
    Public Sub Scanning_CancelInProgressWindowStopsThePass()
        Dim root As String = NewFolder()
        Dim files As String() = {"a", "b", "c"}.Select(Function(n) Drawing(Path.Combine(root, n & ".dwg"), "AC1015", "XREF 1A x .\x.dwg 0 0")).ToArray()
        Drawing(Path.Combine(root, "x.dwg"), "AC1015")
        Settings.OpenDrawingIncludingXrefs = True
        Try
            Using New Answers(Sub(f) Click(f, "Cancel"))
                ' The answer is due at the first progress step: Cancel is clicked there, and the scan stops after
                ' that drawing, with no further pass for the xref it found.
                Threading.Thread.Sleep(200)
                ' Only the first drawing is listed: b, c and the x.dwg found by a's xref are never
                ' scanned.
                Assert.Equal({files(0)}, Scan(files).Select(Function(m) m._filePath))
            End Using
        Finally
            Settings.OpenDrawingIncludingXrefs = False
        End Try
    End Sub

End Class
