Imports NetOffice.ExcelApi.Enums

''' <summary>
''' The master jobs on a copy of the shipped workbook. They stay behind the licence check, so each
''' test calls the routine the check guards (InitializeMaster_Click or ReplaceMaster_Click) and
''' goes on from there as a user does: through the master menus and by typing into the sheets.
''' The shipped master: revenue 会費 11 / 補助金 (市補助金 121, 県補助金 122) / 雑収入 13 in rows
''' 17-20, expenditure 事務費 21 / 事業費 22 / 予備費 23 in rows 21-23, 300,000 carried forward.
''' </summary>
Public Class MasterTests
    Inherits ProgramTest

    Private ReadOnly Pink As Integer = RGB(255, 153, 204)
    Private ReadOnly Titles As New List(Of String)

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        ' The master menus of this run must not be shown or hidden by the next one.
        InstMenuNewM = Nothing
        InstMenuCnvM = Nothing
    End Sub

    ''' Runs a routine of ButtonOfMasterHandlingEvent that the licence check guards.
    Private Sub Behind(routine As String)
        [Step](Sub() GetType(ButtonOfMasterHandlingEvent).GetMethod(routine, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                        .Invoke(New ButtonOfMasterHandlingEvent, Nothing))
    End Sub

    Private Sub Menu(menuForm As Form, buttonName As String)
        [Step](Sub() CType(Find(menuForm, buttonName), Button).PerformClick())
    End Sub

    ''' A handler for a message box: notes its title (its text cannot be read under Mono), then OK.
    Private Function Ok() As Action(Of Form)
        Return Sub(f)
                   Titles.Add(f.Text)
                   Press(DialogResult.OK)(f)
               End Sub
    End Function

    Private Sub SetCells(sheetName As String, ParamArray pairs() As Object)
        OnUi(Sub()
                 Dim ws As Worksheet = MyBook.Sheets(sheetName)
                 For k As Integer = 0 To pairs.Length - 1 Step 2
                     ws.Range(CStr(pairs(k))).Value = pairs(k + 1)
                 Next
             End Sub)
    End Sub

    Private Function Color(sheetName As String, address As String) As Integer
        Dim c As Integer
        OnUi(Sub() c = CInt(CType(MyBook.Sheets(sheetName), Worksheet).Range(address).Interior.Color))
        Return c
    End Function

    Private Function Visibility(sheetName As String) As XlSheetVisibility
        Dim v As XlSheetVisibility
        OnUi(Sub() v = CType(MyBook.Sheets(sheetName), Worksheet).Visible)
        Return v
    End Function

    Private Sub AddExpense(day As String, amount As String)
        Answer(Fill("TextBox1", day, "TextBox2", amount, "CashButton1", "True"), Fill("AcctButton8", "True"))
        Click("Button2")
    End Sub

    <Fact>
    Public Sub SetupStartsTheNextYearAndSavesTheBook()
        AddExpense("2026/05/10", "3000")
        Dim defaults As String = ""
        Answer(Sub(f)
                   defaults = Find(f, "TextBox5").Text & "/" & Find(f, "TextBox6").Text
                   Fill("TextBox1", "2027/04/01", "TextBox2", "5", "TextBox3", "7", "TextBox4", "9")(f)
               End Sub)
        Behind("InitializeMaster_Click")
        ' The carried-forward amounts default to the last balances, and the new master is open.
        Assert.Equal("47000/250000", defaults)
        Assert.True(InstMenuNewM.Visible)
        Assert.False(InstMenuMain.Visible)
        Assert.Equal("初期化確認", InstMenuNewM.Button1.Text)
        Assert.Equal(3.0, Cell(WshtNewMaster, "A18"))
        Assert.Equal(150000.0, Cell(WshtNewMaster, "G17"))
        ' 297,000 carried forward: the reserve goes down by 3,000 to balance.
        SetCells(WshtNewMaster, "J23", 48000)
        Menu(InstMenuNewM, "Button1")
        Assert.True(InstMenuCnvM.Visible)
        Assert.Equal("マスター登録", InstMenuCnvM.Button1.Text)
        Assert.Equal("県補助金", Cell(WshtReplaceMaster, "C17"))
        Assert.Equal("県からの活動補助金", Cell(WshtReplaceMaster, "E17"))
        Assert.Equal(XlSheetVisibility.xlSheetVisible, Visibility(SetRepAnnualRst))
        Answer(Ok())
        Menu(InstMenuCnvM, "Button1")
        Assert.Empty(Unexpected)
        Assert.Equal({"Confirm"}, Titles)
        Assert.True(InstMenuMain.Visible)
        Assert.False(TempMaster Or TempConvert)
        ' The ledger holds the opening row of the new year only.
        Assert.Equal(#4/1/2027#, Cell(WshtAccount, "A3"))
        Assert.Equal(#3/31/2028#, Cell(WshtAccount, "B3"))
        Assert.Equal({1.0, 5.0, 0.0, 7.0, 9.0}, {"D3", "E3", "F3", "G3", "I3"}.Select(Function(a) CDbl(Cell(WshtAccount, a))))
        Assert.Equal({4.0, 1.0, 47000.0, 250000.0, 1.0}, {"B10", "C10", "H10", "I10", "S10"}.Select(Function(a) CDbl(Cell(WshtAccount, a))))
        Assert.Null(Cell(WshtAccount, "J11"))
        ' Master, cover and reports follow the new master and year.
        Assert.Equal(48000.0, Cell(WshtMaster, "J21"))
        Assert.Equal("2027年度　会計報告書", Cell(RepReportCover, "A1"))
        Assert.Equal(#4/1/2027#, Cell(RepMonthlyAct, "E3"))
        Assert.Equal(297000.0, Cell(RepAnnualRst, "C6"))
        Assert.Equal(48000.0, Cell(RepAnnualRst, "C16"))
        Assert.Equal(0.0, Cell(RepAnnualRst, "C19"))
        Assert.Equal(XlSheetVisibility.xlSheetVeryHidden, Visibility(WshtReplaceMaster))
        ' The book is saved under the year's name beside the original and opens as it was left.
        Dim saved As String = IO.Path.Combine(IO.Path.GetDirectoryName(BookPath), "【2027年度】かんたん出納帳.xlsx")
        Assert.True(IO.File.Exists(saved))
        BookPath = saved
        StartProgram(reopen:=True)
        Assert.Equal(#4/1/2027#, Cell(WshtAccount, "A3"))
        Assert.Equal(48000.0, Cell(WshtMaster, "J21"))
    End Sub

    <Fact>
    Public Sub ChangeRemapsTheLedgerToARenamedItem()
        Answer(Fill("TextBox1", "2026/05/10", "TextBox2", "50000", "CashButton1", "True", "TextBox3", "県より"), Fill("AcctButton6", "True", "ComboBox6", "1"))
        Click("Button1")
        AddExpense("2026/05/11", "3000")
        Behind("ReplaceMaster_Click")
        Assert.Equal("変更確認", InstMenuNewM.Button1.Text)
        ' 雑収入 goes too (予備費 1,000 less to balance): four current revenue lines, three new.
        SetCells(WshtNewMaster, "E20", "県助成金", "F20", 124, "H17", "", "I17", "", "J19", "", "J23", 50000)
        Menu(InstMenuNewM, "Button1")
        Assert.Equal("マスター変更", InstMenuCnvM.Button1.Text)
        ' Neither the code nor the names match, so the user gives the 新No. of the renamed item.
        Assert.Equal(122.0, Cell(WshtReplaceMaster, "D17"))
        Assert.Null(Cell(WshtReplaceMaster, "E17"))
        Assert.Equal("県助成金", Cell(WshtReplaceMaster, "I17"))
        SetCells(WshtReplaceMaster, "E17", 3, "E18", 1)
        Answer(Ok())
        Menu(InstMenuCnvM, "Button1")
        Assert.Empty(Unexpected)
        Assert.Equal({"Info"}, Titles)
        Assert.True(InstMenuMain.Visible)
        Assert.Equal("補助金", Cell(WshtAccount, "D11"))
        Assert.Equal("県助成金", Cell(WshtAccount, "E11"))
        Assert.Equal("県より", Cell(WshtAccount, "F11"))
        Assert.Equal(124.0, Cell(WshtAccount, "S11"))
        Assert.Equal("事務費", Cell(WshtAccount, "D12"))
        Assert.Equal(21.0, Cell(WshtAccount, "S12"))
        Assert.Equal(124.0, Cell(WshtMaster, "F20"))
        Assert.Equal("補助金県助成金", Cell(RepReportCover, "E11"))
        ' The expense lines follow, read below the longer (current) revenue list.
        Assert.Equal({"支出", "事務費", "予備費"}, {"E12", "E13", "E15"}.Select(Function(a) CStr(Cell(RepReportCover, a))))
        Assert.Equal("県助成金", Cell(RepAnnualRst, "B10"))
        ' The entry forms are rebuilt from the new master.
        Assert.Contains("県助成金", CType(Find(InstFormReveCode, "ComboBox6"), ComboBox).Items.Cast(Of Object).Select(Function(x) CStr(x)))
    End Sub

    <Fact>
    Public Sub AddedColumnAndRowsAreCountedAndTotalled()
        Behind("ReplaceMaster_Click")
        ' The new block Q:S comes after the two empty ones (K:M, N:P) of the shipped master; the
        ' blocks are counted in order, so all three are filled.
        Menu(InstMenuNewM, "Button2")
        Assert.Equal(19.0, Cell(WshtNewMaster, "B9"))
        Assert.Equal("END", Cell(WshtNewMaster, "T12"))
        SetCells(WshtNewMaster, "K17", "寄付金", "L17", 14, "M19", 5000, "N17", "繰入金", "O17", 15, "Q17", "助成金", "R17", 16, "S19", 2000)
        Menu(InstMenuNewM, "Button3")
        Assert.Equal(2.0, Cell(WshtNewMaster, "E18"))
        Assert.Equal({22.0, 25.0}, {"B7", "B8"}.Select(Function(a) CDbl(Cell(WshtNewMaster, a))))
        SetCells(WshtNewMaster, "E21", "国補助金", "F21", 123, "G21", 10000)
        Menu(InstMenuNewM, "Button4")
        Assert.Equal({22.0, 26.0}, {"B7", "B8"}.Select(Function(a) CDbl(Cell(WshtNewMaster, a))))
        ' Three items fill rows 24-26: counted only because the new row is inside the count.
        SetCells(WshtNewMaster, "E24", "行事費", "F24", 221, "E25", "会場費", "F25", 222, "G25", 10000, "E26", "印刷費", "F26", 223, "G26", 7000)
        ' Balanced (300,000 + 468,000 - 768,000), so the check lets it through.
        Menu(InstMenuNewM, "Button1")
        Assert.True(TempConvert)
        Assert.Equal(8.0, Cell(WshtReplaceMaster, "G13"))
        Assert.Equal({"助成金", "16"}, {"H22", "J22"}.Select(Function(a) CStr(Cell(WshtReplaceMaster, a))))
        Assert.Equal("印刷費", Cell(WshtReplaceMaster, "I28"))
        Assert.Empty(Unexpected)
    End Sub

    <Fact>
    Public Sub CancelOnEitherMenuGoesBackAndDiscardsTheSheet()
        Behind("ReplaceMaster_Click")
        SetCells(WshtNewMaster, "B17", "年会費")
        Menu(InstMenuNewM, "Button1")
        Menu(InstMenuCnvM, "Button2")
        Assert.False(TempConvert)
        Assert.True(TempMaster)
        Assert.True(InstMenuNewM.Visible)
        Assert.False(InstMenuCnvM.Visible)
        Assert.Null(Cell(WshtReplaceMaster, "A5"))
        Assert.Equal(XlSheetVisibility.xlSheetVeryHidden, Visibility(WshtReplaceMaster))
        Assert.Equal(XlSheetVisibility.xlSheetVeryHidden, Visibility(SetRepMonthlyRst))
        Assert.Equal("年会費", Cell(WshtNewMaster, "B17"))
        Menu(InstMenuNewM, "Button5")
        Assert.False(TempMaster)
        Assert.True(InstMenuMain.Visible)
        Assert.False(InstMenuNewM.Visible)
        Assert.Null(Cell(WshtNewMaster, "B17"))
        Assert.Equal(XlSheetVisibility.xlSheetVeryHidden, Visibility(WshtNewMaster))
        Assert.Equal("会費", Cell(WshtMaster, "B17"))
        Assert.Empty(Unexpected)
    End Sub

    <Fact>
    Public Sub CheckMasterRefusesEachKindOfErrorAndMarksItPink()
        Behind("ReplaceMaster_Click")
        ' One at a time: a code repeated within an account and across accounts, an item code not
        ' above the special codes, a repeated account name, an item amount that is not a number.
        Dim cases As (cell As String, bad As Object, good As Object, marked As String)() = {
            ("F20", 121, 122, "F19 F20"), ("I17", 121, 13, "F19 I17"), ("F19", 0, 121, "F19"),
            ("H21", "事務費", "予備費", "B21 H21"), ("G20", "五万", 50000, "G20")}
        For Each c In cases
            SetCells(WshtNewMaster, c.cell, c.bad)
            Answer(Ok())
            Menu(InstMenuNewM, "Button1")
            Assert.False(TempConvert, c.cell)
            Assert.All(c.marked.Split(" "c), Sub(a) Assert.Equal(Pink, Color(WshtNewMaster, a)))
            SetCells(WshtNewMaster, c.cell, c.good)
        Next
        Assert.Equal(Enumerable.Repeat("Confirm", cases.Length), Titles)
        Assert.True(InstMenuNewM.Visible)
        ' Mended, the same master passes and the marks are gone.
        Menu(InstMenuNewM, "Button1")
        Assert.True(TempConvert)
        Assert.All({"F19", "F20", "I17", "B21", "H21", "G20"}, Sub(a) Assert.NotEqual(Pink, Color(WshtNewMaster, a)))
        Assert.Empty(Unexpected)
    End Sub

    <Fact>
    Public Sub InitFormAndBalanceCheckRefuseBadInput()
        ' After each wrong OK the dialog is looked at again once the dialog loop has run.
        Dim stillOpen As New List(Of Boolean)
        Dim wrongOk = Sub(f As Form, box As String, text As String, nextStep As Action)
                          Find(f, box).Text = text
                          CType(Find(f, "Accept"), Button).PerformClick()
                          f.BeginInvoke(New MethodInvoker(Sub()
                                                              stillOpen.Add(f.Visible)
                                                              nextStep()
                                                          End Sub))
                      End Sub
        Answer(Sub(f) wrongOk(f, "TextBox1", "来年",
                              Sub() wrongOk(f, "TextBox2", "abc",
                                            Sub()
                                                Find(f, "TextBox1").Text = "2027/04/01"
                                                Fill("TextBox2", "1", "TextBox5", "0", "TextBox6", "0")(f)
                                            End Sub)))
        Behind("InitializeMaster_Click")
        Assert.Equal({True, True}, stillOpen)
        ' Nothing carried forward: revenue 451,000 against expenditure 751,000 is refused.
        Answer(Ok())
        Menu(InstMenuNewM, "Button1")
        Assert.Equal({"Confirm"}, Titles)
        Assert.False(TempConvert)
        Assert.All({"D21", "G17"}, Sub(a) Assert.NotEqual(Pink, Color(WshtNewMaster, a)))
        ' 300,000 more revenue balances it.
        SetCells(WshtNewMaster, "J19", 301000)
        Menu(InstMenuNewM, "Button1")
        Assert.True(TempConvert)
        Assert.Empty(Unexpected)
    End Sub

    <Fact>
    Public Sub NewNumberOutOfRangeIsMarkedAndRefused()
        Behind("ReplaceMaster_Click")
        Menu(InstMenuNewM, "Button1")
        ' Four new revenue lines: 4 is the last valid number, 5 and 0 are out of range.
        SetCells(WshtReplaceMaster, "E17", 4, "E18", 5, "E21", 0)
        Answer(Ok())
        Menu(InstMenuCnvM, "Button1")
        Assert.Equal({"Confirm"}, Titles)
        Assert.True(TempConvert)
        Assert.True(InstMenuCnvM.Visible)
        Assert.Equal(Pink, Color(WshtReplaceMaster, "E18"))
        Assert.Equal(Pink, Color(WshtReplaceMaster, "E21"))
        Assert.Equal(RGB(255, 242, 204), Color(WshtReplaceMaster, "E17"))
        Assert.Equal(122.0, Cell(WshtMaster, "F20"))
        Assert.Empty(Unexpected)
    End Sub

    <Fact>
    Public Sub RemappingKeepsVoidedRowsVoided()
        AddExpense("2026/04/20", "3000")
        AddExpense("2026/04/21", "5000")
        SetCells(WshtAccount, "J1", 1)
        SelectCell(WshtAccount, "B12")
        Answer(Press(DialogResult.Yes))
        Click("Button5")
        Assert.Equal(-21.0, Cell(WshtAccount, "S12"))
        Behind("ReplaceMaster_Click")
        SetCells(WshtNewMaster, "C21", 31)
        Menu(InstMenuNewM, "Button1")
        ' The same name gives the default 新No.
        Assert.Equal(1.0, Cell(WshtReplaceMaster, "E21"))
        Answer(Ok())
        Menu(InstMenuCnvM, "Button1")
        Assert.Equal({"Info"}, Titles)
        Assert.Equal(31.0, Cell(WshtAccount, "S11"))
        Assert.Equal(-31.0, Cell(WshtAccount, "S12"))
        Assert.Equal("事務費", Cell(WshtAccount, "D12"))
        Assert.Equal("*5,000", Cell(WshtAccount, "J12"))
        Assert.Equal(1.0, Cell(WshtAccount, "S10"))
        Assert.Empty(Unexpected)
    End Sub

End Class
