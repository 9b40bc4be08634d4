' Stand-in for Excel's own window (part of the stand-in for NetOffice and the Excel host behind it).
' One plain window shows the active sheet of the active book as a grid of cell values; the user can
' pick a cell (the selection and ActiveCell), type into a cell, save with Ctrl+S and is asked to save
' on closing. A timer follows the program's changes of the sheet, the selection and ScrollRow.
Imports System.Windows.Forms
Imports System.Drawing

Namespace NetOffice.ExcelApi

    Public Class SheetWindow
        Inherits Form

        Private Shared Current As SheetWindow

        Private ReadOnly App As Application
        Private WithEvents Grid As New SheetGrid
        Private WithEvents Tick As New Timer With {.Interval = 500}
        Private Sheet As Worksheet          ' the sheet the grid shows
        Private SeenRow, SeenCol, SeenScroll As Integer
        Private Applying As Boolean         ' True while the window itself moves the grid
        Private Quiet As Boolean            ' True when closed by CloseWindow (no prompt)
        Private EditText As String          ' the cell text when editing began

        ''' <summary>Creates and shows the window (non-modal) unless it is already shown.</summary>
        Public Shared Sub Open(app As Application)
            If Current IsNot Nothing AndAlso Not Current.IsDisposed Then Return
            Current = New SheetWindow(app)
            Current.Show()
        End Sub

        ''' <summary>Closes the window without asking (Application.Visible = False).</summary>
        Public Shared Sub CloseWindow()
            If Current Is Nothing OrElse Current.IsDisposed Then Return
            Current.Quiet = True
            Current.Close()
        End Sub

        Private Sub New(app As Application)
            Me.App = app
            Name = "SheetWindow"
            Text = "Microsoft Excel"
            Size = New Size(900, 600)
            With Grid
                .Font = New Font("Noto Sans CJK JP", 9)
                .DefaultCellStyle.Font = .Font
                .ColumnHeadersDefaultCellStyle.Font = .Font
                .Dock = DockStyle.Fill
                .VirtualMode = True
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .MultiSelect = False
                .SelectionMode = DataGridViewSelectionMode.CellSelect
                .RowHeadersWidth = 56
                .RowTemplate.Height = 24
            End With
            Controls.Add(Grid)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            Refresh_Tick(Nothing, EventArgs.Empty)
            Tick.Start()
        End Sub

        ' Column name as Excel writes it: A..Z, AA..
        Private Shared Function ColumnName(col As Integer) As String
            Dim s As String = ""
            Do While col > 0
                s = Chr(Asc("A"c) + (col - 1) Mod 26) & s
                col = (col - 1) \ 26
            Loop
            Return s
        End Function

        ' Rows and columns to show: the used range plus a margin.
        Private Sub SetGridSize()
            Dim rows As Integer = 100, cols As Integer = 26
            Dim used As Range = Sheet.UsedRange
            rows = Math.Max(used.Row + used.Rows.Count - 1 + 20, rows)
            cols = Math.Max(used.Column + used.Columns.Count - 1 + 3, cols)
            Do While Grid.ColumnCount < cols
                Dim c As Integer = Grid.Columns.Add(ColumnName(Grid.ColumnCount + 1), ColumnName(Grid.ColumnCount + 1))
                Grid.Columns(c).Width = 72
                Grid.Columns(c).SortMode = DataGridViewColumnSortMode.NotSortable
            Loop
            Do While Grid.ColumnCount > cols
                Grid.Columns.RemoveAt(Grid.ColumnCount - 1)
            Loop
            If Grid.RowCount <> rows Then
                Grid.RowCount = rows
            End If
        End Sub

        ' Row headers show the row numbers.
        Private Sub Grid_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles Grid.CellPainting
            If e.ColumnIndex >= 0 OrElse e.RowIndex < 0 Then Return
            e.PaintBackground(e.CellBounds, False)
            TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString(), Grid.Font, e.CellBounds, Color.Black, TextFormatFlags.VerticalCenter)
            e.Handled = True
        End Sub

        ' Follows the program: the active sheet, its content and size, ActiveCell and ScrollRow.
        Private Sub Refresh_Tick(sender As Object, e As EventArgs) Handles Tick.Tick
            If Grid.IsCurrentCellInEditMode Then Return
            App.CellEditing = False             ' Mono ends an edit cancelled by Esc without CellEndEdit
            Try
                Dim book As Workbook = App.ActiveWorkbook
                Dim ws As Worksheet = Nothing
                If book IsNot Nothing Then ws = App.ActiveSheet
                If ws Is Nothing Then
                    Sheet = Nothing
                    Grid.RowCount = 0
                    Text = "Microsoft Excel"
                    Return
                End If
                Applying = True
                If ws IsNot Sheet Then
                    Sheet = ws
                    SeenRow = 0 : SeenCol = 0 : SeenScroll = 0
                End If
                If Text <> book.Name & " - " & ws.Name Then Text = book.Name & " - " & ws.Name
                SetGridSize()
                Dim win As Window = App.ActiveWindow
                If win.ScrollRow <> SeenScroll Then
                    SeenScroll = win.ScrollRow
                    Grid.TopRow = SeenScroll
                End If
                ' A cell selected by the code becomes current; the grid scrolls to it only when it is out of view.
                Dim cell As Range = App.ActiveCell
                If cell.Row <> SeenRow OrElse cell.Column <> SeenCol Then
                    SeenRow = cell.Row : SeenCol = cell.Column
                    If SeenRow <= Grid.RowCount AndAlso SeenCol <= Grid.ColumnCount Then
                        Grid.CurrentCell = Grid(SeenCol - 1, SeenRow - 1)
                    End If
                End If
                If Grid.TopRow <> SeenScroll Then
                    SeenScroll = Grid.TopRow
                    win.ScrollRow = SeenScroll
                End If
                win.VisibleRowCount = Math.Max(Grid.DisplayedRowCount(False), 1)
                Grid.Invalidate()
            Catch
                ' The program may be half-way through a change; try again at the next tick.
            Finally
                Applying = False
            End Try
        End Sub

        ' The text shown for a cell: computed values, dates as yyyy/MM/dd, numbers plainly.
        Private Function CellText(row As Integer, col As Integer) As String
            Try
                Dim v As Object = Sheet.Cells(row, col).Value
                If v Is Nothing Then Return ""
                If TypeOf v Is Date Then Return CDate(v).ToString("yyyy/MM/dd")
                If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
                Return v.ToString()
            Catch
                Return "#ERR"
            End Try
        End Function

        Private Sub Grid_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs) Handles Grid.CellValueNeeded
            If Sheet Is Nothing Then Return
            e.Value = CellText(e.RowIndex + 1, e.ColumnIndex + 1)
        End Sub

        ' Typing into a cell writes the value as Excel does (Range.Value types numbers as numbers).
        Private Sub Grid_CellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs) Handles Grid.CellValuePushed
            If Sheet Is Nothing Then Return
            Dim s As String = If(e.Value Is Nothing, "", e.Value.ToString())
            If s = EditText Then Return
            Sheet.Cells(e.RowIndex + 1, e.ColumnIndex + 1).Value = If(s = "", Nothing, s)
        End Sub

        Private Sub Grid_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles Grid.CellBeginEdit
            EditText = CellText(e.RowIndex + 1, e.ColumnIndex + 1)
            App.CellEditing = True
        End Sub

        Private Sub Grid_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellEndEdit
            App.CellEditing = False
            Grid.Invalidate()
        End Sub

        ' A cell picked by the user becomes the selection and ActiveCell.
        Private Sub Grid_CurrentCellChanged(sender As Object, e As EventArgs) Handles Grid.CurrentCellChanged
            If Applying OrElse Sheet Is Nothing OrElse Grid.CurrentCell Is Nothing Then Return
            SeenRow = Grid.CurrentCell.RowIndex + 1 : SeenCol = Grid.CurrentCell.ColumnIndex + 1
            Sheet.Cells(SeenRow, SeenCol).Select()
        End Sub

        ' Scrolling by the user sets ScrollRow.
        Private Sub Grid_Scroll(sender As Object, e As ScrollEventArgs) Handles Grid.Scroll
            If Applying OrElse Sheet Is Nothing Then Return
            SeenScroll = Grid.TopRow
            App.ActiveWindow.ScrollRow = SeenScroll
        End Sub

        ' Ctrl+S saves the book.
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            If keyData = (Keys.Control Or Keys.S) Then
                Grid.EndEdit()
                If App.ActiveWorkbook IsNot Nothing Then App.ActiveWorkbook.Save()
                Return True
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        ' Closing asks whether to save, as Excel does.
        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            MyBase.OnFormClosing(e)
            If Quiet OrElse App.ActiveWorkbook Is Nothing Then Return
            Grid.EndEdit()
            Select Case MessageBox.Show("変更を保存しますか?", "Microsoft Excel", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
                Case DialogResult.Yes : App.ActiveWorkbook.Save()
                Case DialogResult.Cancel : e.Cancel = True
            End Select
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            Tick.Stop()
            App.CellEditing = False
            If Current Is Me Then Current = Nothing
            MyBase.OnFormClosed(e)
        End Sub

        ' Mono's DataGridView keeps its top row only in the vertical scroll bar (FirstDisplayedScrollingRowIndex
        ' is not wired), so the top row is read from the scroll offset and set through the scroll bar.
        Private Class SheetGrid
            Inherits DataGridView

            ' The sheet row (1-based) shown at the top.
            Friend Property TopRow As Integer
                Get
                    Return VerticalScrollingOffset \ RowTemplate.Height + 1
                End Get
                Set(value As Integer)
                    Dim bar As ScrollBar = VerticalScrollBar
                    bar.Value = Math.Max(0, Math.Min((value - 1) * RowTemplate.Height, bar.Maximum - bar.LargeChange + 1))
                    OnResize(EventArgs.Empty)
                End Set
            End Property

            ' Mono's grid begins editing on any letter key message, also on a key-up or with Ctrl held
            ' (Ctrl+S); Excel does not.
            Protected Overrides Function ProcessKeyEventArgs(ByRef m As Message) As Boolean
                If Not IsCurrentCellInEditMode AndAlso (m.Msg = &H101 OrElse (ModifierKeys And Keys.Control) = Keys.Control) Then Return True
                Return MyBase.ProcessKeyEventArgs(m)
            End Function
        End Class

    End Class

End Namespace
