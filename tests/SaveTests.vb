Imports System.IO
Imports App.Text
Imports Core = Autodesk.AutoCAD.ApplicationServices.Core

''' <summary>OK writes and saves the changes; Open Drawing and Open Folder.</summary>
Public Class SaveTests

    ''' <summary>Message boxes closed while OK ran.</summary>
    Private _boxes As Integer

    ''' <summary>The form as the program builds it for these files (a .dxe by its own constructor).</summary>
    Private Shared Function Show(ParamArray files As String()) As DrawingPathsForm
        StartPlugin()
        ' A file ending in .dxe is loaded as a list by the two-argument constructor, and any other
        ' file as a drawing.
        Dim list As List(Of ReferenceManager) = files.Select(Function(f) If(f.EndsWith(".dxe"), New ReferenceManager(f, True), New ReferenceManager(f))).ToList()
        Dim form As New DrawingPathsForm
        form.LoadDrawings(list, False)
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(form)
        Return form
    End Function

    ''' <summary>Shows the form, stages the changes and clicks OK, closing every message box.</summary>
    Private Function Ok(stage As Action(Of DrawingPathsForm), ParamArray files As String()) As DrawingPathsForm
        ' The changes are staged before OK is pressed. The form is returned undisposed, so callers
        ' dispose it or wrap it in Using.
        Dim form As DrawingPathsForm = Show(files)
        stage(form)
        Using New Answers(Sub(f)
                              ' Only message boxes are closed and counted. Any other form shown
                              ' during OK is left alone.
                              If f.GetType().Name.Contains("MessageBox") Then
                                  _boxes += 1
                                  f.Close()
                              End If
                          End Sub)
            form.OkButton.PerformClick()
        End Using
        Return form
    End Function

    ''' <summary>The references grid's rows with their reference, in grid order.</summary>
    Private Shared Function Rows(form As DrawingPathsForm) As List(Of DataGridViewRow)
        ' The type test drops the filter row and any other row without a reference.
        Return form.DgvFilePaths.Rows.Cast(Of DataGridViewRow)().Where(Function(r) TypeOf r.Tag Is ExternalReference).ToList()
    End Function

    Private Shared Function Row(form As DrawingPathsForm, name As String) As DataGridViewRow
        Return Rows(form).First(Function(r) CType(r.Tag, ExternalReference).OriginalName = name)
    End Function

    ''' <summary>Sets the fixed path (and name) cells as the user would.</summary>
    Private Shared Sub Fix(form As DrawingPathsForm, name As String, newPath As String, Optional newName As String = Nothing)
        ' The value is set directly rather than through the cell editor that FormTests.Type uses.
        Row(form, name).Cells(form.ColFixedPath.Index).Value = newPath
        If newName IsNot Nothing Then Row(form, name).Cells(form.ColFixedName.Index).Value = newName
    End Sub

    Private Shared Function Ref(form As DrawingPathsForm, name As String) As ExternalReference
        Return CType(Row(form, name).Tag, ExternalReference)
    End Function

    Private Shared Function SaveStatus(form As DrawingPathsForm, index As Integer) As Object
        Return form.DgvDrawings.Rows(index).Cells(form.ColDwgSaveStatus.Index).Value
    End Function

    <Fact>
    Public Sub Ok_WritesPathsNamesLinksAndSavesClosedDrawings()
        Dim folder As String = NewFolder()
        ' LAYER 1C site|Walls is a dependent layer of the xref. It must follow the xref's rename,
        ' as the expected site2|Walls shows.
        Dim objects As String() = {"XREF 1A site xrefs\site.dwg 0 0", "INSERT 1B 1A", "LAYER 1C site|Walls",
            "IMAGE 2A logo img\logo.png 1", "REF 2B 2A", "PDF 3A sheet docs\sheet.pdf 1", "REF 3B 3A",
            "DATALINK 4A link data\book.xlsx!Sheet1!A1:B4 AcExcel 0", "TABLE 4B 4A"}
        Dim plan As String = Drawing(Path.Combine(folder, "plan.dwg"), "AC1015", objects)
        ' The xref is found: its own layers are not the host's dependent ones.
        Drawing(Path.Combine(folder, "xrefs", "site.dwg"), "AC1015", "LAYER 1C Walls")
        ' A drawing at a later version, used to check that saving keeps that version.
        Dim newer As String = Drawing(Path.Combine(folder, "newer.dwg"), "AC1027", "XREF 1A a a.dwg 0 0")

        Using form As DrawingPathsForm = Ok(Sub(f)
                                                Fix(f, "site", "new\site2.dwg", "site2")
                                                Fix(f, "logo", "new\logo.png")
                                                Fix(f, "sheet", "new\sheet.pdf")
                                                Fix(f, "link", "new\book.xlsx!Sheet1!A1:B4")
                                                Fix(f, "a", "b.dwg")
                                            End Sub, plan, newer)

            ' plan.dwg is written back at AC1021, with the new xref name and paths, the renamed
            ' dependent layer, and the data link's last field now 1.
            Assert.Equal({"AC1021", "XREF 1A site2 new\site2.dwg 0 0", "INSERT 1B 1A", "LAYER 1C site2|Walls",
                          "IMAGE 2A logo new\logo.png 1", "REF 2B 2A", "PDF 3A sheet new\sheet.pdf 1", "REF 3B 3A",
                          "DATALINK 4A link new\book.xlsx!Sheet1!A1:B4 AcExcel 1", "TABLE 4B 4A"}, Lines(plan))
            ' The .bak holds the drawing exactly as it was before, version included.
            Assert.Equal({"AC1015"}.Concat(objects).ToArray(), Lines(Path.ChangeExtension(plan, ".bak")))
            ' newer.dwg keeps AC1027.
            Assert.Equal({"AC1027", "XREF 1A a b.dwg 0 0"}, Lines(newer))
            ' After OK, the OK, Edit and To Relative buttons are all disabled.
            Assert.False(form.OkButton.Enabled OrElse form.EditButton.Enabled OrElse form.ToRelativeButton.Enabled)
            Assert.Equal(TextResources.LoadText48(), SaveStatus(form, 0))
            Assert.Equal(TextResources.LoadText48(), SaveStatus(form, 1))
        End Using
    End Sub

    <Fact>
    Public Sub Ok_WritesEveryAction()
        Dim folder As String = NewFolder()
        Drawing(Path.Combine(folder, "x6.dwg"), "AC1015")
        Drawing(Path.Combine(folder, "x7.dwg"), "AC1015")
        Dim file As String = Drawing(Path.Combine(folder, "acts.dwg"), "AC1015",
            "XREF 1A x1 .\x1.dwg 0 0", "INSERT 1B 1A", "XREF 2A x2 .\x2.dwg 0 0", "XREF 3A x3 .\x3.dwg 1 0",
            "XREF 4A x4 .\x4.dwg 0 0", "XREF 5A x5 .\x5.dwg 0 1", "XREF 6A x6 .\x6.dwg 0 0", "LAYER 6B x6|Doors",
            "XREF 7A x7 .\x7.dwg 0 0", "LAYER 7B x7|Roof", "IMAGE 8A img i.png 1", "REF 8B 8A", "DWF 9A und u.dwf 1", "REF 9B 9A",
            "DWF 9C und2 .\u2.dwf 1", "REF 9D 9C")

        ' The flags as frmEdit's Detach, Overlay, Attach, Unload, Reload, Bind and Bind insert set them.
        Using form As DrawingPathsForm = Ok(Sub(f)
                                                ' Sets the same flags the edit dialog's buttons set,
                                                ' so every kind of action is saved in a single OK.
                                                Ref(f, "x1").ShouldErase = True
                                                Ref(f, "x2").ShouldAttach = False
                                                Ref(f, "x3").ShouldAttach = True
                                                Ref(f, "x4").ShouldUnload = True
                                                Ref(f, "x5").ShouldReload = True
                                                Ref(f, "x6").ShouldBind = True
                                                Ref(f, "x7").ShouldBindInsert = True
                                                Ref(f, "img").ShouldErase = True
                                                Ref(f, "und").ShouldErase = True
                                                Ref(f, "und2").ShouldReload = True
                                            End Sub, file)
        End Using

        ' x1 disappears along with its INSERT. x2 and x3 swap their overlay flag, x4 is unloaded
        ' and x5 reloaded. The bound x6 becomes a block with its layer renamed, and x7 becomes a
        ' block with its layer stripped. img and und are erased along with their REF entries.
        Assert.Equal({"AC1021", "XREF 2A x2 .\x2.dwg 1 0", "XREF 3A x3 .\x3.dwg 0 0", "XREF 4A x4 .\x4.dwg 0 1",
                      "XREF 5A x5 .\x5.dwg 0 0", "BLOCK 6A x6", "LAYER 6B x6$0$Doors", "BLOCK 7A x7", "LAYER 7B Roof",
                      "DWF 9C und2 .\u2.dwf 1", "REF 9D 9C"}, Lines(file))
    End Sub

    <Fact>
    Public Sub Ok_KeepsTheDateWhenRetainDateIsSet()
        Dim file As String = Drawing(Path.Combine(NewFolder(), "dated.dwg"), "AC1015", "XREF 1A a a.dwg 0 0")
        Dim old As New DateTime(2001, 2, 3, 4, 5, 6)
        ' The file gets a fixed old time so the check below can tell it apart from the time of the
        ' save.
        IO.File.SetLastWriteTime(file, old)
        Dim settings = Global.DrawingLinks.My.MySettings.Default
        Dim previous As Boolean = settings.RetainDate
        settings.RetainDate = True
        Try
            Ok(Sub(f) Fix(f, "a", "b.dwg"), file).Dispose()
        Finally
            ' RetainDate lives in the shared settings, so it is restored even when OK throws.
            settings.RetainDate = previous
        End Try

        Assert.Equal("XREF 1A a b.dwg 0 0", Lines(file)(1))
        ' The contents changed, yet the file keeps its old write time.
        Assert.Equal(old, IO.File.GetLastWriteTime(file))
    End Sub

    <Fact>
    Public Sub Ok_ChangesAnOpenDrawingInMemoryOnly()
        Dim file As String = Drawing(Path.Combine(NewFolder(), "open.dwg"), "AC1015", "XREF 1A a a.dwg 0 0", "XREF 2A u u.dwg 0 0")
        ' With the drawing open in the host, OK has to change the open document rather than the
        ' file.
        OpenDocument(file)

        Using form As DrawingPathsForm = Ok(Sub(f)
                                                Fix(f, "a", "b.dwg")
                                                Ref(f, "u").ShouldUnload = True
                                            End Sub, file)
            Assert.Equal(TextResources.LoadText46(), SaveStatus(form, 0))
        End Using

        ' The file on disk is not rewritten, and no .bak is made.
        Assert.Equal({"AC1015", "XREF 1A a a.dwg 0 0", "XREF 2A u u.dwg 0 0"}, Lines(file))
        Assert.False(IO.File.Exists(Path.ChangeExtension(file, ".bak")))
        ' A new scan already sees b.dwg, although the file on disk still holds a.dwg, so the scan
        ' reads the open document.
        Dim loaded As ReferenceManager = New ReferenceManager(file)
        Assert.Equal("b.dwg", loaded._xrefRefs("1A").OriginalPath)
        Assert.True(loaded._xrefRefs("2A").IsUnloaded) ' the unloaded xref is not reloaded
    End Sub

    <Fact>
    Public Sub Ok_WritesTheChangedPathsOfADxeFile()
        Dim folder As String = NewFolder()
        Dim file As String = Path.Combine(folder, "set.dxe")
        ' One FOLDER entry and one FILE entry, tab-separated. Their rows are named "old", the
        ' folder's last part, and "a.dwg", the file name with its extension.
        IO.File.WriteAllLines(file, {"FOLDER" & vbTab & folder & "\old", "FILE" & vbTab & folder & "\old\a.dwg"})

        Using form As DrawingPathsForm = Ok(Sub(f)
                                                Fix(f, "old", folder & "\new")
                                                Fix(f, "a.dwg", folder & "\new\b.dwg")
                                            End Sub, file)
            Assert.Equal(TextResources.LoadText48(), SaveStatus(form, 0))
        End Using

        Assert.Equal({"FOLDER " & folder & "\new", "FILE " & folder & "\new\b.dwg"}, Lines(file))
    End Sub

    <Fact>
    Public Sub Ok_Unlicensed_StopsAfterTenDrawingsWithAMessage()
        ' Prompts are turned on, so the limit's message is shown and counted by Ok.
        md_Commands.SkipPrompts = False
        Dim folder As String = NewFolder()
        ' Eleven drawings, one more than the ten that get written.
        Dim files As String() = Enumerable.Range(0, 11).Select(Function(i) Drawing(Path.Combine(folder, $"d{i}.dwg"), "AC1015", "XREF 1A a a.dwg 0 0")).ToArray()

        Ok(Sub(f)
               For Each r As DataGridViewRow In Rows(f)
                   r.Cells(f.ColFixedPath.Index).Value = "b.dwg"
               Next
           End Sub, files).Dispose()

        ' Exactly one message box is shown. The first ten drawings are written and the eleventh is
        ' left as it was.
        Assert.Equal(1, _boxes)
        For i As Integer = 0 To 9
            Assert.Equal("XREF 1A a b.dwg 0 0", Lines(files(i))(1))
        Next
        Assert.Equal("XREF 1A a a.dwg 0 0", Lines(files(10))(1))
    End Sub

    <Fact>
    Public Sub Ok_LeavesARowHiddenByTheFilterAsItWas()
        Dim file As String = Drawing(Path.Combine(NewFolder(), "hid.dwg"), "AC1015", "XREF 1A a a.dwg 0 0", "XREF 2A b b.dwg 0 0")

        Ok(Sub(f)
               Fix(f, "a", "moved\a.dwg")
               ' The row hidden after it was fixed is skipped when saving, while b, which stays
               ' visible, is written.
               Row(f, "a").Visible = False
               Fix(f, "b", "c.dwg")
           End Sub, file).Dispose()

        Assert.Equal({"AC1021", "XREF 1A a a.dwg 0 0", "XREF 2A b c.dwg 0 0"}, Lines(file))
    End Sub

    Private Shared Sub Select0(grid As DataGridView, index As Integer)
        ' Making the first cell of a row current is enough for the drawing buttons to act on that
        ' row.
        grid.CurrentCell = grid.Rows(index).Cells(0)
    End Sub

    <Fact>
    Public Sub OpenDrawing_OpensAClosedDrawingAndActivatesAnOpenOne()
        Dim folder As String = NewFolder()
        Dim closed As String = Drawing(Path.Combine(folder, "closed.dwg"), "AC1015")
        Dim open As String = Drawing(Path.Combine(folder, "open.dwg"), "AC1015")
        Dim openDoc = OpenDocument(open)
        ' A second drawing is opened last, so open.dwg is not the active document when the form
        ' starts.
        OpenDocument(Drawing(Path.Combine(folder, "other.dwg"), "AC1015"))
        Dim docs = Core.Application.DocumentManager

        Using form As DrawingPathsForm = Show(closed, open)
            Select0(form.DgvDrawings, 0)
            form.OpenDrawingButton.PerformClick()
            ' A drawing that was closed is opened and becomes the active document.
            Assert.Equal(closed, docs.MdiActiveDocument.Name)
            Assert.Contains(docs.MdiActiveDocument, docs)

            Select0(form.DgvDrawings, 1)
            form.OpenDrawingButton.PerformClick()
            ' A drawing already open is activated rather than opened a second time.
            Assert.Same(openDoc, docs.MdiActiveDocument)
            Assert.Single(docs.Where(Function(d) d.Name = open))
        End Using
    End Sub

    <Fact>
    Public Sub OpenFolder_AndADxeRow_StartTheExplorerSelectingThePath()
        Dim folder As String = NewFolder()
        Dim dwg As String = Drawing(Path.Combine(folder, "plan.dwg"), "AC1015")
        Dim dxe As String = Path.Combine(folder, "set.dxe")
        IO.File.WriteAllText(dxe, "")
        Dim bin As String = NewFolder()
        Dim output As String = Path.Combine(bin, "out.txt")
        ' A shell script named explorer.exe writes its arguments to a .tmp file and then renames
        ' it, so the reader never sees a half-written file.
        IO.File.WriteAllText(Path.Combine(bin, "explorer.exe"), $"#!/bin/sh{vbLf}echo ""$@"" > ""{output}.tmp""; mv ""{output}.tmp"" ""{output}""{vbLf}")
        Process.Start("chmod", "+x " & Path.Combine(bin, "explorer.exe")).WaitForExit()
        Dim previous As String = Environment.GetEnvironmentVariable("PATH")
        ' Putting bin first on PATH makes the form's explorer.exe call start this script.
        Environment.SetEnvironmentVariable("PATH", bin & Path.PathSeparator & previous)
        Try
            Using form As DrawingPathsForm = Show(dwg, dxe)
                Select0(form.DgvDrawings, 0)
                form.OpenFolderButton.PerformClick()
                Assert.Equal("/select," & dwg, Explorer(output))

                Select0(form.DgvDrawings, 1)
                ' On a .dxe row, Open Drawing shows the file in the explorer instead of opening
                ' it.
                form.OpenDrawingButton.PerformClick()
                Assert.Equal("/select," & dxe, Explorer(output))
            End Using
        Finally
            ' The previous PATH is restored even when an assert fails.
            Environment.SetEnvironmentVariable("PATH", previous)
        End Try
    End Sub

    ''' <summary>What the fake explorer was given (it drops its quotes), once it has written it.</summary>
    Private Shared Function Explorer(output As String) As String
        ' Waits up to 200 times 50 ms, that is 10 seconds, for the output. If it never appears,
        ' ReadAllText throws.
        For i As Integer = 1 To 200
            If IO.File.Exists(output) Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Dim text As String = IO.File.ReadAllText(output).Trim()
        ' The output is deleted so that the next call waits for fresh output.
        IO.File.Delete(output)
        Return text
    End Function

End Class
