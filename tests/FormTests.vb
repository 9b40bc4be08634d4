Imports System.Reflection

''' <summary>
''' While a cell of the sheet is being edited, the menu's buttons do nothing (CheckIfCellEdited).
''' </summary>
Public Class CellEditTests
    Inherits ProgramTest

    Private Function Grid() As DataGridView
        Return System.Windows.Forms.Application.OpenForms("SheetWindow").Controls.OfType(Of DataGridView)().First()
    End Function

    <Fact>
    Public Sub ButtonsDoNothingWhileACellIsEdited()
        Answer(Fill("TextBox1", "2026/04/20", "TextBox2", "3000", "CashButton1", "True"), Fill("AcctButton8", "True"))
        Click("Button2")
        ' The window picks up the active sheet on its timer, as a user sees it appear.
        Dim shown As Boolean
        For k As Integer = 1 To 50
            OnUi(Sub() shown = System.Windows.Forms.Application.OpenForms("SheetWindow").Text.EndsWith(WshtAccount))
            If shown Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' Typing into a cell of the entry row; 取消 then asks nothing and leaves the row.
        OnUi(Sub()
                 Grid.CurrentCell = Grid.Rows(10).Cells(6)
                 Grid.BeginEdit(True)
             End Sub)
        Click("Button5")
        Assert.Empty(Unexpected)
        Assert.Equal(2.0, Cell(WshtAccount, "D3"))
        Assert.Equal(3000.0, Cell(WshtAccount, "J11"))
    End Sub

End Class

''' <summary>
''' A double-click zooms the dialogs 100 → 85 → 70 → 100 percent, fonts included.
''' </summary>
Public Class ZoomTests
    Inherits ProgramTest

    <Fact>
    Public Sub DoubleClickCyclesTheZoomWithFonts()
        OnUi(Sub()
                 For Each f As Form In New Form() {InstFormReveCode, InstFormExpeCode, New ReportForm}
                     f.Show()
                     Dim button As Control = Find(f, "Accept")
                     Dim width As Integer = f.Width
                     Dim sizes As New List(Of Single)
                     For k As Integer = 1 To 3
                         GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, New Object() {EventArgs.Empty})
                         sizes.Add(button.Font.Size)
                         If k = 2 Then Assert.InRange(f.Width, CInt(width * 0.65), CInt(width * 0.75))
                     Next
                     Assert.Equal(New Single() {10.2F, 8.4F, 12.0F}, sizes.Select(Function(x) CSng(Math.Round(x, 1))).ToArray())
                     Assert.InRange(f.Width, width - 2, width + 2)
                     f.Hide()
                 Next
             End Sub)
    End Sub

End Class
