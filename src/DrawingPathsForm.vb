' Shows a set of drawings and every external reference they hold (data links, xrefs, rasters,
' underlays, extractions, settings), lets the user change target paths, names and pending actions,
' and then applies them. LoadDrawings fills DgvDrawings with one row per drawing and DgvFilePaths
' with one row per reference, and stores the ExternalReference object in each path row's Tag. A
' datagridSpreadsheet wrapper over the path grid supplies the filter row, undo list, highlights
' and locked styles. FixPath recomputes the highlights and status text of a row; it runs over all
' rows after a load and after every grid modification, with _isFillingData preventing re-entry. On
' OK, the grid values are written into the reference objects, each drawing's UpdateReferences runs
' under a progress window, and the form reloads in missing-only mode with its edit buttons
' disabled. Option Compare Text makes every = and <> string comparison in this file
' case-insensitive.
Option Compare Text

#Region "Imports"

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Microsoft.VisualBasic.FileIO
Imports PELREDEX_AutoCAD.Commons1
Imports System.IO
Imports Toolbox
Imports App.Text

#End Region


Partial Friend Class DrawingPathsForm

#Region "Variables, Objects & Properties"

    ''' <summary>
    ''' The list last passed to LoadDrawings. cmdOK_Click iterates the same list and passes it back
    ''' into LoadDrawings after processing.
    ''' </summary>
    Private objDrawings As List(Of ReferenceManager)
    ''' <summary>
    ''' Created on the first LoadDrawings call and reused afterwards. Its Modified handler is
    ''' detached and reattached on every load, so only one subscription exists at a time.
    ''' </summary>
    Private objSpreadSheet As datagridSpreadsheet
    ''' <summary>
    ''' Copy of the locked style with red text, rebuilt on every load. It marks missing-file status
    ''' cells and pending-erase attach cells.
    ''' </summary>
    Private myCellstyle As DataGridViewCellStyle
    ''' <summary>
    ''' True while rows are being filled and while grid_Modified runs FixPaths, so Modified events
    ''' raised by those writes do not start another pass.
    ''' </summary>
    Private _isFillingData As Boolean

