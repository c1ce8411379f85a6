Imports System.Drawing
Imports System.IO
Imports App.Text
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>The results form (DrawingPathsForm) with its edit dialog, built as md_Commands.Showdone does.</summary>
Public Class FormTests

    Private Shared ReadOnly Settings As Global.DrawingLinks.My.MySettings = Global.DrawingLinks.My.MySettings.Default

    ''' <summary>root/main/a.dwg with xrefs: site (attached, used, found), gone (overlay, used, missing),
    ''' spare (attached, unloaded, inserted by nothing) and abs (absolute path, found); root/xrefs/b.dwg.</summary>
    Private Shared Function Main(ByRef root As String) As ReferenceManager
        ' The folder comes back through the ByRef parameter so each test can build further paths
        ' beside the scanned drawing, such as a file it creates later or the absolute path it
        ' expects.
        root = NewFolder()
        ' b.dwg is written before a.dwg is scanned so that site, spare and abs resolve to an
        ' existing file, while missing.dwg is never written and gone stays unresolved.
        Drawing(Path.Combine(root, "xrefs", "b.dwg"), "AC1015")
        ' Each XREF entry gives a handle, a name, a path and two flags; by the save test the first
        ' flag is overlay and the second unloaded. Each INSERT points at an xref handle, so spare,
        ' which has none, is the only unused one. abs is built from root and so is absolute.
        Return New ReferenceManager(Drawing(Path.Combine(root, "main", "a.dwg"), "AC1015",
            "XREF 1A site ..\xrefs\b.dwg 0 0", "INSERT 2A 1A",
            "XREF 1B gone ..\xrefs\missing.dwg 1 0", "INSERT 2B 1B",
            "XREF 1C spare ..\xrefs\b.dwg 0 1",
            "XREF 1D abs " & root & "\xrefs\b.dwg 0 0", "INSERT 2D 1D"))
    End Function

    ''' <summary>
    ''' StartPlugin runs before the form is created, and the drawings are loaded before the form is
    ''' shown modelessly; the second tab is then selected so the references grid is the visible one.
    ''' </summary>
    Private Shared Function Show(ParamArray drawings As ReferenceManager()) As DrawingPathsForm
        StartPlugin()
        Dim form As New DrawingPathsForm
        form.LoadDrawings(drawings.ToList(), False)
        Acad.ShowModelessDialog(form)
        form.TabControl.SelectedIndex = 1
        Return form
    End Function

    ''' <summary>The references row whose original name is name.</summary>
    Private Shared Function Row(form As DrawingPathsForm, name As String) As DataGridViewRow
        ' Rows without a Tag, such as the filter row at the top, are skipped. First throws when no
        ' row matches, which fails the calling test.
        Return form.DgvFilePaths.Rows.Cast(Of DataGridViewRow)().First(
            Function(r) r.Tag IsNot Nothing AndAlso CType(r.Tag, ExternalReference).OriginalName = name)
    End Function

    Private Shared Function Sheet(form As DrawingPathsForm) As Toolbox.datagridSpreadsheet
        ' The spreadsheet helper is read from the form's objSpreadSheet field by name, so the
        ' tests can compare styles and rows against what it holds.
        Return CType(GetField(form, "objSpreadSheet"), Toolbox.datagridSpreadsheet)
    End Function

    ''' <summary>True when the cell's back colour is neither the normal nor the locked one.</summary>
    Private Shared Function Lit(form As DrawingPathsForm, cell As DataGridViewCell) As Boolean
        ' Empty means the cell has no colour of its own, and locked cells take cellstyleLocked, so
        ' any other colour counts as the highlight given to changed values.
        Return cell.Style.BackColor <> Color.Empty AndAlso cell.Style.BackColor <> Sheet(form).cellstyleLocked.BackColor
    End Function

    ''' <summary>Edits the cell as a user does.</summary>
    Private Shared Sub Type(cell As DataGridViewCell, text As String)
        Dim grid As DataGridView = cell.DataGridView
        grid.CurrentCell = cell
        ' BeginEdit(True) returns False for a read-only cell, so the assert fails loudly instead
        ' of the text being silently dropped.
        Assert.True(grid.BeginEdit(True))
        ' The text goes through the editing control and EndEdit commits it, so the form reacts as
        ' it does to a typed value. SaveTests.Fix sets Value directly instead.
        grid.EditingControl.Text = text
        grid.EndEdit()
    End Sub

    Private Shared Sub SelectRows(form As DrawingPathsForm, rows As DataGridViewRow())
        ' The earlier selection is cleared first, so that only the given rows take part. Each row
        ' is selected through its fixed-name cell alone, which is enough for the buttons to act on
        ' it.
        form.DgvFilePaths.ClearSelection()
        For Each r As DataGridViewRow In rows
            r.Cells(form.ColFixedName.Index).Selected = True
        Next
    End Sub

    ''' <summary>Clicks button with the rows selected; frmEdit is answered by answer (which returns the
    ''' button to click; without answer it is closed and reported as its name), every other modal form
    ''' by OK. Returns the texts of those other forms (Mono's message box keeps its text in msgbox_text).</summary>
    Private Shared Function Press(form As DrawingPathsForm, button As Button, answer As Func(Of frmEdit, Button),
                                  ParamArray rows As DataGridViewRow()) As List(Of String)
        ' Collects the text of every message box answered while the button's click runs, in the
        ' order they appear.
        Dim messages As New List(Of String)
        SelectRows(form, rows)
        ' The handler is called for each form shown while this block is open, so every modal form
        ' opened by the click below is answered from inside it.
        Using New Answers(
            Sub(f)
                ' Modeless forms, the results form among them, are left alone.
                If Not f.Modal Then Return
                Dim e As frmEdit = TryCast(f, frmEdit)
                If e Is Nothing Then
                    ' When the box has no msgbox_text field, its window text is recorded instead.
                    Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    messages.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                    Click(f, "OK")
                ElseIf answer Is Nothing Then
                    ' Without an answer the dialog's name is recorded, so a caller can tell that
                    ' the edit dialog appeared rather than a message.
                    messages.Add(e.Name)
                    e.CloseButton.PerformClick()
                Else
                    answer(e).PerformClick()
                End If
            End Sub)
            ' The click runs inside the Using block so that modal forms it opens are answered. The
            ' list is only returned after the block ends.
            button.PerformClick()
        End Using
        Return messages
    End Function

    Private Shared Function Edit(form As DrawingPathsForm, answer As Func(Of frmEdit, Button), ParamArray rows As DataGridViewRow()) As List(Of String)
        Return Press(form, form.EditButton, answer, rows)
    End Function

    ''' <summary>Checks the two radio buttons and gives back the button.</summary>
    Private Shared Function Choose(source As RadioButton, target As RadioButton, button As Button) As Button
        ' The two radios belong to separate choices, source and target, so both stay checked; the
        ' edit test confirms this on a second dialog. The button is handed back for the answer
        ' function to click.
        source.Checked = True
        target.Checked = True
        Return button
    End Function

    ''' <summary>The pending flags: Erase, Unload, Reload, Bind, bind Insert (ShouldBindInsert), Attach (ShouldAttach).</summary>
    Private Shared Function Flags(row As DataGridViewRow) As String
        ' Letters come in a fixed order, E U R B I A. For example, "EA" means erase is pending
        ' while ShouldAttach is still true, and "" means nothing is pending and the reference is
        ' not attached.
        Dim x As ExternalReference = CType(row.Tag, ExternalReference)
        Return If(x.ShouldErase, "E", "") & If(x.ShouldUnload, "U", "") & If(x.ShouldReload, "R", "") &
               If(x.ShouldBind, "B", "") & If(x.ShouldBindInsert, "I", "") & If(x.ShouldAttach, "A", "")
    End Function

    <Fact>
    Public Sub Load_FillsDrawingsAndReferencesWithStatusesFilterRowAndLockedCells()
        Dim root As String = Nothing
        Dim a As ReferenceManager = Main(root)
        ' A drawing saved at another version and holding no references, so it adds a drawings row
        ' but no reference rows.
        Dim empty As New ReferenceManager(Drawing(Path.Combine(root, "main", "empty.dwg"), "AC1027"))
        ' Plain text in a .dwg file, so opening it fails and the drawings grid reports an error
        ' status for it.
        File.WriteAllText(Path.Combine(root, "main", "bad.dwg"), "not a drawing")
        Dim bad As New ReferenceManager(Path.Combine(root, "main", "bad.dwg"))
        Dim form As DrawingPathsForm = Show(a, empty, bad)
        Try
            Dim d As DataGridViewRowCollection = form.DgvDrawings.Rows
            ' One drawings row for each manager, in the order they were passed.
            Assert.Equal(3, d.Count)
            Assert.Equal(a._filePath, d(0).Cells(form.ColDrawings.Index).Value)
            Assert.Equal(TextResources.LoadText151(), d(0).Cells(form.ColDwgOpenStatus.Index).Value)
            ' The save status stays empty until OK is pressed.
            Assert.Null(d(0).Cells(form.ColDwgSaveStatus.Index).Value)
            Assert.Equal(ReferenceManager.GetVersionName(Autodesk.AutoCAD.DatabaseServices.DwgVersion.AC1015), d(0).Cells(form.ColDwgVer.Index).Value)
            Assert.Equal(TextResources.LoadText150(), d(1).Cells(form.ColDwgOpenStatus.Index).Value)
            Assert.Equal(TextResources.LoadText34(), d(1).Cells(form.ColDwgVer.Index).Value)
            ' Only the prefix of the failed drawing's status is compared.
            Assert.StartsWith(TextResources.LoadText149(), CStr(d(2).Cells(form.ColDwgOpenStatus.Index).Value))

            Dim grid As DataGridView = form.DgvFilePaths
            Dim filter As DataGridViewRow = Sheet(form).filterrow
            Assert.Same(grid.Rows(0), filter)
            Assert.Null(filter.Tag)
            ' Five rows: the filter row plus site, gone, spare and abs from a.dwg. The empty and
            ' the unreadable drawing add none.
            Assert.Equal(5, grid.Rows.Count)
            ' Returns every cell of the named row as a string, in column order.
            Dim cells = Function(name As String) Row(form, name).Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.Value)).ToArray()
            ' The fixed path and name columns start out equal to the saved path and the reference
            ' name.
            Assert.Equal({"a.dwg", TextResources.LoadText1(), "site", "..\xrefs\b.dwg", "..\xrefs\b.dwg", "site",
                          TextResources.LoadText166(), TextResources.LoadText153()}, cells("site"))
            ' The parent column shows only the file name, and the full path is kept in the
            ' tooltip.
            Assert.Equal(a._filePath, Row(form, "site").Cells(form.ColParentDrawings.Index).ToolTipText)
            ' Skip(6) leaves only the status and attach columns. The missing, overlaid reference
            ' gets an extra status text and the overlay text.
            Assert.Equal({TextResources.LoadText166() & TextResources.LoadText169(), TextResources.LoadText154()}, cells("gone").Skip(6))
            Assert.Equal({TextResources.LoadText165() & TextResources.LoadText167(), TextResources.LoadText153() & TextResources.LoadText155()},
                         cells("spare").Skip(6))
            ' The unresolved reference's status is drawn in red.
            Assert.Equal(Color.Red, Row(form, "gone").Cells(form.ColStatus.Index).Style.ForeColor)

            Dim site As DataGridViewRow = Row(form, "site")
            ' Locked cells share the spreadsheet's locked style object and are read-only. The
            ' fixed path stays editable and is not highlighted at load.
            Assert.Same(Sheet(form).cellstyleLocked, site.Cells(form.ColExistingPath.Index).Style)
            Assert.True(site.Cells(form.ColExistingPath.Index).ReadOnly)
            Assert.False(site.Cells(form.ColFixedPath.Index).ReadOnly)
            Assert.False(Lit(form, site.Cells(form.ColFixedPath.Index)))
            Assert.Same(Sheet(form).cellstyleLocked, form.DgvDrawings.DefaultCellStyle)
            Assert.True(grid.RowHeadersVisible)
            ' _zebra is read through GetField.
            Assert.True(CBool(GetField(Sheet(form), "_zebra")))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub UserEdit_RechecksEveryRowAndHighlightsChanges()
        Dim root As String = Nothing
        Dim form As DrawingPathsForm = Show(Main(root))
        Try
            Dim site As DataGridViewRow = Row(form, "site")
            Dim path As DataGridViewCell = site.Cells(form.ColFixedPath.Index)
            Dim status As DataGridViewCell = site.Cells(form.ColStatus.Index)
            Dim normal As Color = path.Style.BackColor

            ' missing.dwg is written before the edit so that the recheck triggered by editing site
            ' has to reach gone, a row that was not edited, to change its status.
            Drawing(IO.Path.Combine(root, "xrefs", "missing.dwg"), "AC1015") ' gone's file appears
            ' A path to a file that does not exist is highlighted and gives site a different
            ' status.
            Type(path, "..\xrefs\nothere.dwg")
            Assert.NotEqual(normal, path.Style.BackColor)
            Assert.Equal(TextResources.LoadText168(), status.Value)
            Assert.Equal(TextResources.LoadText166(), Row(form, "gone").Cells(form.ColStatus.Index).Value)

            ' Typing the saved path back removes the highlight, so highlighting compares with the
            ' saved value rather than marking any edit.
            Type(path, "..\xrefs\b.dwg")
            Assert.Equal(normal, path.Style.BackColor)
            Assert.Equal(TextResources.LoadText166(), status.Value)

            ' Renaming highlights the name cell and empties the status text.
            Type(site.Cells(form.ColFixedName.Index), "house")
            Assert.True(Lit(form, site.Cells(form.ColFixedName.Index)))
            Assert.Equal("", status.Value)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EditDialog_FindAndReplaceOnSelectedRowsAndRemembersInputs()
        Dim root As String = Nothing
        Dim form As DrawingPathsForm = Show(Main(root))
        Try
            ' Replaces "xrefs" with "new" in the selected rows only. Spare is not selected and
            ' keeps its path.
            Edit(form, Function(e)
                           e.FindTextBox.Text = "xrefs"
                           e.ReplaceTextBox.Text = "new"
                           Return Choose(e.SavedPathRadio, e.RenameRadio, e.FindAndReplaceButton)
                       End Function, Row(form, "site"), Row(form, "gone"))
            Assert.Equal("..\new\b.dwg", Row(form, "site").Cells(form.ColFixedPath.Index).Value)
            Assert.Equal("..\new\missing.dwg", Row(form, "gone").Cells(form.ColFixedPath.Index).Value)
            Assert.Equal("..\xrefs\b.dwg", Row(form, "spare").Cells(form.ColFixedPath.Index).Value)
            Assert.True(Lit(form, Row(form, "site").Cells(form.ColFixedPath.Index)))
            ' The find text, the replace text and both radio choices are stored in the shared
            ' settings. The choices are kept as the column numbers shown.
            Assert.Equal({"xrefs", "new", "2", "1"}, {Settings.EditFind, Settings.EditReplace, CStr(Settings.EditFromCol), CStr(Settings.EditToCol)})

            ' A newly created dialog restores the remembered inputs when it is shown.
            Using again As New frmEdit
                again.Show()
                Assert.Equal("xrefs", again.FindTextBox.Text)
                Assert.Equal("new", again.ReplaceTextBox.Text)
                Assert.True(again.SavedPathRadio.Checked)
                Assert.True(again.RenameRadio.Checked)
            End Using

            ' With nothing selected, the only thing recorded is a message. If the edit dialog had
            ' opened, its name would also be in the list.
            Assert.Equal({TextResources.LoadText184()}, Edit(form, Nothing))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EditDialog_ActionsSetFlagsAndMarkTheAttachCell()
        Dim root As String = Nothing
        Dim form As DrawingPathsForm = Show(Main(root))
        Try
            Dim site As DataGridViewRow = Row(form, "site")
            Dim gone As DataGridViewRow = Row(form, "gone")
            Dim attach = Function(r As DataGridViewRow) CStr(r.Cells(form.ColAttach.Index).Value)
            Dim marked = Function(r As DataGridViewRow) Lit(form, r.Cells(form.ColAttach.Index))
            ' The attach text of an attached reference as loaded. The other attach texts below are
            ' built by appending to it.
            Dim attached As String = TextResources.LoadText153()

            ' Detach sets erase and changes the attach text, and the cell is highlighted because
            ' it differs from the loaded one.
            Edit(form, Function(e) e.DetachButton, site)
            Assert.Equal("EA", Flags(site))
            Assert.Equal(TextResources.LoadText171(), attach(site))
            Assert.True(marked(site))

            ' Overlay clears the pending erase and attach on site. Gone is already an overlay, so
            ' its text is unchanged and its cell is not highlighted.
            Edit(form, Function(e) e.ChangeToOverlayButton, site, gone)
            Assert.Equal("", Flags(site))
            Assert.Equal(attached & TextResources.LoadText173(), attach(site))
            Assert.True(marked(site))
            Assert.Equal(TextResources.LoadText154(), attach(gone))
            Assert.False(marked(gone))

            ' Attaching site again brings back its loaded text, so the cell is no longer
            ' highlighted. Gone, an overlay, gets a second text appended.
            Edit(form, Function(e) e.ChangeToAttachedButton, site, gone)
            Assert.Equal("A", Flags(site))
            Assert.Equal(attached, attach(site))
            Assert.False(marked(site))
            Assert.Equal(TextResources.LoadText154() & TextResources.LoadText172(), attach(gone))

            ' Unload, Reload, Bind and Bind insert each replace the one set before, as UA, RA, BA
            ' and IA show. Attach is kept throughout.
            Edit(form, Function(e) e.UnloadButton, site)
            Assert.Equal("UA", Flags(site))
            Assert.Equal(attached & TextResources.LoadText177(), attach(site))
            Edit(form, Function(e) e.ReloadButton, site)
            Assert.Equal("RA", Flags(site))
            Assert.Equal(attached & TextResources.LoadText176(), attach(site))
            Edit(form, Function(e) e.BindButton, site)
            Assert.Equal("BA", Flags(site))
            Assert.Equal(attached & TextResources.LoadText174(), attach(site))
            Edit(form, Function(e) e.BindInsertButton, site)
            Assert.Equal("IA", Flags(site))
            Assert.Equal(attached & TextResources.LoadText175(), attach(site))
            Assert.True(marked(site))

            Edit(form, Function(e) e.ChangeToOverlayButton, site)
            Edit(form, Function(e) e.UnloadButton, site)
            Edit(form, Function(e) e.DetachButton, site)
            ' Clear puts both rows back to their loaded state, whatever was pending, and removes
            ' the highlight.
            Edit(form, Function(e) e.ClearButton, site, gone)
            Assert.Equal("A", Flags(site))
            Assert.Equal("", Flags(gone))
            Assert.Equal(attached, attach(site))
            Assert.Equal(TextResources.LoadText154(), attach(gone))
            Assert.False(marked(site) OrElse marked(gone))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EditDialog_RadioChoicesRenameOrMoveTheFileName()
        Dim root As String = Nothing
        Dim form As DrawingPathsForm = Show(Main(root))
        Try
            Dim site As DataGridViewRow = Row(form, "site")
            Dim name As DataGridViewCell = site.Cells(form.ColFixedName.Index)
            Dim fixedPath As DataGridViewCell = site.Cells(form.ColFixedPath.Index)

            ' The name is the saved path's file name without its extension, so "..\xrefs\b.dwg"
            ' gives "b".
            Edit(form, Function(e) Choose(e.SavedPathRadio, e.RenameRadio, e.CopyFileNameButton), site)
            Assert.Equal("b", name.Value)

            Type(fixedPath, "..\other\c.dwg")
            ' The source is now the fixed path, "..\other\c.dwg", which gives "c".
            Edit(form, Function(e) Choose(e.FixedPathRadio, e.RenameRadio, e.CopyFileNameButton), site)
            Assert.Equal("c", name.Value)

            ' The saved file name, b.dwg, is put into the fixed path's folder. Here ..\other is
            ' resolved against root\main, which gives root\other\b.dwg as an absolute path.
            Edit(form, Function(e) Choose(e.SavedPathRadio, e.TargetFixedRadio, e.CopyFileNameButton), site)
            Assert.Equal(Path.Combine(root, "other", "b.dwg"), fixedPath.Value)

            ' Taking the fixed path and writing it back to the fixed path only produces a message,
            ' and the name is left as it was.
            Assert.Equal({TextResources.LoadText186()},
                         Edit(form, Function(e) Choose(e.FixedPathRadio, e.TargetFixedRadio, e.CopyFileNameButton), site))
            Assert.Equal("c", name.Value)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ToRelativeAndBack_ConvertsDrawingRowsAndSkipsDxeRows()
        Dim root As String = Nothing
        Dim a As ReferenceManager = Main(root)
        Dim dxe As String = Path.Combine(root, "list.dxe")
        ' The list holds one tab-separated FILE entry with an absolute path.
        File.WriteAllText(dxe, "FILE" & vbTab & root & "\xrefs\b.dwg" & vbLf)
        Dim form As DrawingPathsForm = Show(a, New ReferenceManager(dxe, True))
        Try
            Dim abs As DataGridViewRow = Row(form, "abs")
            ' The .dxe manager was loaded last, so its entry is the grid's last row.
            Dim listed As DataGridViewRow = form.DgvFilePaths.Rows(form.DgvFilePaths.Rows.Count - 1) ' the .dxe entry
            Dim absPath As String = root & "\xrefs\b.dwg"
            Assert.Equal(absPath, abs.Cells(form.ColFixedPath.Index).Value)

            ' From root\main, root\xrefs\b.dwg climbs one folder, which gives ..\xrefs\b.dwg. No
            ' message box appears.
            Assert.Empty(Press(form, form.ToRelativeButton, Nothing, abs))
            Assert.Equal("..\xrefs\b.dwg", abs.Cells(form.ColFixedPath.Index).Value)
            Assert.True(Lit(form, abs.Cells(form.ColFixedPath.Index)))
            ' Converting back gives the saved path again, so the highlight goes away.
            Assert.Empty(Press(form, form.ToAbsButton, Nothing, abs))
            Assert.Equal(absPath, abs.Cells(form.ColFixedPath.Index).Value)
            Assert.False(Lit(form, abs.Cells(form.ColFixedPath.Index)))

            ' With a list entry in the selection, one message is shown. The drawing row is still
            ' converted and the list entry keeps its absolute path.
            Assert.Equal({TextResources.LoadText164()}, Press(form, form.ToRelativeButton, Nothing, abs, listed))
            Assert.Equal("..\xrefs\b.dwg", abs.Cells(form.ColFixedPath.Index).Value)
            Assert.Equal(absPath, listed.Cells(form.ColFixedPath.Index).Value)
            ' Converting the list entry to absolute raises no message.
            Assert.Empty(Press(form, form.ToAbsButton, Nothing, listed))
        Finally
            form.Close()
        End Try
    End Sub

End Class
