Imports System.Reflection

''' <summary>
''' The stand-in's sheet window as a user works with it: pick a cell, type, save and reopen.
''' </summary>
Public Class SheetWindowTests
    Implements IDisposable

    Public Sub New()
        StartProgram()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StopProgram()
    End Sub

    Private Function Grid() As DataGridView
        Return System.Windows.Forms.Application.OpenForms("SheetWindow").Controls.OfType(Of DataGridView)().First()
    End Function

    <Fact>
    Public Sub ClickTypeSaveAndReopen()
        Answer(Fill("TextBox1", "2026/04/20", "TextBox2", "3000", "CashButton1", "True"), Fill("AcctButton8", "True"))
        Click("Button2")
        ' The window picks up the active sheet on its timer, as a user sees it appear.
        Dim shown As Boolean
        For k As Integer = 1 To 50
            OnUi(Sub() shown = System.Windows.Forms.Application.OpenForms("SheetWindow").Text.EndsWith(WshtAccount))
            If shown Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' A click on row 11 makes it the row that 修正 opens.
        OnUi(Sub() Grid.CurrentCell = Grid.Rows(10).Cells(5))
        Dim caption As String = ""
        Answer(Sub(f)
                   caption = f.Text
                   Press(DialogResult.Cancel)(f)
               End Sub)
        Click("Button4")
        Assert.Contains("No. 2", caption)
        ' While a cell is being edited the buttons do nothing; typed text and numbers are stored.
        OnUi(Sub()
                 Grid.CurrentCell = Grid.Rows(10).Cells(6)
                 Grid.BeginEdit(True)
             End Sub)
        Click("Button5")
        OnUi(Sub()
                 Grid.EditingControl.Text = "山田"
                 Grid.EndEdit()
                 Grid.CurrentCell = Grid.Rows(10).Cells(19)
                 Grid.BeginEdit(True)
                 Grid.EditingControl.Text = "123"
                 Grid.EndEdit()
             End Sub)
        Assert.Empty(Unexpected)
        Assert.Equal(2.0, Cell(WshtAccount, "D3"))
        Assert.Equal("山田", Cell(WshtAccount, "G11"))
        Assert.Equal(123.0, Cell(WshtAccount, "T11"))
        ' Closing the window asks whether to save, as Excel does.
        Answer(Press(DialogResult.Yes))
        OnUi(Sub() System.Windows.Forms.Application.OpenForms("SheetWindow").Close())
        StartProgram(reopen:=True)
        Assert.Equal("山田", Cell(WshtAccount, "G11"))
        Assert.Equal(3000.0, Cell(WshtAccount, "J11"))
    End Sub

End Class

''' <summary>
''' A double-click zooms the dialogs 100 → 85 → 70 → 100 percent, fonts included.
''' </summary>
Public Class ZoomTests
    Implements IDisposable

    Public Sub New()
        StartProgram()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StopProgram()
    End Sub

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
