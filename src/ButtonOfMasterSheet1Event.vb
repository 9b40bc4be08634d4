' Handles clicks on a menu button for the new-master sheet and routes each click, by the button's
' caption, to confirm, cancel, add-column or add-row actions on the workbook. The confirm path
' checks the new master sheet for non-numeric codes and amounts, duplicate names, overlapping
' codes and a non-zero balance of carried-forward plus revenue minus expenditure, colouring bad
' cells pink. Only when all checks pass does it build the replace-master sheet, rebuild the report
' setting sheets and open the next menu form. Two shared flags gate every action: nothing runs
' unless TempMaster is set, and once TempConvert is set the actions only show a message. Sheet
' edits are wrapped in unprotect/protect pairs and in StartSpeedup/EndSpeedup.
Imports NetOffice.ExcelApi
Imports NetOffice.ExcelApi.Enums

Partial Friend Class ButtonOfMasterSheet1Event
    ''' <summary>
    ''' Button whose Click event drives this class; it is assigned only through the Control
    ''' property, so no clicks are handled until that property is set.
    ''' </summary>
    Private WithEvents MenuButton As System.Windows.Forms.Button

    '**********************************************************************************
    '	Control	Property set procedure
    '**********************************************************************************
    Friend WriteOnly Property Control() As System.Windows.Forms.Control
        Set(ByVal value As System.Windows.Forms.Control)
            ' CType throws if the control passed in is not a Button, so only buttons can be
            ' attached.
            MenuButton = CType(value, System.Windows.Forms.Button)
        End Set
    End Property

    '**********************************************************************************
    '	Caption Application  Property Get procedure
    '**********************************************************************************
    Friend ReadOnly Property CAPNM() As String
        Get
            ' The caption is read live from the button, so the dispatch in MenuButton_Click
            ' depends on the exact text currently shown on it.
            CAPNM = MenuButton.Text
        End Get
    End Property

    '**********************************************************************************
    '	Procedure:		メニューボタンClick処理
    '**********************************************************************************
    Private Sub MenuButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuButton.Click

        ' When CheckIfCellEdited returns True the click is dropped before the book is unprotected,
        ' so nothing needs restoring.
        If CheckIfCellEdited() = True Then
            Exit Sub
        End If

        ' The book stays unprotected for every branch below and is protected again at the end,
        ' including when the caption matches no case.
        UnprotectMyBook()

        ' Dispatch is by exact caption string, so renaming a button's text without changing the
        ' matching case silently turns the click into a no-op.
        Select Case CAPNM
            Case "初期化確認"
                Call ConfirmInitMaster_Click()
            Case "変更確認"
                Call ConfirmReplMaster_Click()
            Case "キャンセル"
                Call CancelConfirm_Click()
            Case "科目列追加"
                ' The button is disabled while a column or row is added and enabled again
                ' afterwards, so it cannot be clicked during the work.
                MenuButton.Enabled = False
                Call AddColumns_Click()
                MenuButton.Enabled = True
            Case "収入行追加"
                MenuButton.Enabled = False
                Call AddRow_Click(iOpCode:=1)
                MenuButton.Enabled = True
            Case "支出行追加"
                MenuButton.Enabled = False
                Call AddRow_Click(iOpCode:=2)
                MenuButton.Enabled = True
            Case Else
                'NOP
        End Select

        ' Runs after every branch, so the book ends protected whichever action ran.
        Call ProtectMyBook()

        Exit Sub

    End Sub


    '**********************************************************************************
    '	Procedure:		初期化確認ボタン処理
    '**********************************************************************************
    Private Sub ConfirmInitMaster_Click()

        ' TempConvert is checked before TempMaster: once the conversion sheet exists, confirming
        ' again only shows a message. With neither flag set the click does nothing.
        If TempConvert Then
            Call MessageOut("[マスター更新]シートで処理を続けてください。", MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal _
                            , "Confirm", MsgBoxStyle.Exclamation)
        ElseIf TempMaster Then
            ' Operation code 1 selects the first-time setup layout in MakeConversionSheet; code 2
            ' selects the replace layout.
            Call MakeConversionSheet(iOpCode:=1)
        End If

    End Sub

    '**********************************************************************************
    '   Procedure:      新マスター作成
    '**********************************************************************************
    Private Sub MakeConversionSheet(ByVal iOpCode As Integer)

        Dim wshtCnvMaster As Worksheet
        Dim wshtReport As Worksheet
        Dim rngTmp As Range

        Dim AccountSpecial() As AccountData
        Dim RowAcctSpecial As Integer
        Dim AccountRevenue() As AccountData
        Dim RowAcctRevenue As Integer
        Dim AccountExpenditure() As AccountData
        Dim RowAcctExpenditure As Integer

        Dim totalSumBudget As Long
        Dim totalCarriedForward As Long
        Dim totalRevenue As Long
        Dim totalExpenditure As Long
        Dim result As Integer
        Dim iRow As Integer
        Dim ircode As Integer
        Dim btnCaption As String

        ' Paired with EndSpeedup at the end of this method, which is reached on the error,
        ' imbalance and success paths alike.
        Call StartSpeedup()

        ' The caption text is first used to name the button in the error message and is reused
        ' later for the balance message and the final instruction text.
        If iOpCode = 1 Then
            btnCaption = "初期化確認"
        Else
            btnCaption = "変更確認"
        End If

        '新マスターのチェック

        Call CheckMaster(totalCarriedForward, totalRevenue, totalExpenditure, result)

        ' For a first-time setup, the opening cash plus bank balance replaces the
        ' carried-forward figure read from the account sheet.
        If iOpCode = 1 Then
            totalCarriedForward = NewFiscalYearProperty.CFCash + NewFiscalYearProperty.CFBank
        End If

        ' The budget must balance to zero. For example, carried forward 100,000 plus revenue
        ' 500,000 minus expenditure 580,000 gives -20,000 and the expenditure-larger message is
        ' shown.
        totalSumBudget = totalCarriedForward + totalRevenue - totalExpenditure

        ' Validation errors take priority: when CheckMaster reports any error, the balance message
        ' is not shown, even if the totals are also off.
        If result <> 0 Then
            Call MessageOut("データに下記に当てはまるエラーがあります。" & vbCrLf _
                & "データを見直し再度[" & btnCaption & "]ボタンをクリックするか" & vbCrLf _
                & "キャンセルしてください。" & vbCrLf & vbCrLf _
                & " * 収入科目、支出科目のいずれかで科目がセットされていない" & vbCrLf _
                & " * 科目名・補助科目名の重複を示すピンクのセルがある" & vbCrLf _
                & " * コードや金額が数字でないことを示すピンクのセルがある" _
                , MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "Confirm", MsgBoxStyle.Exclamation)
        ElseIf totalSumBudget <> 0 Then
            ' Only first-time setup splits the message by sign; the replace path reports the
            ' signed difference directly.
            If iOpCode = 1 Then
                If totalSumBudget > 0 Then
                    btnCaption = "収入合計（前年度繰越金＋当期収入合計）が 支出合計より " _
                        & totalSumBudget.ToString("#,###") _
                        & " 円多くなっています。" & vbCrLf _
                        & "収支差額をゼロにするため、下記を見直してください。" & vbCrLf _
                        & "　・入力した繰越金の金額が正しいか" & vbCrLf _
                        & "　・収入または支出の各科目の金額が正しいか" & vbCrLf _
                        & "(＊）上記で誤りがない場合、支出のうち[予備費]相当科目の金額に差額分をプラスすればよいでしょう。"
                Else
                    ' The value is negated so the "#,###" format prints a positive amount in the
                    ' expenditure-larger message; the replace-path message below is not negated
                    ' and can show a minus sign.
                    totalSumBudget = -totalSumBudget
                    btnCaption = "支出合計が 収入合計（前年度繰越金＋当期収入合計）より " _
                        & totalSumBudget.ToString("#,###") _
                        & " 円多くなっています。" & vbCrLf _
                        & "収支差額をゼロにするため、下記を見直してください。" & vbCrLf _
                        & "　・入力した繰越金の金額が正しいか" & vbCrLf _
                        & "　・収入または支出の各科目の金額が正しいか" & vbCrLf _
                        & "(＊）上記で誤りがない場合、支出のうち[予備費]相当科目の金額に差額分をマイナスすればよいでしょう。"
                End If
            Else
                btnCaption = "収支差額（前年度繰越金＋当期収入合計－支出合計）が " _
                    & totalSumBudget.ToString("#,###") _
                    & " 円です。" & vbCrLf _
                    & "収支差額をゼロにするため、下記を見直してください。" & vbCrLf _
                    & "　・入力した繰越金の金額" & vbCrLf _
                    & "　・支出のうち[予備費]相当科目の金額" & vbCrLf _
                    & "　・収入または支出の金額"
            End If

            Call MessageOut(btnCaption _
                , MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal _
                , "Confirm", MsgBoxStyle.Exclamation)
        Else

            ' This branch is reached only when there are no validation errors and the difference
            ' is zero.
            wshtCnvMaster = MyBook.Sheets(WshtReplaceMaster)

            wshtCnvMaster.Visible = XlSheetVisibility.xlSheetVisible

            Call UnprotectSheet(WshtReplaceMaster)

            With wshtCnvMaster
                .Activate()

                MyApp.ActiveWindow.Zoom = False

                ' Clearing every cell and locking them all means that only the content columns
                ' unlocked later by SetSpecialMaster remain editable once the sheet is protected.
                .Cells.Clear()
                .Cells.Locked = True

                .Rows("1:1").RowHeight = 33
                .Columns("A:A").ColumnWidth = 3.5
                .Columns("B:C").ColumnWidth = 19

                rngTmp = .Columns("D:D")
                With rngTmp
                    .ColumnWidth = 7
                    .HorizontalAlignment = XlHAlign.xlHAlignCenter
                End With
                rngTmp = Nothing

                rngTmp = .Range("A5")
                With rngTmp
                    .Font.Bold = True
                    .Font.Size = 14
                    .HorizontalAlignment = XlHAlign.xlHAlignLeft
                End With
                rngTmp = Nothing

                rngTmp = .Range("G5")
                With rngTmp
                    .Font.Bold = True
                    .Font.Size = 14
                    .HorizontalAlignment = XlHAlign.xlHAlignLeft
                End With
                rngTmp = Nothing

                ' Setup uses a single table in columns A to E. Replace puts the current master in
                ' A to E and the new master in G to K, with column E holding the new No. each
                ' current row maps to.
                If iOpCode = 1 Then
                    .Columns("E:E").ColumnWidth = 50

                    .Range("A5").Value = "新マスター"
                    .Range("B2").Value = "・新マスターの[内容]欄は適宜修正してください。"
                    btnCaption = "マスター登録"
                Else
                    ' Column widths for the second table are set only in replace mode, matching
                    ' the G to K headers written below.
                    .Columns("E:G").ColumnWidth = 7
                    .Columns("H:I").ColumnWidth = 19
                    .Columns("J:J").ColumnWidth = 7
                    .Columns("K:K").ColumnWidth = 50

                    rngTmp = .Columns("E:E")
                    With rngTmp
                        .Font.Bold = True
                        .HorizontalAlignment = XlHAlign.xlHAlignCenter
                    End With
                    rngTmp = Nothing

                    rngTmp = .Columns("G:G")
                    With rngTmp
                        .Font.Bold = True
                        .HorizontalAlignment = XlHAlign.xlHAlignCenter
                    End With
                    rngTmp = Nothing

                    .Columns("J:J").HorizontalAlignment = XlHAlign.xlHAlignCenter

                    .Range("A5").Value = "現マスター"
                    .Range("G5").Value = "新マスター"
                    .Range("G5").HorizontalAlignment = XlHAlign.xlHAlignLeft
                    .Range("B2").Value = "・現マスターの[新No.]欄に、移行対象の新マスター[新No.]の番号をすべて入力してください。また、新マスターの[内容]欄は適宜修正してください。"
                    btnCaption = "マスター変更"
                End If

                .Range("B3").Value = "※月次報告書および決算報告書のタイトルや書式などをカスタマイズ可能にするため[月別収支報告書設定],[中間決算報告書設定],[年度決算報告書設定]シートを表示しています。各シートの使い方を参照してください。"

                .Range("B4").Value = "・最後に[" & btnCaption & "]ボタンをクリックしてください。"

                '新規特別科目取得、科目名、補助科目名の設定  

                AccountSpecial = Nothing
                ' The arrays are reset before SetAccount refills them from the new master sheet
                ' together with their row counts.
                AccountRevenue = Nothing
                AccountExpenditure = Nothing

                Call SetAccount(WshtNewMaster, AccountSpecial, RowAcctSpecial _
                    , AccountRevenue, RowAcctRevenue _
                    , AccountExpenditure, RowAcctExpenditure, ircode)

                ' Section tables are drawn only when SetAccount returns code 1; otherwise the
                ' sheet keeps its headings and instructions but no account rows.
                If ircode = 1 Then

                    ' Row 6 holds the special-account title; SetSpecialMaster later writes the row
                    ' counts into this title row.
                    iRow = 6

                    .Cells(iRow, 1).Value = "特別科目"
                    iRow += 1

                    ' The center alignment covers A to K so the headers of both tables are
                    ' centered in replace mode as well.
                    .Range(.Cells(iRow, 1), .Cells(iRow, 11)).HorizontalAlignment = XlHAlign.xlHAlignCenter

                    .Cells(iRow, 1).Value = "No."
                    .Cells(iRow, 2).Value = "科目名"
                    .Cells(iRow, 3).Value = "補助科目名"
                    .Cells(iRow, 4).Value = "コード"
                    .Range(.Cells(iRow, 1), .Cells(iRow, 5)).Borders.LineStyle = True

                    If iOpCode = 1 Then
                        .Cells(iRow, 5).Value = "内容"
                    Else
                        .Cells(iRow, 5).Value = "新No."
                        .Cells(iRow, 7).Value = "新No."
                        .Cells(iRow, 8).Value = "科目名"
                        .Cells(iRow, 9).Value = "補助科目名"
                        .Cells(iRow, 10).Value = "コード"
                        .Cells(iRow, 11).Value = "内容"
                        .Range(.Cells(iRow, 7), .Cells(iRow, 11)).Borders.LineStyle = True
                    End If

                    ' iRow is passed ByRef and holds the header row. SetSpecialMaster advances it
                    ' to the last data row of the taller of the current and new tables, so the
                    ' next section starts below both.
                    Call SetSpecialMaster(iOpCode, iRow, AccountSpecial, RowAcctSpecial)

                    ' Moves to the row after the last special-account row for the revenue title.
                    iRow += 1

                    .Cells(iRow, 1).Value = "収入科目"
                    iRow += 1

                    .Range(.Cells(iRow, 1), .Cells(iRow, 11)).HorizontalAlignment = XlHAlign.xlHAlignCenter

                    .Cells(iRow, 1).Value = "No."
                    .Cells(iRow, 2).Value = "科目名"
                    .Cells(iRow, 3).Value = "補助科目名"
                    .Cells(iRow, 4).Value = "コード"
                    .Range(.Cells(iRow, 1), .Cells(iRow, 5)).Borders.LineStyle = True

                    If iOpCode = 1 Then
                        .Cells(iRow, 5).Value = "内容"
                    Else
                        .Cells(iRow, 5).Value = "新No."
                        .Cells(iRow, 7).Value = "新No."
                        .Cells(iRow, 8).Value = "科目名"
                        .Cells(iRow, 9).Value = "補助科目名"
                        .Cells(iRow, 10).Value = "コード"
                        .Cells(iRow, 11).Value = "内容"
                        .Range(.Cells(iRow, 7), .Cells(iRow, 11)).Borders.LineStyle = True
                    End If

                    ' iRow is passed ByRef here as well, and the expenditure section is placed
                    ' from the value it holds afterwards.
                    Call SetRevenueMaster(iOpCode, iRow, AccountRevenue, RowAcctRevenue)

                    iRow += 1

                    .Cells(iRow, 1).Value = "支出科目"
                    iRow += 1

                    .Range(.Cells(iRow, 1), .Cells(iRow, 11)).HorizontalAlignment = XlHAlign.xlHAlignCenter

                    .Cells(iRow, 1).Value = "No."
                    .Cells(iRow, 2).Value = "科目名"
                    .Cells(iRow, 3).Value = "補助科目名"
                    .Cells(iRow, 4).Value = "コード"
                    .Range(.Cells(iRow, 1), .Cells(iRow, 5)).Borders.LineStyle = True

                    If iOpCode = 1 Then
                        .Cells(iRow, 5).Value = "内容"
                    Else
                        .Cells(iRow, 5).Value = "新No."
                        .Cells(iRow, 7).Value = "新No."
                        .Cells(iRow, 8).Value = "科目名"
                        .Cells(iRow, 9).Value = "補助科目名"
                        .Cells(iRow, 10).Value = "コード"
                        .Cells(iRow, 11).Value = "内容"
                        .Range(.Cells(iRow, 7), .Cells(iRow, 11)).Borders.LineStyle = True
                    End If

                    Call SetExpenditureMaster(iOpCode, iRow, AccountExpenditure, RowAcctExpenditure)
                End If
            End With

            ' Re-protecting here keeps the unlocked content cells as the only editable ones.
            Call ProtectSheet(WshtReplaceMaster)

            wshtCnvMaster.Dispose()

            ' From here on the confirm, cancel and add actions of this class only show a message.
            TempConvert = True

            wshtReport = MyBook.Sheets(SetRepMonthlyAct)

            Call UnprotectSheet(SetRepMonthlyAct)

            With wshtReport
                If iOpCode = 1 Then
                    ' Setup writes the new fiscal year's start date and replace writes the current
                    ' one into E3 of the monthly report settings sheet, which is unprotected just
                    ' for this write.
                    .Range("E3").Value = NewFiscalYearProperty.StDate
                Else
                    .Range("E3").Value = FYearStDate
                End If
            End With

            Call ProtectSheet(SetRepMonthlyAct)

            wshtReport.Dispose()

            ' Rebuilds the three report setting sheets from their templates and makes them
            ' visible.
            Call ShowReportSettingSheets()

            ' Opens the next menu form, captioned to match the operation.
            Call MakeButton2(iOpCode)

        End If

        ' Reached on all three paths, balancing the StartSpeedup call above.
        Call EndSpeedup()

        Exit Sub
    End Sub

    '**********************************************************************************
    '   Program Name: 新マスターチェック
    '**********************************************************************************
    Private Sub CheckMaster(ByRef totalCarriedForward As Long _
                            , ByRef totalRevenue As Long _
                            , ByRef totalExpenditure As Long _
                            , ByRef iRc As Integer)
        Dim wshtCheck As Worksheet
        Dim iStBalance As Integer
        Dim iStSpecial As Integer
        Dim iStRevenue As Integer
        Dim iStExpenditure As Integer
        Dim iColCount As Integer
        Dim codeTable(,) As Integer
        Dim colorData As Integer
        Dim colorError As Integer
        Dim colorWork As Integer

        Dim ix As Integer
        Dim i As Integer
        Dim xx As Integer
        Dim nColCount As Integer
        Dim nCode As Integer
        Dim nAcctSpecial As Integer
        Dim nErr As Integer
        Dim nix As Integer

        ' The carried-forward total comes from column 14 of row AcctSt on the account sheet. For
        ' first-time setup the caller replaces it with the opening cash plus bank balance.
        wshtCheck = MyBook.Sheets(WshtAccount)

        totalCarriedForward = CType(wshtCheck.Cells(AcctSt, 14).Value, Long)
        wshtCheck.Dispose()

        totalRevenue = 0
        totalExpenditure = 0
        iRc = 0

        ' codeTable holds one entry per code: index 0 is the code, 1 its row and 2 its column.
        ' nAcctSpecial starts at -1 to mean the table is empty.
        ReDim codeTable(2, 0)

        Call UnprotectSheet(WshtNewMaster)

        wshtCheck = MyBook.Sheets(WshtNewMaster)

        With wshtCheck
            ' B4 to B7 of the new master sheet give the start rows of the balance, special,
            ' revenue and expenditure sections.
            iStBalance = CInt(.Range("B4").Value)
            iStSpecial = CInt(.Range("B5").Value)
            iStRevenue = CInt(.Range("B6").Value)
            iStExpenditure = CInt(.Range("B7").Value)

            colorData = RGB(255, 255, 255)
            colorWork = RGB(217, 217, 217)
            colorError = RGB(255, 153, 204)

            nAcctSpecial = -1
            nColCount = 0

            ' Column A of the row under the special row gives how many three-column account groups
            ' there are. Zero or a negative count marks an error and skips the special checks.
            iColCount = CInt(.Cells(iStSpecial + 1, 1).Value)

            If iColCount <= 0 Then
                iRc = 1
            Else
                For ix = 1 To iColCount
                    ' Group ix takes columns 3ix-1 to 3ix+1 (name, code, amount). For example,
                    ' ix=2 gives columns 5, 6 and 7.
                    i = 3 * ix - 1
                    .Cells(iStSpecial, i + 2).Interior.Color = colorWork
                    If IsNumeric(.Cells(iStSpecial, i + 1).Value) Then
                        .Cells(iStSpecial, i + 1).Interior.Color = colorWork
                        nAcctSpecial += 1
                        ' The code table grows by one entry for each numeric code. Non-numeric
                        ' codes are coloured pink and are not added, so table indices can shift.
                        ReDim Preserve codeTable(2, nAcctSpecial)
                        codeTable(0, nAcctSpecial) = CInt(.Cells(iStSpecial, i + 1).Value)
                        codeTable(1, nAcctSpecial) = iStSpecial
                        codeTable(2, nAcctSpecial) = i + 1
                        ' nColCount ends up holding the largest special-account code, which is
                        ' used below to reject revenue or expenditure codes at or below it.
                        If codeTable(0, nAcctSpecial) > nColCount Then
                            nColCount = codeTable(0, nAcctSpecial)     '本月末残高主要項目数
                        End If
                    Else
                        iRc = 1
                        .Cells(iStSpecial, i + 1).Interior.Color = colorError
                    End If
                    .Cells(iStSpecial, i).Interior.Color = colorData

                    ' Each name is compared only with the names of later groups, so in a duplicate
                    ' pair only the first name is coloured pink.
                    For xx = ix + 1 To iColCount
                        If xx <> ix Then
                            Dim xx3 As Integer
                            xx3 = 3 * xx - 1
                            If CStr(.Cells(iStSpecial, i).Value) = CStr(.Cells(iStSpecial, xx3).Value) Then
                                iRc = 1
                                .Cells(iStSpecial, i).Interior.Color = colorError

                                Exit For
                            End If
                        End If
                    Next xx

                Next ix
            End If

            ' nAcctSpecial is passed ByRef, so the revenue and then the expenditure codes are
            ' appended after the special codes in the same table.
            Call CheckEachData(iStRevenue, codeTable, nAcctSpecial, totalRevenue, nErr)

            If nErr <> 0 Then
                iRc = 1
            End If

            Call CheckEachData(iStExpenditure, codeTable, nAcctSpecial, totalExpenditure, nErr)

            If nErr <> 0 Then
                iRc = 1
            End If

            ' nErr is reset so this cross-section code check reports separately from the
            ' per-section checks.
            nErr = 0
            If nAcctSpecial < 0 Then
                nErr = 1
            Else
                ' An empty table is an error. Entries at index iColCount or later are the revenue
                ' and expenditure codes when every special code was numeric.
                For nix = 0 To nAcctSpecial
                    nCode = codeTable(0, nix)
                    ' For example, with special codes 1, 2 and 3 (nColCount=3), a revenue code of
                    ' 2 is coloured pink. Entries that pass this test are then checked for
                    ' duplicates among later entries.
                    If nix >= iColCount And nCode <= nColCount Then
                        nErr = 1
                        .Cells(codeTable(1, nix), codeTable(2, nix)).Interior.Color = colorError
                    Else
                        ' Duplicates colour both cells pink, and a code that appears three times
                        ' is marked for each pair.
                        For xx = nix + 1 To nAcctSpecial
                            If codeTable(0, xx) = nCode Then
                                nErr = 1
                                .Cells(codeTable(1, nix), codeTable(2, nix)).Interior.Color = colorError
                                .Cells(codeTable(1, xx), codeTable(2, xx)).Interior.Color = colorError
                            End If
                        Next xx
                    End If
                Next nix
            End If

            If nErr <> 0 Then
                iRc = 1
            End If

        End With

        '-- 終了 --

        wshtCheck.Dispose()

        ' The new master sheet was unprotected at the start so the cell colours could be changed.
        Call ProtectSheet(WshtNewMaster)

        Exit Sub

    End Sub
    ''' <summary>
    ''' Validates one revenue or expenditure section starting at rowSt and adds its main amounts to
    ''' totalBudget. Every code found is appended to codetbl, which is shared with CheckMaster
    ''' through ntbl.
    ''' </summary>
    Private Sub CheckEachData(ByVal rowSt As Integer, ByRef codetbl(,) As Integer, ByRef ntbl As Integer _
                              , ByRef totalBudget As Long, ByRef iRc As Integer)

        Dim wshtCheck As Worksheet
        Dim iColCount As Integer

        Dim ix As Integer
        Dim xx, yy, zz As Integer
        Dim nColCount As Integer
        Dim colorData As Integer
        Dim colorError As Integer
        Dim colorWork As Integer

        '-- 科目名 --
        totalBudget = 0
        ' totalBudget and iRc are reset on entry, so the caller gets the result of this section
        ' only.
        iRc = 0

        wshtCheck = MyBook.Sheets(WshtNewMaster)

        With wshtCheck

            colorData = RGB(255, 255, 255)
            colorWork = RGB(217, 217, 217)
            colorError = RGB(255, 153, 204)

            ' Column A of the row under rowSt holds the number of account groups in the section.
            ' Zero or less is an error and exits with a total of 0.
            iColCount = CInt(.Cells(rowSt + 1, 1).Value)

            If iColCount <= 0 Then
                iRc = 1
                GoTo ProcOut
            End If

            For ix = 1 To iColCount
                ' yy is the name column of the group, yy+1 its code column and yy+2 its amount
                ' column.
                yy = 3 * ix - 1
                .Cells(rowSt, yy + 2).Interior.Color = colorWork
                If IsNumeric(.Cells(rowSt, yy + 1).Value) Then
                    .Cells(rowSt, yy + 1).Interior.Color = colorData
                    ntbl += 1
                    ReDim Preserve codetbl(2, ntbl)
                    codetbl(0, ntbl) = CInt(.Cells(rowSt, yy + 1).Value)
                    codetbl(1, ntbl) = rowSt
                    codetbl(2, ntbl) = yy + 1
                Else
                    iRc = 1
                    .Cells(rowSt, yy + 1).Interior.Color = colorError
                End If

                ' Only the amount on the main row counts toward totalBudget; sub-account amounts
                ' below are checked to be numeric but are not added.
                If IsNumeric(.Cells(rowSt, yy + 2).Value) Then
                    totalBudget += CLng(.Cells(rowSt, yy + 2).Value)
                    .Cells(rowSt, yy + 2).Interior.Color = colorWork
                Else
                    iRc = 1
                    .Cells(rowSt, yy + 2).Interior.Color = colorError
                End If

                .Cells(rowSt, yy).Interior.Color = colorData

                ' Unlike the special-row check, each name is compared with every other group, so
                ' both names in a duplicate pair are coloured pink.
                For xx = 1 To iColCount
                    If xx <> ix Then
                        Dim xx3 As Integer
                        xx3 = 3 * xx - 1
                        If CStr(.Cells(rowSt, yy).Value) = CStr(.Cells(rowSt, xx3).Value) Then
                            iRc = 1
                            .Cells(rowSt, yy).Interior.Color = colorError

                            Exit For
                        End If
                    End If
                Next xx

                ' The cell under the group's name gives the number of sub-account rows, which
                ' start two rows below rowSt.
                nColCount = .Cells(rowSt + 1, yy).Value

                For xx = 1 To nColCount

                    Dim xrow As Integer

                    ' For example, with rowSt=20 the first sub-account (xx=1) is on row 22.
                    xrow = rowSt + xx + 1

                    If IsNumeric(.Cells(xrow, yy + 1).Value) Then

                        .Cells(xrow, yy + 1).Interior.Color = colorData

                        ntbl += 1
                        ReDim Preserve codetbl(2, ntbl)
                        codetbl(0, ntbl) = CInt(.Cells(xrow, yy + 1).Value)
                        codetbl(1, ntbl) = xrow
                        codetbl(2, ntbl) = yy + 1

                        ' Sub-account codes are compared as strings within the same group, so a
                        ' code repeated in a different group is caught only by the table check in
                        ' CheckMaster.
                        For zz = 1 To nColCount
                            If zz <> xx Then
                                Dim yyrow As Integer
                                yyrow = rowSt + zz + 1
                                If CStr(.Cells(xrow, yy + 1).Value) = CStr(.Cells(yyrow, yy + 1).Value) Then
                                    iRc = 1
                                    .Cells(xrow, yy + 1).Interior.Color = colorError

                                    Exit For
                                End If
                            End If
                        Next zz
                    Else
                        iRc = 1
                        .Cells(xrow, yy + 1).Interior.Color = colorError
                    End If

                    If IsNumeric(.Cells(xrow, yy + 2).Value) Then
                        .Cells(xrow, yy + 2).Interior.Color = colorData
                    Else
                        iRc = 1
                        .Cells(xrow, yy + 2).Interior.Color = colorError
                    End If

                    .Cells(xrow, yy).Interior.Color = colorData

                    ' Sub-account names are checked for duplicates only within their own group's
                    ' column.
                    For zz = 1 To nColCount
                        If zz <> xx Then
                            Dim yyrow As Integer
                            yyrow = rowSt + zz + 1
                            If CStr(.Cells(xrow, yy).Value) = CStr(.Cells(yyrow, yy).Value) Then
                                iRc = 1
                                .Cells(xrow, yy).Interior.Color = colorError

                                Exit For
                            End If
                        End If
                    Next zz

                Next xx

            Next ix

        End With

' Reached both after the loops and from the early exit when the group count is invalid.
ProcOut:
        wshtCheck.Dispose()
        Exit Sub

    End Sub

    '**********************************************************************************
    '   Procedure:      特別科目設定
    '**********************************************************************************
    Private Sub SetSpecialMaster(ByVal iOpCode As Integer, ByRef stRow As Integer _
                                 , ByRef NewAccountSpecial() As AccountData, ByRef NewAcctNumSpecial As Integer)
        Dim wshtCnvMaster As Worksheet
        Dim wshtCurrentRep As Worksheet
        Dim iCovStRowSpecial As Integer
        Dim iRow As Integer
        Dim iCurRow As Integer
        Dim diColumn As Integer
        Dim i As Integer
        Dim iBalanceSpecial As Integer
        Dim acctName As String

        wshtCurrentRep = MyBook.Sheets(RepReportCover)
        ' D2 on the cover report sheet gives the first row of the current special-account
        ' descriptions, which sit in column G.
        iCovStRowSpecial = CInt(wshtCurrentRep.Range("D2").Value)

        wshtCnvMaster = MyBook.Sheets(WshtReplaceMaster)

        With wshtCnvMaster
            iBalanceSpecial = 0
            ' This loop counts every current special account in both modes, but it writes the
            ' current table only in replace mode (code 2).
            For i = 1 To AcctNumSpecial
                iBalanceSpecial += 1
                If iOpCode = 2 Then
                    iRow = stRow + iBalanceSpecial
                    acctName = AccountSpecial(i - 1).AcctName
                    .Cells(iRow, 1).Value = iBalanceSpecial
                    .Cells(iRow, 2).Value = NameAcctSpecial
                    .Cells(iRow, 3).Value = acctName
                    .Cells(iRow, 4).Value = AccountSpecial(i - 1).AcctCode
                    ' Column E starts as each current account's own position, so by default
                    ' current account i maps to new No. i.
                    .Cells(iRow, 5).Value = i
                    .Range(.Cells(iRow, 1), .Cells(iRow, 5)).Borders.LineStyle = True
                End If
            Next i

            If iOpCode = 2 Then
                If iBalanceSpecial <> 0 Then
                    ' The new-No. column of the current table is shaded in replace mode to show
                    ' where the user enters mappings.
                    With .Range(.Cells(stRow + 1, 5), .Cells(stRow + iBalanceSpecial, 5))
                        .Interior.Color = RGB(255, 242, 204)
                    End With
                End If
            End If

            ' The new table goes in column A for setup and in column G next to the current table
            ' for replace.
            If iOpCode = 1 Then
                diColumn = 1
            Else
                diColumn = 7
            End If

            ' iRow counts the rows of the new table and also serves as the No. shown in its first
            ' column.
            iRow = 0
            For i = 1 To NewAcctNumSpecial
                iRow += 1
                iCurRow = stRow + iRow
                acctName = NewAccountSpecial(i - 1).AcctName
                .Cells(iCurRow, diColumn).Value = iRow
                .Cells(iCurRow, diColumn + 1).Value = NameAcctSpecial
                .Cells(iCurRow, diColumn + 2).Value = acctName
                .Cells(iCurRow, diColumn + 3).Value = NewAccountSpecial(i - 1).AcctCode
                ' The content text is copied from column G of the cover report only for rows that
                ' have a matching current account. For example, with 3 current and 5 new accounts,
                ' only new rows 1 to 3 get text.
                If iRow <= iBalanceSpecial Then
                    .Cells(iCurRow, diColumn + 4).Value = CStr(wshtCurrentRep.Cells(iCovStRowSpecial + iRow - 1, 7).Value)
                End If

                .Range(.Cells(iCurRow, diColumn), .Cells(iCurRow, diColumn + 4)).Borders.LineStyle = True
            Next i

            ' The counts go into the title row above the header: in setup column E gets the new
            ' count, and iBalanceSpecial is zeroed so the row advance below uses only the new
            ' table.
            If iOpCode = 1 Then
                .Cells(stRow - 1, 5).Value = iRow
                iBalanceSpecial = 0
            Else
                ' In replace mode the title row gets the current count in column E and the new
                ' count in column G.
                With .Cells(stRow - 1, 5)
                    .Value = iBalanceSpecial
                    .Font.Bold = False
                End With
                With .Cells(stRow - 1, diColumn)
                    .Value = iRow
                    .Font.Bold = False
                End With
            End If

            If iRow <> 0 Then
                If iOpCode = 2 Then
                    With .Range(.Cells(stRow + 1, diColumn), .Cells(stRow + iRow, diColumn))
                        .Interior.Color = RGB(221, 235, 247)
                    End With
                End If

                ' The content column is unlocked and shaded so it stays editable after the sheet
                ' is protected.
                With .Range(.Cells(stRow + 1, diColumn + 4), .Cells(stRow + iRow, diColumn + 4))
                    .Interior.Color = RGB(255, 242, 204)
                    .Locked = False
                End With
            End If

            ' stRow advances by the taller table. For example, header row 7 with 3 current and 5
            ' new accounts ends at 12, and the caller then places the next title on row 13.
            If iBalanceSpecial >= iRow Then
                stRow += iBalanceSpecial
            Else
                stRow += iRow
            End If

        End With

        wshtCurrentRep.Dispose()
        wshtCnvMaster.Dispose()

        Exit Sub
    End Sub

    '**********************************************************************************
    '   Procedure:      月別収支報告書設定処理
    '**********************************************************************************
    Private Sub ShowReportSettingSheets()

        Dim wshtReportSetting As Worksheet
        Dim wshtInterimRestReport As Worksheet
        Dim wshtAnnualRestReport As Worksheet
        Dim bkFormula As String

        '-- 月別収支報告書設定シート作成 --
        Call UnprotectSheet(SetRepMonthlyRst)

        wshtReportSetting = MyBook.Sheets(SetRepMonthlyRst)

        ' Each setting sheet is cleared of shapes and cells and then refilled from its template,
        ' so earlier edits on these sheets are lost.
        Call DeleteAllShapes(wshtReportSetting, "All")
        wshtReportSetting.Cells.Clear()
        Call CopyCellsAll(TplRepMonthlyRst, SetRepMonthlyRst)

        Call ProtectSheet(SetRepMonthlyRst)

        '-- 中間決算報告書設定シート作成 --
        Call UnprotectSheet(SetRepInterimRst)

        wshtInterimRestReport = MyBook.Sheets(SetRepInterimRst)

        Call DeleteAllShapes(wshtInterimRestReport, "All")
        wshtInterimRestReport.Cells.Clear()
        Call CopyCellsAll(TplRepInterimRst, SetRepInterimRst)

        With wshtInterimRestReport
            bkFormula = CStr(.Range("$N$2").Formula)
            ' The copied formulas in N2 and O2 still name the monthly template sheet, so every
            ' occurrence is replaced with the monthly settings sheet name.
            .Range("$N$2").Formula = Replace(bkFormula, TplRepMonthlyRst, SetRepMonthlyRst, 1, -1, CompareMethod.Binary)
            bkFormula = CStr(.Range("$O$2").Formula)
            .Range("$O$2").Formula = Replace(bkFormula, TplRepMonthlyRst, SetRepMonthlyRst, 1, -1, CompareMethod.Binary)
        End With

        Call ProtectSheet(SetRepInterimRst)

        '-- 年度決算報告書設定シート作成 --
        wshtAnnualRestReport = MyBook.Sheets(SetRepAnnualRst)

        Call UnprotectSheet(SetRepAnnualRst)

        Call DeleteAllShapes(wshtAnnualRestReport, "All")
        wshtAnnualRestReport.Cells.Clear()
        Call CopyCellsAll(TplRepAnnualRst, SetRepAnnualRst)

        With wshtAnnualRestReport
            bkFormula = CStr(.Range("$N$2").Formula)
            .Range("$N$2").Formula = Replace(bkFormula, TplRepMonthlyRst, SetRepMonthlyRst, 1, -1, CompareMethod.Binary)
            bkFormula = CStr(.Range("$O$2").Formula)
            .Range("$O$2").Formula = Replace(bkFormula, TplRepMonthlyRst, SetRepMonthlyRst, 1, -1, CompareMethod.Binary)
        End With

        Call ProtectSheet(SetRepAnnualRst)

        ' The sheets are made visible only after all three have been rebuilt.
        wshtReportSetting.Visible = XlSheetVisibility.xlSheetVisible
        wshtInterimRestReport.Visible = XlSheetVisibility.xlSheetVisible
        wshtAnnualRestReport.Visible = XlSheetVisibility.xlSheetVisible

        wshtReportSetting.Dispose()
        wshtInterimRestReport.Dispose()
        wshtAnnualRestReport.Dispose()

        Exit Sub

    End Sub

    '**********************************************************************************
    '   Procedure:      メインメニューセット
    '**********************************************************************************
    Private Sub MakeButton2(ByVal iOpCode As Integer)
        '-- NewMainメニュー --
        CnvMButtonEventCollection = New Collection

        ' A new menu form replaces any earlier instance, and its button collection is reset just
        ' before.
        InstMenuCnvM = New MenuOfMasterSheet2Form

        With InstMenuCnvM
            Dim btn As System.Windows.Forms.Control
            ' The caption set here has to match the text the next menu's handler expects.
            btn = .Controls("Button1")
            If iOpCode = 1 Then
                btn.Text = "マスター登録"
            Else
                btn.Text = "マスター変更"
            End If
            btn = Nothing
        End With

        ' Shows the menu form that was just created.
        Call ShowOrHideMenuForm()

        Exit Sub

    End Sub

    '**********************************************************************************
    '	Procedure:		変更確認ボタン処理
    '**********************************************************************************
    Private Sub ConfirmReplMaster_Click()

        ' Same gate as the setup confirm, but runs the replace layout (code 2).
        If TempConvert Then
            Call MessageOut("[マスター更新]シートで処理を続けてください。", MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal _
                            , "Confirm", MsgBoxStyle.Exclamation)
        ElseIf TempMaster Then
            Call MakeConversionSheet(iOpCode:=2)
        End If

    End Sub

    '**********************************************************************************
    '	Procedure:		キャンセルボタン処理
    '**********************************************************************************
    Private Sub CancelConfirm_Click()

        ' Cancel is refused once the conversion sheet exists, because the user is told to continue
        ' on that sheet.
        If TempConvert Then
            Call MessageOut("[マスター更新]シートで処理を続けてください。", MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal _
                            , "Confirm", MsgBoxStyle.Exclamation)
        ElseIf TempMaster Then
            'メニュー閉じる

            InstMenuNewM.Close()
            ' The menu form is closed and its event collection released before the sheet is reset.
            NewMButtonEventCollection = Nothing
            Call StartSpeedup()

            ' Clearing TempMaster means that the confirm and add actions of this class do nothing
            ' until it is set again.
            TempMaster = False

            '新マスター消去、非表示

            Dim wshtTmp As Worksheet

            Call UnprotectSheet(WshtNewMaster)

            wshtTmp = MyBook.Sheets(WshtNewMaster)

            With wshtTmp
                .Cells.Clear()
                Call DeleteAllShapes(wshtTmp, "All")
                ' The new master sheet is emptied of cells and shapes and made very hidden, so the
                ' user cannot unhide it from the Excel interface.
                .Visible = XlSheetVisibility.xlSheetVeryHidden
            End With

            wshtTmp.Dispose()
            wshtTmp = Nothing

            Call ProtectSheet(WshtNewMaster)

            'マスター登録メニューセット

            wshtTmp = MyBook.Sheets(WshtAccount)
            ' The account sheet is activated before the menu form is shown again.
            wshtTmp.Activate()
            wshtTmp.Dispose()

            Call ShowOrHideMenuForm()
            Call EndSpeedup()

        End If


    End Sub

    '**********************************************************************************
    '	Procedure:		科目欄追加ボタン処理
    '**********************************************************************************
    Private Sub AddColumns_Click()

        Dim wshtCnvMaster As Worksheet
        Dim wshtMasterSheet As Worksheet
        Dim rngCopy As Range
        Dim rngPaste As Range
        Dim iCol As Integer
        Dim iRowSt As Integer
        Dim iRowAd As Integer
        Dim iRowEd As Integer
        Dim formAd As String
        Dim formEd As String
        Dim formula As String
        Dim sRow As String
        Dim sColAd As String

        ' Adding columns is refused once the conversion sheet exists, and does nothing unless
        ' TempMaster is set.
        If TempConvert Then
            Call MessageOut("[マスター更新]シートでの操作を完了してください。", MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal _
                            , "Confirm", MsgBoxStyle.Exclamation)

        ElseIf TempMaster Then
            Call StartSpeedup()

            '操作対象の新マスターセットおよびマスター取得

            Call UnprotectSheet(WshtNewMaster)

            wshtCnvMaster = MyBook.Sheets(WshtNewMaster)
            wshtMasterSheet = MyBook.Sheets(WshtMaster)

            With wshtCnvMaster
                ' B9 gives the last column of the last account group. B4 plus one and B8 give the
                ' first and last rows of the area that gets borders.
                iCol = CInt(.Range("B9").Value)
                iRowSt = CInt(.Range("B4").Value) + 1
                iRowEd = CInt(.Range("B8").Value)

                .Range(.Cells(iRowSt, iCol), .Cells(iRowEd, iCol)) _
                                .Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlThin

                ' The last group's three columns plus the column after them are copied one group
                ' to the right. For example, with iCol=10, columns H to K are copied to K to N.
                rngCopy = .Range(.Columns(iCol - 2), .Columns(iCol + 1))
                rngPaste = .Range(.Columns(iCol + 1), .Columns(iCol + 4))

                ' The range copy is delegated to CopyRangeTask, and both range objects are
                ' disposed right after.
                CopyRangeTask(rngCopy, rngPaste)

                rngCopy.Dispose()
                rngPaste.Dispose()

                ' A medium left border at the column after the new group marks the new right edge
                ' of the table.
                .Range(.Cells(iRowSt, iCol + 4), .Cells(iRowEd, iCol + 4)) _
                               .Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlMedium

                '特別科目追加行クリア

                iRowSt = CInt(.Range("B5").Value)
                ' The copied special-row values are cleared so the new group starts empty. Its
                ' code cell is locked and takes the amount cell's colour.
                .Range(.Cells(iRowSt, iCol + 1), .Cells(iRowSt + 1, iCol + 3)).ClearContents()

                .Cells(iRowSt, iCol + 1).Interior.Color = .Cells(iRowSt, iCol + 2).Interior.Color
                .Cells(iRowSt, iCol + 1).Locked = True

                .Range(.Cells(iRowSt, iCol + 1), .Cells(iRowSt + 1, iCol + 3)).Borders(XlBordersIndex.xlInsideHorizontal).LineStyle = XlLineStyle.xlLineStyleNone

                '収入科目追加行クリア

                iRowSt = CInt(.Range("B6").Value)
                ' In each section, the main row's name and code are cleared, but the sub-account
                ' block from two rows below the start is cleared across all three columns.
                .Range(.Cells(iRowSt, iCol + 1), .Cells(iRowSt, iCol + 2)).ClearContents()

                iRowAd = CInt(.Range("B7").Value) - 1
                .Range(.Cells(iRowSt + 2, iCol + 1), .Cells(iRowAd, iCol + 3)).ClearContents()

                '支出科目追加行クリア
                iRowEd = CInt(.Range("B7").Value)
                .Range(.Cells(iRowEd, iCol + 1), .Cells(iRowEd, iCol + 2)).ClearContents()

                iRowAd = CInt(.Range("B8").Value)
                .Range(.Cells(iRowEd + 2, iCol + 1), .Cells(iRowAd, iCol + 3)).ClearContents()

                'マスター科目列更新
                iRowSt += 1

                ' The first-column formula on the row under the section start has its range end
                ' moved from the old last column to the new one. For example, iCol=10 and row 21
                ' turn "J21)" into "M21)".
                sRow = CStr(iRowSt)
                formAd = IntToAlphabet(iCol) & sRow & ")"
                formEd = IntToAlphabet(iCol + 3) & sRow & ")"
                formula = CStr(.Cells(iRowSt, 1).Formula)
                .Cells(iRowSt, 1).Formula = Replace(formula, formAd, formEd, 1, -1, CompareMethod.Binary)

                iRowEd += 1

                sRow = CStr(iRowEd)
                formAd = IntToAlphabet(iCol) & sRow & ")"
                formEd = IntToAlphabet(iCol + 3) & sRow & ")"
                formula = CStr(.Cells(iRowEd, 1).Formula)
                .Cells(iRowEd, 1).Formula = Replace(formula, formAd, formEd, 1, -1, CompareMethod.Binary)

                .Activate()

                ' The zoom area runs to the row given in B8 of the master sheet, across all
                ' columns up to the new group.
                iRowEd = CInt(wshtMasterSheet.Range("$B$8").Value)

                sColAd = IntToAlphabet(iCol + 3)
                .Range("A1:" & sColAd & CStr(iRowEd)).Select()

                ' Setting Zoom to True makes Excel fit the current selection to the window. A1 is
                ' then selected so no range is left highlighted.
                MyApp.ActiveWindow.Zoom = True
                .Range("A1").Select()

            End With

            wshtCnvMaster.Dispose()
            wshtMasterSheet.Dispose()

            Call ProtectSheet(WshtNewMaster)

            Call ShowOrHideMenuForm()
            Call EndSpeedup()

        End If

    End Sub

    '**********************************************************************************
    '	Procedure:		行追加ボタン処理
    '**********************************************************************************
    Friend Shared Sub AddRow_Click(ByVal iOpCode As Integer)

        Dim wshtCnvMaster As Worksheet

        Dim rngCopy As Range
        Dim rngPaste As Range
        Dim iColumnAddNo As Integer
        Dim iRowAdFirst As Integer
        Dim iRowAdLast As Integer
        Dim iRowForm As Integer
        Dim formulaPre As String
        Dim formBfAd As String
        Dim formBfEd As String
        Dim formAdAd As String
        Dim formAdEd As String
        Dim formBf As String
        Dim formAd As String
        Dim sColAd As String

        Dim i As Integer

        If TempConvert Then
            Call MessageOut("[マスター更新]シートでの操作を完了してください。", MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal _
                            , "Confirm", MsgBoxStyle.Exclamation)

        ElseIf TempMaster Then
            Call StartSpeedup()

            '操作対象の新マスターセット

            Call UnprotectSheet(WshtNewMaster)

            wshtCnvMaster = MyBook.Sheets(WshtNewMaster)

            With wshtCnvMaster
                ' B9 gives the last used column, so clearing and bordering span every account
                ' group.
                iColumnAddNo = CInt(.Range("B9").Value)

                ' For revenue (code 1) the copy runs from the row above the expenditure start down
                ' to one past B8. For expenditure it covers only the last row and the one below
                ' it.
                If iOpCode = 1 Then
                    iRowAdFirst = CInt(.Range("B7").Value) - 1
                    iRowAdLast = CInt(.Range("B8").Value) + 1
                Else
                    iRowAdFirst = CInt(.Range("B8").Value)
                    iRowAdLast = iRowAdFirst + 1
                End If

                .Range(.Cells(iRowAdFirst, 2), .Cells(iRowAdFirst, iColumnAddNo)) _
                                 .Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlThin

                ' Copying the block down by one row opens a new row at iRowAdFirst+1 that repeats
                ' the format of the row above it.
                rngCopy = .Range(.Rows(iRowAdFirst), .Rows(iRowAdLast))
                rngPaste = .Range(.Rows(iRowAdFirst + 1), .Rows(iRowAdLast + 1))

                CopyRangeTask(rngCopy, rngPaste)

                rngCopy.Dispose()
                rngPaste.Dispose()

                ' The copied values in the new row are cleared so it starts empty, keeping only
                ' the formats.
                .Range(.Cells(iRowAdFirst + 1, 2), .Cells(iRowAdFirst + 1, iColumnAddNo)).ClearContents()

                .Range(.Cells(iRowAdFirst + 2, 2), .Cells(iRowAdFirst + 2, iColumnAddNo)) _
                            .Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium

                ' The formulas to adjust sit on the row under the section start (B6+1 for revenue,
                ' B7+1 for expenditure).
                If iOpCode = 1 Then
                    iRowForm = CInt(.Range("B6").Value) + 1
                Else
                    iRowForm = CInt(.Range("B7").Value) + 1
                End If

                ' The row-count argument ending each formula is raised by one, and references to
                ' the old last row are moved to the new one. For example, with iRowForm=11 and
                ' iRowAdFirst=19, "),9)" becomes "),10)" and "B19)" becomes "B20)".
                formBf = ")," & CStr(iRowAdFirst - iRowForm + 1) & ")"
                formAd = ")," & CStr(iRowAdFirst - iRowForm + 2) & ")"
                formBfAd = CStr(iRowAdFirst)
                formAdAd = CStr(iRowAdFirst + 1)

                ' Steps through the first column of each three-column group (2, 5, 8, …) and
                ' rewrites references in all three of that group's columns.
                For i = 2 To iColumnAddNo Step 3
                    formulaPre = CStr(.Cells(iRowForm, i).Formula)
                    Dim iSp As Integer
                    formulaPre = Replace(formulaPre, formBf, formAd, 1, -1, CompareMethod.Binary)

                    For iSp = 1 To 3
                        sColAd = IntToAlphabet(i + iSp - 1)
                        formBfEd = sColAd & formBfAd & ")"
                        formAdEd = sColAd & formAdAd & ")"
                        formulaPre = Replace(formulaPre, formBfEd, formAdEd, 1, -1, CompareMethod.Binary)
                    Next iSp
                    .Cells(iRowForm, i).Formula = formulaPre

                Next i

                .Activate()

                sColAd = IntToAlphabet(iColumnAddNo)
                ' Selects the range up to the last copied row and fits the zoom to it, as
                ' AddColumns_Click does, then returns the selection to A1.
                .Range("A1:" & sColAd & CStr(iRowAdLast)).Select()

                MyApp.ActiveWindow.Zoom = True
                .Range("A1").Select()

            End With

            wshtCnvMaster.Dispose()

            Call ProtectSheet(WshtNewMaster)

            Call ShowOrHideMenuForm()
            Call EndSpeedup()

        End If

    End Sub
End Class