#End Region

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "Form Event Handlers"


    ''' <summary>
    ''' Sets the window title to the product name when the form loads.
    ''' </summary>
    Private Sub ProductInfo(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = My.Application.Info.ProductName
    End Sub


#End Region

#Region "DataGRid Population"

    ''' <summary>
    ''' Clears and refills both grids from pathsObjects. When missingOnly is True, the reference
    ''' rows of drawings whose _saveResult equals the LoadText8 text are hidden rather than removed.
    ''' Undo tracking and grid_Modified are switched off before the refill and switched back on only
    ''' afterwards, so the fill itself is neither undoable nor handled as an edit.
    ''' </summary>
    Public Sub LoadDrawings(ByVal pathsObjects As List(Of ReferenceManager), Optional ByVal missingOnly As Boolean = False)

        ' These two columns are read-only, so LockReadOnlyCells gives their cells the locked
        ' style.
        Me.ColObjectName.ReadOnly = True
        Me.ColObjectType.ReadOnly = True

        objDrawings = pathsObjects
        ' The previous undo list is closed and the handler detached before clearing. The clear and
        ' refill below are therefore not recorded or handled; both are restored near the end of
        ' this method.
        If objSpreadSheet IsNot Nothing Then
            objSpreadSheet.EndUndoList()
            RemoveHandler objSpreadSheet.Modified,
                AddressOf grid_Modified
        End If

        DgvDrawings.Rows.Clear()
        DgvFilePaths.Rows.Clear()
        _isFillingData = True

        For Each Drawing As ReferenceManager In objDrawings
            Dim r1 As Integer = DgvDrawings.Rows.Add()
            Dim objRow As DataGridViewRow = DgvDrawings.Rows(r1)
            With objRow
                .Cells(ColDrawings.Index).Value = Drawing._filePath
                ' Status priority: a load error always wins, even if references were found. A
                ' drawing that loaded but holds zero references gets the LoadText150 text. Every
                ' other drawing gets LoadText151.
                If Drawing._loadError <> TextResources.LoadText8() Then
                    .Cells(ColDwgOpenStatus.Index).Value = TextResources.LoadText149() & Drawing._loadError
                ElseIf Drawing.TotalReferenceCount() = 0 Then
                    .Cells(ColDwgOpenStatus.Index).Value = TextResources.LoadText150()
                Else
                    .Cells(ColDwgOpenStatus.Index).Value = TextResources.LoadText151()
                End If
                ' The save status cell is written only when _saveResult differs from the LoadText8
                ' text; otherwise the new row's cell stays unset.
                If Drawing._saveResult <> TextResources.LoadText8() Then _
                .Cells(ColDwgSaveStatus.Index).Value = Drawing._saveResult
                ' No version is shown for DxExtraction hosts. If GetVersionName throws, the
                ' version cell is left blank and loading continues.
                Try
                    If Not Drawing.IsDxExtraction Then _
                    .Cells(ColDwgVer.Index).Value = ReferenceManager.GetVersionName(Drawing.OriginalVersion)
                Catch
                End Try
            End With

            ' NewFilePathRow already adds each row to DgvFilePaths. This list only tracks this
            ' drawing's rows so they can be hidden as a group below.
            Dim newDrawingRows As New List(Of DataGridViewRow)

            ' Rows are added per drawing in this fixed order: data links, xrefs, rasters,
            ' underlays, extractions, settings.
            For Each dataLinkRef As ExternalReference In Drawing._dataLinkRefs.Values
                newDrawingRows.Add(NewFilePathRow(dataLinkRef))
            Next
            For Each xrefRef As ExternalReference In Drawing._xrefRefs.Values
                newDrawingRows.Add(NewFilePathRow(xrefRef))
            Next
            For Each rasterRef As ExternalReference In Drawing._rasterRefs.Values
                newDrawingRows.Add(NewFilePathRow(rasterRef))
            Next
            For Each underlayRef As ExternalReference In Drawing._underlayRefs.Values
                newDrawingRows.Add(NewFilePathRow(underlayRef))
            Next
            For Each extractionRef As ExternalReference In Drawing._extractionRefs.Values
                newDrawingRows.Add(NewFilePathRow(extractionRef))
            Next

            For Each settingsRef As ExternalReference In Drawing._settingsRefs.Values
                newDrawingRows.Add(NewFilePathRow(settingsRef))
            Next

            ' Hidden rows stay in the grid. UpdatePathObjectsFromGrid resets the objects behind
            ' invisible rows, and HasRowForPath returns False for them.
            If missingOnly AndAlso Drawing._saveResult = TextResources.LoadText8() Then
                For Each Dgvr As DataGridViewRow In newDrawingRows
                    Dgvr.Visible = False
                Next
            End If
        Next

        ' The wrapper is built only once per form, after the first fill, and wraps DgvFilePaths.
        If objSpreadSheet Is Nothing Then
            objSpreadSheet = New datagridSpreadsheet(Me.DgvFilePaths)
            objSpreadSheet.AddContextMenu()
            Me.DgvFilePaths.RowHeadersVisible = True
            objSpreadSheet.EnableRowNumbers()
        End If

        ' Built after the wrapper exists, because it copies cellstyleLocked.
        myCellstyle = New DataGridViewCellStyle(objSpreadSheet.cellstyleLocked)
        myCellstyle.ForeColor = Color.Red
        If missingOnly = False Then
            objSpreadSheet.SetFilter(True)
        Else
            objSpreadSheet.SetFilter(False)
        End If
        LockReadOnlyCells()


        ' Undo tracking and the Modified handler start only now, after every row is in place.
        objSpreadSheet.StartUndoList()
        AddHandler objSpreadSheet.Modified,
            AddressOf grid_Modified

        ' Width is read right after switching the column to AllCells and written back after
        ' switching to NotSet. The column therefore keeps that width instead of resizing as later
        ' edits change the cell contents.
        ColFixedPath.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Dim currentWidth As Integer = ColFixedPath.Width
        _isFillingData = False

        Dim visibles, Invisibles As Integer
        ' A full load runs FixPaths over all rows inside a group action. A missing-only load
        ' counts visible rows instead, and shows a message when none remain visible.
        If missingOnly = False Then
            FixPaths(True)
        Else
            objSpreadSheet.FilterStatus(visibles, Invisibles)
            If visibles = 0 Then _
            MessageBoxX.Show(TextResources.LoadText152(), False, False, False)
        End If

        ' Called directly so button visibility matches the currently selected tab.
        TabControl_SelectedIndexChanged(Nothing, Nothing)
        objSpreadSheet.ZebraThis(True)
        ColFixedPath.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
        ColFixedPath.Width = currentWidth

    End Sub

    ''' <summary>
    ''' Gives every read-only cell in the path grid the locked style, skipping the filter row and
    ''' the new row. Every drawings-grid cell takes the locked style as its default.
    ''' </summary>
    Private Sub LockReadOnlyCells()
        'APPLY THE LOCKED STYLE TO READ-ONLY CELLS.

        For Each row As DataGridViewRow In DgvFilePaths.Rows
            If row IsNot objSpreadSheet.filterrow AndAlso Not row.IsNewRow Then

                For Each cell As DataGridViewCell In row.Cells
                    If cell.ReadOnly Then _
                    cell.Style = objSpreadSheet.cellstyleLocked

                Next
            End If
        Next

        DgvDrawings.DefaultCellStyle = objSpreadSheet.cellstyleLocked
    End Sub

    ''' <summary>
    ''' Runs FixPath on each data row. With True, the pass is wrapped in
    ''' StartGroupActions/EndGroupActions; grid_Modified passes False so no group is opened.
    ''' </summary>
    Private Sub FixPaths(Optional ByVal checkIfExists As Boolean = True)
        If checkIfExists Then objSpreadSheet.StartGroupActions()
        For Each row As DataGridViewRow In objSpreadSheet.DataGridView.Rows
            If row IsNot objSpreadSheet.filterrow Then
                If Not row.IsNewRow Then FixPath(row)
            End If
        Next

        If checkIfExists Then objSpreadSheet.EndGroupActions()
    End Sub

    ''' <summary>
    ''' Re-runs FixPaths after each grid edit. The flag is set for the duration of the pass, so cell
    ''' writes made by FixPath do not trigger a nested pass. The handler does nothing while
    ''' LoadDrawings is filling the grid.
    ''' </summary>
    Private Sub grid_Modified(ByVal sender As Object, ByVal e As EventArgs)
        If _isFillingData = False Then
            _isFillingData = True
            FixPaths(False)
            _isFillingData = False
        End If
    End Sub

    ''' <summary>
    ''' Adds a row to DgvFilePaths immediately and returns it. The parent column shows only the
    ''' host's file name, while the tooltip holds the full host path; OpenDWG reads the path from
    ''' that tooltip.
    ''' </summary>
    Private Function NewFilePathRow(ByVal pathObject As ExternalReference) As DataGridViewRow

        Dim strOriginalName As String = System.IO.Path.GetFileName(pathObject.Host._filePath)
        Dim r1 As Integer = DgvFilePaths.Rows.Add
        Dim objRow As DataGridViewRow = DgvFilePaths.Rows(r1)

        With objRow
            .Cells(ColParentDrawings.Index).Value = strOriginalName
            .Cells(ColParentDrawings.Index).ToolTipText = pathObject.Host._filePath
            .Cells(ColExistingPath.Index).Value = pathObject.OriginalPath
            .Cells(ColFixedPath.Index).Value = pathObject.FullPath
            .Cells(ColStatus.Index).Value = pathObject.StatusMessage
            .Cells(ColObjectType.Index).Value = pathObject.GetModeLabel()
            .Cells(ColObjectName.Index).Value = pathObject.OriginalName
            .Cells(ColFixedName.Index).Value = pathObject.ReferenceName

            ' Builds the base attach text. FixPath later rebuilds it through the three-argument
            ' overload.
            Call SetAttachStatus(objRow, pathObject)
            ' UpdatePathObjectsFromGrid skips writing the name back for IsNameLocked and the
            ' path for UseRawPath under these same conditions. The lock and the write-back
            ' must stay in step.
            If pathObject.IsNameLocked Then
                .Cells(ColFixedName.Index).ReadOnly = True
            End If
            If pathObject.UseRawPath Then
                .Cells(ColFixedPath.Index).ReadOnly = True
            End If

            ' Tag holds the ExternalReference. FixPath, cmdBatch, UpdatePathObjectsFromGrid
            ' and ApplyEdit all read it back from here.
            .Tag = pathObject
        End With
        ' The returned row is already part of the grid.
        Return objRow
    End Function

    ''' <summary>
    ''' Writes the base attach text. Xref mode gets LoadText153 or LoadText154 depending on
    ''' IsAttached, with LoadText155 appended when the reference is unloaded. All other modes get
    ''' LoadText156 when unloaded and LoadText157 otherwise.
    ''' </summary>
    Private Sub SetAttachStatus(ByVal row As DataGridViewRow, ByVal PathObject As ExternalReference)

        If PathObject.GetMode() = ExternalReference.ReferenceMode.Xref Then
            row.Cells(ColAttach.Index).Value = IIf(PathObject.IsAttached, TextResources.LoadText153(), TextResources.LoadText154())
            If PathObject.IsUnloaded = True Then
                row.Cells(ColAttach.Index).Value += TextResources.LoadText155()
            End If
        Else
            If PathObject.IsUnloaded = True Then
                row.Cells(ColAttach.Index).Value = TextResources.LoadText156()
            Else
                row.Cells(ColAttach.Index).Value = TextResources.LoadText157()
            End If
        End If
    End Sub

