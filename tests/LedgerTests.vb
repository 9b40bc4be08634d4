''' <summary>
''' The ledger jobs through the main menu's buttons on a copy of the shipped workbook (AcctSt = 10,
''' the opening row holds 50,000 cash and 250,000 bank).
''' </summary>
Public Class LedgerTests
    Inherits ProgramTest

    ''' <summary>
    ''' Reads a cell of the ledger sheet. Columns L, M and N hold the cash, bank and total balances
    ''' after each row, as the asserts below check.
    ''' </summary>
    Private Function Ledger(address As String) As Object
        Return Cell(WshtAccount, address)
    End Function

    ''' Adds an expense through 支出: the entry form, then the expense code dialog.
    Private Sub AddExpense(day As String, amount As String, position As Integer, ParamArray slip() As String)
        ' TextBox1 holds the date, TextBox2 the amount and CashButton1 the cash choice. Any extra
        ' slip pairs, such as NumButton2, are added to the same entry form.
        Dim entry As New List(Of String) From {"TextBox1", day, "TextBox2", amount, "CashButton1", "True"}
        entry.AddRange(slip)
        ' The first handler fills the entry form and the second picks the account button on the
        ' code dialog, in the order the dialogs open.
        Answer(Fill(entry.ToArray()), Fill("AcctButton" & position, "True"))
        Click("Button2")
    End Sub

    <Fact>
    Public Sub RevenueWithSubItemAndNewSlipGoesToBank()
        Answer(Fill("TextBox1", "2026/05/10", "TextBox2", "100000", "CashButton2", "True", "NumButton2", "True", "TextBox3", "県より"),
               Fill("AcctButton6", "True", "ComboBox6", "1"))
        Click("Button1")
        Assert.Empty(Unexpected)
        Assert.Equal("補助金", Ledger("D11"))
        Assert.Equal("県補助金", Ledger("E11"))
        Assert.Equal("県より", Ledger("F11"))
        Assert.Equal(100000.0, Ledger("I11"))
        Assert.Equal(1.0, Ledger("O11"))
        Assert.Equal(122.0, Ledger("S11"))
        Assert.Equal(2.0, Ledger("D3"))
        Assert.Equal(1.0, Ledger("F3"))
        ' The bank goes from 250,000 to 350,000, and the total is 350,000 plus the 50,000 cash, so
        ' 400,000.
        Assert.Equal(350000.0, Ledger("M11"))
        Assert.Equal(400000.0, Ledger("N11"))
    End Sub

    <Fact>
    Public Sub ExpensesAreKeptInDateOrder()
        AddExpense("2026/06/01", "3000", 8)
        AddExpense("2026/04/20", "7000", 9)
        Assert.Empty(Unexpected)
        ' The later-entered but earlier-dated 7,000 expense takes row 11, so cash goes 50,000 →
        ' 43,000 → 40,000, and the total in N12 is 40,000 plus 250,000.
        Assert.Equal("事業費", Ledger("D11"))
        Assert.Equal(7000.0, Ledger("J11"))
        Assert.Equal(22.0, Ledger("S11"))
        Assert.Equal(43000.0, Ledger("L11"))
        Assert.Equal("事務費", Ledger("D12"))
        Assert.Equal(40000.0, Ledger("L12"))
        Assert.Equal(290000.0, Ledger("N12"))
    End Sub

    <Fact>
    Public Sub TransferMovesCashToBankWithTransferSlip()
        Answer(Fill("TextBox1", "2026/04/15", "TextBox2", "20000", "AcctButton1", "True", "NumButton2", "True"))
        Click("Button3")
        Assert.Empty(Unexpected)
        Assert.Equal("預金預入", Ledger("E11"))
        Assert.Equal(20000.0, Ledger("I11"))
        Assert.Equal(20000.0, Ledger("J11"))
        Assert.Equal(1.0, Ledger("Q11"))
        Assert.Equal(1.0, Ledger("J3"))
        ' The transfer leaves the total unchanged: cash drops to 30,000 and the bank rises to
        ' 270,000.
        Assert.Equal(30000.0, Ledger("L11"))
        Assert.Equal(270000.0, Ledger("M11"))
    End Sub

    <Fact>
    Public Sub AdvancePaymentAndRefundUseTheSpecialAccounts()
        Answer(Fill("TextBox1", "2026/04/10", "TextBox2", "10000", "CashButton3", "True"))
        Click("Button2")
        Answer(Fill("TextBox1", "2026/04/12", "TextBox2", "2000", "CashButton3", "True"))
        Click("Button1")
        Assert.Empty(Unexpected)
        Assert.Equal("仮払金", Ledger("E11"))
        Assert.Equal(10000.0, Ledger("J11"))
        Assert.Equal("仮払金戻入", Ledger("E12"))
        Assert.Equal(-2000.0, Ledger("J12"))
        Assert.Equal(4.0, Ledger("S12"))
        ' The advance takes cash to 40,000, and the refund, stored as −2,000 in J, brings it back
        ' to 42,000.
        Assert.Equal(42000.0, Ledger("L12"))
    End Sub

    <Fact>
    Public Sub ModifyOverwritesTheSelectedRow()
        AddExpense("2026/04/20", "3000", 8)
        SelectCell(WshtAccount, "F11")
        ' The entry form comes back filled from the row: only the amount changes.
        Answer(Fill("TextBox2", "4500"), Press(DialogResult.OK), Press(DialogResult.Yes))
        Click("Button4")
        Assert.Empty(Unexpected)
        Assert.Equal(2.0, Ledger("D3"))
        Assert.Equal(4500.0, Ledger("J11"))
        Assert.Equal("事務費", Ledger("D11"))
        ' The row is rewritten in place, so the count in D3 stays 2 and cash is 50,000 − 4,500.
        Assert.Equal(45500.0, Ledger("L11"))
    End Sub

    <Fact>
    Public Sub ModifyInStrikeModeKeepsTheOldRowVoided()
        AddExpense("2026/04/20", "3000", 8)
        ' J1 = 1 switches the ledger to strike mode, in which a change keeps the old row marked
        ' with "*" and a code of −21 in S.
        OnUi(Sub() CType(MyBook.Sheets(WshtAccount), Worksheet).Range("J1").Value = 1)
        SelectCell(WshtAccount, "F11")
        Answer(Fill("TextBox2", "4500"), Press(DialogResult.OK), Press(DialogResult.Yes))
        Click("Button4")
        Assert.Empty(Unexpected)
        Assert.Equal(3.0, Ledger("D3"))
        Assert.Equal("*3,000", Ledger("J11"))
        Assert.Equal(-21.0, Ledger("S11"))
        Assert.EndsWith("に取り消し", CStr(Ledger("T11")))
        Assert.Equal(4500.0, Ledger("J12"))
        Assert.Equal("No. 2 のデータを修正", Ledger("T12"))
        Assert.Equal(45500.0, Ledger("L12"))
    End Sub

    <Fact>
    Public Sub CancelRemovesTheRowAndRebuildsTheSlipCounter()
        AddExpense("2026/04/20", "3000", 8, "NumButton2", "True")
        AddExpense("2026/04/21", "5000", 8, "NumButton2", "True")
        Assert.Equal(2.0, Ledger("H3"))
        SelectCell(WshtAccount, "B12")
        Answer(Press(DialogResult.Yes))
        Click("Button5")
        Assert.Empty(Unexpected)
        Assert.Equal(2.0, Ledger("D3"))
        Assert.Equal(1.0, Ledger("H3"))
        Assert.Null(Ledger("J12"))
        ' Only the 3,000 row is left, so cash is 47,000 and the slip counter in H3 falls back to
        ' 1.
        Assert.Equal(47000.0, Ledger("L11"))
    End Sub

    <Fact>
    Public Sub CancelInStrikeModeThenRemoveVoidedRows()
        AddExpense("2026/04/20", "3000", 8, "NumButton2", "True")
        AddExpense("2026/04/21", "5000", 8, "NumButton2", "True")
        AddExpense("2026/04/22", "5000", 8, "NumButton2", "True")
        OnUi(Sub() CType(MyBook.Sheets(WshtAccount), Worksheet).Range("J1").Value = 1)
        SelectCell(WshtAccount, "B13")
        Answer(Press(DialogResult.Yes))
        Click("Button5")
        Assert.Equal("*5,000", Ledger("J13"))
        Assert.Equal("*3", Ledger("P13"))
        Assert.Equal(-21.0, Ledger("S13"))
        Assert.Equal(2.0, Ledger("H3"))
        ' The voided 5,000 no longer counts: cash stays at 50,000 − 3,000 − 5,000, and H3 drops
        ' back to 2.
        Assert.Equal(42000.0, Ledger("L13"))
        ' A voided row can be neither changed nor cancelled again.
        Answer(Press(DialogResult.OK))
        Click("Button5")
        Assert.Equal(-21.0, Ledger("S13"))
        SelectCell(WshtAccount, "B11")
        Answer(Press(DialogResult.Yes))
        Click("Button5")
        ' 無効行削除 asks for the keyword; a wrong one removes nothing.
        Answer(InputText("違います"))
        Click("Button9")
        ' After the wrong keyword D3 still reads 4, three entries plus one. After the right
        ' keyword it reads 2, with the two voided rows gone and the 5,000 row moved up to row 11.
        Assert.Equal(4.0, Ledger("D3"))
        Answer(InputText("不正はしません"))
        Click("Button9")
        Assert.Equal(2.0, Ledger("D3"))
        Assert.Null(Ledger("S12"))
        Assert.Equal(45000.0, Ledger("L11"))
        ' Entries go on after the removal.
        AddExpense("2026/06/15", "20000", 9, "NumButton2", "True")
        Assert.Empty(Unexpected)
        Assert.Equal(3.0, Ledger("D3"))
        Assert.Equal(20000.0, Ledger("J12"))
        ' The remaining row kept slip 2, so the new entry takes slip 3, and cash is 45,000 −
        ' 20,000.
        Assert.Equal(3.0, Ledger("P12"))
        Assert.Equal(25000.0, Ledger("L12"))
    End Sub

    <Fact>
    Public Sub ManualSlipNumberMovesTheCounterUp()
        Answer(Fill("TextBox1", "2026/04/20", "TextBox2", "1000", "CashButton1", "True", "NumButton2", "True"), Fill("AcctButton5", "True"))
        Click("Button1")
        Answer(Fill("TextBox1", "2026/04/21", "TextBox2", "1000", "CashButton1", "True", "NumButton4", "True", "NumTextBox", "9"), Fill("AcctButton5", "True"))
        Click("Button1")
        Answer(Fill("TextBox1", "2026/04/22", "TextBox2", "1000", "CashButton1", "True", "NumButton2", "True"), Fill("AcctButton5", "True"))
        Click("Button1")
        Assert.Empty(Unexpected)
        ' A manual slip number of 9 raises the counter, so the next automatic number is 10.
        Assert.Equal(9.0, Ledger("O12"))
        Assert.Equal(10.0, Ledger("O13"))
        Assert.Equal(10.0, Ledger("F3"))
    End Sub

    <Fact>
    Public Sub MistakesLeaveTheBookUnchanged()
        ' No entry row selected.
        SelectCell(WshtAccount, "B10")
        Answer(Press(DialogResult.OK))
        Click("Button4")
        ' The entry dialog cancelled.
        Answer(Press(DialogResult.Cancel))
        Click("Button2")
        ' The code dialog cancelled brings the entry form back; cancelling that ends it.
        Answer(Fill("TextBox1", "2026/04/20", "TextBox2", "1000", "CashButton1", "True"), Press(DialogResult.Cancel), Press(DialogResult.Cancel))
        Click("Button2")
        Assert.Empty(Unexpected)
        Assert.Equal(1.0, Ledger("D3"))
        Assert.Null(Ledger("D11"))
    End Sub

    ''' A handler for the InputBox: types the text and clicks OK.
    Private Function InputText(text As String) As Action(Of Form)
        Return Sub(f)
                   ' Every text box in the dialog gets the text, however deeply it is nested, and
                   ' then OK is pressed.
                   For Each t As TextBox In AllOf(Of TextBox)(f)
                       t.Text = text
                   Next
                   Press(DialogResult.OK)(f)
               End Sub
    End Function

    ''' <summary>
    ''' Walks depth-first, adding each child before its own descendants, so a panel's controls
    ''' follow the panel in the list.
    ''' </summary>
    Private Function AllOf(Of T As Control)(c As Control) As List(Of T)
        Dim list As New List(Of T)
        For Each child As Control In c.Controls
            If TypeOf child Is T Then list.Add(CType(child, T))
            list.AddRange(AllOf(Of T)(child))
        Next
        Return list
    End Function

End Class
