' Stand-in for the maker's Toolbox grid helper: adds to a DataGridView a context menu (Copy, Paste,
' Undo), row numbers, a filter row, an undo list with group actions and a Modified event, zebra rows,
' highlighted cells and a locked-cell style.

Imports System.Drawing
Imports System.Windows.Forms

Namespace Toolbox

    Public Class datagridSpreadsheet

        ''' <summary>
        ''' Raised while the undo list records, after the user changed data cells: an edit, a Paste or
        ''' an Undo (once for each). Changes made by code (in a group action or not) do not raise it;
        ''' the changes the handlers make join the user's undo step.
        ''' </summary>
        Public Event Modified As EventHandler

        Public ReadOnly Property DataGridView As DataGridView
        ''' <summary>Style of read-only cells (grey back colour).</summary>
        Public ReadOnly Property cellstyleLocked As New DataGridViewCellStyle With {.BackColor = Color.Gainsboro}

        ''' <summary>The filter row (the grid's first row) while the filter is on, otherwise Nothing.</summary>
        Public ReadOnly Property filterrow As DataGridViewRow
            Get
                Return _filterrow
            End Get
        End Property

        Private Class Change
            Public Row As DataGridViewRow
            Public Column As Integer
            Public OldValue As Object
        End Class

        Private ReadOnly _highlight As Color = Color.Khaki
        Private _filterrow As DataGridViewRow
        ' Columns made editable for the filter row (their data cells stay read-only), and the sort
        ' modes the filter turned off.
        Private ReadOnly _unlockedColumns As New List(Of DataGridViewColumn)
        Private ReadOnly _sortModes As New Dictionary(Of DataGridViewColumn, DataGridViewColumnSortMode)
        Private _zebra As Boolean
        Private ReadOnly _darkRows As New HashSet(Of DataGridViewRow)

        ' Undo list: closed steps, the open step (a group action, or code changes until the
        ' application is idle), the last known value of every data cell.
        Private ReadOnly _steps As New List(Of List(Of Change))
        Private _step As List(Of Change)
        Private _groupDepth As Integer
        Private _recording As Boolean
        Private _undoing As Boolean
        Private _editing As Boolean
        Private _raising As Boolean
        Private ReadOnly _values As New Dictionary(Of DataGridViewRow, Object())

        Public Sub New(ByVal grid As DataGridView)
            _DataGridView = grid
            ' Mono's grid paints a style without a font with none (no fallback to the grid's font).
            cellstyleLocked.Font = grid.Font
            AddHandler grid.CellValueChanged, AddressOf OnCellValueChanged
            AddHandler grid.CellBeginEdit, Sub() _editing = True
            AddHandler grid.CellEndEdit, Sub() _editing = False
            AddHandler grid.CellFormatting, AddressOf OnCellFormatting
        End Sub

#Region "Context menu"

        ''' <summary>Gives the grid a context menu with Copy, Paste and Undo.</summary>
        Public Sub AddContextMenu()
            Dim menu As New ContextMenuStrip
            menu.Items.Add("Copy", Nothing, Sub() Copy())
            menu.Items.Add("Paste", Nothing, Sub() Paste())
            Dim undoItem As ToolStripItem = menu.Items.Add("Undo", Nothing, Sub() Undo())
            AddHandler menu.Opening, Sub() undoItem.Enabled = _steps.Count > 0 OrElse
                                             (_groupDepth = 0 AndAlso _step IsNot Nothing)
            DataGridView.ContextMenuStrip = menu
        End Sub

        Private Sub Copy()
            If DataGridView.GetCellCount(DataGridViewElementStates.Selected) > 0 Then
                Clipboard.SetDataObject(DataGridView.GetClipboardContent())
            End If
        End Sub

        ''' <summary>Pastes tab- and line-separated text from the current cell on, rows by visible
        ''' rows, skipping read-only cells; one undo step.</summary>
        Private Sub Paste()
            Dim start As DataGridViewCell = DataGridView.CurrentCell
            If start Is Nothing OrElse Not Clipboard.ContainsText() Then Return
            DataGridView.EndEdit()
            Dim lines As String() = Clipboard.GetText().TrimEnd(ControlChars.Cr, ControlChars.Lf).
                Split({ControlChars.CrLf, ControlChars.Lf}, StringSplitOptions.None)
            Dim r As Integer = start.RowIndex
            StartGroupActions()
            For Each line As String In lines
                While r < DataGridView.RowCount AndAlso Not DataGridView.Rows(r).Visible
                    r += 1
                End While
                If r >= DataGridView.RowCount Then Exit For
                Dim texts As String() = line.Split(ControlChars.Tab)
                For i As Integer = 0 To texts.Length - 1
                    Dim c As Integer = start.ColumnIndex + i
                    If c < DataGridView.ColumnCount AndAlso Not DataGridView.Rows(r).Cells(c).ReadOnly Then
                        DataGridView.Rows(r).Cells(c).Value = texts(i)
                    End If
                Next
                r += 1
            Next
            If _step.Count > 0 Then RaiseModified()
            EndGroupActions()
        End Sub

#End Region

#Region "Undo list"

        ''' <summary>Starts recording the changes of data cells (an empty list).</summary>
        Public Sub StartUndoList()
            EndUndoList()
            For Each row As DataGridViewRow In DataGridView.Rows
                If row IsNot _filterrow Then Snapshot(row)
            Next
            _recording = True
        End Sub

        ''' <summary>Stops recording and clears the list.</summary>
        Public Sub EndUndoList()
            _recording = False
            CloseStep()
            _steps.Clear()
            _values.Clear()
        End Sub

        ''' <summary>The changes until the matching EndGroupActions form one undo step.</summary>
        Public Sub StartGroupActions()
            If _groupDepth = 0 Then CloseStep()
            _groupDepth += 1
            If _step Is Nothing Then _step = New List(Of Change)
        End Sub

        Public Sub EndGroupActions()
            If _groupDepth = 0 Then Return
            _groupDepth -= 1
            If _groupDepth = 0 Then CloseStep()
        End Sub

        ''' <summary>Restores the old values of the last step, then raises Modified.</summary>
        Private Sub Undo()
            DataGridView.EndEdit()
            If _groupDepth = 0 Then CloseStep()
            If _steps.Count = 0 Then Return
            Dim last As List(Of Change) = _steps(_steps.Count - 1)
            _steps.RemoveAt(_steps.Count - 1)
            _undoing = True
            Try
                For i As Integer = last.Count - 1 To 0 Step -1
                    If last(i).Row.DataGridView Is DataGridView Then
                        last(i).Row.Cells(last(i).Column).Value = last(i).OldValue
                    End If
                Next
                RaiseModified()
            Finally
                _undoing = False
            End Try
        End Sub

        Private Sub CloseStep()
            RemoveHandler Application.Idle, AddressOf OnIdle
            If _step IsNot Nothing AndAlso _step.Count > 0 Then _steps.Add(_step)
            _step = Nothing
        End Sub

        Private Sub OnIdle(ByVal sender As Object, ByVal e As EventArgs)
            If _groupDepth = 0 Then CloseStep()
        End Sub

        Private Function Snapshot(ByVal row As DataGridViewRow) As Object()
            Dim values As Object() = Nothing
            If Not _values.TryGetValue(row, values) Then
                values = New Object(row.Cells.Count - 1) {}
                For i As Integer = 0 To values.Length - 1
                    values(i) = row.Cells(i).Value
                Next
                _values(row) = values
            End If
            Return values
        End Function

        Private Sub RaiseModified()
            _raising = True
            Try
                RaiseEvent Modified(Me, EventArgs.Empty)
            Finally
                _raising = False
            End Try
        End Sub

        Private Sub OnCellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim row As DataGridViewRow = DataGridView.Rows(e.RowIndex)
            If row Is _filterrow Then
                ApplyFilter()
                Return
            End If
            If Not _recording Then Return

            Dim values As Object() = Nothing
            If Not _values.TryGetValue(row, values) Then   ' a row added while recording
                values = New Object(row.Cells.Count - 1) {}
                _values(row) = values
            End If
            Dim change As New Change With {.Row = row, .Column = e.ColumnIndex, .OldValue = values(e.ColumnIndex)}
            values(e.ColumnIndex) = row.Cells(e.ColumnIndex).Value
            If _undoing OrElse Convert.ToString(change.OldValue) = Convert.ToString(values(e.ColumnIndex)) Then Return

            Dim current As DataGridViewCell = DataGridView.CurrentCell
            If _editing AndAlso Not _raising AndAlso current IsNot Nothing AndAlso
               current.RowIndex = e.RowIndex AndAlso current.ColumnIndex = e.ColumnIndex Then
                ' The user's edit: its own step, with the handlers' changes.
                StartGroupActions()
                _step.Add(change)
                RaiseModified()
                EndGroupActions()
            Else
                If _step Is Nothing Then
                    _step = New List(Of Change)
                    AddHandler Application.Idle, AddressOf OnIdle
                End If
                _step.Add(change)
            End If
        End Sub

#End Region

#Region "Filter row"

        ''' <summary>
        ''' On: inserts the filter row as the first row, editable in every column (the data cells of
        ''' read-only columns stay read-only) and frozen; columns are not sortable meanwhile. Off:
        ''' removes it (showing all rows if it filtered any) and filterrow becomes Nothing.
        ''' </summary>
        Public Sub SetFilter(ByVal turnOn As Boolean)
            If _filterrow IsNot Nothing Then
                If _filterrow.DataGridView Is DataGridView Then
                    If turnOn Then Return
                    If _filterrow.Cells.Cast(Of DataGridViewCell).Any(Function(c) Convert.ToString(c.Value) <> "") Then
                        For Each row As DataGridViewRow In DataGridView.Rows
                            row.Visible = True
                        Next
                    End If
                    DataGridView.Rows.Remove(_filterrow)
                End If
                ' Also when the rows were cleared: the columns get their settings back.
                _filterrow = Nothing
                For Each col As DataGridViewColumn In _unlockedColumns
                    col.ReadOnly = True
                Next
                For Each pair As KeyValuePair(Of DataGridViewColumn, DataGridViewColumnSortMode) In _sortModes
                    pair.Key.SortMode = pair.Value
                Next
                _unlockedColumns.Clear()
                _sortModes.Clear()
            End If
            If Not turnOn Then Return

            For Each col As DataGridViewColumn In DataGridView.Columns
                _sortModes(col) = col.SortMode
                col.SortMode = DataGridViewColumnSortMode.NotSortable
                If col.ReadOnly Then
                    col.ReadOnly = False
                    For Each row As DataGridViewRow In DataGridView.Rows
                        row.Cells(col.Index).ReadOnly = True
                    Next
                    _unlockedColumns.Add(col)
                End If
            Next
            DataGridView.Rows.Insert(0, 1)
            _filterrow = DataGridView.Rows(0)
            _filterrow.DefaultCellStyle.BackColor = Color.LightYellow
            _filterrow.Frozen = True
        End Sub

        ''' <summary>Shows the data rows whose cells contain the filter texts of their columns
        ''' (ignoring case; an empty filter passes all), hides the others.</summary>
        Private Sub ApplyFilter()
            For Each row As DataGridViewRow In DataGridView.Rows
                If row Is _filterrow OrElse row.IsNewRow Then Continue For
                Dim show As Boolean = True
                For Each col As DataGridViewColumn In DataGridView.Columns
                    Dim text As String = Convert.ToString(_filterrow.Cells(col.Index).Value)
                    If text <> "" AndAlso Convert.ToString(row.Cells(col.Index).Value).
                            IndexOf(text, StringComparison.OrdinalIgnoreCase) < 0 Then
                        show = False
                        Exit For
                    End If
                Next
                If row.Visible <> show Then row.Visible = show
            Next
            If _zebra Then ZebraThis(True)
        End Sub

        ''' <summary>Counts the visible and the hidden data rows.</summary>
        Public Sub FilterStatus(ByRef visible As Integer, ByRef hidden As Integer)
            visible = 0
            hidden = 0
            For Each row As DataGridViewRow In DataGridView.Rows
                If row Is _filterrow OrElse row.IsNewRow Then Continue For
                If row.Visible Then visible += 1 Else hidden += 1
            Next
        End Sub

#End Region

#Region "Look"

        ''' <summary>The row header shows the number of each data row (the filter row has none).</summary>
        Public Sub EnableRowNumbers()
            DataGridView.RowHeadersWidth = Math.Max(DataGridView.RowHeadersWidth, 55)
            AddHandler DataGridView.RowPostPaint, AddressOf PaintRowNumber
        End Sub

        Private Sub PaintRowNumber(ByVal sender As Object, ByVal e As DataGridViewRowPostPaintEventArgs)
            Dim row As DataGridViewRow = DataGridView.Rows(e.RowIndex)
            If row Is _filterrow OrElse row.IsNewRow OrElse Not DataGridView.RowHeadersVisible Then Return
            Dim number As Integer = e.RowIndex + If(_filterrow Is Nothing, 1, 0)
            Dim bounds As New Rectangle(e.RowBounds.Left, e.RowBounds.Top, DataGridView.RowHeadersWidth - 4, e.RowBounds.Height)
            TextRenderer.DrawText(e.Graphics, number.ToString(), DataGridView.Font, bounds,
                                  DataGridView.RowHeadersDefaultCellStyle.ForeColor,
                                  TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
        End Sub

        ''' <summary>On: every second visible data row is drawn a shade darker (locked and highlighted
        ''' cells too); the stripes follow the filter.</summary>
        Public Sub ZebraThis(ByVal turnOn As Boolean)
            _zebra = turnOn
            _darkRows.Clear()
            Dim n As Integer = 0
            For Each row As DataGridViewRow In DataGridView.Rows
                If row Is _filterrow OrElse Not row.Visible Then Continue For
                If turnOn AndAlso n Mod 2 = 1 Then _darkRows.Add(row)
                n += 1
            Next
            DataGridView.Invalidate()
        End Sub

        Private Sub OnCellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 OrElse e.CellStyle Is Nothing OrElse Not _darkRows.Contains(DataGridView.Rows(e.RowIndex)) Then Return
            Dim back As Color = e.CellStyle.BackColor
            If back.IsEmpty Then back = DataGridView.DefaultCellStyle.BackColor
            e.CellStyle.BackColor = Color.FromArgb(Math.Max(0, back.R - 12), Math.Max(0, back.G - 12), Math.Max(0, back.B - 6))
        End Sub

        ''' <summary>On: the cell gets the highlight back colour; off: back to normal (the locked
        ''' grey for a read-only cell). The cell gets its own style copy, so shared styles stay.</summary>
        Public Sub HighlightThis(ByVal cell As DataGridViewCell, ByVal turnOn As Boolean)
            Dim style As New DataGridViewCellStyle(cell.Style)
            If turnOn Then
                style.BackColor = _highlight
            ElseIf cell.ReadOnly Then
                style.BackColor = cellstyleLocked.BackColor
            Else
                style.BackColor = Color.Empty
            End If
            cell.Style = style
        End Sub

#End Region

        ''' <summary>The distinct rows of the selected cells in grid order, without the filter row.
        ''' owner is kept for the callers' signature.</summary>
        Public Function SelectedRows(ByVal owner As IWin32Window) As List(Of DataGridViewRow)
            Return DataGridView.SelectedCells.Cast(Of DataGridViewCell).
                Select(Function(c) c.OwningRow).Where(Function(r) r IsNot _filterrow).
                Distinct().OrderBy(Function(r) r.Index).ToList()
        End Function

    End Class

End Namespace