#End Region

#Region "Main Fix Button"


    ''' <summary>
    ''' Closes the form without applying anything.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Applies all edits. The grid is written back into the reference objects first, then every
    ''' drawing that has references is updated. An exception in one drawing is written to the editor
    ''' and the loop moves on. Cancel stops the run after the current drawing finishes. Afterwards
    ''' the form reloads in missing-only mode, and only the relabelled Cancel button stays usable.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click

        MessageBoxX.Title = My.Application.Info.ProductName
        ' Lock(False) here is paired with Release at the end of this method.
        MessageBoxX.Lock(False)
        Dim progressCount As Integer = 0

        'INSTANTIATE WINDOW HERE WITHOUT OWNER
        'DO NOT SET VISIBLE, OR FOCUS WILL NOT STAY WHERE WE WANT IT STAY.
        Dim frmP As ProgressionBarX
        frmP = New ProgressionBarX(Nothing)
        Call Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frmP.DisplayForm)

        ' The license is checked once, before the loop.
        Dim isLicensed As Boolean = md_Commands.IsLicensed()

        ' Must run before the loop so the reference objects carry the grid edits; rows hidden by a
        ' previous missing-only load are reset to their original state.
        UpdatePathObjectsFromGrid()
        ' Cleared before the loop, so the message after the loop reflects only what this run sets.
        ReferenceManager.UnderlayRenamed = False

        For Each drawing As ReferenceManager In Me.objDrawings
            progressCount += 1
            If drawing.IsDxExtraction Then
                ' Percentage uses floating division before CInt rounds it. For three drawings, the
                ' first reports 33 (33.3) and the second 67 (66.7).
                Call frmP.Running(TextResources.LoadText158() & drawing._filePath,
                    CInt(progressCount / Me.objDrawings.Count * 100))
            Else
                Call frmP.Running(TextResources.LoadText159() & drawing._filePath,
                    CInt(progressCount / Me.objDrawings.Count * 100))
            End If

            ' progressCount is incremented before this test, so an unlicensed run with prompts
            ' stops on reaching the 11th drawing, after processing at most 10.
            If Not md_Commands.SkipPrompts AndAlso Not isLicensed AndAlso progressCount > 10 Then
                MessageBox.Show(TextResources.LoadText160())
                Exit For
            End If

            Try
                ' Drawings holding no references are skipped.
                If drawing.TotalReferenceCount() > 0 Then Me.FixAndSaveNow(drawing)
            Catch ex As Exception
                ThisEditor.WriteMessage(TextResources.LoadText161() & ex.Message & TextResources.LoadText55())
            End Try
            ' Cancel is checked only after a drawing finishes, so the current drawing is never
            ' interrupted.
            If frmP.CancelClicked Then Exit For
        Next
        frmP.Close()

        Me.OkButton.Enabled = False
        Me.ToAbsButton.Enabled = False
        Me.ToRelativeButton.Enabled = False
        Me.EditButton.Enabled = False
        Me.CancelButton.Text = TextResources.LoadText162()

        ' Reloads in missing-only mode, hiding the reference rows of drawings whose _saveResult
        ' equals the LoadText8 text.
        Call LoadDrawings(Me.objDrawings, True)

        'FORM STAYS OPENED BUT EVERYTHING ELSE IS LOCKED.
        If ReferenceManager.UnderlayRenamed Then MessageBoxX.Show(TextResources.LoadText163(), False, False, False)
        MessageBoxX.Release(Nothing)
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Delegates to the drawing's own UpdateReferences; the grid is not touched here.
    ''' </summary>
    Private Sub FixAndSaveNow(ByVal drawing As ReferenceManager)
        drawing.UpdateReferences()
    End Sub

