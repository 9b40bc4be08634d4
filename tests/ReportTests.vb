''' <summary>
''' The five report books of 報告書作成 on a copy of the shipped workbook (fiscal year from April,
''' opening row 50,000 cash and 250,000 bank), read back from 出力帳票 through the stand-in.
''' </summary>
Public Class ReportTests
    Inherits ProgramTest

    Private ReadOnly Property OutDir As String
        Get
            Return IO.Path.Combine(IO.Path.GetDirectoryName(BookPath), "出力帳票")
        End Get
    End Property

    ''' Ledger rows 11 to 16: 4/20 事務費 3,000 cash; 4/22 仮払金 10,000; 4/25 預金預入 20,000
    ''' (振 1); 5/10 補助金/県補助金 100,000 bank (入 1); 5/12 仮払金戻入 2,000; 1/15 事業費 5,000 cash.
    Private Sub AddEntries()
        Answer(Fill("TextBox1", "2026/05/10", "TextBox2", "100000", "CashButton2", "True", "NumButton2", "True", "TextBox3", "県より"),
               Fill("AcctButton6", "True", "ComboBox6", "1"))
        Click("Button1")
        Answer(Fill("TextBox1", "2026/04/20", "TextBox2", "3000", "CashButton1", "True"), Fill("AcctButton8", "True"))
        Click("Button2")
        Answer(Fill("TextBox1", "2026/04/22", "TextBox2", "10000", "CashButton3", "True"))
        Click("Button2")
        Answer(Fill("TextBox1", "2026/05/12", "TextBox2", "2000", "CashButton3", "True"))
        Click("Button1")
        Answer(Fill("TextBox1", "2026/04/25", "TextBox2", "20000", "AcctButton1", "True", "NumButton2", "True"))
        Click("Button3")
        Answer(Fill("TextBox1", "2027/01/15", "TextBox2", "5000", "CashButton1", "True"), Fill("AcctButton9", "True"))
        Click("Button2")
        Assert.Equal(7.0, Cell(WshtAccount, "D3"))
    End Sub

    ''' Runs 報告書作成 with the check boxes named by their digits and the month at this index of
    ''' ComboBox1, and checks the titles of the messages that follow.
    Private Sub MakeReports(boxes As String, month As Integer, ParamArray titles() As String)
        Dim seen As New List(Of String)
        Dim entry As New List(Of String) From {"ComboBox1", CStr(month)}
        For Each b As Char In boxes
            entry.AddRange({"ReportBox" & b, "True"})
        Next
        Answer(Fill(entry.ToArray()))
        For Each t As String In titles
            Answer(Sub(f)
                       seen.Add(f.Text)
                       Press(DialogResult.OK)(f)
                   End Sub)
        Next
        Click("Button6")
        Assert.Empty(Unexpected)
        Assert.Equal(titles, seen.ToArray())
    End Sub

    ''' Opens the day's book of this name through the stand-in: its sheet names joined by "|",
    ''' then the values of the cells given as "sheet!A1".
    Private Function Book(name As String, ParamArray cells() As String) As Object()
        Dim values As New List(Of Object)
        OnUi(Sub()
                 Dim wb As Workbook = MyApp.Workbooks.Open(IO.Path.Combine(OutDir, name & Today.ToString("yyyyMMdd") & ".xlsx"))
                 values.Add(String.Join("|", Enumerable.Range(1, wb.Sheets.Count).Select(Function(i) CType(wb.Sheets(i), Worksheet).Name)))
                 For Each c As String In cells
                     Dim p() As String = c.Split("!"c)
                     values.Add(CType(wb.Sheets(p(0)), Worksheet).Range(p(1)).Value)
                 Next
                 wb.Close()
             End Sub)
        Return values.ToArray()
    End Function

    <Fact>
    Public Sub MonthlyReportShowsTheMonthAndTheCumulativeWithMonthsFromTheFiscalStart()
        AddEntries()
        MakeReports("1", 1, "Info")
        ' 月別収支集計: April is column E, May F and January N; 仮払金 is payments less refunds.
        ' 月別収支報告書 for 5月: D the month, E April to May (revenue total with the 300,000 carried).
        Assert.Equal(New Object() {"月別収支集計|月別収支報告書",
                                   3000.0, 100000.0, 5000.0, 10000.0, -2000.0, 5000.0,
                                   "（5月分）", 100000.0, 100000.0, 0.0, 3000.0, -2000.0, 8000.0, 100000.0, 400000.0, 389000.0},
                     Book("月別収支報告書(5月)",
                          "月別収支集計!E14", "月別収支集計!F10", "月別収支集計!N15", "月別収支集計!E17", "月別収支集計!F17", "月別収支集計!D15",
                          "月別収支報告書!E1", "月別収支報告書!D10", "月別収支報告書!E10", "月別収支報告書!D14", "月別収支報告書!E14",
                          "月別収支報告書!D17", "月別収支報告書!E17", "月別収支報告書!D12", "月別収支報告書!E12", "月別収支報告書!E19"))
    End Sub

    <Fact>
    Public Sub FinancialReportSetsHalfYearAndYearAgainstTheBudget()
        AddEntries()
        MakeReports("2", 0, "Info")
        ' The interim takes the first six fiscal months (no January 事業費); E = D - budget.
        Assert.Equal(New Object() {"中間決算報告書|年度決算報告書",
                                   100000.0, 50000.0, 0.0, 8000.0, 389000.0,
                                   5000.0, -595000.0, 16000.0, 384000.0},
                     Book("決算報告書",
                          "中間決算報告書!D10", "中間決算報告書!E10", "中間決算報告書!D15", "中間決算報告書!D17", "中間決算報告書!D19",
                          "年度決算報告書!D15", "年度決算報告書!E15", "年度決算報告書!D18", "年度決算報告書!D19"))
    End Sub

    <Fact>
    Public Sub CoverCashAndBankBookListsTheLedgerRows()
        AddEntries()
        MakeReports("3", 0, "Info")
        ' The cash book starts with the opening row and keeps ledger order; the bank book notes the slip.
        Assert.Equal(New Object() {"会計報告書表紙|1-1 現金出納帳|1-1 現金出納帳ピボット|1-2 口座出納帳|1-2 口座出納帳ピボット|1-3 特別会計出納帳",
                                   "1-1 現金出納帳", Nothing,
                                   "前年度繰越金", 50000.0, "振 1", "仮払金戻入", -2000.0, "事業費", Nothing, 50000.0, 36000.0, 14000.0,
                                   20000.0, "県より", 100000.0, "入 1", 370000.0, 10500000.0},
                     Book("会計報告書［表紙＆現金出納帳＆口座出納帳］",
                          "会計報告書表紙!A4", "会計報告書表紙!D3",
                          "1-1 現金出納帳!D3", "1-1 現金出納帳!F3", "1-1 現金出納帳!H6", "1-1 現金出納帳!D7", "1-1 現金出納帳!G7", "1-1 現金出納帳!C8", "1-1 現金出納帳!C9",
                          "1-1 現金出納帳!F1", "1-1 現金出納帳!G1", "1-1 現金出納帳!H1",
                          "1-2 口座出納帳!F4", "1-2 口座出納帳!E5", "1-2 口座出納帳!F5", "1-2 口座出納帳!H5", "1-2 口座出納帳!F1", "1-3 特別会計出納帳!F1"))
    End Sub

    <Fact>
    Public Sub RevenueBookHasTheDataSheetPivotsAndAccountSheets()
        AddEntries()
        MakeReports("4", 0, "Info")
        ' Only revenue rows: the opening row, the transfer and the refund (a negative cash expense) stay out.
        Assert.Equal(New Object() {"2 収入|2 収入(科目別ピボット)|2 収入(補助科目別ピボット)|2-2|2-2-2",
                                   "補助金", "県補助金", "県より", 100000.0, "入 1", Nothing, Nothing, 100000.0, 100000.0},
                     Book("会計報告書［収入出納帳］",
                          "2 収入!C3", "2 収入!D3", "2 収入!E3", "2 収入!F3", "2 収入!G3", "2 収入!K3", "2 収入!C4", "2 収入!F1", "2-2-2!F3"))
    End Sub

    <Fact>
    Public Sub ExpenseBookPutsTheAdvanceRowsOnSheet4()
        AddEntries()
        MakeReports("5", 0, "Info")
        Assert.Equal(New Object() {"3 支出|3 支出(科目別ピボット)|3 支出(補助科目別ピボット)|3-1|3-2|4",
                                   16000.0, 1.0, "事業費", Nothing, 3000.0, 1.0, 5000.0, "仮払金", "仮払金戻入", 8000.0},
                     Book("会計報告書［支出出納帳］",
                          "3 支出!F1", "3 支出!A6", "3 支出!C6", "3 支出!C7", "3-1!F1", "3-2!A3", "3-2!F3", "4!D3", "4!D4", "4!F1"))
    End Sub

    <Fact>
    Public Sub ARerunTheSameDayReplacesTheBooksAndLeavesCancelledRowsOut()
        AddEntries()
        MakeReports("235", 0, "Info")
        Assert.Equal(3000.0, Book("決算報告書", "年度決算報告書!D14")(1))
        ' Strike mode: cancelling 4/20 事務費 keeps the row as *3,000 with a negative code.
        OnUi(Sub() CType(MyBook.Sheets(WshtAccount), Worksheet).Range("J1").Value = 1)
        SelectCell(WshtAccount, "B11")
        Answer(Press(DialogResult.Yes))
        Click("Button5")
        Assert.Equal("*3,000", Cell(WshtAccount, "J11"))
        MakeReports("235", 0, "Info")
        Assert.Equal(3, IO.Directory.GetFiles(OutDir).Length)
        ' The monthly figures are rebuilt, not added to the first run's.
        Assert.Equal(New Object() {"中間決算報告書|年度決算報告書", 0.0, 8000.0, 13000.0},
                     Book("決算報告書", "年度決算報告書!D14", "年度決算報告書!D17", "年度決算報告書!D18"))
        Assert.Equal(New Object() {"仮払金", 33000.0},
                     Book("会計報告書［表紙＆現金出納帳＆口座出納帳］", "1-1 現金出納帳!D4", "1-1 現金出納帳!G1").Skip(1).ToArray())
        Assert.Equal(New Object() {"3 支出|3 支出(科目別ピボット)|3 支出(補助科目別ピボット)|3-2|4", "仮払金", 13000.0},
                     Book("会計報告書［支出出納帳］", "3 支出!D3", "3 支出!F1"))
    End Sub

    <Fact>
    Public Sub AnEmptyLedgerGivesNoDataAndNoAccountBooks()
        MakeReports("45", 0, "Error", "Error")
        Assert.Empty(IO.Directory.GetFiles(OutDir))
        ' No data closes the new book; a failed build would leave it open.
        Dim books As Integer
        OnUi(Sub() books = MyApp.Workbooks.Count)
        Assert.Equal(1, books)
    End Sub

End Class
