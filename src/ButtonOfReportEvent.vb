' Builds report workbooks from the account rows of MyBook when a menu button is clicked. The click
' handler checks state flags, then MakeReports_Click shows a ReportForm dialog and, for each
' checked box, calls one of four builders with the same range of account rows. Each builder starts
' a one-sheet workbook, merges MyBook's styles, and copies template sheets in through
' CopyReportSheet, which runs the copy on its own STA thread. It then rearranges those sheets,
' deletes the starting sheet and saves the book in a folder beside MyBook. Builders report through
' the shared IrcMakeBook field: 0 for success, -1 for an exception, and 1 from MakeAccountBook
' when there is no data.
Imports System.Threading
Imports Excel = NetOffice.ExcelApi
Imports NetOffice.ExcelApi.Enums
Imports NetOffice.OfficeApi.Enums
Imports CommonModule.SharedCommonClass
Partial Friend Class ButtonOfReportEvent
    ''' <summary>
    ''' Set only through the Control property; WithEvents is what connects MenuButton_Click to this
    ''' button's Click event.
    ''' </summary>
    Private WithEvents MenuButton As System.Windows.Forms.Button
    ''' <summary>
    ''' The same object as MenuButton, kept as a plain Control so that IX can read its Name.
    ''' </summary>
    Private myCtrl As System.Windows.Forms.Control
    ''' <summary>
    ''' Subfolder of MyBook.Path where every generated book is saved; MakeReports_Click creates it
    ''' when it is missing and names it in the success message.
    ''' </summary>
    Const ReportDir As String = "出力帳票"
    ''' <summary>
    ''' Shared status for the builder functions. Each builder sets it to 0 before its work and
    ''' returns it at the end, so a value left from an earlier report never carries over.
    ''' </summary>
    Dim IrcMakeBook As Integer = 0

    ''' <summary>
    ''' Setting this both hooks the click event and stores the control. CType throws
    ''' InvalidCastException if the value is not a Button.
    ''' </summary>
    Friend WriteOnly Property Control() As System.Windows.Forms.Control
        Set(value As System.Windows.Forms.Control)
            Me.MenuButton = CType(value, System.Windows.Forms.Button)
            Me.myCtrl = value
        End Set
    End Property

    ''' <summary>
    ''' Reads a number from the control name after removing every "Button" from it: "Button12" gives
    ''' 12, while "Button" or "ButtonA" gives 0. It reads myCtrl, so Control must be set first or
    ''' Name throws NullReferenceException.
    ''' </summary>
    Friend ReadOnly Property IX() As Integer
        Get
            IX = 0
            Dim nostr As String = Me.myCtrl.Name
            nostr = Replace(nostr, "Button", "")
            If nostr = "" Then Exit Property
            ' IsNumeric also accepts decimals, and CInt then rounds them: "Button1.5" gives 2.
            If IsNumeric(nostr) Then
                IX = CInt(nostr)
            End If
        End Get
    End Property

    Private Sub MenuButton_Click(sender As Object, e As EventArgs) Handles MenuButton.Click
        ' When CheckIfCellEdited returns True the click does nothing; the two flags below send the
        ' user to another sheet instead of building reports.
        If CheckIfCellEdited() Then Exit Sub
        If TempConvert = True Then
            MessageOut("[マスター更新]シートで処理を続けてください。", MsgBoxStyle.OkOnly, "Confirm", MsgBoxStyle.Exclamation)
        ElseIf TempMaster = True Then
            MessageOut("[新マスター]シートで処理を続けてください。", MsgBoxStyle.OkOnly, "Confirm", MsgBoxStyle.Exclamation)
        Else
            ' The book stays unprotected only while MakeReports_Click runs and is protected again
            ' after it.
            UnprotectMyBook()
            'target procedure
            Call MakeReports_Click()
            ProtectMyBook()
        End If
    End Sub

    ''' <summary>
    ''' Runs each report chosen in the dialog. The checkboxes are independent, so one click can
    ''' produce up to five books. flgSuccess becomes True if any builder returns 0, so the summary
    ''' message appears even when another report failed and showed its own error.
    ''' </summary>
    Private Sub MakeReports_Click()
        Dim cRange As Excel.Range
        Dim SheetVal As Excel.Worksheet
        Dim reportMonth As String
        Dim sts As Integer
        Dim acctKind As Integer
        Dim flgSuccess As Boolean = False

        ' With MasterExistence at 0 no dialog is shown and nothing is created.
        If MasterExistence = 0 Then Exit Sub
        Dim dlgReportType As ReportForm = New ReportForm
        dlgReportType.StartPosition = FormStartPosition.CenterScreen
        Dim dlgret As DialogResult = dlgReportType.ShowDialog()
        If dlgret = DialogResult.OK Then 'Continue if OK button is pressed.
            Dim foldername As String = MyBook.Path & "\" & ReportDir
            ' An empty result from Dir means nothing with that name exists, so the folder is
            ' created before any builder tries to save into it.
            If FileSystem.Dir(foldername, FileAttribute.Directory).Length = 0 Then
                MkDir(foldername)
            End If
            SheetVal = MyBook.Sheets(WshtAccount)
            With SheetVal
                ' Covers AcctCur rows starting at row AcctSt, columns 2 to 19. With AcctSt = 5 and
                ' AcctCur = 100 that is B5:S104, so cRange(ir, 1) is column B of the ir-th account
                ' row.
                cRange = .Range(.Cells(AcctSt, 2), .Cells(AcctSt + AcctCur - 1, 19))
            End With
            If dlgReportType.ReportBox1.Checked Then
                reportMonth = dlgReportType.ComboBox1.Text
                sts = MakeMonthlyReportBook(cRange, reportMonth)
                If sts = 0 Then
                    flgSuccess = True
                Else
                    MessageOut("月次収支報告書を作成できません。", MsgBoxStyle.OkOnly, "Error", MsgBoxStyle.Exclamation)
                End If
            End If
            If dlgReportType.ReportBox2.Checked Then
                sts = MakeFinancialReportBook(cRange)
                If sts = 0 Then
                    flgSuccess = True
                Else
                    MessageOut("決算報告書を作成できません。", MsgBoxStyle.OkOnly, "Error", MsgBoxStyle.Exclamation)
                End If
            End If
            If dlgReportType.ReportBox3.Checked Then
                sts = MakeCoverCashBankBook(cRange)
                If sts = 0 Then
                    flgSuccess = True
                Else
                    MessageOut("会計報告書表紙、現金出納帳、口座出納帳および特別会計口座出納帳を作成できません。", MsgBoxStyle.OkOnly, "Error", MsgBoxStyle.Exclamation)
                End If
            End If
            ' acctKind picks the book type: 1 and 2 select which pair of amount columns
            ' SetAccountData and the cover rows use.
            If dlgReportType.ReportBox4.Checked Then
                acctKind = 1
                sts = MakeAccountBook(acctKind, cRange)
                If sts = 0 Then
                    flgSuccess = True
                ElseIf sts = 1 Then
                    MessageOut("収入出納帳のデータはありません。", MsgBoxStyle.OkOnly, "Error", MsgBoxStyle.Exclamation)
                Else
                    MessageOut("収入出納帳を作成できません。", MsgBoxStyle.OkOnly, "Error", MsgBoxStyle.Exclamation)
                End If
            End If
            If dlgReportType.ReportBox5.Checked Then
                acctKind = 2
                sts = MakeAccountBook(acctKind, cRange)
                If sts = 0 Then
                    flgSuccess = True
                ElseIf sts = 1 Then
                    MessageOut("支出出納帳のデータはありません。", MsgBoxStyle.OkOnly, "Error", MsgBoxStyle.Exclamation)
                Else
                    MessageOut("支出出納帳を作成できません。", MsgBoxStyle.OkOnly, "Error", MsgBoxStyle.Exclamation)
                End If
            End If
            ' Released only after every builder, because all of them read through the same cRange;
            ' activating SheetVal returns the user to the account sheet.
            cRange.Dispose()
            SheetVal.Activate()
            SheetVal.Dispose()
            If flgSuccess = True Then
                MessageOut("レポートを作成し " & ReportDir & " フォルダーに保存しました。", MsgBoxStyle.OkOnly, "Info", MsgBoxStyle.Exclamation)
            End If
        End If
        ' Runs whether or not OK was pressed, so the dialog is always released.
        dlgReportType.Close()
        dlgReportType.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the monthly book. MakeMonthlyReport fills MyBook's report sheets, the month goes into
    ''' D5, and then the filled sheets are copied out. bRet tracks whether EndSpeedup has already
    ''' run: it turns False right after the call inside Try, so the call after the Try runs only if
    ''' an exception came first.
    ''' </summary>
    Private Function MakeMonthlyReportBook(ByVal cVal As Excel.Range, ByVal reportMonth As String) As Integer
        Dim newBook As Excel.Workbook
        Dim newSheet As Excel.Worksheet
        Dim lng As Integer
        Dim strPath As String
        Dim strExel As String
        Dim bRet As Boolean = True

        StartSpeedup()
        strPath = MyBook.Path & "\"
        ' Name pattern: fixed prefix, the month text in parentheses, today's date as eight digits
        ' yyyyMMdd, and .xlsx.
        strExel = "月別収支報告書(" & reportMonth & ")" & Today.ToString("yyyyMMdd") & ".xlsx"
        IrcMakeBook = 0

        newBook = Nothing
        newSheet = Nothing
        Try
            Call IsBookOpened(strExel)

            ' The user's new-book sheet count is saved and restored at once, so only this Add is
            ' affected.
            lng = MyApp.SheetsInNewWorkbook
            MyApp.SheetsInNewWorkbook = 1
            newBook = MyApp.Workbooks.Add(Excel.Enums.XlWBATemplate.xlWBATWorksheet)
            MyApp.SheetsInNewWorkbook = lng
            ' Alerts are off around Styles.Merge so Excel does not stop to ask about style
            ' conflicts, and print communication is paused during the merge.
            MyApp.DisplayAlerts = False
            MyApp.PrintCommunication = False
            newBook.Styles.Merge(MyBook)
            MyApp.PrintCommunication = True
            MyApp.DisplayAlerts = True
            Call MakeMonthlyReport(cVal)
            ' D5 of the result sheet in MyBook gets the chosen month and is recalculated before
            ' copying, so the copy carries that month's figures; the sheet is unprotected only for
            ' this write.
            Call UnprotectSheet(RepMonthlyRst)
            newSheet = MyBook.Sheets(RepMonthlyRst)
            With newSheet
                .Range("D5").Value = reportMonth
                .Calculate()
            End With
            Call ProtectSheet(RepMonthlyRst)
            ' Inserted before sheet 1, so the copy becomes sheet 1 and the starting blank sheet
            ' moves to position 2.
            Call CopyReportSheet(MyBook, RepMonthlyAct, newBook, 1, "Before")
            newSheet = newBook.Sheets(1)
            With newSheet
                ' Positional Protect arguments: the sixth and eighth True values allow formatting
                ' cells and rows while the sheet stays protected.
                .Protect(Nothing, Nothing, Nothing, Nothing, Nothing, True, Nothing, True)
            End With
            lng = newBook.Sheets.Count
            ' Placed after sheet 1, so the order becomes activity sheet, result sheet, blank
            ' sheet; the blank one is therefore last and is the sheet deleted just below (sheet 3
            ' of 3).
            Call CopyReportSheet(MyBook, RepMonthlyRst, newBook, 1, "After")
            Call ArrangeReportSheet(newBook, RepMonthlyRst)
            lng = newBook.Sheets.Count
            ' Alerts stay off through Delete and SaveAs, so neither the delete confirmation nor an
            ' overwrite prompt for a same-named file appears.
            MyApp.DisplayAlerts = False
            newSheet = newBook.Sheets(lng)
            With newSheet
                .Delete()
            End With
            newSheet = newBook.Sheets(RepMonthlyRst)
            With newSheet
                .Activate()
            End With
            Call EndSpeedup()
            bRet = False
            newBook.SaveAs(strPath & ReportDir & "\" & strExel)
            newBook.Close()
            MyApp.DisplayAlerts = True
        Catch ex As Exception
            ' Any failure closes the new book without saving and returns -1; DisplayAlerts is
            ' switched back on here because the normal path that restores it was skipped.
            IrcMakeBook = -1
            If Not newBook Is Nothing Then newBook.Close(False)
            MyApp.DisplayAlerts = True
        End Try
        If bRet = True Then
            Call EndSpeedup()
        End If
        If Not newSheet Is Nothing Then
            newSheet.Dispose()
        End If
        If Not newBook Is Nothing Then
            newBook.Dispose()
        End If
        Return IrcMakeBook
    End Function

    ''' <summary>
    ''' Copies the named sheet of fromBook to just before or after sheet sheetNo of toBook. For
    ''' MyBook the source is unprotected around the copy and protected again afterwards. A
    ''' very-hidden source is made visible for the copy and hidden again afterwards, so MyBook ends
    ''' as it started.
    ''' </summary>
    Private Sub CopyReportSheet(ByVal fromBook As Excel.Workbook,
                                ByVal sheetName As String, ByVal toBook As Excel.Workbook, ByVal sheetNo As Integer,
                                ByVal pos As String)
        Dim fromSheet As Excel.Worksheet
        Dim toSheet As Excel.Worksheet
        Dim flg As Integer

        fromSheet = fromBook.Sheets(sheetName)
        toSheet = toBook.Sheets(sheetNo)
        If fromBook Is MyBook Then Call UnprotectSheet(sheetName)
        flg = 0
        ' flg remembers whether visibility was changed, so only a sheet that was very hidden is
        ' hidden again.
        If fromSheet.Visible = XlSheetVisibility.xlSheetVeryHidden Then
            flg = 1
            fromSheet.Visible = XlSheetVisibility.xlSheetVisible
        End If
        CopyReportSheetTask(fromSheet, toSheet, pos)
        ' Setting CutCopyMode to 0 cancels any copy mode Excel is left in after the copy.
        MyApp.CutCopyMode = CType(0, XlCutCopyMode)
        ' The anchor sheet of the target book is left visible after the copy.
        toSheet.Visible = XlSheetVisibility.xlSheetVisible
        toSheet.Dispose()
        If flg = 1 Then fromSheet.Visible = XlSheetVisibility.xlSheetVeryHidden
        If fromBook Is MyBook Then Call ProtectSheet(sheetName)
        fromSheet.Dispose()
        Return
    End Sub

    ''' <summary>
    ''' Runs the copy on a new STA background thread and blocks on Join, so the caller continues
    ''' only once the copy has ended. The sheets and position travel in one object array.
    ''' </summary>
    Private Sub CopyReportSheetTask(ByVal fromSheet As Excel.Worksheet, ByVal toSheet As Excel.Worksheet, ByVal pos As String)
        Dim th As New Thread(New ParameterizedThreadStart(AddressOf CopyReportSheetInSta))
        th.SetApartmentState(ApartmentState.STA)
        th.IsBackground = True
        ' The array order (source, target, position) must match the unpacking in
        ' CopyReportSheetInSta.
        th.Start(New Object() {fromSheet, toSheet, pos})
        th.Join()
    End Sub

    ''' <summary>
    ''' Thread body for CopyReportSheetTask. An exception from Copy is caught and dropped here, so
    ''' callers see only whether the expected sheet exists afterwards.
    ''' </summary>
    Private Sub CopyReportSheetInSta(parameters As Object)
        Dim sheets As Object() = CType(parameters, Object())
        Dim fromSheet As Excel.Worksheet = CType(sheets(0), Excel.Worksheet)
        Dim toSheet As Excel.Worksheet = CType(sheets(1), Excel.Worksheet)
        Dim pos As String = CType(sheets(2), String)
        Try 'copy sheet
            ' Only the exact string "Before" uses the Before argument; any other value, "After"
            ' included, places the copy after toSheet.
            If pos = "Before" Then
                fromSheet.Copy(toSheet)
            Else
                fromSheet.Copy(Nothing, toSheet)
            End If
        Catch ex As Exception
        End Try
        Return
    End Sub

    ''' <summary>
    ''' Reworks a sheet already copied into reportBook. The title is taken from MyBook's sheet, the
    ''' workbook prefix is removed from formulas so they point inside reportBook, and chosen cells
    ''' are turned into values and unlocked. Then protection is restored with cell and row
    ''' formatting allowed.
    ''' </summary>
    Private Sub ArrangeReportSheet(ByVal reportBook As Excel.Workbook, ByVal sheetName As String)
        Dim MastView As Excel.Worksheet
        Dim reportTitle As String
        Dim rangeEdit As Excel.Range
        Dim rangeMonth As Excel.Range
        Dim formulaEdit As String
        Dim bookName As String
        Dim cell As Excel.Range
        Dim val As String
        Dim objvalidation As Excel.Validation

        MastView = MyBook.Sheets(sheetName)
        With MastView
            ' The title is read from MyBook's own sheet and written as a plain value into A1 of
            ' the copy.
            reportTitle = .Range("A1").Value
        End With
        MastView = reportBook.Sheets(sheetName)
        bookName = MyBook.Name
        With MastView 'arrange sheet 1
            .Range("A1").Value = reportTitle
            rangeEdit = .UsedRange
            cell = Nothing
            For Each cell In rangeEdit
                If cell.HasFormula Then
                    formulaEdit = cell.Formula
                    ' A copied formula still names MyBook in brackets; removing "[" & bookName &
                    ' "]" makes "=[Acct.xlsx]Sheet1!B2" read "=Sheet1!B2", so it resolves to the
                    ' same-named sheet copied into the report book.
                    cell.Formula = Replace(formulaEdit, "[" & bookName & "]", "")
                End If
            Next
            cell.Dispose()
            ' The monthly result sheet keeps its formulas live. Its D5 dropdown is rebuilt to list
            ' E5:P5 (twelve cells) of the activity sheet inside the report book, and D5's value is
            ' read first and written back afterwards.
            If sheetName = RepMonthlyRst Then
                Call DeleteAllShapes(MastView, "d&s")
                rangeMonth = MastView.Range("D5")
                val = rangeMonth.Value
                objvalidation = rangeMonth.Validation
                objvalidation.Delete()
                objvalidation.Add(XlDVType.xlValidateList, XlDVAlertStyle.xlValidAlertWarning, XlFormatConditionOperator.xlBetween, "=" & RepMonthlyAct & "!$E$5:$P$5")
                objvalidation = Nothing
                rangeMonth.Value = val
                rangeMonth = Nothing
            Else
                With rangeEdit
                    .Cells.FormulaHidden = False
                    .Value = .Value
                End With
            End If
            .Range("A1:F3").Locked = False
            rangeEdit = Nothing
            ' Protection is removed before the column-6 ranges below are unlocked and turned into
            ' values, and restored at the end.
            .Unprotect()
            ' Column F rows RstOrg+1 to RedAft, then EstAft+1 to EedAft-2, are unlocked and frozen
            ' to values.
            rangeEdit = .Range(.Cells(RstOrg + 1, 6), .Cells(RedAft, 6))
            With rangeEdit
                .Locked = False
                .FormulaHidden = False
                .Value = .Value
            End With
            rangeEdit = .Range(.Cells(EstAft + 1, 6), .Cells(EedAft - 2, 6))
            With rangeEdit
                .Locked = False
                .FormulaHidden = False
                .Value = .Value
            End With
            ' Row EedAft-1 is unlocked but keeps its formula, unlike the cells around it, so it
            ' still recalculates in the report.
            rangeEdit = .Cells(EedAft - 1, 6)
            With rangeEdit
                .Locked = False
                .FormulaHidden = False
            End With
            rangeEdit = .Cells(EedAft, 6)
            With rangeEdit
                .Locked = False
                .FormulaHidden = False
                .Value = .Value
            End With
            rangeEdit = .Cells(DifAft, 6)
            With rangeEdit
                .Locked = False
                .FormulaHidden = False
                .Value = .Value
            End With
            rangeEdit.Dispose()
            ' Same arguments as in MakeMonthlyReportBook: formatting of cells and rows stays
            ' allowed under protection.
            .Protect(Nothing, Nothing, Nothing, Nothing, Nothing, True, Nothing, True)
        End With
        MastView.Dispose()
        Return
    End Sub

    ''' <summary>
    ''' Builds the financial book from the interim and annual result sheets. The monthly activity
    ''' sheet is copied in first so the redirected formulas in ArrangeReportSheet resolve inside the
    ''' new book before being frozen, and it is deleted afterwards.
    ''' </summary>
    Private Function MakeFinancialReportBook(ByVal cVal As Excel.Range) As Integer
        Dim newBook As Excel.Workbook
        Dim newSheet As Excel.Worksheet
        Dim lng As Integer
        Dim strPath As String
        Dim strExel As String
        Dim bRet As Boolean = True

        StartSpeedup()
        strPath = MyBook.Path & "\"
        strExel = "決算報告書" & Today.ToString("yyyyMMdd") & ".xlsx"
        IrcMakeBook = 0

        newBook = Nothing
        newSheet = Nothing
        Try
            Call IsBookOpened(strExel)

            lng = MyApp.SheetsInNewWorkbook
            MyApp.SheetsInNewWorkbook = 1
            newBook = MyApp.Workbooks.Add(Excel.Enums.XlWBATemplate.xlWBATWorksheet)
            MyApp.SheetsInNewWorkbook = lng
            MyApp.DisplayAlerts = False
            MyApp.PrintCommunication = False
            newBook.Styles.Merge(MyBook)
            MyApp.PrintCommunication = True
            MyApp.DisplayAlerts = True
            ' MakeMonthlyReport fills MyBook's report sheets before anything is copied out.
            Call MakeMonthlyReport(cVal)

            Call CopyReportSheet(MyBook, RepMonthlyAct, newBook, 1, "Before")
            Call CopyReportSheet(MyBook, RepInterimRst, newBook, 1, "Before")
            Call ArrangeReportSheet(newBook, RepInterimRst)
            ' Sheet order trace: after the first two copies it is interim, activity, blank; the
            ' annual sheet goes after sheet 1, giving interim, annual, activity, blank.
            Call CopyReportSheet(MyBook, RepAnnualRst, newBook, 1, "After")
            Call ArrangeReportSheet(newBook, RepAnnualRst)
            MyApp.DisplayAlerts = False
            ' Deleting sheet 3 twice removes the activity sheet and then the blank sheet that
            ' moved into position 3, leaving only interim and annual.
            newSheet = newBook.Sheets(3)
            newSheet.Delete()
            newSheet = newBook.Sheets(3)
            newSheet.Delete()
            newSheet = newBook.Sheets(1)
            newSheet.Activate()
            Call EndSpeedup()
            bRet = False
            newBook.SaveAs(strPath & ReportDir & "\" & strExel)
            newBook.Close()
            MyApp.DisplayAlerts = True
        Catch ex As Exception
            IrcMakeBook = -1
            If Not newBook Is Nothing Then newBook.Close(False)
            MyApp.DisplayAlerts = True
        End Try
        If bRet = True Then
            Call EndSpeedup()
        End If
        If Not newSheet Is Nothing Then
            newSheet.Dispose()
        End If
        If Not newBook Is Nothing Then
            newBook.Dispose()
        End If
        Return IrcMakeBook
    End Function

    ''' <summary>
    ''' Builds the cover book. The cover supplies three sheet names from A4:A6, and one template
    ''' sheet is copied and renamed for two data kinds, each filled by SetCashBankData and given a
    ''' pivot sheet when it has rows. The template itself is finally renamed with the third name and
    ''' filled with sample rows.
    ''' </summary>
    Private Function MakeCoverCashBankBook(ByVal cVal As Excel.Range) As Integer
        Dim newBook As Excel.Workbook
        Dim newSheet As Excel.Worksheet
        Dim newSheetPvt As Excel.Worksheet
        Dim valSheet As Excel.Range
        Dim colSheet As Excel.Range
        Dim lng As Integer
        Dim sts As Integer
        Dim kind As Integer
        Dim strPath As String
        Dim strExel As String
        Dim strRange() As String = New String(2) {}
        Dim shpTextBox As Excel.Shape
        Dim Left As Single
        Dim Top As Single
        Dim wdtTextBox As Single
        Dim hgtTextBox As Single
        Dim bRet As Boolean = True

        StartSpeedup()
        ' In an Excel header, "&16" sets the font size to 16; the fiscal year and a full-width
        ' space follow, and each sheet appends its own title.
        Dim strPage As String = "&16 " & FYearStDate.ToString("yyyy年度") & "　"
        Dim excelName As String
        strPath = MyBook.Path & "\"
        excelName = "会計報告書［表紙＆現金出納帳＆口座出納帳］"
        strExel = excelName & Today.ToString("yyyyMMdd") & ".xlsx"
        IrcMakeBook = 0

        newBook = Nothing
        newSheet = Nothing
        newSheetPvt = Nothing
        Try
            Call IsBookOpened(strExel)

            lng = MyApp.SheetsInNewWorkbook
            MyApp.SheetsInNewWorkbook = 1
            newBook = MyApp.Workbooks.Add(Excel.Enums.XlWBATemplate.xlWBATWorksheet)
            MyApp.SheetsInNewWorkbook = lng
            MyApp.DisplayAlerts = False
            MyApp.PrintCommunication = False
            newBook.Styles.Merge(MyBook)
            MyApp.PrintCommunication = True
            MyApp.DisplayAlerts = True

            'cover sheet  and delete columns after copy
            Call CopyReportSheet(MyBook, RepReportCover, newBook, 1, "Before")
            newSheet = newBook.Sheets(RepReportCover)
            ' Cover cells A4:A6 are read before columns D:G are deleted and become the names of
            ' the three sheets built below.
            strRange(0) = newSheet.Range("A4").Value
            strRange(1) = newSheet.Range("A5").Value
            strRange(2) = newSheet.Range("A6").Value
            newSheet.Range("D:G").Delete()


            '********************************************************************
            'cash book and bank account book
            lng = newBook.Sheets.Count
            ' Trace: the book holds cover and blank, so the template goes before sheet 2; the
            ' blank then becomes sheet 3 and is deleted, leaving cover and template.
            Call CopyReportSheet(MyBook, TplCashBank, newBook, lng, "Before")
            lng = newBook.Sheets.Count
            MyApp.DisplayAlerts = False
            newSheet = newBook.Sheets(lng)
            newSheet.Delete()
            MyApp.DisplayAlerts = True


            '********************************************************************
            'making report sheets
            newSheetPvt = Nothing
            kind = 1
            ' Each pass copies the last sheet (the template) in front of itself and fills the
            ' copy. On pass 1 the copy is sheet 2 and its pivot goes to 3, which pushes the
            ' template to 4; on pass 2 the copy is sheet 4, so the template always stays last.
            Do
                lng = newBook.Sheets.Count
                newSheet = newBook.Sheets(lng)
                Call CopyReportSheet(newBook, newSheet.Name, newBook, lng, "Before")
                newSheet = newBook.Sheets(lng)
                newSheet.Name = strRange(kind - 1)
                sts = SetCashBankData(newSheet, kind, cVal)  'write data in sheet
                ' SetCashBankData returns the last written row and data starts at row 3, so a
                ' value above 2 means at least one row; an empty kind keeps its sheet but gets no
                ' header or pivot.
                If sts > 2 Then
                    newSheet = newBook.Sheets(lng)
                    MyApp.PrintCommunication = False
                    With newSheet
                        If kind = 1 Then
                            .PageSetup.CenterHeader = strPage & "現金出納帳"
                        Else
                            .PageSetup.CenterHeader = strPage & "口座出納帳"
                        End If
                    End With
                    MyApp.PrintCommunication = True
                    ' Adding after sheet lng places the pivot sheet directly after the data sheet
                    ' it summarises.
                    newSheetPvt = newBook.Sheets.Add(Nothing, newBook.Sheets(lng))
                    newSheetPvt.Name = strRange(kind - 1) & "ピボット"
                    Call MakeCashBankPivot(newBook, newSheet, newSheetPvt, sts)
                End If
                kind = kind + 1
            Loop While kind <= 2

            '********************************************************************
            'making report special account sheets
            lng = newBook.Sheets.Count
            ' The template left at the end becomes the third sheet, named from cover cell A6, and
            ' is filled with sample rows.
            newSheet = newBook.Sheets(lng)
            newSheet.Name = strRange(2)
            With newSheet
                MyApp.PrintCommunication = False
                .PageSetup.CenterHeader = strPage & "特別会計出納帳"
                MyApp.PrintCommunication = True
                ' A3:H3 and A4:H4 are passed to CopyRangeTask before the sample values are written
                ' into both rows.
                valSheet = .Range("A3:H3")
                colSheet = .Range("A4:H4")
                Call CopyRangeTask(valSheet, colSheet)
                valSheet.Dispose()
                colSheet.Dispose()
                .Range("A3").Value = 4
                .Range("B3").Value = 1
                .Range("C3").Value = "(例)自治会館補修積立金"
                .Range("E3").Value = "(例)期首残高"
                .Range("F3").Value = 10000000
                .Range("A4").Value = 9
                .Range("B4").Value = 30
                .Range("C4").Value = "(例)積立金"
                .Range("E4").Value = "(例)自治会館補修積立金"
                .Range("F4").Value = 500000
                ' Unlike the data sheets, whose totals end at their last row, these totals cover a
                ' fixed F3:F100 and G3:G100; SUBTOTAL 9 sums only rows that are not filtered out.
                .Range("F1").Formula = "=SUBTOTAL(9,F3:F100)"
                .Range("G1").Formula = "=SUBTOTAL(9,G3:G100)"
                .Range("H1").Formula = "=F1-G1"
                ' The note box starts at C10 and spans to the left edge of F10; AutoSize then sets
                ' its height to fit the text.
                Left = .Range("C10").Left
                Top = .Range("C10").Top
                wdtTextBox = .Range("F10").Left - Left
                hgtTextBox = 100.0
                shpTextBox = .Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, Left, Top, wdtTextBox, hgtTextBox)
                With shpTextBox
                    .TextFrame.Characters.Text = "上記のデータはサンプルです。本シートに該当するデータがあれば、すべて正しく記述してください。"
                    .TextFrame.AutoSize = True
                    With .TextFrame2
                        .TextRange.Font.NameFarEast = FontName
                        .WordWrap = MsoTriState.msoTrue
                    End With
                    With .Fill
                        .Visible = MsoTriState.msoTrue
                        .ForeColor.RGB = RGB(255, 255, 204)
                        .Transparency = 0
                        .Solid()
                    End With
                    ' PrintObject False keeps the note on screen but out of printouts.
                    .ControlFormat.PrintObject = False
                End With
                shpTextBox.Dispose()
            End With
            '********************************************************************

            MyApp.DisplayAlerts = False
            newSheet = newBook.Sheets(RepReportCover)
            newSheet.Activate()
            Call EndSpeedup()
            bRet = False
            newBook.SaveAs(strPath & ReportDir & "\" & strExel)
            newBook.Close()
            MyApp.DisplayAlerts = True
        Catch ex As Exception
            IrcMakeBook = -1
            If Not newBook Is Nothing Then newBook.Close(False)
            MyApp.DisplayAlerts = True
        End Try
        If bRet = True Then
            Call EndSpeedup()
        End If
        If Not newSheet Is Nothing Then
            newSheet.Dispose()
        End If
        If Not newSheetPvt Is Nothing Then
            newSheetPvt.Dispose()
        End If
        If Not newBook Is Nothing Then
            newBook.Dispose()
        End If
        Return IrcMakeBook
    End Function

    ''' <summary>
    ''' Copies one kind of transaction from the account range into sheetObj starting at row 3 and
    ''' returns the last row written (2 when nothing matched). Kind 1 reads cVal columns 7 and 9,
    ''' kind 2 columns 8 and 10. Only rows whose column 18 is above 0 and that have either amount
    ''' are copied.
    ''' </summary>
    Private Function SetCashBankData(ByVal sheetObj As Excel.Worksheet, kind As Integer, ByVal cVal As Excel.Range) As Integer
        Dim wkRange1 As Excel.Range
        Dim wkRange2 As Excel.Range
        Dim rowSheet As Integer
        Dim acctIndex As Integer
        Dim ir As Integer
        Dim cntVal As Integer

        With sheetObj
            rowSheet = 3 - 1
            For ir = 1 To AcctCur 'transaction section
                acctIndex = cVal(ir, 18).Value
                If acctIndex > 0 Then
                    If CheckIfBlank(cVal(ir, kind + 6).Value) = False Or CheckIfBlank(cVal(ir, kind + 8).Value) = False Then
                        rowSheet = rowSheet + 1
                        .Cells(rowSheet, 1).Value = cVal(ir, 1).Value
                        .Cells(rowSheet, 2).Value = cVal(ir, 2).Value
                        .Cells(rowSheet, 3).Value = cVal(ir, 3).Value
                        .Cells(rowSheet, 4).Value = cVal(ir, 4).Value
                        ' Columns 5 and 6 are joined into one text with a full-width space between
                        ' them only when both are present; otherwise the filled one alone is
                        ' written.
                        If CheckIfBlank(cVal(ir, 5).Value) = True Or CheckIfBlank(cVal(ir, 6).Value) = True Then
                            .Cells(rowSheet, 5).Value = cVal(ir, 5).Value
                        Else
                            .Cells(rowSheet, 5).Value = CType(cVal(ir, 5).Value, String) & "　"
                        End If
                        .Cells(rowSheet, 5).Value = CType(.Cells(rowSheet, 5).Value, String) & CType(cVal(ir, 6).Value, String)
                        .Cells(rowSheet, 6).Value = cVal(ir, kind + 6).Value
                        If CheckIfBlank(.Cells(rowSheet, 6).Value) = True Then
                            ' An empty first amount is written as a lone apostrophe instead of
                            ' being left blank.
                            .Cells(rowSheet, 6).Value = "'"
                        End If
                        .Cells(rowSheet, 7).Value = cVal(ir, kind + 8).Value
                        ' Column 8 gets a prefix and a value: column 14 when the first amount is
                        ' present, column 15 otherwise. Column 16 is used only when the chosen
                        ' column was blank (cntVal still 0).
                        cntVal = 0
                        If CheckIfBlank(cVal(ir, kind + 6).Value) = False Then
                            If CheckIfBlank(cVal(ir, 14).Value) = False Then
                                cntVal = 1
                                .Cells(rowSheet, 8).Value = "入 " & CType(cVal(ir, 14).Value, String)
                            End If
                        Else
                            If CheckIfBlank(cVal(ir, 15).Value) = False Then
                                cntVal = 1
                                .Cells(rowSheet, 8).Value = "出 " & CType(cVal(ir, 15).Value, String)
                            End If
                        End If
                        If cntVal = 0 And CheckIfBlank(cVal(ir, 16).Value) = False Then
                            .Cells(rowSheet, 8).Value = "振 " & CType(cVal(ir, 16).Value, String)
                        End If
                    End If
                End If
            Next ir
            ' With rows 3 to 10 filled, rowSheet is 10 and the totals read F3:F10 and G3:G10, with
            ' H1 as their difference.
            .Range("F1").Formula = "=SUBTOTAL(9,F3:F" & rowSheet & ")"
            .Range("G1").Formula = "=SUBTOTAL(9,G3:G" & rowSheet & ")"
            .Range("H1").Formula = "=F1-G1"
            ' Row 3 already has the template's formatting, so formats are copied down only when
            ' there is at least a second row.
            If rowSheet > 3 Then
                wkRange1 = .Range(.Cells(3, 1), .Cells(3, 8))
                wkRange2 = .Range(.Cells(4, 1), .Cells(rowSheet, 8))
                wkRange1.Copy()
                wkRange2.PasteSpecial(XlPasteType.xlPasteFormats)
                MyApp.CutCopyMode = CType(0, XlCutCopyMode)
                wkRange1.Dispose()
                wkRange2.Dispose()
                With .Range("A3:A" & rowSheet)
                    ' The relative "=$A2" makes each cell in column A compare with the one above
                    ' it; a repeated value is drawn in white and so looks blank. SetFirstPriority
                    ' moves the new rule to index 1, which is why FormatConditions(1) is the one
                    ' styled.
                    .FormatConditions.Add(Excel.Enums.XlFormatConditionType.xlCellValue, XlFormatConditionOperator.xlEqual, "=$A2")
                    .FormatConditions(.FormatConditions.Count).SetFirstPriority()
                    With .FormatConditions(1).Font
                        .Strikethrough = False
                        .ThemeColor = XlThemeColor.xlThemeColorDark1
                        .Color = RGB(255, 255, 255)
                        .TintAndShade = 0
                    End With
                    .FormatConditions(1).StopIfTrue = False
                End With
            End If
            .Activate()
            .Range("A1").Select()
        End With

        ' The pivot builder uses this row as the end of its A2:H source range, with row 2 as the
        ' header row.
        Return rowSheet
    End Function

    ''' <summary>
    ''' Creates one pivot table from rows 2 to rowNo of SheetRpt0 on SheetRpt1. Fields are found by
    ''' the header texts in row 2: columns 1, 2 and 5 become row fields, 3 and 4 column fields, and
    ''' 6 and 7 are summed with thousands separators.
    ''' </summary>
    Private Sub MakeCashBankPivot(ByVal reportBook As Excel.Workbook, ByVal SheetRpt0 As Excel.Worksheet, ByVal SheetRpt1 As Excel.Worksheet, ByVal rowNo As Integer)
        Dim pvtCache As Excel.PivotCache
        Dim pvtTable As Excel.PivotTable
        Dim pvtfield As Excel.PivotField

        'create PivotTable
        pvtCache = reportBook.PivotCaches.Create(Excel.Enums.XlPivotTableSourceType.xlDatabase, SheetRpt0.Range("A2:H" & CStr(rowNo)))
        pvtTable = pvtCache.CreatePivotTable(SheetRpt1.Range("A1"))
        'set PivotTable fields
        With pvtTable
            pvtfield = .PivotFields(SheetRpt0.Cells(2, 1).Value)
            pvtfield.Orientation = XlPivotFieldOrientation.xlRowField
            pvtfield = .PivotFields(SheetRpt0.Cells(2, 2).Value)
            pvtfield.Orientation = XlPivotFieldOrientation.xlRowField
            pvtfield = .PivotFields(SheetRpt0.Cells(2, 5).Value)
            pvtfield.Orientation = XlPivotFieldOrientation.xlRowField
            pvtfield = .PivotFields(SheetRpt0.Cells(2, 3).Value)
            pvtfield.Orientation = XlPivotFieldOrientation.xlColumnField
            pvtfield = .PivotFields(SheetRpt0.Cells(2, 4).Value)
            pvtfield.Orientation = XlPivotFieldOrientation.xlColumnField
            .TableStyle2 = "PivotStyleMedium10"
            .ShowTableStyleRowStripes = True
            .ShowTableStyleColumnStripes = True
            .CompactLayoutColumnHeader = "項目"
            .CompactLayoutRowHeader = "月/日/摘要"
            pvtfield = .PivotFields(SheetRpt0.Cells(2, 6).Value)
            With pvtfield
                .Orientation = XlPivotFieldOrientation.xlDataField
                .Function = XlConsolidationFunction.xlSum
                .NumberFormat = "#,##0"
            End With
            pvtfield = .PivotFields(SheetRpt0.Cells(2, 7).Value)
            With pvtfield
                .Orientation = XlPivotFieldOrientation.xlDataField
                .Function = XlConsolidationFunction.xlSum
                .NumberFormat = "#,##0"
            End With
        End With
        pvtfield.Dispose()
        pvtCache.Dispose()
        pvtTable.Dispose()
        Return
    End Sub

    ''' <summary>
    ''' Builds an account book for kind 1 or 2. Account names and codes come from the cover sheet of
    ''' MyBook. SetAccountData fills a data sheet, pivot sheets are added, and a working copy of the
    ''' data is split into one sheet per account. Status 1 is returned when the data sheet has no
    ''' rows.
    ''' </summary>
    Private Function MakeAccountBook(ByVal kind As Integer, ByVal cVal As Excel.Range) As Integer
        Dim newBook As Excel.Workbook
        Dim newSheet As Excel.Worksheet
        Dim newSheetData As Excel.Worksheet
        Dim newSheetPvt As Excel.Worksheet
        Dim newSheetPvt4i As Excel.Worksheet
        Dim subkind As Integer
        Dim lng As Integer
        Dim sts As Integer
        Dim itemFirstRow As Integer
        Dim strPath As String
        Dim strExel As String
        Dim itemLastRow As Integer
        Dim bRet As Boolean = True
        Dim kind2title As String
        Dim rowSheet As Integer
        Dim ir As Integer
        Dim Nacct As Integer
        Dim acctStAndEdCode(,) As String
        Dim acctSorted() As Integer

        StartSpeedup()
        Dim strPage As String = "&16 " & FYearStDate.ToString("yyyy年度") & "　"
        Dim excelName As String
        strPath = MyBook.Path & "\"
        If kind = 1 Then kind2title = "収入出納帳" Else kind2title = "支出出納帳"
        excelName = "会計報告書［" & kind2title & "］"
        strExel = excelName & Today.ToString("yyyyMMdd") & ".xlsx"
        IrcMakeBook = 0
        newBook = Nothing
        newSheet = Nothing
        newSheetData = Nothing
        newSheetPvt = Nothing
        newSheetPvt4i = Nothing
        Try
            Call IsBookOpened(strExel)
            lng = MyApp.SheetsInNewWorkbook
            MyApp.SheetsInNewWorkbook = 1
            newBook = MyApp.Workbooks.Add(Excel.Enums.XlWBATemplate.xlWBATWorksheet)
            MyApp.SheetsInNewWorkbook = lng
            MyApp.DisplayAlerts = False
            MyApp.PrintCommunication = False
            newBook.Styles.Merge(MyBook)
            MyApp.PrintCommunication = True
            MyApp.DisplayAlerts = True

            newSheet = MyBook.Sheets(RepReportCover)
            If kind = 1 Then
                itemFirstRow = newSheet.Range("D3").Value
                itemLastRow = CInt(newSheet.Range("D4").Value) - 1
                rowSheet = 0
            Else
                itemFirstRow = newSheet.Range("D4").Value
                itemLastRow = CInt(newSheet.Range("D5").Value) - 1
                rowSheet = 1
            End If

            ' Worked example: with D3 = 10 and D4 = 16 on the cover, itemFirstRow is 10, itemLastRow is
            ' 15 and Nacct is 5. Cover rows 10 to 15 then fill entries 0 to 5. Entry 0 names the
            ' data sheet, and entries 1 to Nacct are the accounts. Expense books read D4 and D5
            ' and get one extra entry.
            Nacct = itemLastRow - itemFirstRow
            ' rowSheet holds only 0 or 1 here and widens both arrays: Nacct = 5 gives indexes 0 to
            ' 5 for kind 1 and 0 to 6 for kind 2.
            ReDim acctStAndEdCode(Nacct + rowSheet, 1)
            ReDim acctSorted(Nacct + rowSheet)
            With newSheet
                For ir = 0 To Nacct
                    acctStAndEdCode(ir, 0) = CType(.Cells(itemFirstRow + ir, 1).Value, String)
                    acctStAndEdCode(ir, 1) = CType(.Cells(itemFirstRow + ir, 5).Value, String)
                    If CheckIfBlank(.Cells(itemFirstRow + ir, 4).Value) = True Then
                        acctSorted(ir) = 0
                    Else
                        ' Column D holds a cover row number, and subtracting itemFirstRow turns it into
                        ' an entry index. Cover row 12 with D = 14 gives acctSorted(2) = 4, so
                        ' that sheet takes codes 2 to 4. A blank D gives 0, which means code 2
                        ' alone.
                        acctSorted(ir) = CInt(.Cells(itemFirstRow + ir, 4).Value) - itemFirstRow
                    End If
                Next ir
                ' The spare slot takes its name and code from the cover row after itemLastRow, and
                ' its index 0 marks a single code. MakeEachAccountSheet handles this index apart,
                ' collecting rows that matched no account code.
                If kind = 2 Then
                    acctStAndEdCode(Nacct + 1, 0) = CType(.Cells(itemLastRow + 1, 1).Value, String)
                    acctStAndEdCode(Nacct + 1, 1) = CType(.Cells(itemLastRow + 1, 5).Value, String)
                    acctSorted(Nacct + 1) = 0
                End If
            End With
            lng = newBook.Sheets.Count
            ' The template goes before the blank sheet at position 1; the blank moves to position
            ' 2 and is deleted, so the data sheet is the only sheet left.
            Call CopyReportSheet(MyBook, TplAccount, newBook, lng, "Before")
            lng = lng + 1
            MyApp.DisplayAlerts = False
            newSheetData = newBook.Sheets(lng)
            newSheetData.Delete()
            MyApp.DisplayAlerts = True

            lng = newBook.Sheets.Count
            newSheetData = newBook.Sheets(lng)
            newSheetData.Name = acctStAndEdCode(0, 0)
            sts = SetAccountData(newSheetData, kind, cVal, subkind)
            ' With no data rows the book is closed unsaved and status 1 lets MakeReports_Click
            ' show its no-data message.
            If sts > 2 Then
                With newSheetData
                    MyApp.PrintCommunication = False
                    .PageSetup.CenterHeader = strPage & kind2title
                    MyApp.PrintCommunication = True
                End With
                newSheetPvt = newBook.Sheets.Add(Nothing, newSheetData)
                newSheetPvt.Name = acctStAndEdCode(0, 0) & "(科目別ピボット)"
                ' subkind, as left after SetAccountData, decides whether a second pivot sheet is
                ' added and passed on.
                If subkind <> 0 Then
                    lng = newBook.Sheets.Count
                    newSheetPvt4i = newBook.Sheets.Add(Nothing, newSheetPvt)
                    newSheetPvt4i.Name = acctStAndEdCode(0, 0) & "(補助科目別ピボット)"
                End If
                Call MakeAccountPivot(newBook, newSheetData, newSheetPvt, newSheetPvt4i, subkind, sts)
                lng = newBook.Sheets.Count
                ' A working copy of the data sheet goes last; the original keeps its data but
                ' loses helper columns I:K.
                Call CopyReportSheet(newBook, acctStAndEdCode(0, 0), newBook, lng, "After")
                newSheetData = newBook.Sheets(acctStAndEdCode(0, 0))
                With newSheetData
                    .Range("I:K").ClearContents()
                End With
                ' MakeEachAccountSheet takes the last sheet as its source and inserts each account
                ' sheet before it, so the working copy stays last and is the sheet deleted next.
                Call MakeEachAccountSheet(kind, newBook, sts, acctStAndEdCode, acctSorted, Nacct)
                MyApp.DisplayAlerts = False
                lng = newBook.Sheets.Count
                newSheetData = newBook.Sheets(lng)
                newSheetData.Delete()

                newSheetData = newBook.Sheets(acctStAndEdCode(0, 0))
                newSheetData.Activate()
                Call EndSpeedup()
                bRet = False
                newBook.SaveAs(strPath & ReportDir & "\" & strExel)
                newBook.Close()
                MyApp.DisplayAlerts = True
            Else
                newBook.Close(False)
                IrcMakeBook = 1
            End If
        Catch ex As Exception
            IrcMakeBook = -1
            If Not newBook Is Nothing Then newBook.Close(False)
            MyApp.DisplayAlerts = True
        End Try
        If bRet = True Then Call EndSpeedup()
        If Not newSheet Is Nothing Then newSheet.Dispose()
        If Not newSheetData Is Nothing Then newSheetData.Dispose()
        If Not newSheetPvt Is Nothing Then newSheetPvt.Dispose()
        If Not newSheetPvt4i Is Nothing Then newSheetPvt4i.Dispose()
        If Not newBook Is Nothing Then newBook.Dispose()
        Return IrcMakeBook
    End Function

    ''' <summary>
    ''' Creates the main pivot on wkSheetRpt1 from rows 2 to rowNo, columns A:G. Column 3 is its
    ''' only column field and column 6 is summed. When iexItem is not 0, a second table on the same
    ''' cache also uses column 4 as a column field; wkSheetRpt2 is read only in that case.
    ''' </summary>
    Private Sub MakeAccountPivot(ByVal reportBook As Excel.Workbook, ByVal wkSheetRpt0 As Excel.Worksheet, ByVal wkSheetRpt1 As Excel.Worksheet, ByVal wkSheetRpt2 As Excel.Worksheet, ByVal iexItem As Integer, ByVal rowNo As Integer)
        Dim pvtCache As Excel.PivotCache
        Dim pvtTable As Excel.PivotTable
        Dim pvtfield As Excel.PivotField


        'create PivotTable
        pvtCache = reportBook.PivotCaches.Create(Excel.Enums.XlPivotTableSourceType.xlDatabase, wkSheetRpt0.Range("A2:G" & CStr(rowNo)))
        pvtTable = pvtCache.CreatePivotTable(wkSheetRpt1.Range("A1"))
        'set PivotTable fields
        With pvtTable
            pvtfield = .PivotFields(wkSheetRpt0.Cells(2, 1).Value)
            pvtfield.Orientation = XlPivotFieldOrientation.xlRowField
            pvtfield = .PivotFields(wkSheetRpt0.Cells(2, 2).Value)
            pvtfield.Orientation = XlPivotFieldOrientation.xlRowField
            pvtfield = .PivotFields(wkSheetRpt0.Cells(2, 5).Value)
            pvtfield.Orientation = XlPivotFieldOrientation.xlRowField
            pvtfield = .PivotFields(wkSheetRpt0.Cells(2, 3).Value)
            pvtfield.Orientation = XlPivotFieldOrientation.xlColumnField

            .TableStyle2 = "PivotStyleMedium9"
            .ShowTableStyleRowStripes = True
            .ShowTableStyleColumnStripes = True
            .CompactLayoutColumnHeader = "科目"
            .CompactLayoutRowHeader = "月/日/摘要"
            pvtfield = .PivotFields(wkSheetRpt0.Cells(2, 6).Value)
            With pvtfield
                .Orientation = XlPivotFieldOrientation.xlDataField
                .Function = XlConsolidationFunction.xlSum
                .NumberFormat = "#,##0"
            End With
        End With

        If iexItem <> 0 Then
            pvtTable = pvtCache.CreatePivotTable(wkSheetRpt2.Range("A1"))
            With pvtTable
                pvtfield = .PivotFields(wkSheetRpt0.Cells(2, 1).Value)
                pvtfield.Orientation = XlPivotFieldOrientation.xlRowField
                pvtfield = .PivotFields(wkSheetRpt0.Cells(2, 2).Value)
                pvtfield.Orientation = XlPivotFieldOrientation.xlRowField
                pvtfield = .PivotFields(wkSheetRpt0.Cells(2, 5).Value)
                pvtfield.Orientation = XlPivotFieldOrientation.xlRowField
                pvtfield = .PivotFields(wkSheetRpt0.Cells(2, 3).Value)
                pvtfield.Orientation = XlPivotFieldOrientation.xlColumnField
                pvtfield = .PivotFields(wkSheetRpt0.Cells(2, 4).Value)
                pvtfield.Orientation = XlPivotFieldOrientation.xlColumnField

                .TableStyle2 = "PivotStyleMedium10"
                .ShowTableStyleRowStripes = True
                .ShowTableStyleColumnStripes = True
                .CompactLayoutColumnHeader = "項目"
                .CompactLayoutRowHeader = "月/日/摘要"
                pvtfield = .PivotFields(wkSheetRpt0.Cells(2, 6).Value)
                With pvtfield
                    .Orientation = XlPivotFieldOrientation.xlDataField
                    .Function = XlConsolidationFunction.xlSum
                    .NumberFormat = "#,##0"
                End With
            End With
        End If
        pvtfield.Dispose()
        pvtCache.Dispose()
        pvtTable.Dispose()
    End Sub

    Private Sub MakeEachAccountSheet(ByVal kind As Integer, ByVal reportBook As Excel.Workbook, ByVal rowNo As Integer, ByRef acctArray(,) As String, ByRef acctIndex() As Integer, nAcct As Integer)
        Dim lng As Integer
        Dim sheetMain As Excel.Worksheet
        Dim sheetEach As Excel.Worksheet
        Dim ir As Integer
        Dim jr As Integer
        Dim max As Integer
        Dim AcctKei As Integer
        Dim AcctHojo As Integer
        ' rowWrite is where GetAccountRegion starts searching. It grows by one for each found
        ' single-code account, and each such account has at least one row, so the start never
        ' passes the next account's rows.
        Dim rowWrite As Integer = 4 - 1
        Dim rowFromSt As Integer
        Dim rowFromEd As Integer
        Dim wkRange1 As Excel.Range
        Dim wkRange2 As Excel.Range
        Dim nameAccount As String
        Dim spacePos As Integer

        lng = reportBook.Sheets.Count
        sheetMain = reportBook.Sheets(lng)
        Call SortAccountData(sheetMain, rowNo, acctArray, nAcct)
        max = nAcct
        If kind = 2 Then max = max + 1
        sheetEach = Nothing
        For ir = 1 To max
            If ir > nAcct Then
                rowFromSt = 0
                rowFromEd = 0
                For jr = 3 To rowNo
                    If CheckIfBlank(sheetMain.Cells(jr, 9).Value) Then
                        If rowFromSt = 0 Then
                            rowFromSt = jr
                        End If
                        rowFromEd = jr
                    End If
                Next
            Else
                AcctKei = ir
                AcctHojo = acctIndex(ir)
                Call GetAccountRegion(sheetMain, AcctKei, AcctHojo, rowWrite, rowNo, rowFromSt, rowFromEd)
            End If
            If rowFromSt <> 0 Then
                lng = reportBook.Sheets.Count
                Call CopyReportSheet(reportBook, sheetMain.Name, reportBook, lng, "Before")
                sheetEach = reportBook.Sheets(lng)
                nameAccount = Trim(acctArray(ir, 0))
                spacePos = InStr(nameAccount, " ")
                ' Only the text before the first space is used as the sheet name: "Fees monthly"
                ' becomes "Fees".
                If spacePos > 1 Then nameAccount = Mid(nameAccount, 1, spacePos - 1)
                With sheetEach
                    .Activate()
                    .Name = nameAccount
                    wkRange1 = .Range(.Rows(rowFromSt), .Rows(rowFromEd))
                    wkRange2 = .Rows(3)
                    Call CopyRangeTask(wkRange1, wkRange2) 'copy to each acct sheet
                    wkRange1.Dispose()
                    wkRange2.Dispose()
                    ' Example: source rows 10 to 14 land on rows 3 to 7, so lng is 8 and rows 8 to
                    ' rowNo are deleted.
                    lng = rowFromEd - rowFromSt + 1 + 4 - 1
                    If lng <= rowNo Then
                        .Range(.Rows(lng), .Rows(rowNo)).Delete()
                    End If
                    If rowFromEd <> 0 Then
                        ' The copied block is re-sorted by column J, then column G, within A3:K up
                        ' to its last row.
                        With .Sort
                            With .SortFields
                                .Clear()
                                .Add(sheetEach.Range("J3"))
                                .Add(sheetEach.Range("G3"))
                            End With
                            .SetRange(sheetEach.Range("A3:K" & CStr(rowFromEd - rowFromSt + 1 + 3 - 1)))
                            .Header = XlYesNoGuess.xlNo
                            .MatchCase = False
                            .Orientation = XlSortOrientation.xlSortColumns

                            .SortMethod = XlSortMethod.xlPinYin
                            .Apply()
                        End With
                    End If
                    ' The repeat-hiding format from SetCashBankData is added only when the region
                    ' has more than one row.
                    If rowFromEd > rowFromSt Then
                        With .Range("A3:A" & CStr(rowFromEd - rowFromSt + 1 + 3 - 1))
                            .FormatConditions.Add(Excel.Enums.XlFormatConditionType.xlCellValue, XlFormatConditionOperator.xlEqual, "=$A2")
                            .FormatConditions(.FormatConditions.Count).SetFirstPriority()
                            With .FormatConditions(1).Font
                                .Strikethrough = False
                                .ThemeColor = XlThemeColor.xlThemeColorDark1
                                .Color = RGB(255, 255, 255)
                                .TintAndShade = 0
                            End With
                            .FormatConditions(1).StopIfTrue = False
                        End With
                    End If
                    ' Columns I:K hold only the sort helpers, so they are cleared before the sheet
                    ' is left in the book.
                    .Range("I:K").ClearContents()
                    MyApp.Goto(.Range("A1"), True)
                    .Rows(3).Select()
                    .Range("A1").Select()
                End With
                If AcctHojo = 0 Then
                    rowWrite = rowWrite + 1
                End If
                ' Once rowWrite passes rowNo, no later account can have rows left to find.
                If rowWrite > rowNo Then Exit For
            End If
        Next ir
        If Not sheetEach Is Nothing Then sheetEach.Dispose()
        sheetMain.Dispose()
    End Sub

    Private Sub SortAccountData(ByVal sheetObj As Excel.Worksheet, ByVal rowNo As Integer, ByRef acctArray(,) As String, nAcct As Integer)
        Dim ir As Integer
        Dim jr As Integer
        Dim acctName As String

        With sheetObj
            For ir = 3 To rowNo
                acctName = CType(.Cells(ir, 11).Value, String)
                For jr = 1 To nAcct
                    If acctName = acctArray(jr, 1) Then
                        .Cells(ir, 9).Value = jr
                        Exit For
                    End If
                Next
            Next
            With .Sort
                With .SortFields
                    .Clear()
                    .Add(sheetObj.Range("I3"))
                    .Add(sheetObj.Range("J3"))
                End With
                .SetRange(sheetObj.Range("A3:K" & CStr(rowNo)))
                .Header = XlYesNoGuess.xlNo
                .MatchCase = False
                .Orientation = XlSortOrientation.xlSortColumns
                .SortMethod = XlSortMethod.xlPinYin
                .Apply()
            End With
        End With

        Return
    End Sub

    ''' <summary>
    ''' Finds the first and last rows from firstRow on whose column-I code equals stcode (edcode 0)
    ''' or lies in stcode..edcode. The scan stops at the first larger code because the rows are
    ''' sorted. Example: codes 1, 2, 2, 3, 5 in rows 3 to 7 with stcode 2 and edcode 4 give rowSt 4
    ''' and rowEd 6.
    ''' </summary>
    Private Sub GetAccountRegion(ByVal sheetObj As Excel.Worksheet, ByVal stcode As Integer, ByVal edcode As Integer, ByVal firstRow As Integer, ByVal rowNo As Integer, ByRef rowSt As Integer, ByRef rowEd As Integer)
        Dim acctCode As Integer
        Dim ir As Integer

        rowSt = 0
        rowEd = 0
        With sheetObj
            For ir = firstRow To rowNo
                acctCode = CType(.Cells(ir, 9).Value, Integer)
                If edcode = 0 Then
                    If acctCode > stcode Then
                        Exit For
                    End If
                    If acctCode = stcode Then
                        If rowSt = 0 Then
                            rowSt = ir
                        End If
                        rowEd = ir
                    End If
                Else
                    If acctCode > edcode Then
                        Exit For
                    End If
                    If acctCode >= stcode Then
                        If rowSt = 0 Then
                            rowSt = ir
                        End If
                        rowEd = ir
                    End If
                End If
            Next
        End With

        Return
    End Sub

End Class