#End Region

#Region "Misc. functions"

    ''' <summary>
    ''' Finds the first data row whose parent-drawing cell (host file name) and existing-path cell
    ''' both match, ignoring case, and returns that row's visibility. A hidden match returns False
    ''' without checking further rows. False is also returned when no row matches.
    ''' </summary>
    Public Function HasRowForPath(ByVal strOriginalName As String, ByVal strOriginalPath As String) As Boolean

        'Return if this file is into the file object list

        For Each row As DataGridViewRow In DgvFilePaths.Rows
            If row IsNot objSpreadSheet.filterrow Then
                If Not row.IsNewRow Then
                    If row.Cells(ColParentDrawings.Index).Value IsNot Nothing Then

                        If String.Equals(row.Cells(ColParentDrawings.Index).Value.ToString, strOriginalName, StringComparison.OrdinalIgnoreCase) Then

                            If row.Cells(ColExistingPath.Index).Value IsNot Nothing Then
                                If String.Equals(row.Cells(ColExistingPath.Index).Value.ToString, strOriginalPath, StringComparison.OrdinalIgnoreCase) Then
                                    Return row.Visible
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Copies grid edits into the ExternalReference objects held in row Tags. Hidden rows are
    ''' reset: the path reverts to OriginalPath, every pending action is cleared, and ShouldAttach
    ''' is copied from IsAttached so no attach-type change remains. Visible rows copy the fixed path
    ''' and fixed name unless the object is marked UseRawPath or IsNameLocked, matching the
    ''' read-only cells set in NewFilePathRow.
    ''' </summary>
    Private Sub UpdatePathObjectsFromGrid()
        Dim PathObject As ExternalReference

        For Each row As DataGridViewRow In DgvFilePaths.Rows
            If row IsNot objSpreadSheet.filterrow Then
                If Not row.Visible Then
                    PathObject = CType(row.Tag, ExternalReference)
                    PathObject.FullPath = PathObject.OriginalPath
                    PathObject.ShouldBind = False
                    PathObject.ShouldReload = False
                    PathObject.ShouldBindInsert = False
                    PathObject.ShouldUnload = False
                    PathObject.ShouldErase = False
                    PathObject.ShouldAttach = PathObject.IsAttached
                Else
                    PathObject = CType(row.Tag, ExternalReference)
                    If Not PathObject.UseRawPath Then
                        Dim strPath As String = Nothing
                        If row.Cells(ColFixedPath.Index).Value IsNot Nothing Then
                            strPath = row.Cells(ColFixedPath.Index).Value.ToString
                        End If
                        ' Cell text equal to the LoadText8 text leaves the object's existing
                        ' FullPath unchanged; the same rule applies to the name below.
                        If strPath <> TextResources.LoadText8() Then
                            PathObject.FullPath = strPath
                        End If
                    End If
                    If Not PathObject.IsNameLocked Then
                        Dim strName As String = Nothing
                        If row.Cells(ColFixedName.Index).Value IsNot Nothing Then
                            strName = row.Cells(ColFixedName.Index).Value.ToString
                        End If
                        If strName <> TextResources.LoadText8() Then
                            PathObject.ReferenceName = strName
                        End If
                    End If
                End If
            End If
        Next
    End Sub

#End Region

