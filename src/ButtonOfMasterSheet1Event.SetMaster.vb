Imports NetOffice.ExcelApi

Partial Friend Class ButtonOfMasterSheet1Event

    ''' <summary>
    ''' One line of a list on the conversion sheet: an account without items, or one item.
    ''' </summary>
    Private Structure MasterLine
        Friend AcctName, ItemName As String
        Friend Code As Integer
    End Structure

    '**********************************************************************************
    '   Procedure:      収入科目設定
    '**********************************************************************************
    Private Sub SetRevenueMaster(ByVal iOpCode As Integer, ByRef stRow As Integer _
                                 , ByRef NewAccountRevenue() As AccountData, ByRef NewAcctNumRevenue As Integer)
        ' The revenue lines of the cover lie between its rows D3 and D4.
        Call SetAccountMaster(iOpCode, stRow, AccountRevenue, AcctNumRevenue, NewAccountRevenue, NewAcctNumRevenue, 3)
    End Sub

    '**********************************************************************************
    '   Procedure:      支出科目設定
    '**********************************************************************************
    Private Sub SetExpenditureMaster(ByVal iOpCode As Integer, ByRef stRow As Integer _
                                     , ByRef NewAccountExpenditure() As AccountData, ByRef NewAcctNumExpenditure As Integer)
        ' The expense lines of the cover lie between its rows D4 and D5.
        Call SetAccountMaster(iOpCode, stRow, AccountExpenditure, AcctNumExpenditure, NewAccountExpenditure, NewAcctNumExpenditure, 4)
    End Sub

    '**********************************************************************************
    '   Procedure:      収入・支出科目設定（共通）
    '**********************************************************************************
    Private Sub SetAccountMaster(ByVal iOpCode As Integer, ByRef stRow As Integer _
                                 , ByRef CurAccount() As AccountData, ByVal CurAcctNum As Integer _
                                 , ByRef NewAccount() As AccountData, ByVal NewAcctNum As Integer, ByVal iCovRow As Integer)
        ' Writes a revenue or expense section like SetSpecialMaster: in change mode the current
        ' lines go in A:E and the new ones in G:K; in setup mode the new ones go in A:E. An
        ' account with items gives one line per item and none for itself, since only item codes
        ' reach the ledger. stRow comes in as the header row and leaves as the last data row.
        Dim wshtCnvMaster As Worksheet
        Dim wshtCurrentRep As Worksheet
        Dim curLines() As MasterLine = GetMasterLines(CurAccount, CurAcctNum)
        Dim newLines() As MasterLine = GetMasterLines(NewAccount, NewAcctNum)
        Dim nCur As Integer = 0
        Dim nNew As Integer = newLines.Length
        Dim iRow As Integer
        Dim diColumn As Integer
        Dim i, j As Integer

        wshtCurrentRep = MyBook.Sheets(RepReportCover)
        wshtCnvMaster = MyBook.Sheets(WshtReplaceMaster)

        With wshtCnvMaster
            If iOpCode = 2 Then
                nCur = curLines.Length
                For i = 1 To nCur
                    iRow = stRow + i
                    .Cells(iRow, 1).Value = i
                    .Cells(iRow, 2).Value = curLines(i - 1).AcctName
                    .Cells(iRow, 3).Value = curLines(i - 1).ItemName
                    .Cells(iRow, 4).Value = curLines(i - 1).Code
                    ' The new number defaults to the new line with the same code, else to the
                    ' one with the same names; with neither it stays blank for the user.
                    For j = 1 To nNew
                        If newLines(j - 1).Code = curLines(i - 1).Code Then Exit For
                    Next j
                    If j > nNew Then
                        For j = 1 To nNew
                            If newLines(j - 1).AcctName & newLines(j - 1).ItemName = curLines(i - 1).AcctName & curLines(i - 1).ItemName Then Exit For
                        Next j
                    End If
                    If j <= nNew Then .Cells(iRow, 5).Value = j
                    .Range(.Cells(iRow, 1), .Cells(iRow, 5)).Borders.LineStyle = True
                Next i

                ' Unlike the special section, the user must map every line, so the new
                ' numbers are unlocked.
                If nCur <> 0 Then
                    With .Range(.Cells(stRow + 1, 5), .Cells(stRow + nCur, 5))
                        .Interior.Color = RGB(255, 242, 204)
                        .Locked = False
                    End With
                End If
                diColumn = 7
            Else
                diColumn = 1
            End If

            For i = 1 To nNew
                iRow = stRow + i
                .Cells(iRow, diColumn).Value = i
                .Cells(iRow, diColumn + 1).Value = newLines(i - 1).AcctName
                .Cells(iRow, diColumn + 2).Value = newLines(i - 1).ItemName
                .Cells(iRow, diColumn + 3).Value = newLines(i - 1).Code
                .Cells(iRow, diColumn + 4).Value = GetCoverDescription(wshtCurrentRep, iCovRow, newLines(i - 1).AcctName & newLines(i - 1).ItemName)
                .Range(.Cells(iRow, diColumn), .Cells(iRow, diColumn + 4)).Borders.LineStyle = True
            Next i

            ' The line counts go into the section's title row, as in SetSpecialMaster.
            If iOpCode = 1 Then
                .Cells(stRow - 1, 5).Value = nNew
            Else
                With .Cells(stRow - 1, 5)
                    .Value = nCur
                    .Font.Bold = False
                End With
                With .Cells(stRow - 1, diColumn)
                    .Value = nNew
                    .Font.Bold = False
                End With
            End If

            If nNew <> 0 Then
                If iOpCode = 2 Then
                    With .Range(.Cells(stRow + 1, diColumn), .Cells(stRow + nNew, diColumn))
                        .Interior.Color = RGB(221, 235, 247)
                    End With
                End If

                With .Range(.Cells(stRow + 1, diColumn + 4), .Cells(stRow + nNew, diColumn + 4))
                    .Interior.Color = RGB(255, 242, 204)
                    .Locked = False
                End With
            End If

            ' The next section starts below whichever list is longer.
            stRow += Math.Max(nCur, nNew)

        End With

        wshtCurrentRep.Dispose()
        wshtCnvMaster.Dispose()

    End Sub

    ''' <summary>
    ''' The lines of a master section in master order: the account itself when it has no items
    ''' (with a blank item name), otherwise each of its items.
    ''' </summary>
    Private Shared Function GetMasterLines(ByRef acct() As AccountData, ByVal nAcct As Integer) As MasterLine()
        Dim lines As New List(Of MasterLine)
        For i As Integer = 0 To nAcct - 1
            If acct(i).AcctNum = 0 Then
                lines.Add(New MasterLine With {.AcctName = acct(i).AcctName, .ItemName = "", .Code = acct(i).AcctCode})
            Else
                For j As Integer = 0 To acct(i).AcctNum - 1
                    lines.Add(New MasterLine With {.AcctName = acct(i).AcctName, .ItemName = acct(i).AcctItem(j).ItemName, .Code = acct(i).AcctItem(j).ItemCode})
                Next j
            End If
        Next i
        Return lines.ToArray()
    End Function

    ''' <summary>
    ''' The description of a line on the current report cover, found by its key (科目名 and
    ''' 補助科目名) in column E of the rows after D(iCovRow) and before D(iCovRow + 1); the
    ''' description is in column B. No match gives "".
    ''' </summary>
    Private Shared Function GetCoverDescription(ByVal wshtCover As Worksheet, ByVal iCovRow As Integer, ByVal key As String) As String
        Dim iFrom As Integer = CInt(wshtCover.Cells(iCovRow, 4).Value) + 1
        Dim iTo As Integer = CInt(wshtCover.Cells(iCovRow + 1, 4).Value) - 1
        For r As Integer = iFrom To iTo
            If CStr(wshtCover.Cells(r, 5).Value) = key Then Return CStr(wshtCover.Cells(r, 2).Value)
        Next r
        Return ""
    End Function

End Class
