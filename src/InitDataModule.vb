''' <summary>
''' Loads the ledger header and the master into the globals and builds the entry dialogs from
''' the master. Runs at start-up and again after the master was replaced.
''' </summary>
Friend Module InitDataModule

    Friend Sub InitData()
        Dim rc As Integer
        Dim ws As NetOffice.ExcelApi.Worksheet = MyBook.Sheets(WshtAccount)
        ' Row 3 of the ledger: A3 start of the fiscal year, C3/D3 first entry row and number of
        ' entries, E3..J3 first number and count of the deposit, payment and transfer slips.
        With ws
            FYearStDate = .Range("A3").Value
            AcctSt = CInt(.Range("C3").Value)
            AcctCur = CInt(.Range("D3").Value)
            DepositSlipSt = CInt(.Range("E3").Value)
            DepositSlipCur = CInt(.Range("F3").Value)
            PaymentSlipSt = CInt(.Range("G3").Value)
            PaymentSlipCur = CInt(.Range("H3").Value)
            TransferSlipSt = CInt(.Range("I3").Value)
            TransferSlipCur = CInt(.Range("J3").Value)
        End With
        ws.Dispose()

        SetAccount(WshtMaster, AccountSpecial, AcctNumSpecial, AccountRevenue, AcctNumRevenue,
                   AccountExpenditure, AcctNumExpenditure, rc)
        MasterExistence = If(rc = 1, 1, 0)
        ' The label of the special section is also the account name (column D) of every ledger
        ' row with a special code.
        ws = MyBook.Sheets(WshtMaster)
        NameAcctSpecial = CStr(ws.Range("A5").Value)
        ws.Dispose()

        SetReportLayout()

        InstFormAcct = New AccountForm
        InstFormBank = New BankForm
        InstFormReveCode = New RevenueCodeForm
        InstFormExpeCode = New ExpenditureCodeForm
        If MasterExistence = 1 Then
            ' Specials 1 and 2 are the transfers cash to bank and bank to cash.
            InstFormBank.AcctButton1.Text = AccountSpecial(1).AcctName
            InstFormBank.AcctButton2.Text = AccountSpecial(2).AcctName
            ' The position codes follow the specials: revenue r is AcctNumSpecial + r, expense e
            ' is AcctNumSpecial + AcctNumRevenue + e.
            AddCodeControls(InstFormReveCode, InstFormReveCode.GroupBox2, InstFormReveCode.Accept,
                            InstFormReveCode.Cancel, AccountRevenue, AcctNumRevenue, AcctNumSpecial)
            AddCodeControls(InstFormExpeCode, InstFormExpeCode.GroupBox2, InstFormExpeCode.Accept,
                            InstFormExpeCode.Cancel, AccountExpenditure, AcctNumExpenditure,
                            AcctNumSpecial + AcctNumRevenue)
        End If
    End Sub

    ''' <summary>
    ''' One line per account in the code dialog's GroupBox2: a radio button "AcctButton" and
    ''' the position code and, for an account with sub-items, a combo box "ComboBox" and the
    ''' same code listing the sub-items in master order. The box and the form grow to fit.
    ''' </summary>
    Private Sub AddCodeControls(ByVal frm As Form, ByVal box As GroupBox, ByVal accept As Button, ByVal cancel As Button,
                                ByVal accts() As AccountData, ByVal n As Integer, ByVal firstCode As Integer)
        Dim radio As RadioButton
        Dim combo As ComboBox
        Dim y As Integer = 30
        For r As Integer = 0 To n - 1
            radio = New RadioButton With {.Name = "AcctButton" & (firstCode + r), .Text = accts(r).AcctName,
                                          .Location = New Point(16, y), .Size = New Size(170, 28)}
            box.Controls.Add(radio)
            If accts(r).AcctNum > 0 Then
                ' At 10 points the sub-item names also fit the list's line height under Mono.
                combo = New ComboBox With {.Name = "ComboBox" & (firstCode + r), .DropDownStyle = ComboBoxStyle.DropDownList,
                                           .Font = New Font("Yu Gothic UI", 10.0!, FontStyle.Regular, GraphicsUnit.Point, CType(128, Byte)),
                                           .Location = New Point(190, y), .Size = New Size(196, 28)}
                For m As Integer = 0 To accts(r).AcctNum - 1
                    combo.Items.Add(accts(r).AcctItem(m).ItemName)
                Next
                ' A sub-item is always chosen: GetFormData reads AcctItem(SelectedIndex).
                combo.SelectedIndex = 0
                box.Controls.Add(combo)
            End If
            y += 34
        Next
        box.Height = y + 8
        accept.Top = box.Bottom + 18
        cancel.Top = accept.Top
        frm.ClientSize = New Size(frm.ClientSize.Width, accept.Bottom + 18)
    End Sub

    ''' <summary>
    ''' Reads the accounts of a master sheet (WshtMaster or WshtNewMaster). B5, B6 and B7 give
    ''' the first rows of the special, revenue and expense sections; column A of the next row
    ''' the number of accounts. Account ix uses columns 3ix-1 (name), 3ix (code) and 3ix+1
    ''' (amount); for revenue and expense the next row holds the sub-item count in the name
    ''' column and the sub-items follow from two rows below. ircode is 1 when all three
    ''' sections were read, else 0.
    ''' </summary>
    Friend Sub SetAccount(ByVal sheetName As String, ByRef special() As AccountData, ByRef nSpecial As Integer,
                          ByRef revenue() As AccountData, ByRef nRevenue As Integer,
                          ByRef expenditure() As AccountData, ByRef nExpenditure As Integer, ByRef ircode As Integer)
        Dim ws As NetOffice.ExcelApi.Worksheet = MyBook.Sheets(sheetName)
        ircode = 0
        If ReadSection(ws, CInt(ws.Range("B5").Value), False, special, nSpecial) AndAlso
           ReadSection(ws, CInt(ws.Range("B6").Value), True, revenue, nRevenue) AndAlso
           ReadSection(ws, CInt(ws.Range("B7").Value), True, expenditure, nExpenditure) Then
            ircode = 1
        End If
        ws.Dispose()
    End Sub

    Private Function ReadSection(ByVal ws As NetOffice.ExcelApi.Worksheet, ByVal r0 As Integer, ByVal withItems As Boolean,
                                 ByRef accts() As AccountData, ByRef n As Integer) As Boolean
        Dim c As Integer
        n = CInt(ws.Cells(r0 + 1, 1).Value)
        If n <= 0 Then Return False
        ReDim accts(n - 1)
        For ix As Integer = 1 To n
            c = 3 * ix - 1
            If Not IsNumeric(ws.Cells(r0, c + 1).Value) Then Return False
            With accts(ix - 1)
                .AcctName = CStr(ws.Cells(r0, c).Value)
                .AcctCode = CInt(ws.Cells(r0, c + 1).Value)
                If withItems Then
                    .AcctBudget = CLng(ws.Cells(r0, c + 2).Value)
                    .AcctNum = CInt(ws.Cells(r0 + 1, c).Value)
                End If
                ReDim .AcctItem(.AcctNum - 1)
                For j As Integer = 0 To .AcctNum - 1
                    .AcctItem(j).ItemName = CStr(ws.Cells(r0 + 2 + j, c).Value)
                    .AcctItem(j).ItemCode = CInt(ws.Cells(r0 + 2 + j, c + 1).Value)
                    .AcctItem(j).ItemBudget = CLng(ws.Cells(r0 + 2 + j, c + 2).Value)
                Next
            End With
        Next
        Return True
    End Function

End Module
