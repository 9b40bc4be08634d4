' Handles the account-ledger menu buttons of an Excel workbook driven through NetOffice. A click
' on a button whose name ends in 1–5 adds a revenue, expenditure or bank row, or modifies or
' voids/deletes the row under the active cell. Adding and modifying both go through SetParm, which
' fills and shows the WinForms dialogs, reads the choices back through GetFormData into an
' AccountRowData and advances the shared deposit, payment and transfer slip counters. SetAcctSheet
' then writes that record into a worksheet row, re-sorts by date and scrolls to it. Row counts and
' slip counters are shared module state (AcctCur, DepositSlipCur and the like) mirrored into cells
' D3, F3, H3 and J3. New rows are cloned from template row 4 while the hidden rows 3 to AcctSt-3
' are briefly shown.
Imports NetOffice.ExcelApi
Imports NetOffice.ExcelApi.Enums

Partial Friend Class ButtonOfAccountHandlingEvent
    ''' <summary>
    ''' Declared WithEvents so that MenuButton_Click fires for whichever control the Control
    ''' property assigns.
    ''' </summary>
    Private WithEvents MenuButton As System.Windows.Forms.Button
    ''' <summary>
    ''' Same control kept as a plain Control; IX reads its Name.
    ''' </summary>
    Private myCtrl As Control

    ''' <summary>
    ''' 255 is pure red in Excel's colour integer; used for the struck-out text of voided rows.
    ''' </summary>
    Const ColorvbRed As Integer = 255
    ''' <summary>
    ''' Compared with TypeName of each child control to pick out radio buttons.
    ''' </summary>
    Const NameOptRadio As String = "RadioButton"
    ''' <summary>
    ''' Name prefixes of radio buttons; the digits after the prefix give the chosen option or
    ''' account code.
    ''' </summary>
    Const NameBtnCash As String = "CashButton"
    Const NameBtnAcct As String = "AcctButton"

    ''' <summary>
    ''' Assigning wires up the click handler. The value must be a Button, because it is also stored
    ''' in the Button-typed WithEvents field.
    ''' </summary>
    Friend WriteOnly Property Control() As Control
        Set(ByVal value As Control)
            MenuButton = value
            myCtrl = value
        End Set
    End Property
    ''' <summary>
    ''' Number taken from the control name with "Button" removed: "Button3" gives 3. A name whose
    ''' remainder is empty or not numeric gives 0, for example "MenuButton2", which leaves "Menu2".
    ''' MenuButton_Click ignores 0.
    ''' </summary>
    Friend ReadOnly Property IX() As Integer
        Get
            Dim ctlNo As String
            Dim num As Integer

            ctlNo = Replace(myCtrl.Name, "Button", "")
            num = 0
            If ctlNo <> "" Then
                If IsNumeric(ctlNo) Then
                    num = CInt(ctlNo)
                End If
            End If
            Return num
        End Get
    End Property
    Private Sub MenuButton_Click(sender As Object, e As EventArgs) Handles MenuButton.Click

        ' Nothing happens while CheckIfCellEdited reports true; this check comes before every
        ' other step.
        If CheckIfCellEdited() Then Exit Sub

        ' While either temporary master flag is set, the user is sent to the other sheet and
        ' nothing is changed.
        If TempConvert Then
            MessageOut("[マスター更新]シートで処理を続けてください。", MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
            Exit Sub
        ElseIf TempMaster Then
            MessageOut("[新マスター]シートで処理を続けてください。", MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Book protection is lifted around the whole dispatch and restored afterwards, even when
        ' the called routine returns early. The routines separately unprotect and protect the
        ' account sheet itself.
        UnprotectMyBook()

        ' 1–3 add revenue, expenditure or bank rows, 4 modifies a row and 5 voids or deletes one;
        ' any other value does nothing.
        Select Case IX
            Case 1
                AddReve_Click()
            Case 2
                AddExpe_Click()
            Case 3
                AddBank_Click()
            Case 4
                ModifyAcct_Click()
            Case 5
                DeleteAcct_Click()
        End Select

        ProtectMyBook()

    End Sub

    Private Sub AddReve_Click()
        AddAccount(1)
    End Sub
    Private Sub AddExpe_Click()
        AddAccount(2)
    End Sub
    Private Sub AddBank_Click()
        AddAccount(3)
    End Sub
    ''' <summary>
    ''' Adds one row, with op code 1 for revenue, 2 for expenditure and 3 for bank. Only when the
    ''' dialogs end with OK (rcForm 0) does it append a row cloned from template row 4 after the
    ''' last data row and fill it through SetAcctSheet.
    ''' </summary>
    Private Sub AddAccount(ByVal iOpCode As Integer)

        Dim dataCur As AccountRowData = Nothing
        Dim InitArray As AccountRowData = Nothing

        If MasterExistence = 0 Then Exit Sub

        ' Declared as Nothing, the records hold no arrays, so both must be initialised before
        ' anything indexes them.
        InitAccountRowData(dataCur)
        InitAccountRowData(InitArray)

        Dim wshtAcct As Worksheet
        Dim iRowNo As Integer
        Dim rcForm As Integer

        ' InitArray is the prefill, empty for a new row, and dataCur receives the entered data.
        ' SetParm may also advance one of the slip counters.
        SetParm(iOpCode, InitArray, dataCur, rcForm)
        If rcForm = 0 Then

            StartSpeedup()

            UnprotectSheet(WshtAccount)
            ' Example: AcctSt 10 and AcctCur 5 cover rows 10–14; AcctCur becomes 6 and the new row
            ' is 15.
            AcctCur = AcctCur + 1
            iRowNo = AcctSt + AcctCur - 1
            wshtAcct = MyBook.Sheets(WshtAccount)
            Dim rngSrc As Range
            Dim rngDst As Range
            With wshtAcct
                ' The counters are written into the header cells, just as ModifyAcct and
                ' DeleteAcct write them after their changes.
                .Range("D3").Value = AcctCur
                .Range("F3").Value = DepositSlipCur
                .Range("H3").Value = PaymentSlipCur
                .Range("J3").Value = TransferSlipCur
                ' The template rows are unhidden only for the copy and are hidden again straight
                ' after it.
                .Rows("3:" & AcctSt - 3).Hidden = False
                rngSrc = .Rows(4)
                rngDst = .Rows(iRowNo)
                CopyRangeTask(rngSrc, rngDst)
                rngSrc.Dispose()
                rngDst.Dispose()
                .Rows("3:" & AcctSt - 3).Hidden = True
            End With
            wshtAcct.Dispose()

            ' Data is written after the template formatting is in place. SetAcctSheet re-sorts, so
            ' the new row may end up elsewhere.
            SetAcctSheet(iRowNo, dataCur)

            ProtectSheet(WshtAccount)

            EndSpeedup()

        End If

    End Sub
    ''' <summary>
    ''' Gives every array its fixed size: 4 control values, 4 text items, 7 amounts and 3 slip
    ''' numbers. The date defaults to today, the code to 0 and the remark to empty. Because it is
    ''' ByRef, the caller's structure is replaced.
    ''' </summary>
    Private Sub InitAccountRowData(ByRef AcctRowData As AccountRowData)

        AcctRowData.ValCntl = New Integer(3) {}
        AcctRowData.ValItem = New String(3) {"", "", "", ""}
        AcctRowData.ValCash = New Long(6) {}
        AcctRowData.ValSlip = New Integer(2) {}
        AcctRowData.ValDate = Today
        AcctRowData.ValCode = 0
        AcctRowData.ValRemk = ""

    End Sub
    ''' <summary>
    ''' Shows the entry dialogs for op code 1 (revenue), 2 (expenditure) or 3 (bank), prefilled from
    ''' initArray. On OK it fills dataCur and updates the slip counter that matches the chosen
    ''' account. rcForm stays -1 when the first dialog is cancelled and is 0 otherwise.
    ''' </summary>
    Private Sub SetParm(ByVal iOpCode As Integer, ByRef initArray As AccountRowData, ByRef dataCur As AccountRowData, ByRef rcForm As Integer)

        Dim optSw As Integer
        Dim chkSw As Integer
        Dim ctrl As Control
        Dim rc As DialogResult

        ' The loop exists so that cancelling the second (code) dialog returns to the first one;
        ' every other path leaves through Exit Do or Exit Sub.
        Do
            ' The form is re-initialised on each pass, so a return through Continue Do rebuilds
            ' the first dialog from initArray.
            Select Case iOpCode
                Case 1
                    InitReveForm(InitArray)
                Case 2
                    InitExpeForm(InitArray)
                Case 3
                    InitBankForm(InitArray)
            End Select

            ' Stays -1 until the first dialog is confirmed, so a cancel reports failure to the
            ' caller.
            rcForm = -1
            If iOpCode <> 3 Then
                InstFormAcct.StartPosition = FormStartPosition.CenterScreen
                rc = InstFormAcct.ShowDialog()
            Else
                InstFormBank.StartPosition = FormStartPosition.CenterScreen
                rc = InstFormBank.ShowDialog()
            End If

            If rc = DialogResult.Cancel Then
                Exit Sub
            End If

            rcForm = 0

            ' optSw stays 0 if no cash radio button is checked.
            optSw = 0
            If iOpCode <> 3 Then
                For Each ctrl In InstFormAcct.GroupBox1.Controls
                    If TypeName(ctrl) = NameOptRadio Then
                        ' Example: a checked "CashButton2" gives optSw 2.
                        If InStr(ctrl.Name, NameBtnCash) Then
                            If CType(ctrl, RadioButton).Checked Then
                                optSw = CInt(Replace(ctrl.Name, NameBtnCash, ""))
                                Exit For
                            End If
                        End If
                    End If
                Next
            Else
                ' For bank entries, the number of the checked AcctButton is itself the account
                ' code chkSw.
                For Each ctrl In InstFormBank.GroupBox2.Controls
                    If TypeName(ctrl) = NameOptRadio Then
                        If InStr(ctrl.Name, NameBtnAcct) Then
                            If CType(ctrl, RadioButton).Checked Then
                                chkSw = CInt(Replace(ctrl.Name, NameBtnAcct, ""))
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
            ' For revenue and expenditure, CashButton3 maps straight to special code 3 (revenue)
            ' or 4 (expenditure) without the code dialog. Any other choice shows the code dialog,
            ' and the number of its checked AcctButton becomes chkSw.
            Select Case iOpCode
                Case 1
                    If optSw <> 3 Then
                        FocusCodeForm(iOpCode, InitArray)
                        InstFormReveCode.StartPosition = FormStartPosition.CenterScreen
                        rc = InstFormReveCode.ShowDialog()
                        If rc = DialogResult.Cancel Then
                            ' Back to the top of the loop, where the first dialog is rebuilt and
                            ' shown again.
                            Continue Do
                        End If
                        For Each ctrl In InstFormReveCode.GroupBox2.Controls
                            If TypeName(ctrl) = NameOptRadio Then
                                If CType(ctrl, RadioButton).Checked Then
                                    chkSw = CInt(Replace(ctrl.Name, NameBtnAcct, ""))
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        chkSw = 3
                    End If
                Case 2
                    If optSw <> 3 Then
                        FocusCodeForm(iOpCode, InitArray)
                        InstFormExpeCode.StartPosition = FormStartPosition.CenterScreen
                        rc = InstFormExpeCode.ShowDialog()
                        If rc = DialogResult.Cancel Then
                            Continue Do
                        End If
                        For Each ctrl In InstFormExpeCode.GroupBox2.Controls
                            If TypeName(ctrl) = NameOptRadio Then
                                If CType(ctrl, RadioButton).Checked Then
                                    chkSw = CInt(Replace(ctrl.Name, NameBtnAcct, ""))
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        chkSw = 4
                    End If
            End Select
            Exit Do
        Loop

        ' GetFormData clears dataCur before filling it, so the remark has to be copied from
        ' initArray afterwards or it would be lost.
        GetFormData(chkSw, dataCur)
        dataCur.ValRemk = InitArray.ValRemk

        ' Code ranges: 1 to AcctNumSpecial-1 are special, the next AcctNumRevenue codes are
        ' revenue and the rest are expenditure. With AcctNumSpecial 5 and AcctNumRevenue 3, codes
        ' 1–4 are special, 5–7 revenue and 8 up expenditure. Expenditure and special 4 use payment
        ' slips.
        If chkSw = 4 Or chkSw > AcctNumSpecial - 1 + AcctNumRevenue Then
            ' NumButton2 issues the next number: PaymentSlipSt 1 and PaymentSlipCur 5 give counter
            ' 6 and slip 6.
            If InstFormAcct.NumButton2.Checked Then
                PaymentSlipCur = PaymentSlipCur + 1
                dataCur.ValSlip(1) = PaymentSlipSt + PaymentSlipCur - 1
            ElseIf InstFormAcct.NumButton4.Checked Then
                If dataCur.ValSlip(1) <> 0 Then
                    If dataCur.ValSlip(1) > PaymentSlipSt + PaymentSlipCur - 1 Then
                        PaymentSlipCur = dataCur.ValSlip(1) - PaymentSlipSt + 1
                    End If
                End If
            End If
        ElseIf chkSw = 3 Or chkSw > AcctNumSpecial - 1 Then
            If InstFormAcct.NumButton2.Checked Then
                DepositSlipCur = DepositSlipCur + 1
                dataCur.ValSlip(0) = DepositSlipSt + DepositSlipCur - 1
            ElseIf InstFormAcct.NumButton4.Checked Then
                If dataCur.ValSlip(0) <> 0 Then
                    If dataCur.ValSlip(0) > DepositSlipSt + DepositSlipCur - 1 Then
                        DepositSlipCur = dataCur.ValSlip(0) - DepositSlipSt + 1
                    End If
                End If
            End If
        Else
            If InstFormBank.NumButton2.Checked Then
                TransferSlipCur = TransferSlipCur + 1
                dataCur.ValSlip(2) = TransferSlipSt + TransferSlipCur - 1
            ElseIf InstFormBank.NumButton4.Checked Then
                If dataCur.ValSlip(2) <> 0 Then
                    If dataCur.ValSlip(2) > TransferSlipSt + TransferSlipCur - 1 Then
                        TransferSlipCur = dataCur.ValSlip(2) - TransferSlipSt + 1
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Prepares InstFormAcct and InstFormReveCode for a revenue entry from initArray. ValCntl(0) is
    ''' the account code j (0 for a new row) and ValCntl(1) is the sub-item index for the code
    ''' dialog's combo box.
    ''' </summary>
    Private Sub InitReveForm(ByRef initArray As AccountRowData)

        Dim caption As String
        Dim iOptNo As Integer
        Dim k As Integer
        Dim ctrl As Control

        Dim j As Integer = initArray.ValCntl(0)
        Dim k0 As Integer = initArray.ValCntl(1)

        With InstFormAcct
            .TextBox1.Text = initArray.ValDate.ToString("yyyy/MM/dd")
            If j <> 0 Then
                .TextBox1.Enabled = True
                ' SelectedRow is the No. that ModifyAcct derived from the active row.
                caption = "【No. " & SelectedRow & " (" & "収入" & "データ)を修正】"
            Else
                .TextBox1.Enabled = True
                caption = "【新規" & "収入" & "データ入力】"
            End If
            .Text = caption
            ' The third cash option is labelled with special account 3, the code SetParm assigns
            ' when this option is chosen.
            .CashButton3.Text = AccountSpecial(3).AcctName
            ' Covers an existing row with code 3 or any code above the special range. The amount
            ' is shown from ValCash(0) or ValCash(1), and the cash radio button for the column it
            ' came from is checked.
            If j = 3 Or j > AcctNumSpecial - 1 Then
                iOptNo = 3
                If initArray.ValCash(0) <> 0 Then
                    .TextBox2.Text = initArray.ValCash(0)
                    If initArray.ValCntl(3) <> 0 Then
                        If initArray.ValCntl(3) = 3 Then
                            .CashButton3.Checked = True
                        Else
                            .CashButton1.Checked = True
                        End If
                    Else
                        .CashButton1.Checked = True
                    End If
                ElseIf initArray.ValCash(1) <> 0 Then
                    .TextBox2.Text = initArray.ValCash(1)
                    .CashButton2.Checked = True
                Else
                    .TextBox2.Text = ""
                    .CashButton1.Checked = False
                    .CashButton2.Checked = False
                    .CashButton3.Checked = False
                End If
            Else
                iOptNo = j
                .TextBox2.Text = ""
                .CashButton1.Checked = False
                .CashButton2.Checked = False
                .CashButton3.Checked = False
                ' New row: initArray takes the last issued deposit and payment numbers, St + Cur -
                ' 1, or 0 when none has been issued yet. DepositSlipSt 1 with DepositSlipCur 5
                ' gives 5.
                If j = 0 Then
                    If DepositSlipCur > 0 Then
                        initArray.ValSlip(0) = DepositSlipSt + DepositSlipCur - 1
                    Else
                        initArray.ValSlip(0) = 0
                    End If
                    If PaymentSlipCur > 0 Then
                        initArray.ValSlip(1) = PaymentSlipSt + PaymentSlipCur - 1
                    Else
                        initArray.ValSlip(1) = 0
                    End If
                Else
                    For k = 0 To 3
                        If initArray.ValCash(k) <> 0 Then
                            .TextBox2.Text = initArray.ValCntl(k)
                            Exit For
                        End If
                    Next
                End If
            End If
            ' In the slip block, NumButton2 (new) is the default and shows the next number St +
            ' Cur; start 1 with counter 5 shows "新規 [6]". NumButton3 shows the row's current
            ' number.
            .GroupBox2.Text = "入金伝票番号"
            .NumTextBox.Text = initArray.ValSlip(0)
            .NumTextBox.Enabled = False
            .NumButton1.Checked = False
            .NumButton2.Checked = True
            .NumButton2.Enabled = True
            If initArray.ValCntl(3) = 3 Then
                .NumButton1.Checked = True
            End If
            .NumButton2.Text = "新規 [" & DepositSlipSt + DepositSlipCur & "]"
            .NumButton3.Checked = False
            .NumButton3.Enabled = True
            .NumButton3.Text = "現行 [" & initArray.ValSlip(0) & "]"
            .NumButton4.Enabled = True
            ' Without a current number, options 3 and 4 are disabled, and NumButton1 is checked if
            ' no deposit slip has ever been issued. For code 3, NumButton2 is disabled too.
            If initArray.ValSlip(0) = 0 Then
                If j = 3 Then
                    .NumButton2.Enabled = False
                End If
                .NumButton3.Enabled = False
                .NumButton4.Enabled = False
                If DepositSlipCur = 0 Then
                    .NumButton1.Checked = True
                End If
            ElseIf j = 3 Or j > AcctNumSpecial - 1 And j <= AcctNumSpecial - 1 + AcctNumRevenue Then
                .NumButton3.Checked = True
            End If
            .TextBox3.Text = initArray.ValItem(2)
            .TextBox4.Text = initArray.ValItem(3)
        End With

        ' In the code dialog, an existing revenue row gets AcctButton{j} checked. When the account
        ' has sub-items (AcctNum not 0), ComboBox{j} is also set to index k0.
        With InstFormReveCode.GroupBox2
            If j > AcctNumSpecial - 1 And j <= AcctNumSpecial - 1 + AcctNumRevenue Then
                ctrl = .Controls(NameBtnAcct & j)
                CType(ctrl, RadioButton).Checked = True
                ' 1-based revenue position: AcctNumSpecial 5 and j 6 give 2, which is
                ' AccountRevenue(1).
                iOptNo = j - AcctNumSpecial + 1
                If AccountRevenue(iOptNo - 1).AcctNum <> 0 Then
                    ctrl = .Controls("ComboBox" & j)
                    ctrl.Select()
                    CType(ctrl, ComboBox).SelectedIndex = k0
                End If
            End If
        End With
        InstFormReveCode.Text = caption
    End Sub
    ''' <summary>
    ''' Same set-up as InitReveForm, but for expenditure. It uses special account 4, amount indexes
    ''' 2 and 3, the payment slip ValSlip(1) and the expenditure code dialog.
    ''' </summary>
    Private Sub InitExpeForm(ByRef initArray As AccountRowData)

        Dim caption As String
        Dim iOptNo As Integer
        Dim k As Integer
        Dim ctrl As Control

        Dim j As Integer = initArray.ValCntl(0)
        Dim k0 As Integer = initArray.ValCntl(1)

        With InstFormAcct
            .TextBox1.Text = initArray.ValDate.ToString("yyyy/MM/dd")
            If j <> 0 Then
                .TextBox1.Enabled = True
                caption = "【No. " & SelectedRow & " (" & "支出" & "データ)を修正】"
            Else
                .TextBox1.Enabled = True
                caption = "【新規" & "支出" & "データ入力】"
            End If
            .Text = caption
            .CashButton3.Text = AccountSpecial(4).AcctName
            ' Expenditure codes are those above AcctNumSpecial - 1 + AcctNumRevenue, plus special
            ' code 4.
            If j = 4 Or j > AcctNumSpecial - 1 + AcctNumRevenue Then
                iOptNo = 4
                If initArray.ValCash(2) <> 0 Then
                    .TextBox2.Text = initArray.ValCash(2)
                    If initArray.ValCntl(3) <> 0 Then
                        If initArray.ValCntl(3) = 3 Then
                            .CashButton3.Checked = True
                        Else
                            .CashButton1.Checked = True
                        End If
                    Else
                        .CashButton1.Checked = True
                    End If
                ElseIf initArray.ValCash(3) <> 0 Then
                    .TextBox2.Text = initArray.ValCash(3)
                    .CashButton2.Checked = True
                Else
                    .TextBox2.Text = ""
                    .CashButton1.Checked = False
                    .CashButton2.Checked = False
                    .CashButton3.Checked = False
                End If
            Else
                iOptNo = j
                .TextBox2.Text = ""
                .CashButton1.Checked = False
                .CashButton2.Checked = False
                .CashButton3.Checked = False
                If j = 0 Then
                    If DepositSlipCur > 0 Then
                        initArray.ValSlip(0) = DepositSlipSt + DepositSlipCur - 1
                    Else
                        initArray.ValSlip(0) = 0
                    End If
                    If PaymentSlipCur > 0 Then
                        initArray.ValSlip(1) = PaymentSlipSt + PaymentSlipCur - 1
                    Else
                        initArray.ValSlip(1) = 0
                    End If
                Else
                    For k = 0 To 3
                        If initArray.ValCash(k) <> 0 Then
                            .TextBox2.Text = initArray.ValCash(k)
                            Exit For
                        End If
                    Next
                End If
            End If
            .GroupBox2.Text = "出金伝票番号"
            .NumTextBox.Text = initArray.ValSlip(1)
            .NumTextBox.Enabled = False
            .NumButton1.Checked = False
            .NumButton2.Checked = True
            .NumButton2.Enabled = True
            .NumButton2.Text = "新規 [" & PaymentSlipSt + PaymentSlipCur & "]"
            .NumButton3.Checked = False
            .NumButton3.Enabled = True
            .NumButton3.Text = "現行 [" & initArray.ValSlip(1) & "]"
            .NumButton4.Enabled = True
            ' Without a current payment number, options 3 and 4 are disabled, but NumButton2 stays
            ' enabled here, unlike the code-3 case for revenue.
            If initArray.ValSlip(1) = 0 Then
                .NumButton3.Enabled = False
                .NumButton4.Enabled = False
                If PaymentSlipCur = 0 Then
                    .NumButton1.Checked = True
                End If
            ElseIf j = 4 Or j > AcctNumSpecial - 1 + AcctNumRevenue Then
                .NumButton3.Checked = True
            End If
            .TextBox3.Text = initArray.ValItem(2)
            .TextBox4.Text = initArray.ValItem(3)
        End With

        With InstFormExpeCode.GroupBox2
            ' 1-based expenditure position: AcctNumSpecial 5, AcctNumRevenue 3 and j 9 give 9 - 4
            ' - 3 = 2, which is AccountExpenditure(1).
            If j > AcctNumSpecial - 1 + AcctNumRevenue Then
                ctrl = .Controls(NameBtnAcct & j)
                CType(ctrl, RadioButton).Checked = True
                iOptNo = j - (AcctNumSpecial - 1) - AcctNumRevenue
                If AccountExpenditure(iOptNo - 1).AcctNum <> 0 Then
                    ctrl = .Controls("ComboBox" & j)
                    ctrl.Select()
                    CType(ctrl, ComboBox).SelectedIndex = k0
                End If
            End If
        End With
        InstFormExpeCode.Text = caption
    End Sub
    ''' <summary>
    ''' Prepares InstFormBank from initArray. A new row gets all three last-issued slip numbers
    ''' loaded; an existing row shows its first non-zero amount and has its account button checked.
    ''' </summary>
    Private Sub InitBankForm(ByRef initArray As AccountRowData)

        Dim caption As String
        Dim iOptNo As Integer
        Dim k As Integer
        Dim ctrl As RadioButton

        Dim j As Integer = initArray.ValCntl(0)
        Dim k0 As Integer = initArray.ValCntl(1)

        With InstFormBank
            If j <> 0 Then
                caption = "【No. " & SelectedRow & " (口座への入出金データ)を修正】"
            Else
                caption = "【新規口座への入出金データ入力】"
            End If
            .Text = caption

            .TextBox1.Text = initArray.ValDate.ToString("yyyy/MM/dd")
            If j <> 0 Then
                .TextBox1.Enabled = True
            Else
                .TextBox1.Enabled = True
            End If

            iOptNo = j
            .TextBox2.Text = ""
            ' For a new row, each of the three slip fields gets St + Cur - 1, or 0 when that
            ' counter is still 0.
            If j = 0 Then
                If DepositSlipCur > 0 Then
                    initArray.ValSlip(0) = DepositSlipSt + DepositSlipCur - 1
                Else
                    initArray.ValSlip(0) = 0
                End If
                If PaymentSlipCur > 0 Then
                    initArray.ValSlip(1) = PaymentSlipSt + PaymentSlipCur - 1
                Else
                    initArray.ValSlip(1) = 0
                End If
                If TransferSlipCur > 0 Then
                    initArray.ValSlip(2) = TransferSlipSt + TransferSlipCur - 1
                Else
                    initArray.ValSlip(2) = 0
                End If
            Else
                For k = 0 To 3
                    If initArray.ValCash(k) <> 0 Then
                        .TextBox2.Text = initArray.ValCash(k)
                        Exit For
                    End If
                Next
            End If

            ' For an existing row, the account code picks AcctButton{code} in GroupBox2.
            If iOptNo <> 0 Then
                ctrl = .GroupBox2.Controls(NameBtnAcct & iOptNo)
                ctrl.Checked = True
            Else
                ' Checking AcctButton1 clears any sibling radio button left checked from an
                ' earlier use, and unchecking it then leaves no bank account chosen.
                .AcctButton1.Checked = True
                .AcctButton1.Checked = False
            End If

            ' The slip block works as in the other forms, using transfer numbers: new is St + Cur,
            ' and current is the row's ValSlip(2).
            .NumTextBox.Text = initArray.ValSlip(2)
            .NumTextBox.Enabled = False
            .NumButton1.Checked = False
            .NumButton2.Checked = True
            .NumButton2.Enabled = True
            If initArray.ValCntl(3) = 3 Then
                .NumButton1.Checked = True
            End If
            .NumButton2.Text = "新規 [" & TransferSlipSt + TransferSlipCur & "]"
            .NumButton3.Checked = False
            .NumButton3.Enabled = True
            .NumButton3.Text = "現行 [" & initArray.ValSlip(2) & "]"
            .NumButton4.Enabled = True
            If initArray.ValSlip(2) = 0 Then
                .NumButton3.Enabled = False
                .NumButton4.Enabled = False
                If TransferSlipCur = 0 Then
                    .NumButton1.Checked = True
                End If
            ElseIf j <> 0 Then
                .NumButton3.Checked = True
            End If

            .TextBox3.Text = initArray.ValItem(2)
            .TextBox4.Text = initArray.ValItem(3)
        End With
    End Sub
    ''' <summary>
    ''' Re-applies the combo box selection in the revenue (op 1) or expenditure (op 2) code dialog
    ''' just before SetParm shows it. It uses the same code-to-index mapping as the Init*Form
    ''' routines. Codes outside that type's range leave the dialog unchanged.
    ''' </summary>
    Private Sub FocusCodeForm(ByVal iOpCode As Integer, ByRef initArray As AccountRowData)

        Dim iGoTo As Integer = initArray.ValCntl(0)
        Dim j As Integer = initArray.ValCntl(1)
        Dim k As Integer
        Dim ctrl As Control

        If iOpCode = 1 Then
            If iGoTo > AcctNumSpecial - 1 And iGoTo <= AcctNumSpecial - 1 + AcctNumRevenue Then
                k = iGoTo - AcctNumSpecial + 1
                If AccountRevenue(k - 1).AcctNum <> 0 Then
                    ctrl = InstFormReveCode.GroupBox2.Controls("ComboBox" & iGoTo)
                    ctrl.Select()
                    CType(ctrl, ComboBox).SelectedIndex = j
                End If
            End If
        ElseIf iOpCode = 2 Then
            If iGoTo > AcctNumSpecial - 1 + AcctNumRevenue Then
                k = iGoTo - (AcctNumSpecial - 1) - AcctNumRevenue
                If AccountExpenditure(k - 1).AcctNum <> 0 Then
                    ctrl = InstFormExpeCode.GroupBox2.Controls("ComboBox" & iGoTo)
                    ctrl.Select()
                    CType(ctrl, ComboBox).SelectedIndex = j
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds a fresh record from the dialogs for account code iGoTo, using the same code ranges as
    ''' SetParm. Amount, date and the two text items come from the bank form for codes 1 to
    ''' AcctNumBank and from the account form otherwise. CLng and CDate raise if those text boxes do
    ''' not hold a number and a date.
    ''' </summary>
    Private Sub GetFormData(ByVal iGoTo As Integer, ByRef RowData As AccountRowData)

        Dim i As Integer
        Dim j As Integer
        Dim money As Long
        Dim ctrlName As String
        Dim ctrl As Control
        Dim AcctDate As Date

        ' Resets every field, so anything the caller had in RowData is dropped.
        InitAccountRowData(RowData)

        If iGoTo > 0 And iGoTo <= AcctNumBank Then
            money = CLng(InstFormBank.TextBox2.Text)
            AcctDate = CDate(InstFormBank.TextBox1.Text)
            RowData.ValItem(2) = InstFormBank.TextBox3.Text
            RowData.ValItem(3) = InstFormBank.TextBox4.Text
        Else
            money = CLng(InstFormAcct.TextBox2.Text)
            AcctDate = CDate(InstFormAcct.TextBox1.Text)
            RowData.ValItem(2) = InstFormAcct.TextBox3.Text
            RowData.ValItem(3) = InstFormAcct.TextBox4.Text
        End If

        ' Month and day go into ValCntl(2) and ValCntl(3), which SetAcctSheet writes to columns 2
        ' and 3.
        RowData.ValCntl(2) = Month(AcctDate)
        RowData.ValCntl(3) = DateAndTime.Day(AcctDate)
        RowData.ValDate = AcctDate

        If iGoTo > AcctNumSpecial - 1 + AcctNumRevenue Then

            ' 0-based expenditure index: AcctNumSpecial 5, AcctNumRevenue 3 and code 8 give 8 - 7
            ' - 1 = 0.
            i = iGoTo - (AcctNumSpecial - 1 + AcctNumRevenue) - 1
            RowData.ValItem(0) = AccountExpenditure(i).AcctName
            RowData.ValCode = AccountExpenditure(i).AcctCode

            ' Non-numeric slip text becomes 0, and a checked NumButton1 also forces 0;
            ' SetAcctSheet writes 0 as an empty cell.
            If IsNumeric(InstFormAcct.NumTextBox.Text) Then
                j = CInt(InstFormAcct.NumTextBox.Text)
            Else
                j = 0
            End If

            RowData.ValSlip(1) = j
            If InstFormAcct.NumButton1.Checked Then
                RowData.ValSlip(1) = 0
            End If

            ' CashButton1 puts the amount in index 2, and any other choice puts it in index 3.
            If InstFormAcct.CashButton1.Checked Then
                RowData.ValCash(2) = money
            Else
                RowData.ValCash(3) = money
            End If

            ' For an account with sub-items, the combo text becomes the second item and the
            ' sub-item's code replaces the account code. An item must be selected, since
            ' SelectedIndex indexes AcctItem.
            j = AccountExpenditure(i).AcctNum
            If j > 0 Then
                ctrlName = "ComboBox" & iGoTo
                ctrl = InstFormExpeCode.GroupBox2.Controls(ctrlName)
                RowData.ValItem(1) = CType(ctrl, ComboBox).Text
                j = CType(ctrl, ComboBox).SelectedIndex
                RowData.ValCode = AccountExpenditure(i).AcctItem(j).ItemCode
            End If

        ElseIf iGoTo > AcctNumSpecial - 1 Then

            ' 0-based revenue index: AcctNumSpecial 5 and code 5 give 5 - 4 - 1 = 0.
            i = iGoTo - (AcctNumSpecial - 1) - 1
            RowData.ValItem(0) = AccountRevenue(i).AcctName
            RowData.ValCode = AccountRevenue(i).AcctCode

            If IsNumeric(InstFormAcct.NumTextBox.Text) Then
                j = CInt(InstFormAcct.NumTextBox.Text)
            Else
                j = 0
            End If

            RowData.ValSlip(0) = j
            If InstFormAcct.NumButton1.Checked Then
                RowData.ValSlip(0) = 0
            End If

            If InstFormAcct.CashButton1.Checked Then
                RowData.ValCash(0) = money
            Else
                RowData.ValCash(1) = money
            End If

            j = AccountRevenue(i).AcctNum
            If j > 0 Then
                ctrlName = "ComboBox" & iGoTo
                ctrl = InstFormReveCode.GroupBox2.Controls(ctrlName)
                RowData.ValItem(1) = CType(ctrl, ComboBox).Text
                j = CType(ctrl, ComboBox).SelectedIndex
                RowData.ValCode = AccountRevenue(i).AcctItem(j).ItemCode
            End If

        ElseIf iGoTo > 0 Then

            ' Special codes store the fixed name NameAcctSpecial as the first item and the special
            ' account's name as the second.
            RowData.ValItem(0) = NameAcctSpecial
            RowData.ValItem(1) = AccountSpecial(iGoTo).AcctName
            RowData.ValCode = AccountSpecial(iGoTo).AcctCode

            j = 0
            If iGoTo <= AcctNumBank Then
                If IsNumeric(InstFormBank.NumTextBox.Text) Then
                    j = CInt(InstFormBank.NumTextBox.Text)
                End If
            Else
                If IsNumeric(InstFormAcct.NumTextBox.Text) Then
                    j = CInt(InstFormAcct.NumTextBox.Text)
                End If
            End If

            ' Amount layout per special code: 1 fills indexes 1 and 2 with the same amount, and 2
            ' fills indexes 0 and 3, so each nets to zero in ModifyAcct's balance check (5000 -
            ' 5000). Code 3 stores the negated amount in index 2, and code 4 stores the amount in
            ' index 2. Codes 1 and 2 carry a transfer number, 3 a deposit number and 4 a payment
            ' number.
            Select Case iGoTo
                Case 1
                    RowData.ValCash(1) = money
                    RowData.ValCash(2) = money
                    RowData.ValSlip(2) = j
                Case 2
                    RowData.ValCash(0) = money
                    RowData.ValCash(3) = money
                    RowData.ValSlip(2) = j
                Case 3
                    RowData.ValCash(2) = -money
                    RowData.ValSlip(0) = j
                    If InstFormAcct.NumButton1.Checked Then
                        RowData.ValSlip(0) = 0
                    End If
                Case 4
                    RowData.ValCash(2) = money
                    RowData.ValSlip(1) = j
                    If InstFormAcct.NumButton1.Checked Then
                        RowData.ValSlip(1) = 0
                    End If
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Writes a record into row rowNo, re-sorts the data rows by date, rebuilds the column-B
    ''' conditional format and scrolls to the row that matches the record's date. Column layout: 2–3
    ''' month and day, 4–7 the four items, 8–11 the four amounts, 15–17 deposit, payment and
    ''' transfer slips, 18 date, 19 code, 20 remark.
    ''' </summary>
    Private Sub SetAcctSheet(ByVal rowNo As Integer, ByRef RowData As AccountRowData)

        Dim wshtAcct As Worksheet
        Dim sortKey As SortField
        Dim fmtCond As FormatCondition
        Dim j As Integer
        Dim i As Integer
        Dim money As Long
        Dim num As Integer
        Dim fml1 As String
        Dim fml2 As String

        wshtAcct = MyBook.Sheets(WshtAccount)
        With wshtAcct

            For j = 2 To 3
                .Cells(rowNo, j).Value = RowData.ValCntl(j)
            Next
            For j = 4 To 7
                .Cells(rowNo, j).Value = RowData.ValItem(j - 4)
            Next
            For j = 8 To 11
                money = RowData.ValCash(j - 8)
                ' A zero amount leaves the cell visually empty. Column 8 gets a lone apostrophe,
                ' which makes it text, while columns 9–11 are set to "".
                If money = 0 Then
                    If j = 8 Then
                        .Cells(rowNo, j).Value = "'"
                    Else
                        .Cells(rowNo, j).Value = ""
                    End If
                Else
                    .Cells(rowNo, j).Value = money
                End If
            Next
            For j = 15 To 17
                num = RowData.ValSlip(j - 15)
                ' A zero slip number is written as "" instead of 0.
                If num = 0 Then
                    .Cells(rowNo, j).Value = ""
                Else
                    .Cells(rowNo, j).Value = num
                End If
            Next
            .Cells(rowNo, 18).Value = RowData.ValDate
            .Cells(rowNo, 19).Value = RowData.ValCode
            .Cells(rowNo, 20).Value = RowData.ValRemk

            ' The sort covers rows AcctSt+1 to the last data row, so row AcctSt (No. 1) stays in
            ' place. The key is column R, the date.
            With .Sort
                With .SortFields
                    .Clear()
                    sortKey = .Add(wshtAcct.Range("R" & AcctSt + 1))
                End With
                .SetRange(wshtAcct.Range("A" & AcctSt + 1 & ":" & "T" & AcctSt + AcctCur - 1))
                .Header = XlYesNoGuess.xlNo
                .MatchCase = False
                .Orientation = XlSortOrientation.xlSortColumns
                .SortMethod = XlSortMethod.xlPinYin
                .Apply()
                sortKey.Dispose()
            End With

            ' The conditional format on column B of the same rows is deleted and added again, so
            ' only one rule remains. Cells matching the rule's formula get white text.
            With .Range("B" & AcctSt + 1 & ":" & "B" & AcctSt + AcctCur - 1)
                .FormatConditions.Delete()
                fmtCond = .FormatConditions.Add(XlFormatConditionType.xlCellValue, XlFormatConditionOperator.xlEqual, "=$B" & AcctSt)
                .FormatConditions(.FormatConditions.Count).SetFirstPriority()
                With .FormatConditions(1).Font
                    .Strikethrough = False
                    .Color = RGB(255, 255, 255)
                    .TintAndShade = 0
                End With
                .FormatConditions(1).StopIfTrue = False
                fmtCond.Dispose()
            End With

            ' Match with type 0 finds the first exact date in column R from row AcctSt, and its
            ' 1-based position is turned back into a row number: position 3 with AcctSt 10 gives
            ' row 12. If Match raises because the date is absent, rowNo is used instead.
            Try
                fml1 = "R" & AcctSt
                fml2 = fml1 & ":" & "R" & AcctSt + AcctCur - 1
                i = MyApp.WorksheetFunction.Match(RowData.ValDate.ToOADate, _
                                                  .Range(fml2), 0)
                i = i + AcctSt - 1
            Catch ex As Exception
                i = rowNo
            End Try

        End With
        wshtAcct.Dispose()

        ' Scrolls only when that row lies outside the visible rows, so an already visible row does
        ' not move the view.
        With MyApp.ActiveWindow
            Dim topRow As Integer = .VisibleRange.Cells(1, 1).Row
            Dim lowRow As Integer = topRow + .VisibleRange.Rows.Count - 1
            If i < topRow Or i > lowRow Then
                .ScrollRow = i
            End If
        End With

    End Sub

    ''' <summary>
    ''' Edits the data row under the active cell. When J1 holds 1 and the account or the net amount
    ''' changes, the old row is voided (struck through in red) and the corrected data goes into a
    ''' new row inserted directly below. Otherwise the row is overwritten in place.
    ''' </summary>
    Private Sub ModifyAcct_Click()

        Dim breakSw As String = ""
        Dim dataCur As AccountRowData = Nothing
        Dim dataMod As AccountRowData = Nothing
        Dim j As Integer
        Dim num As Integer

        If MasterExistence = 0 Then Exit Sub

        InitAccountRowData(dataCur)
        InitAccountRowData(dataMod)

        Dim wshtAcct As Worksheet
        wshtAcct = MyBook.Sheets(WshtAccount)
        With wshtAcct

            Dim i As Integer = MyApp.ActiveCell.Row
            ' Valid rows run from AcctSt+1 to AcctSt+AcctCur-1, so No. 1 cannot be chosen. AcctSt
            ' 10 and AcctCur 5 accept rows 11–14, and row 12 becomes No. 3.
            If i <= AcctSt Or i > AcctSt + AcctCur - 1 Then
                MessageOut("修正対象の行にあるセルをクリックしてください。", MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
                wshtAcct.Dispose()
                Exit Sub
            End If

            SelectedRow = i - AcctSt + 1
            ' InactiveRed becomes 1 only when J1 holds the number 1.
            InactiveRed = 0
            If Not CheckIfBlank(.Range("J1").Value) Then
                If IsNumeric(.Range("J1").Value) Then
                    If CInt(.Range("J1").Value) = 1 Then
                        InactiveRed = 1
                    End If
                End If
            End If
            ' Voiding negates the code in column 19, so a negative code means the row was voided
            ' earlier.
            If CInt(.Cells(i, 19).Value) < 0 Then
                MessageOut("この行はすでに取り消しまたは修正され無効になっています。", _
                           MessageBoxButtons.OK, "Info", MessageBoxIcon.Exclamation)
                wshtAcct.Dispose()
                Exit Sub
            End If

            UnprotectSheet(WshtAccount)
            ' The row is highlighted while the dialogs are open; every later path clears the
            ' highlight again.
            .Range(.Cells(i, 1), .Cells(i, 20)).Interior.Color = RGB(255, 242, 204) 'Orange

            Dim chkSw As Integer
            ' chkSw becomes SetParm's op code and dataCur the prefill, and dataMod receives what
            ' the user confirms.
            SetRowData(i, dataCur, chkSw)

            Dim chgSw1 As Integer
            Dim chgSw2 As Integer
            Dim chgSw3 As Integer
            Dim dif As Long
            Dim difOrg As Long
            Dim amt As Long
            Dim rngSrc As Range
            Dim rngDst As Range

            Dim rc As Integer = 0
            ' rc is 0 only when the dialogs end with OK, and it is then reused as the
            ' account-changed flag.
            SetParm(chkSw, dataCur, dataMod, rc)
            If rc = 0 Then

                rc = 0
                ' Changing the first or second item counts as changing the account and needs
                ' confirmation. Answering No clears the highlight and skips the edit.
                If dataCur.ValItem(0) <> dataMod.ValItem(0) Then
                    rc = 1
                End If
                If dataCur.ValItem(1) <> dataMod.ValItem(1) Then
                    rc = 1
                End If

                If rc = 1 Then
                    If MessageOut("勘定科目を変更しようとしています。" & vbCrLf & _
                                  vbCrLf & _
                                  "修正してもよいですか？", _
                                  MessageBoxButtons.YesNo, _
                                  "Confirm", MessageBoxIcon.Exclamation) = vbNo Then
                        .Range(.Cells(i, 1), .Cells(i, 20)).Interior.ColorIndex = XlColorIndex.xlColorIndexNone
                        breakSw = "Break"
                    End If
                End If

                If breakSw = "" Then

                    ' Slip changes are flagged so that the counters can be recounted after the
                    ' edit. When the edit is cancelled or refused, the flags keep their default 0
                    ' and no recount happens.
                    chgSw1 = 0
                    If dataCur.ValSlip(0) <> dataMod.ValSlip(0) Then
                        chgSw1 = 1
                    End If
                    chgSw2 = 0
                    If dataCur.ValSlip(1) <> dataMod.ValSlip(1) Then
                        chgSw2 = 1
                    End If
                    chgSw3 = 0
                    If dataCur.ValSlip(2) <> dataMod.ValSlip(2) Then
                        chgSw3 = 1
                    End If

                    ' Net effect of a row: the first non-zero of indexes 0 and 1, minus the first
                    ' non-zero of indexes 2 and 3. For example, 1000 in index 0 before the edit
                    ' and 800 in index 1 after it differ, so the user must confirm the change in
                    ' the total.
                    difOrg = 0
                    If dataCur.ValCash(0) <> 0 Then
                        amt = dataCur.ValCash(0)
                        difOrg = difOrg + amt
                    ElseIf dataCur.ValCash(1) <> 0 Then
                        amt = dataCur.ValCash(1)
                        difOrg = difOrg + amt
                    End If
                    If dataCur.ValCash(2) <> 0 Then
                        amt = dataCur.ValCash(2)
                        difOrg = difOrg - amt
                    ElseIf dataCur.ValCash(3) <> 0 Then
                        amt = dataCur.ValCash(3)
                        difOrg = difOrg - amt
                    End If
                    dif = 0
                    If dataMod.ValCash(0) <> 0 Then
                        dif = dif + dataMod.ValCash(0)
                    ElseIf dataMod.ValCash(1) <> 0 Then
                        dif = dif + dataMod.ValCash(1)
                    End If
                    If dataMod.ValCash(2) <> 0 Then
                        dif = dif - dataMod.ValCash(2)
                    ElseIf dataMod.ValCash(3) <> 0 Then
                        dif = dif - dataMod.ValCash(3)
                    End If
                    If difOrg <> dif Then
                        If MessageOut("この行を修正すると合計残高が変わります。" & vbCrLf & _
                                      vbCrLf & _
                                      "修正してもよいですか？", _
                                      MessageBoxButtons.YesNo, _
                                      "Confirm", MessageBoxIcon.Exclamation) = vbNo Then
                            .Range(.Cells(i, 1), .Cells(i, 20)).Interior.ColorIndex = XlColorIndex.xlColorIndexNone
                            breakSw = "Break"
                        End If
                    End If

                    If breakSw = "" Then

                        StartSpeedup()
                        ' Void-and-insert is used only when J1 is 1 and the account or the net
                        ' amount changed; any other confirmed edit overwrites row i.
                        If InactiveRed = 1 Then
                            If rc = 1 Or difOrg <> dif Then
                                dataMod.ValRemk = "No. " & SelectedRow & " のデータを修正"
                                For j = 4 To 7
                                    If Not CheckIfBlank(.Cells(i, j).Value) Then
                                        With .Cells(i, j).Font
                                            .Strikethrough = True
                                            .Color = ColorvbRed
                                        End With
                                    End If
                                Next
                                For j = 8 To 11
                                    If Not CheckIfBlank(.Cells(i, j).Value) Then
                                        amt = CLng(.Cells(i, j).Value)
                                        If amt <> 0 Then
                                            ' Amounts become text, for example 12345 becomes
                                            ' "*12,345", and are struck through in red.
                                            .Cells(i, j).Value = "*" & amt.ToString("#,#")
                                            With .Cells(i, j).Font
                                                .Strikethrough = True
                                                .Color = ColorvbRed
                                            End With
                                        End If
                                    End If
                                Next
                                For j = 15 To 17
                                    If Not CheckIfBlank(.Cells(i, j).Value) Then
                                        num = CInt(.Cells(i, j).Value)
                                        If num <> 0 Then
                                            ' Slip numbers become text such as "*25", so
                                            ' WorksheetFunction.Max no longer counts them.
                                            .Cells(i, j).Value = "*" & num
                                            With .Cells(i, j).Font
                                                .Strikethrough = True
                                                .Color = ColorvbRed
                                            End With
                                        End If
                                    End If
                                Next
                                ' Negating the code marks the row as voided for the later checks.
                                .Cells(i, 19).Value = 0 - CInt(.Cells(i, 19).Value)
                                With .Cells(i, 20)
                                    .Value = Today.ToString("yyyy年M月d日") & "に取り消し"
                                    .Font.Color = ColorvbRed
                                    .Locked = True
                                End With
                                ' Rows below are shifted down by one: rows i+1 to the last row are
                                ' copied to start at i+2. Template row 4 is then copied into the
                                ' freed row i+1, which receives the corrected data.
                                .Rows("3:" & AcctSt - 3).Hidden = False
                                Dim lastRow As Integer
                                lastRow = AcctSt + AcctCur - 1
                                If i + 1 <= lastRow Then
                                    rngSrc = .Rows(i + 1 & ":" & lastRow)
                                    rngDst = .Rows(i + 2)
                                    CopyRangeTask(rngSrc, rngDst)
                                    rngSrc.Dispose()
                                    rngDst.Dispose()
                                End If
                                .Range(.Cells(i, 1), .Cells(i, 20)).Interior.ColorIndex = XlColorIndex.xlColorIndexNone
                                ' From here on, i is the inserted row.
                                i = i + 1
                                rngSrc = .Rows(4)
                                rngDst = .Rows(i)
                                CopyRangeTask(rngSrc, rngDst)
                                rngSrc.Dispose()
                                rngDst.Dispose()
                                .Rows("3:" & AcctSt - 3).Hidden = True
                                AcctCur = AcctCur + 1

                                dataMod.ValCntl(2) = Month(dataMod.ValDate)
                                dataMod.ValCntl(3) = DateAndTime.Day(dataMod.ValDate)
                            End If
                        End If

                        ' AcctCur has grown only on the void-and-insert path.
                        .Range("D3").Value = AcctCur

                        .Range(.Cells(i, 1), .Cells(i, 20)).Interior.ColorIndex = XlColorIndex.xlColorIndexNone

                        ' SetAcctSheet also sorts, so the written row may move.
                        SetAcctSheet(i, dataMod)

                        EndSpeedup()

                    End If
                End If
            Else
                ' On cancel, only the highlight is removed.
                .Range(.Cells(i, 1), .Cells(i, 20)).Interior.ColorIndex = XlColorIndex.xlColorIndexNone
            End If

            '--  Slip
            For j = 15 To 17
                ' For each changed slip column, the counter is reset from the column's largest
                ' number: a maximum of 25 with start 1 gives counter 25. Max skips voided text
                ' such as "*25". When the column holds no number, the counter is left unchanged.
                If (j = 15 And chgSw1 = 1) Or (j = 16 And chgSw2 = 1) Or (j = 17 And chgSw3 = 1) Then
                    num = CInt(MyApp.WorksheetFunction.Max(.Range(.Cells(AcctSt, j), .Cells(AcctSt + AcctCur - 1, j))))
                    If num <> 0 Then
                        If j = 15 Then
                            DepositSlipCur = num - DepositSlipSt + 1
                            .Range("F3").Value = DepositSlipCur
                        ElseIf j = 16 Then
                            PaymentSlipCur = num - PaymentSlipSt + 1
                            .Range("H3").Value = PaymentSlipCur
                        Else
                            TransferSlipCur = num - TransferSlipSt + 1
                            .Range("J3").Value = TransferSlipCur
                        End If
                    End If
                End If
            Next

            ' Runs on every path that passed the unprotect above.
            ProtectSheet(WshtAccount)

        End With
        wshtAcct.Dispose()

    End Sub

    ''' <summary>
    ''' Removes the data row under the active cell. When J1 holds 1, the row is kept but voided as
    ''' in ModifyAcct. Otherwise the row is deleted, AcctCur drops by one and all slip counters are
    ''' recounted.
    ''' </summary>
    Private Sub DeleteAcct_Click()

        Dim dif As Long
        Dim num As Integer
        Dim j As Integer
        Dim fmtCond As FormatCondition

        If MasterExistence = 0 Then Exit Sub

        Dim wshtAcct As Worksheet
        wshtAcct = MyBook.Sheets(WshtAccount)
        With wshtAcct

            Dim i As Integer = MyApp.ActiveCell.Row
            ' Same row range and No. rule as ModifyAcct.
            If i <= AcctSt Or i > AcctSt + AcctCur - 1 Then
                MessageOut("No. 2 以降の有効な行にあるセルをクリックしてください。", MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
                wshtAcct.Dispose()
                Exit Sub
            End If

            SelectedRow = i - AcctSt + 1
            InactiveRed = 0
            If Not CheckIfBlank(.Range("J1").Value) Then
                If IsNumeric(.Range("J1").Value) Then
                    If CInt(.Range("J1").Value) = 1 Then
                        InactiveRed = 1
                    End If
                End If
            End If
            If CInt(.Cells(i, 19).Value) < 0 Then
                MessageOut("この行はすでに無効になっています。", _
                           MessageBoxButtons.OK, "Info", MessageBoxIcon.Exclamation)
                wshtAcct.Dispose()
                Exit Sub
            End If

            UnprotectSheet(WshtAccount)
            .Range(.Cells(i, 1), .Cells(i, 20)).Interior.Color = RGB(255, 242, 204) 'Orange

            ' Column 8 is tested for blank first because SetAcctSheet may leave an apostrophe
            ' there instead of a number.
            If Not CheckIfBlank(.Cells(i, 8).Value) Then
                dif = CLng(.Cells(i, 8).Value)
            Else
                dif = 0
            End If
            ' dif = column 8 + column 9 - column 10 - column 11. For example, 0 + 500 - 0 - 0 =
            ' 500 selects the warning that the total will change.
            dif = dif + CLng(.Cells(i, 9).Value) - CLng(.Cells(i, 10).Value) - CLng(.Cells(i, 11).Value)
            Dim strMsg As String
            If dif = 0 Then
                strMsg = "この行を取り消します。"
            Else
                strMsg = "この行を取り消すと合計残高が変わります。"
            End If
            If MessageOut(strMsg & vbCrLf & vbCrLf & _
                          "取り消してもよいですか？", _
                          MessageBoxButtons.YesNo, _
                          "Confirm", MessageBoxIcon.Exclamation) = vbYes Then

                StartSpeedup()
                If InactiveRed = 1 Then
                    For j = 4 To 7
                        If Not CheckIfBlank(.Cells(i, j).Value) Then
                            With .Cells(i, j).Font
                                .Strikethrough = True
                                .Color = ColorvbRed
                            End With
                        End If
                    Next
                    For j = 8 To 11
                        If Not CheckIfBlank(.Cells(i, j).Value) Then
                            dif = CLng(.Cells(i, j).Value)
                            If dif <> 0 Then
                                .Cells(i, j).Value = "*" & dif.ToString("#,#")
                                With .Cells(i, j).Font
                                    .Strikethrough = True
                                    .Color = ColorvbRed
                                End With
                            End If
                        End If
                    Next
                    ' Each slip column with a value is struck out, and then its counter is
                    ' recounted from the column maximum. Because the struck number is now text,
                    ' Max skips it, so voiding deposit slip 25 while 24 remains sets the counter
                    ' to 24 - DepositSlipSt + 1.
                    Dim iMax As Integer
                    For j = 15 To 17
                        If Not CheckIfBlank(.Cells(i, j).Value) Then
                            num = CInt(.Cells(i, j).Value)
                            If num <> 0 Then
                                .Cells(i, j).Value = "*" & num
                                With .Cells(i, j).Font
                                    .Strikethrough = True
                                    .Color = ColorvbRed
                                End With
                            End If
                            iMax = CInt(MyApp.WorksheetFunction.Max(.Range(.Cells(AcctSt, j), .Cells(AcctSt + AcctCur - 1, j))))
                            If j = 15 Then
                                DepositSlipCur = iMax - DepositSlipSt + 1
                                .Range("F3").Value = DepositSlipCur
                            ElseIf j = 16 Then
                                PaymentSlipCur = iMax - PaymentSlipSt + 1
                                .Range("H3").Value = PaymentSlipCur
                            Else
                                TransferSlipCur = iMax - TransferSlipSt + 1
                                .Range("J3").Value = TransferSlipCur
                            End If
                        End If
                    Next
                    ' Negating the code marks the row voided, which the check above and the one in
                    ' ModifyAcct rely on.
                    .Cells(i, 19).Value = 0 - CInt(.Cells(i, 19).Value)
                    With .Cells(i, 20)
                        .Value = Today.ToString("yyyy年M月d日") & "に取り消し"
                        .Font.Color = ColorvbRed
                        .Locked = True
                    End With
                Else
                    ' Deleting shifts the rows below up, so AcctCur and D3 go down by one.
                    .Rows(i).Delete()
                    AcctCur = AcctCur - 1
                    .Range("D3").Value = AcctCur
                    ' The column-B rule is rebuilt, as in SetAcctSheet, only while rows after No.
                    ' 1 remain.
                    If AcctCur > 1 Then
                        With .Range("B" & AcctSt + 1 & ":" & "B" & AcctSt + AcctCur - 1)
                            .FormatConditions.Delete()
                            fmtCond = .FormatConditions.Add(XlFormatConditionType.xlCellValue, _
                                                            XlFormatConditionOperator.xlEqual, _
                                                            "=$B" & AcctSt)
                            .FormatConditions(.FormatConditions.Count).SetFirstPriority()
                            With .FormatConditions(1).Font
                                .Strikethrough = False
                                .Color = RGB(255, 255, 255)
                                .TintAndShade = 0
                            End With
                            .FormatConditions(1).StopIfTrue = False
                            fmtCond.Dispose()
                        End With
                    End If
                    ' All three counters are recounted from the column maxima; a column holding no
                    ' numbers leaves its counter as it was.
                    For j = 15 To 17
                        num = CInt(MyApp.WorksheetFunction.Max(.Range(.Cells(AcctSt, j), .Cells(AcctSt + AcctCur - 1, j))))
                        If num <> 0 Then
                            If j = 15 Then
                                DepositSlipCur = num - DepositSlipSt + 1
                                .Range("F3").Value = DepositSlipCur
                            ElseIf j = 16 Then
                                PaymentSlipCur = num - PaymentSlipSt + 1
                                .Range("H3").Value = PaymentSlipCur
                            Else
                                TransferSlipCur = num - TransferSlipSt + 1
                                .Range("J3").Value = TransferSlipCur
                            End If
                        End If
                    Next
                End If
                EndSpeedup()

            End If

            ' Clears the highlight on every path past the checks, including when the user answers
            ' No.
            .Range(.Cells(i, 1), .Cells(i, 20)).Interior.ColorIndex = XlColorIndex.xlColorIndexNone

            ProtectSheet(WshtAccount)

        End With
        wshtAcct.Dispose()

    End Sub

    ''' <summary>
    ''' One ledger row in memory. ValCntl holds the account code, the sub-item index, the month and
    ''' the day. ValItem holds the four text columns, ValCash the amounts (only 0–3 are used here)
    ''' and ValSlip the deposit, payment and transfer numbers. ValCode is the account or sub-item
    ''' code, which the sheet negates when a row is voided.
    ''' </summary>
    Private Structure AccountRowData
        Friend ValCntl() As Integer
        Friend ValItem() As String
        Friend ValCash() As Long
        Friend ValSlip() As Integer
        Friend ValDate As Date
        Friend ValCode As Integer
        Friend ValRemk As String
    End Structure

End Class
