Imports Excel = NetOffice.ExcelApi
Imports NetOffice.ExcelApi.Enums
Imports CommonModule.SharedCommonClass
Partial Friend Class ButtonOfReportEvent

    ''' <summary>
    ''' Fills the input rows of RepMonthlyAct (column C holds no formula) with the ledger's
    ''' monthly totals. Column E is the fiscal start month and P the twelfth month.
    ''' </summary>
    Private Sub MakeMonthlyReport(ByVal cVal As Excel.Range)
        Dim sheetAct As Excel.Worksheet
        Dim rowKey() As String = New String(DifAft) {}
        Dim acctName As String = ""
        Dim keyName As String
        Dim acctCode As Integer
        Dim colMonth As Integer
        Dim money As Long
        Dim ir As Integer
        Dim r As Integer

        Call UnprotectSheet(RepMonthlyAct)
        sheetAct = MyBook.Sheets(RepMonthlyAct)
        With sheetAct
            ' An input row is keyed by its account and sub-item names. A sub-item row leaves
            ' column A blank, so the account comes from the last header above it. The months of
            ' every input row are cleared first, so a rerun does not add to old figures.
            For r = RstOrg + 2 To EedAft
                If r <= RedAft Or r > EstAft Then
                    If CheckIfBlank(.Cells(r, 1).Value) = False Then acctName = CType(.Cells(r, 1).Value, String)
                    If Not .Cells(r, 3).HasFormula Then
                        rowKey(r) = acctName & vbTab & CType(.Cells(r, 2).Value, String)
                        .Range(.Cells(r, 5), .Cells(r, 16)).ClearContents()
                    End If
                End If
            Next r
            ' Row 1 of cVal is the opening row and is left out, as are cancelled rows (code 0 or
            ' less) and the cash-bank transfers (special positions 1 and 2).
            For ir = 2 To AcctCur
                acctCode = cVal(ir, 18).Value
                If acctCode > 0 Then
                    ' The months count from the fiscal start: with an April start, April is
                    ' column 5 (E) and March column 16 (P).
                    colMonth = 5 + (CInt(cVal(ir, 1).Value) - FYearStDate.Month + 12) Mod 12
                    If acctCode = AccountSpecial(3).AcctCode Or acctCode = AccountSpecial(4).AcctCode Then
                        ' The advance rows go to the row above the expense total. A refund
                        ' (position 3) holds a negative cash expense, so the sum is payments
                        ' minus refunds.
                        Call AddMonthlyAmount(sheetAct, EedAft - 1, colMonth, AmountOf(cVal(ir, 9).Value))
                    ElseIf acctCode <> AccountSpecial(1).AcctCode And acctCode <> AccountSpecial(2).AcctCode Then
                        keyName = CType(cVal(ir, 3).Value, String) & vbTab & CType(cVal(ir, 4).Value, String)
                        For r = RstOrg + 2 To EedAft
                            If rowKey(r) = keyName Then
                                ' Revenue rows take cash and bank receipts (H, I); expense rows
                                ' take cash and bank payments (J, K).
                                If r <= RedAft Then
                                    money = AmountOf(cVal(ir, 7).Value) + AmountOf(cVal(ir, 8).Value)
                                Else
                                    money = AmountOf(cVal(ir, 9).Value) + AmountOf(cVal(ir, 10).Value)
                                End If
                                Call AddMonthlyAmount(sheetAct, r, colMonth, money)
                            End If
                        Next r
                    End If
                End If
            Next ir
            .Calculate()
        End With
        Call ProtectSheet(RepMonthlyAct)
        sheetAct.Dispose()
    End Sub

    Private Sub AddMonthlyAmount(ByVal sheetAct As Excel.Worksheet, ByVal r As Integer, ByVal c As Integer, ByVal money As Long)
        ' A zero amount is not written, so months without entries stay empty.
        If money <> 0 Then
            sheetAct.Cells(r, c).Value = AmountOf(sheetAct.Cells(r, c).Value) + money
        End If
    End Sub

    Private Function AmountOf(ByVal val As Object) As Long
        ' Blank cells and the empty text written for a zero amount count as 0.
        If IsNumeric(val) Then Return CLng(val)
        Return 0
    End Function

    ''' <summary>
    ''' Writes one row per revenue (kind 1) or expense (kind 2) ledger row from row 3 and
    ''' returns the last row written, 2 when there is none. subkind becomes 1 when any written
    ''' row has a sub-item.
    ''' </summary>
    Private Function SetAccountData(ByVal sheet As Excel.Worksheet, ByVal kind As Integer, ByVal cVal As Excel.Range, ByRef subkind As Integer) As Integer
        Dim wkRange1 As Excel.Range
        Dim wkRange2 As Excel.Range
        Dim rowSheet As Integer
        Dim acctIndex As Integer
        Dim ir As Integer

        subkind = 0
        With sheet
            rowSheet = 3 - 1
            ' The opening row (ir = 1) is not a revenue row, and the cash-bank transfers
            ' (special positions 1 and 2) are neither revenue nor expense.
            For ir = 2 To AcctCur
                acctIndex = cVal(ir, 18).Value
                If acctIndex > 0 And acctIndex <> AccountSpecial(1).AcctCode And acctIndex <> AccountSpecial(2).AcctCode Then
                    ' kind 1 takes cRange columns 7 and 8 (receipts), kind 2 columns 9 and 10
                    ' (payments).
                    If CheckIfBlank(cVal(ir, kind * 2 + 5).Value) = False Or CheckIfBlank(cVal(ir, kind * 2 + 6).Value) = False Then
                        rowSheet = rowSheet + 1
                        .Cells(rowSheet, 1).Value = cVal(ir, 1).Value
                        .Cells(rowSheet, 2).Value = cVal(ir, 2).Value
                        .Cells(rowSheet, 3).Value = cVal(ir, 3).Value
                        .Cells(rowSheet, 4).Value = cVal(ir, 4).Value
                        If CheckIfBlank(cVal(ir, 4).Value) = False Then subkind = 1
                        If CheckIfBlank(cVal(ir, 5).Value) = True Or CheckIfBlank(cVal(ir, 6).Value) = True Then
                            .Cells(rowSheet, 5).Value = cVal(ir, 5).Value
                        Else
                            .Cells(rowSheet, 5).Value = CType(cVal(ir, 5).Value, String) & "　"
                        End If
                        .Cells(rowSheet, 5).Value = CType(.Cells(rowSheet, 5).Value, String) & CType(cVal(ir, 6).Value, String)
                        .Cells(rowSheet, 6).Value = AmountOf(cVal(ir, kind * 2 + 5).Value) + AmountOf(cVal(ir, kind * 2 + 6).Value)
                        ' Column G notes the slip: 入 plus column 14, else 出 plus column 15, else
                        ' 振 plus column 16.
                        If CheckIfBlank(cVal(ir, 14).Value) = False Then
                            .Cells(rowSheet, 7).Value = "入 " & CType(cVal(ir, 14).Value, String)
                        ElseIf CheckIfBlank(cVal(ir, 15).Value) = False Then
                            .Cells(rowSheet, 7).Value = "出 " & CType(cVal(ir, 15).Value, String)
                        ElseIf CheckIfBlank(cVal(ir, 16).Value) = False Then
                            .Cells(rowSheet, 7).Value = "振 " & CType(cVal(ir, 16).Value, String)
                        End If
                        ' Column I is left for SortAccountData. J (date) is the sort key, and K
                        ' (account and sub-item names) is matched with column E of the cover.
                        .Cells(rowSheet, 10).Value = cVal(ir, 17).Value
                        .Cells(rowSheet, 11).Value = CType(cVal(ir, 3).Value, String) & CType(cVal(ir, 4).Value, String)
                    End If
                End If
            Next ir
            .Range("F1").Formula = "=SUBTOTAL(9,F3:F" & rowSheet & ")"
            If rowSheet > 3 Then
                ' Row 3's formats (columns A to G) are pasted onto every later data row.
                wkRange1 = .Range(.Cells(3, 1), .Cells(3, 7))
                wkRange2 = .Range(.Cells(4, 1), .Cells(rowSheet, 7))
                wkRange1.Copy()
                wkRange2.PasteSpecial(XlPasteType.xlPasteFormats)
                MyApp.CutCopyMode = CType(0, XlCutCopyMode)
                wkRange1.Dispose()
                wkRange2.Dispose()
                With .Range("A3:A" & rowSheet)
                    ' As in SetCashBankData, a month equal to the one above is shown in white.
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

        Return rowSheet
    End Function

End Class