#Region "Popup Menu -> Fix Paths"

    ''' <summary>
    ''' Shared by both conversion buttons; the sender decides the direction. Rows whose host is a
    ''' DxExtraction are skipped, and a single message is shown after the loop if any of them were
    ''' asked to become relative.
    ''' </summary>
    Private Sub cmdBatch_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) _
                   Handles ToAbsButton.Click, ToRelativeButton.Click

        Dim arrRows As List(Of DataGridViewRow) = objSpreadSheet.SelectedRows(Nothing)
        Dim blnToRelative As Boolean = eventSender Is Me.ToRelativeButton

        Dim blnSkippedDx As Boolean
        For Each Dgr As DataGridViewRow In arrRows
            If Dgr IsNot objSpreadSheet.filterrow AndAlso Not Dgr.IsNewRow Then
                Dim PathObject As ExternalReference = TryCast(Dgr.Tag, ExternalReference)
                If PathObject.Host.IsDxExtraction Then
                    If blnToRelative Then blnSkippedDx = True
                    Continue For
                End If
                Dim strPath As String = Dgr.Cells(ColFixedPath.Index).Value.ToString
                ' Conversion happens only when the path is not already in the target form.
                ' ToRelative on an absolute path gives True Xor False = True, so it converts.
                ' ToRelative on a relative path gives True Xor True = False, so the row is left
                ' alone.
                If blnToRelative Xor FilePathTool.PathIsRelative(strPath) Then
                    If blnToRelative Then
                        strPath = FilePathTool.FixPath2Relative(strPath, PathObject.GetBaseDirectory(), PathObject.PathFormat)
                    Else
                        strPath = FilePathTool.FixPath2Abs(strPath, PathObject.GetBaseDirectory())
                    End If
                    Dgr.Cells(ColFixedPath.Index).Value = strPath
                    ' Refreshes the row's highlights and status after the new path is written.
                    FixPath(Dgr)
                End If
            End If
        Next

        If blnSkippedDx Then
            MessageBox.Show(TextResources.LoadText164(), My.Application.Info.CompanyName)
        End If

    End Sub

    ''' <summary>
    ''' Recomputes the highlights and the status of one row.
    ''' </summary>
    Private Sub FixPath(ByVal row As DataGridViewRow)

        Dim PathObject As ExternalReference = TryCast(row.Tag, ExternalReference)

        ' Rows without an ExternalReference in Tag, such as the filter row, are ignored.
        If PathObject Is Nothing Then Exit Sub

        Dim fixedPath, existingPath, originalName, fixedName As String
        Dim blnUnchanged, blnFileMissingOrWrong As Boolean

        ' Preset values are kept if reading the fixed path or fixed name below throws because a
        ' cell holds Nothing; they then fall back to the originals at the two checks after the
        ' reads.
        fixedPath = TextResources.LoadText8()
        existingPath = TextResources.LoadText8()
        originalName = TextResources.LoadText8()
        fixedName = TextResources.LoadText8()

        existingPath = row.Cells(ColExistingPath.Index).Value.ToString
        originalName = row.Cells(ColObjectName.Index).Value.ToString
        Try
            fixedPath = row.Cells(ColFixedPath.Index).Value.ToString
        Catch
        End Try
        Try
            fixedName = row.Cells(ColFixedName.Index).Value.ToString
        Catch
        End Try

        ' A blank fixed value falls back to the original, so it counts as unchanged.
        If fixedPath = TextResources.LoadText8() Then fixedPath = existingPath
        If fixedName = TextResources.LoadText8() Then fixedName = originalName

        blnUnchanged = True
        ' The status style is reset first, so the red style from an earlier pass is removed unless
        ' the file is still missing.
        row.Cells(ColStatus.Index).Style = objSpreadSheet.cellstyleLocked 'DEFAULT BACK COLOR.

        'VERIFY IF NAME HAS CHANGED.
        If fixedPath.ToLower <> existingPath.ToLower Then
            blnUnchanged = False
            objSpreadSheet.HighlightThis(row.Cells(ColFixedPath.Index), True)
        Else
            objSpreadSheet.HighlightThis(row.Cells(ColFixedPath.Index), False)
        End If
        If originalName.ToUpper = fixedName.ToUpper Then
            objSpreadSheet.HighlightThis(row.Cells(ColFixedName.Index), False)
        Else
            blnUnchanged = False
            objSpreadSheet.HighlightThis(row.Cells(ColFixedName.Index), True)
        End If

        'VERIFY if an existing linked filepath still exists.
        If Not PathObject.UseRawPath Then
            Dim idx As Integer
            If FilePathTool.PathIsRelative(fixedPath) Then
                fixedPath = FilePathTool.FixRelativePath2Abs(
                    fixedPath, PathObject.GetBaseDirectory(), FilePathTool.RelativePathFormat.Dot)
            End If

            idx = fixedPath.IndexOf(TextResources.LoadText10())
            If idx >= 0 Then
                fixedPath = fixedPath.Substring(0, idx)
            End If

            blnFileMissingOrWrong = Not Microsoft.VisualBasic.FileIO.FileSystem.FileExists(fixedPath) AndAlso
                                    Not Microsoft.VisualBasic.FileIO.FileSystem.DirectoryExists(fixedPath)
        End If

        ' Status is built up in steps: the unused text, then the unchanged text (alone or
        ' appended), then the missing text (alone or appended). For example, a used but changed
        ' reference whose file is missing gets only LoadText168 and the red style.
        Dim strStatus As String = TextResources.LoadText8()
        'SET STATUS
        If PathObject.IsUnused Then strStatus = TextResources.LoadText165()

        ' Must run before blnUnchanged is tested, because it builds the attach text and may
        ' clear the flag.
        SetAttachStatus(row, PathObject, blnUnchanged)

        If blnUnchanged Then
            If strStatus = TextResources.LoadText8() Then
                strStatus = TextResources.LoadText166()
            Else
                strStatus &= TextResources.LoadText167()
            End If
        End If

        If blnFileMissingOrWrong Then
            If strStatus = TextResources.LoadText8() Then
                strStatus = TextResources.LoadText168()
            Else
                strStatus &= TextResources.LoadText169()
            End If
            row.Cells(ColStatus.Index).Style = myCellstyle
        End If

        row.Cells(ColStatus.Index).Value = strStatus
        ' The attach cell is highlighted whenever its text contains the LoadText170 text.
        objSpreadSheet.HighlightThis(row.Cells(ColAttach.Index),
            row.Cells(ColAttach.Index).Value.ToString.Contains(TextResources.LoadText170()))
    End Sub

    ''' <summary>
    ''' For DataLink, ExtractionFile, ExtractionFolder and Default, the attach text from
    ''' NewFilePathRow stays as it is. For other modes a pending erase replaces everything else
    ''' with a red label.
    ''' </summary>
    Private Sub SetAttachStatus(ByVal row As DataGridViewRow,
                                        ByVal PathObject As ExternalReference,
                                        ByRef blnUnchanged As Boolean)

        ' Reset on every pass, so the red style from an earlier pending erase is removed once the
        ' erase is cleared.
        row.Cells(ColAttach.Index).Style = objSpreadSheet.cellstyleLocked
        If Not PathObject.GetMode() = ExternalReference.ReferenceMode.DataLink AndAlso
           Not PathObject.GetMode() = ExternalReference.ReferenceMode.ExtractionFile AndAlso
           Not PathObject.GetMode() = ExternalReference.ReferenceMode.ExtractionFolder AndAlso
           Not (PathObject.GetMode() = ExternalReference.ReferenceMode.[Default]) Then

            ' A pending erase replaces the whole attach text and ignores every other pending flag.
            If PathObject.ShouldErase Then
                blnUnchanged = False
                row.Cells(ColAttach.Index).Value = TextResources.LoadText171()
                row.Cells(ColAttach.Index).Style = myCellstyle
            Else
                ' Rebuilds the base text before appending suffixes, so repeated FixPath passes do
                ' not stack the same suffix twice.
                SetAttachStatus(row, PathObject)

                If PathObject.GetMode() = ExternalReference.ReferenceMode.Xref Then
                    'XREF
                    If PathObject.IsAttached <> PathObject.ShouldAttach Then
                        blnUnchanged = False
                        Dim strToggle As String
                        If PathObject.ShouldAttach Then
                            strToggle = TextResources.LoadText172()
                        Else
                            strToggle = TextResources.LoadText173()
                        End If
                        row.Cells(ColAttach.Index).Value = row.Cells(ColAttach.Index).Value.ToString() & strToggle
                    End If

                    ' Bind takes display precedence over bind-insert; ApplyEdit never sets both at
                    ' once.
                    If PathObject.ShouldBind Then
                        blnUnchanged = False
                        row.Cells(ColAttach.Index).Value = row.Cells(ColAttach.Index).Value.ToString() & TextResources.LoadText174()
                    ElseIf PathObject.ShouldBindInsert Then
                        blnUnchanged = False
                        row.Cells(ColAttach.Index).Value = row.Cells(ColAttach.Index).Value.ToString() & TextResources.LoadText175()
                    End If
                End If

                ' Reload takes precedence. Unload is shown only for references that are not
                ' unloaded already.
                If PathObject.ShouldReload Then
                    blnUnchanged = False
                    row.Cells(ColAttach.Index).Value = row.Cells(ColAttach.Index).Value.ToString() & TextResources.LoadText176()
                ElseIf Not PathObject.IsUnloaded Then
                    If PathObject.ShouldUnload Then
                        blnUnchanged = False
                        row.Cells(ColAttach.Index).Value = row.Cells(ColAttach.Index).Value.ToString() & TextResources.LoadText177()
                    End If
                End If
            End If
        End If
    End Sub


#End Region

#Region "Other Forms"

    ''' <summary>
    ''' Takes a drawing path from the selected cell of whichever grid the current tab shows; on the
    ''' path grid it is the full host path stored in the tooltip. A failed read, such as no
    ''' selection, leaves strPath Nothing. The folder button, or an extension matching LoadText178,
    ''' starts an external process with the path in its arguments. Otherwise an already-open
    ''' document with the same name is activated, or the file is opened (not read-only) and
    ''' activated. Open errors are shown in a message box.
    ''' </summary>
    Private Sub OpenDWG(ByVal sender As Object, ByVal e As EventArgs) Handles OpenFolderButton.Click, OpenDrawingButton.Click

        Dim strPath As String = Nothing
        Dim Ext As String
        Dim err1 As Exception
        Dim err2 As Exception

        If Me.TabControl.SelectedIndex = Me.TabPage1.TabIndex Then
            Try
                strPath = DgvDrawings.SelectedCells(0).OwningRow.Cells(ColDrawings.Index).Value.ToString
            Catch err1
            End Try
        Else
            Try
                strPath = DgvFilePaths.SelectedCells(0).OwningRow.Cells(ColParentDrawings.Index).ToolTipText
            Catch err2
            End Try
        End If

        If strPath <> TextResources.LoadText8() Then

            Ext = Path.GetExtension(strPath).ToLower
            If sender Is Me.OpenFolderButton OrElse Ext = TextResources.LoadText178() Then
                System.Diagnostics.Process.Start(New ProcessStartInfo With _
                {.FileName = TextResources.LoadText179(), .Arguments = TextResources.LoadText180() & strPath & TextResources.LoadText181()})
            Else
                If Not Ext = TextResources.LoadText178() Then
                    For Each dwg As Document In Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
                        ' Under Option Compare Text this name match ignores case.
                        If dwg.Name = strPath Then
                            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument = dwg
                            Return
                        End If
                    Next

                    Dim DWG2 As Document
                    Try
                        DWG2 = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(strPath, False)
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument = DWG2
                    Catch exp As Exception
                        MessageBox.Show(TextResources.LoadText182() & strPath & TextResources.LoadText183() &
                                        exp.Message, My.Application.Info.CompanyName)
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The conversion and edit buttons are visible only while TabPage2 is selected.
    ''' </summary>
    Private Sub TabControl_SelectedIndexChanged(
        ByVal sender As Object, ByVal e As EventArgs) Handles TabControl.SelectedIndexChanged

        ToAbsButton.Visible = TabControl.SelectedIndex = TabPage2.TabIndex
        ToRelativeButton.Visible = ToAbsButton.Visible
        EditButton.Visible = ToAbsButton.Visible

    End Sub

    ''' <summary>
    ''' Minimizing is undone: the window returns to Normal at its minimum size.
    ''' </summary>
    Private Sub DrawingPathsForm_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
            Me.Size = Me.MinimumSize
        End If
    End Sub

    ''' <summary>
    ''' Shows the edit dialog once and applies the chosen action to every selected data row, then
    ''' refreshes each row with FixPath. A failure on one row shows a message and the loop moves on
    ''' to the next row. The dialog is disposed whether or not OK was pressed.
    ''' </summary>
    Private Sub EditFiles(ByVal sender As Object, ByVal e As EventArgs) Handles EditButton.Click
        Dim editForm As frmEdit = New frmEdit

        Dim rows As List(Of DataGridViewRow) = objSpreadSheet.SelectedRows(Nothing)
        If rows.Count = 0 Then
            MessageBoxX.Show(TextResources.LoadText184(), False, False, False)
            Exit Sub
        End If
        Dim row As DataGridViewRow = rows(0)

        Me.SuspendLayout()
        Me.DgvFilePaths.SuspendLayout()

        If editForm.ShowDialog(Me) = DialogResult.OK Then

            MessageBoxX.Lock(False)
            For Each row In rows
                Try
                    If row IsNot objSpreadSheet.filterrow AndAlso Not row.IsNewRow Then
                        ApplyEdit(row, editForm)
                        FixPath(row)
                    End If
                Catch err3 As Exception
                    MessageBoxX.Show(TextResources.LoadText185() & err3.Message, False, False, False)
                End Try
            Next
            MessageBoxX.Release(Nothing)
        End If
        editForm.Dispose()

        Me.DgvFilePaths.ResumeLayout()
        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' The action depends on which dialog button was clicked. Pending flags are only stored on the
    ''' ExternalReference here; they reach the drawing when OK runs. Bind and bind-insert exclude
    ''' each other, as do unload and reload. Bind also resets the attach toggle. Detach only sets
    ''' the erase flag, but SetAttachStatus then shows nothing else.
    ''' </summary>
    Private Sub ApplyEdit(ByVal row As DataGridViewRow, ByVal editForm As frmEdit)

        Dim objXRef As ExternalReference
        objXRef = TryCast(row.Tag, ExternalReference)
        If editForm.clicked Is editForm.ClearButton Then
            objXRef.ShouldErase = False
            objXRef.ShouldBind = False
            objXRef.ShouldBindInsert = False
            objXRef.ShouldReload = False
            objXRef.ShouldUnload = False
            ' Copying IsAttached cancels any pending attach-type change.
            objXRef.ShouldAttach = objXRef.IsAttached

        ElseIf editForm.clicked Is editForm.FindAndReplaceButton Then

            Dim strFind As String = editForm.FindTextBox.Text
            Dim strReplace As String = editForm.ReplaceTextBox.Text

            ' String.Replace is an ordinal, case-sensitive replacement over the whole fixed path
            ' text.
            If Not editForm.FindTextBox.Text = TextResources.LoadText8() Then

                Dim newOriginalPath As String = row.Cells(ColFixedPath.Index).Value.ToString
                newOriginalPath = newOriginalPath.Replace(strFind, strReplace)
                row.Cells(ColFixedPath.Index).Value = newOriginalPath

            End If

        ElseIf editForm.clicked Is editForm.ChangeToAttachedButton Then
            objXRef.ShouldAttach = True
            objXRef.ShouldErase = False

        ElseIf editForm.clicked Is editForm.ChangeToOverlayButton Then
            objXRef.ShouldAttach = False
            objXRef.ShouldErase = False

        ElseIf editForm.clicked Is editForm.DetachButton Then
            objXRef.ShouldErase = True

        ElseIf editForm.clicked Is editForm.BindButton Then
            objXRef.ShouldBind = True
            objXRef.ShouldBindInsert = False
            objXRef.ShouldErase = False
            objXRef.ShouldUnload = False
            objXRef.ShouldReload = False
            objXRef.ShouldAttach = objXRef.IsAttached

        ElseIf editForm.clicked Is editForm.BindInsertButton Then
            objXRef.ShouldBindInsert = True
            objXRef.ShouldBind = False
            objXRef.ShouldErase = False
            objXRef.ShouldUnload = False
            objXRef.ShouldReload = False
            objXRef.ShouldAttach = objXRef.IsAttached

        ElseIf editForm.clicked Is editForm.UnloadButton Then
            objXRef.ShouldUnload = True
            objXRef.ShouldReload = False
            objXRef.ShouldBindInsert = False
            objXRef.ShouldBind = False
            objXRef.ShouldErase = False

        ElseIf editForm.clicked Is editForm.ReloadButton Then
            objXRef.ShouldUnload = False
            objXRef.ShouldReload = True
            objXRef.ShouldBindInsert = False
            objXRef.ShouldBind = False
            objXRef.ShouldErase = False

        ElseIf editForm.TargetFixedRadio.Checked AndAlso editForm.FixedPathRadio.Checked Then
            MessageBoxX.Show(TextResources.LoadText186(), False, False, False)

        Else

            'MODIFY THE ONE FILE ONLY
            '--------------------------

            Dim strOriginalPath As String = objXRef.OriginalPath
            ' The original path is cut at LoadText10 only when the text is found after index 0,
            ' and a relative path is resolved against the base directory.
            Dim tailStart As Integer = strOriginalPath.IndexOf(TextResources.LoadText10())
            If tailStart > 0 Then strOriginalPath = strOriginalPath.Substring(0, tailStart)

            If FilePathTool.PathIsRelative(strOriginalPath) Then _
            strOriginalPath = FilePathTool.FixRelativePath2Abs(
                    strOriginalPath, objXRef.GetBaseDirectory(), FilePathTool.RelativePathFormat.Dot)

            Dim strOriginalName As String = IO.Path.GetFileName(strOriginalPath)
            Dim strFileNameOnly As String = Path.GetFileNameWithoutExtension(strOriginalPath)

            ' When the path yields no file name, the object's OriginalName is used for both the
            ' name and the name-only values.
            If strOriginalName = TextResources.LoadText8() Then
                strOriginalName = objXRef.OriginalName
                strFileNameOnly = objXRef.OriginalName
            End If

            ' Rename with the saved-path option restores the original name without its extension
            ' and leaves the path cell untouched.
            If editForm.RenameRadio.Checked AndAlso editForm.SavedPathRadio.Checked Then

                row.Cells(ColFixedName.Index).Value = strFileNameOnly
                Exit Sub

            End If

            ' The current fixed path falls back to the original path when it equals the LoadText8
            ' text; otherwise it is trimmed and resolved the same way as the original.
            Dim strcurrentPath As String = CStr(row.Cells(ColFixedPath.Index).Value)

            If strcurrentPath = TextResources.LoadText8() Then
                strcurrentPath = strOriginalPath
            Else
                tailStart = strcurrentPath.IndexOf(TextResources.LoadText10())
                If tailStart > 0 Then strcurrentPath = strcurrentPath.Substring(0, tailStart)

                If FilePathTool.PathIsRelative(strcurrentPath) Then _
                strcurrentPath = FilePathTool.FixRelativePath2Abs(
                        strcurrentPath, objXRef.GetBaseDirectory(), FilePathTool.RelativePathFormat.Dot)
            End If

            Dim strFolder As String
            Dim strFileNameToFind As String = Nothing
            Dim strKey As String
            Dim lngPos As Integer

            ' An existing folder is used as it is, with no file name. Otherwise the folder is the
            ' parent directory, and the suffix after the last LoadText187 is stripped from the
            ' file name, either always when GetModeAction returns Nothing or only when the suffix
            ' equals that key ignoring case. For example, with the key PDF, plan + LoadText187 +
            ' pdf becomes plan.
            If Microsoft.VisualBasic.FileIO.FileSystem.DirectoryExists(strcurrentPath) Then
                strFolder = strcurrentPath
                strFileNameToFind = TextResources.LoadText8()
                strKey = TextResources.LoadText8()
            Else
                strFolder = IO.Path.GetDirectoryName(strcurrentPath)
                strFileNameToFind = Path.GetFileName(strcurrentPath)
                strKey = objXRef.GetModeAction()
                lngPos = strFileNameToFind.LastIndexOf(TextResources.LoadText187())
                If lngPos > 0 Then
                    If strKey Is Nothing Then
                        strFileNameToFind = strFileNameToFind.Substring(0, lngPos)
                    Else
                        If strFileNameToFind.Substring(lngPos + 1).ToUpper = strKey.ToUpper Then _
                            strFileNameToFind = strFileNameToFind.Substring(0, lngPos)
                    End If
                End If
            End If

            ' Renaming sets the fixed name from the current path's file name, or from the original
            ' name without extension when the current path is a folder. The path cell is not
            ' changed.
            If editForm.RenameRadio.Checked Then
                If strFileNameToFind = TextResources.LoadText8() Then
                    row.Cells(ColFixedName.Index).Value = strFileNameOnly
                Else
                    row.Cells(ColFixedName.Index).Value = strFileNameToFind
                End If
                Exit Sub
            End If

            ' Keeps the current folder and restores the original file name. An original of
            ' C:\Old\a.dwg with a fixed path of D:\New\b.dwg becomes D:\New\a.dwg.
            Dim strNewPath As String = Path.Combine(strFolder, strOriginalName)
            row.Cells(ColFixedPath.Index).Value = strNewPath

        End If
    End Sub

#End Region

End Class
