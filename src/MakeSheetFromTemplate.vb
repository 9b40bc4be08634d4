Imports NetOffice.ExcelApi

''' <summary>
''' The row layout shared by RepMonthlyAct and the three report sheets. The compact template
''' has the revenue header on row RstOrg = 5, the carried-forward row 6, one revenue
''' placeholder row 7, the revenue total 8, the expense header 9, one expense placeholder row
''' 10, the advance-payment row 11, the expense total 12 and the balance row 13.
''' </summary>
Friend Module ReportTemplateModule

    ' The placeholder rows of the compact template.
    Private Const TplRevenueRow As Integer = 7
    Private Const TplExpenditureRow As Integer = 10

    ''' <summary>
    ''' Sets RstOrg to DifAft from the loaded master: one line per account and one per item.
    ''' Example: 5 revenue and 3 expense lines give RedAft 12, EstAft 13, EedAft 18 (the
    ''' advance-payment row is 17) and DifAft 19.
    ''' </summary>
    Friend Sub SetReportLayout()
        RstOrg = 5
        RedAft = RstOrg + CountReportLines(AccountRevenue, AcctNumRevenue) + 2
        EstAft = RedAft + 1
        EedAft = EstAft + CountReportLines(AccountExpenditure, AcctNumExpenditure) + 2
        DifAft = EedAft + 1
    End Sub

    Private Function CountReportLines(ByRef acct() As AccountData, ByVal nAcct As Integer) As Integer
        Dim n As Integer = 0
        For i As Integer = 0 To nAcct - 1
            n += 1 + acct(i).AcctNum
        Next i
        Return n
    End Function

    ''' <summary>
    ''' Expands the compact template on sheetName to the master's lines, writes names, budgets
    ''' and the column C total formulas, sets RstOrg to DifAft and returns the last used row.
    ''' Columns D to col of every line are left empty for the caller.
    ''' </summary>
    Friend Sub MakeSheetFromTemplate(ByVal sheetName As String, ByVal col As Integer, ByRef endRow As Integer)
        Dim wsht As Worksheet = MyBook.Sheets(sheetName)
        SetReportLayout()
        Dim nRevenue As Integer = RedAft - RstOrg - 2
        Dim nExpenditure As Integer = EedAft - EstAft - 2
        With wsht
            ' The expense rows move down with the revenue rows added above them.
            AddTemplateRows(wsht, TplRevenueRow, nRevenue - 1)
            AddTemplateRows(wsht, TplExpenditureRow + nRevenue - 1, nExpenditure - 1)
            .Range(.Cells(RstOrg + 2, 4), .Cells(RedAft - 1, col)).ClearContents()
            .Range(.Cells(EstAft + 1, 4), .Cells(EedAft - 2, col)).ClearContents()
            WriteReportLines(wsht, RstOrg + 2, AccountRevenue, AcctNumRevenue)
            WriteReportLines(wsht, EstAft + 1, AccountExpenditure, AcctNumExpenditure)
            ' Both totals use SUBTOTAL, which skips the SUBTOTALs of the accounts with items.
            ' The revenue total includes the carried-forward row.
            .Cells(RedAft, 3).Formula = "=SUBTOTAL(9,C" & CStr(RstOrg + 1) & ":C" & CStr(RedAft - 1) & ")"
            .Cells(EedAft, 3).Formula = "=SUBTOTAL(9,C" & CStr(EstAft + 1) & ":C" & CStr(EedAft - 1) & ")"
            .Cells(DifAft, 3).Formula = "=C" & CStr(RedAft) & "-C" & CStr(EedAft)
            Dim rngUsed As Range = .UsedRange
            endRow = rngUsed.Row + rngUsed.Rows.Count - 1
        End With
        wsht.Dispose()
    End Sub

    ''' <summary>
    ''' Adds n copies of row iRow directly below it; the rows below move down by n.
    ''' </summary>
    Private Sub AddTemplateRows(ByVal wsht As Worksheet, ByVal iRow As Integer, ByVal n As Integer)
        If n <= 0 Then Return
        With wsht
            Dim rngUsed As Range = .UsedRange
            Dim lastRow As Integer = rngUsed.Row + rngUsed.Rows.Count - 1
            CopyRangeTask(.Range(.Rows(iRow + 1), .Rows(lastRow)), .Rows(iRow + 1 + n))
            For k As Integer = 1 To n
                CopyRangeTask(.Rows(iRow), .Rows(iRow + k))
            Next k
        End With
    End Sub

    ''' <summary>
    ''' Writes one section from row iRow: A = account and C = budget for an account without
    ''' items; for one with items a header line (A = account, B = 計, C = SUBTOTAL of its item
    ''' rows), then one line per item (B = item, C = budget).
    ''' </summary>
    Private Sub WriteReportLines(ByVal wsht As Worksheet, ByVal iRow As Integer, ByRef acct() As AccountData, ByVal nAcct As Integer)
        With wsht
            For i As Integer = 0 To nAcct - 1
                .Cells(iRow, 1).Value = acct(i).AcctName
                If acct(i).AcctNum = 0 Then
                    .Cells(iRow, 2).Value = ""
                    .Cells(iRow, 3).Value = acct(i).AcctBudget
                Else
                    .Cells(iRow, 2).Value = "計"
                    .Cells(iRow, 3).Formula = "=SUBTOTAL(9,C" & CStr(iRow + 1) & ":C" & CStr(iRow + acct(i).AcctNum) & ")"
                    For j As Integer = 0 To acct(i).AcctNum - 1
                        iRow += 1
                        .Cells(iRow, 1).Value = ""
                        .Cells(iRow, 2).Value = acct(i).AcctItem(j).ItemName
                        .Cells(iRow, 3).Value = acct(i).AcctItem(j).ItemBudget
                    Next j
                End If
                iRow += 1
            Next i
        End With
    End Sub

End Module
