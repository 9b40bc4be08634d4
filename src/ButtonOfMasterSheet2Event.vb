' Runs the action named by a menu button's caption against the workbook: register a new master for
' a new fiscal year, convert the ledger's codes to a changed master, or cancel. Both registering
' paths read the replacement-master sheet to build the report cover and then clear it. They copy
' the trimmed new-master sheet over the master sheet through ReplaceMaster and rebuild four report
' sheets from their settings templates through MakeAnnualReport. HideReportSettingSheets then
' empties those templates. The order matters: GetDescription must read the replacement-master
' sheet before it is cleared, RepMonthlyAct must be filled before the other reports pull values
' and formulas from it, and the templates can only be emptied after every report has been copied
' from them. All three actions return at once unless TempConvert is True, and each sets it to
' False when it goes ahead.
Imports System.Windows.Forms
Imports NetOffice.ExcelApi
Imports NetOffice.ExcelApi.Enums
Partial Friend Class ButtonOfMasterSheet2Event
    ''' <summary>
    ''' Declared WithEvents so its Click event reaches MenuButton_Click; it is assigned only through
    ''' the Control property.
    ''' </summary>
    Private WithEvents MenuButton As System.Windows.Forms.Button
    ''' <summary>
    ''' Takes any Control but casts it to Button, so passing another control type throws
    ''' InvalidCastException; the assignment is what wires the Click handler.
    ''' </summary>
    Friend WriteOnly Property Control() As System.Windows.Forms.Control
        Set(value As System.Windows.Forms.Control)
            MenuButton = CType(value, System.Windows.Forms.Button)
        End Set
    End Property
    ''' <summary>
    ''' The button caption, used as the key that picks the action; reading it before Control is set
    ''' throws NullReferenceException.
    ''' </summary>
    Friend ReadOnly Property CAPNM() As String
        Get
            Return MenuButton.Text
        End Get
    End Property
    ''' <summary>
    ''' Dispatches on the caption; the three handlers each check TempConvert themselves, so a click
    ''' outside a pending conversion does nothing beyond unprotecting and reprotecting the book.
    ''' </summary>
    Private Sub MenuButton_Click(sender As System.Object, e As System.EventArgs) Handles MenuButton.Click
        ' A click while a cell is still in edit mode is dropped before the workbook protection is
        ' touched, so nothing needs restoring.
        If CheckIfCellEdited() Then
            Exit Sub
        End If
        ' Every action runs between UnprotectMyBook and ProtectMyBook; a caption that matches no
        ' case still passes through both calls.
        UnprotectMyBook()
        With Me
            ' Captions are compared as exact strings, so the button texts set elsewhere must match
            ' these literals character for character.
            Select Case .CAPNM
                Case "マスター登録"
                    .RegInitMaster_Click()
                Case "マスター変更"
                    .RegReplMaster_Click()
                Case "キャンセル"
                    .CancelReg_Click()
                Case Else
            End Select
        End With
        ProtectMyBook()
    End Sub
    ''' <summary>
    ''' Starts the new fiscal year: resets the ledger on the account sheet to a single carry-forward
    ''' row, builds the report cover, installs the new master and rebuilds the reports, then saves
    ''' under a new name if the year changed.
    ''' </summary>
    Private Sub RegInitMaster_Click()
        ' Only meaningful while a master conversion is pending; otherwise the click has no effect.
        If TempConvert = False Then
            Exit Sub
        End If
        'メニュー閉じ
        InstMenuCnvM.Close() : CnvMButtonEventCollection = Nothing
        '高速化
        StartSpeedup()
        '年度更新処理（年度,決算,残高,伝票設定）
        Dim wsht As Worksheet = MyBook.Sheets(WshtAccount)
        ' The sheet is unprotected only for the header and first-row writes below and protected
        ' again before the report cover is built.
        UnprotectSheet(WshtAccount)
        ' curYear and fisYear are compared at the end to decide whether the workbook is saved
        ' under a new name.
        Dim curYear, fisYear As Integer
        Dim nRows As Integer
        With wsht
            ' curYear must be taken before FYearStDate is overwritten on the next line, or both
            ' years would be equal and the save-as step would never run.
            curYear = Year(FYearStDate)
            FYearStDate = NewFiscalYearProperty.StDate
            fisYear = Year(FYearStDate)
            ' C3 gives the first ledger row and D3 the old ledger row count; D3 is read here
            ' because it is reset to 1 a few lines below.
            AcctSt = CInt(.Range("C3").Value)
            nRows = CInt(.Range("D3").Value)
            .Range("A3").Value = FYearStDate
            .Range("B3").Value = NewFiscalYearProperty.EdDate
            .Cells(AcctSt, 18).Value = FYearStDate
            ' After the reset the ledger holds one row; E3, G3 and I3 get the new starting slip
            ' numbers and F3, H3 and J3 their current counters set to 0.
            .Range("D3").Value = 1
            .Range("E3").Value = NewFiscalYearProperty.SlipDep
            .Range("F3").Value = 0
            .Range("G3").Value = NewFiscalYearProperty.SlipPay
            .Range("H3").Value = 0
            .Range("I3").Value = NewFiscalYearProperty.SlipTrn
            .Range("J3").Value = 0
            ' The globals are read back from the cells just written rather than from
            ' NewFiscalYearProperty, so they hold exactly what the sheet now stores.
            AcctCur = CInt(.Range("D3").Value)
            PaymentSlipSt = CInt(.Range("G3").Value)
            PaymentSlipCur = CInt(.Range("H3").Value)
            DepositSlipSt = CInt(.Range("E3").Value)
            DepositSlipCur = CInt(.Range("F3").Value)
            TransferSlipSt = CInt(.Range("I3").Value)
            TransferSlipCur = CInt(.Range("J3").Value)
            .Range("A6").Value = FYearStDate
            ' The first ledger row becomes the carry-forward entry: month and day of the new start
            ' date in B and C, cash and bank carry-forward in H and I, the first special account
            ' code in S, and T emptied.
            .Cells(AcctSt, 2).Value = Month(FYearStDate) : .Cells(AcctSt, 3).Value = DateAndTime.Day(FYearStDate)
            .Cells(AcctSt, 8).Value = NewFiscalYearProperty.CFCash : .Cells(AcctSt, 9).Value = NewFiscalYearProperty.CFBank
            .Cells(AcctSt, 19).Value = AccountSpecial(0).AcctCode : .Cells(AcctSt, 20).Value = ""
            ' Removes every ledger row after the first. Example: AcctSt = 10 and nRows = 5 deletes
            ' rows 11 to 14; with nRows = 1 there is nothing to delete.
            If nRows > 1 Then
                .Range(.Rows(AcctSt + 1), .Rows(AcctSt + nRows - 1)).Delete()
            End If
        End With
        ' MakeReportCover(1) comes after the ledger reset because it writes FYearStDate, now the
        ' new start date, into the cover title.
        ProtectSheet(WshtAccount)
        '年度報告書
        MakeReportCover(1)
        '暫定マスター削除
        UnprotectSheet(WshtReplaceMaster)
        ' MakeReportCover has already read this sheet through GetDescription, so clearing it must
        ' stay after that call.
        wsht = MyBook.Sheets(WshtReplaceMaster)
        With wsht
            With .Cells
                .Clear()
            End With
            DeleteAllShapes(wsht, "All")
            ' Very hidden sheets cannot be unhidden from Excel's own sheet menu, only from code.
            .Visible = XlSheetVisibility.xlSheetVeryHidden
        End With
        ProtectSheet(WshtReplaceMaster)
        'マスター読込
        wsht = MyBook.Sheets(WshtNewMaster)
        wsht.Activate()
        'メニュー閉じ
        InstMenuNewM.Close() : NewMButtonEventCollection = Nothing
        '新マスターコピー（マスター登録）
        TempConvert = False
        ' TempConvert is cleared first. ReplaceMaster ends by calling InitData, so
        ' MakeAnnualReport below works from the reloaded master.
        ReplaceMaster()
        '暫定マスター削除
        TempMaster = False
        '年度報告書設定関連
        MakeAnnualReport()
        '年度報告書設定関連非表示
        HideReportSettingSheets()
        'シート調整
        wsht = MyBook.Sheets(WshtAccount)
        wsht.Activate()
        'メニュー表示
        ShowOrHideMenuForm()
        With MyApp.ActiveWindow
            ' Row of the top-left visible cell, used to judge whether the window now shows only
            ' rows below the shortened ledger.
            Dim nRow As Integer = .VisibleRange.Cells(1, 1).Row
            ' Scrolls back only when the top visible row lies more than one window height below
            ' AcctSt. Example: AcctSt = 10 with 30 visible rows scrolls when the top row is 50
            ' (above 39) and leaves the view alone at 25.
            If nRow > AcctSt + .VisibleRange.Rows.Count - 1 Then
                .ScrollRow = AcctSt
            End If
        End With
        ' Disposes the account-sheet wrapper; wsht was reassigned several times, so only the last
        ' sheet it pointed to is released here.
        wsht.Dispose()
        EndSpeedup()
        ' A new file is written only when the start year changes; registering again within the
        ' same year keeps the current file name.
        If curYear <> fisYear Then
            Dim bookName As String = MyBook.Name
            ' The new name is the start year formatted with 年度 in brackets, prefixed to the
            ' current book name, which still carries its extension.
            bookName = "【" & FYearStDate.ToString("yyyy年度") & "】" & bookName
            MessageOut("マスターを登録しました。" & vbCrLf &
                       "このデータを新規ファイル名=" & bookName & " として保存します。" & vbCrLf &
                       "本ブックを閉じた後、必要であればファイル名を変更してください。", MessageBoxButtons.OK, "Confirm",
                        MessageBoxIcon.Exclamation)
            ' The copy is saved in the same folder as the current book; SaveAs makes MyBook refer
            ' to the new file from here on.
            Dim filePath As String = MyBook.Path & "\"
            ' Alerts are off during SaveAs so Excel shows no confirmation, such as an overwrite
            ' prompt, and they are switched back on straight after.
            MyApp.DisplayAlerts = False
            MyBook.SaveAs(filePath & bookName)
            MyApp.DisplayAlerts = True
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the report cover from the three lists on the replacement-master sheet. List 1 goes
    ''' to columns F and G, list 2 becomes numbered section 2 and list 3 section 3, followed by a
    ''' fixed section 4. Rows D2 to D5 of the cover record where each part starts or ends, for
    ''' formulas and for the next rebuild.
    ''' </summary>
    Private Sub MakeReportCover(ByVal iOpCode As Integer)
        ' Single-column placeholders only; GetDescription resizes all three arrays with ReDim.
        Dim nameArray1(,) As String = New String(2, 0) {}
        Dim nArray1 As Integer
        Dim nameArray2(,) As String = New String(2, 0) {}
        Dim nArray2 As Integer
        Dim nameArray3(,) As String = New String(2, 0) {}
        Dim nArray3 As Integer
        ' iOpCode 1 reads the left-hand (current) side of the replacement-master sheet, and any
        ' other value reads the right-hand (new) side.
        GetDescription(iOpCode, nameArray1, nArray1, nameArray2, nArray2, nameArray3, nArray3)
        'Xlsx更新年度報告表紙
        UnprotectSheet(RepReportCover)
        Dim wsht As Worksheet = MyBook.Sheets(RepReportCover)
        With wsht
            Dim curRows As Integer
            Dim upNum As String
            Dim sHead As String
            Dim sDesc, sCode As String
            Dim idx As Integer
            Dim strTemp As String
            strTemp = FYearStDate.ToString("yyyy")
            ' Title is the four-digit start year followed by the fixed report heading.
            .Cells(1, 1).Value = strTemp & "年度　会計報告書"
            ' D2 holds the first row of the list-1 block; fields 1 and 2 of each entry go to
            ' columns F and G from that row down.
            curRows = .Cells(2, 4).Value
            For i = 1 To nArray1
                .Cells(curRows + i - 1, 6).Value = nameArray1(1, i - 1)
                .Cells(curRows + i - 1, 7).Value = nameArray1(2, i - 1)
            Next i
            curRows = 0
            ' D5 holds the last row written by the previous rebuild (set near the end of this
            ' method). If it is blank or below 8, only A8:E8 is cleared.
            If CheckIfBlank(.Cells(5, 4).Value) = False Then
                curRows = .Cells(5, 4).Value
            End If
            If curRows < 8 Then
                curRows = 8
            End If
            ' Clears columns A to E from row 8 to the previous end, erasing the old sections 2 to
            ' 4 before they are rewritten.
            .Range(.Cells(8, 1), .Cells(curRows, 5)).Clear()
            upNum = "2-"
            Dim n As Integer = 0
            Dim dt As Integer = 0
            ' D3 holds the row just above section 2; curRows is incremented before every write, so
            ' the first group lands on the row after it.
            curRows = .Cells(3, 4).Value
            sDesc = ""
            sCode = ""
            ' Entries are grouped by field 0 (description) while consecutive. A new description
            ' gets number 2-n, and its sub-items under field 1 get 2-n-d. Example: descriptions A,
            ' A, B give 2-1 with sub-items 2-1-1 and 2-1-2, then 2-2.
            For idx = 1 To nArray2
                sHead = nameArray2(1, idx - 1)
                strTemp = nameArray2(0, idx - 1)
                ' Only a change from the previous entry starts a group, so a description that
                ' reappears after a different one gets a new group number.
                If strTemp <> sDesc Then
                    dt = 0
                    sDesc = strTemp
                    curRows = curRows + 1
                    n = n + 1
                    strTemp = n
                    sCode = upNum & strTemp
                    With .Cells(curRows, 1)
                        .Value = sCode & " " & sDesc
                        .Font.Size = 12
                        .IndentLevel = 1
                        .ShrinkToFit = True
                        .Borders.LineStyle = XlLineStyle.xlContinuous
                        .Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlMedium
                    End With
                    With .Cells(curRows, 2)
                        .Font.Size = 12
                        .ShrinkToFit = True
                        .Borders.LineStyle = XlLineStyle.xlContinuous
                        .Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
                    End With
                    ' Whether a group is a single line or a header with sub-items is decided by
                    ' the first entry's field 1 alone; later entries of the same description
                    ' always become sub-item rows.
                    If sHead = "" Then
                        .Cells(curRows, 2).Value = nameArray2(2, idx - 1)
                        .Cells(curRows, 4).Value = ""
                        .Cells(curRows, 5).Value = sDesc
                        With .Range(.Cells(curRows, 4), .Cells(curRows, 5))
                            .Borders.LineStyle = XlLineStyle.xlContinuous
                        End With
                    Else
                        ' Header row of a group with sub-items. nMatch counts this entry plus the
                        ' consecutive entries that follow with the same description.
                        .Cells(curRows, 2).Value = "左記項目の合計金額"
                        'nameArray2(0,0..idx-1) perfect match count
                        Dim nMatch As Integer = 1
                        If idx < nArray2 Then
                            For j = idx + 1 To nArray2
                                If nameArray2(0, j - 1) <> sDesc Then
                                    Exit For
                                End If
                                nMatch = nMatch + 1
                            Next j
                        End If
                        ' D of the header holds the row of the group's last sub-item. Example:
                        ' header on row 20 with nMatch = 3 stores 23, and the sub-items fill rows
                        ' 21 to 23.
                        .Cells(curRows, 4).Value = curRows + nMatch
                        .Cells(curRows, 5).Value = sDesc & "（全額）"
                        With .Range(.Cells(curRows, 4), .Cells(curRows, 5))
                            .Borders.LineStyle = XlLineStyle.xlContinuous
                        End With
                        ' The entry that opened the group is also written as its first sub-item on
                        ' the next row.
                        curRows = curRows + 1
                        dt = dt + 1
                        strTemp = dt
                        strTemp = sCode & "-" & strTemp
                        With .Cells(curRows, 1)
                            .Value = strTemp & " " & sHead
                            .Font.Size = 12
                            .IndentLevel = 2
                            .ShrinkToFit = True
                            .Borders.LineStyle = XlLineStyle.xlContinuous
                            .Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlMedium
                        End With
                        With .Cells(curRows, 2)
                            .Value = nameArray2(2, idx - 1)
                            .Font.Size = 12
                            .ShrinkToFit = True
                            .Borders.LineStyle = XlLineStyle.xlContinuous
                            .Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
                        End With
                        .Cells(curRows, 4).Value = ""
                        .Cells(curRows, 5).Value = sDesc & sHead
                        With .Range(.Cells(curRows, 4), .Cells(curRows, 5))
                            .Borders.LineStyle = XlLineStyle.xlContinuous
                        End With
                    End If
                Else
                    ' Continuation entry of the current group: one more sub-item row, numbered
                    ' from the running dt counter.
                    curRows = curRows + 1
                    dt = dt + 1
                    strTemp = dt
                    strTemp = sCode & "-" & strTemp
                    With .Cells(curRows, 1)
                        .Value = strTemp & " " & sHead
                        .Font.Size = 12
                        .IndentLevel = 2
                        .ShrinkToFit = True
                        .Borders.LineStyle = XlLineStyle.xlContinuous
                        .Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlMedium
                    End With
                    With .Cells(curRows, 2)
                        .Value = nameArray2(2, idx - 1)
                        .Font.Size = 12
                        .ShrinkToFit = True
                        .Borders.LineStyle = XlLineStyle.xlContinuous
                        .Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
                    End With
                    .Cells(curRows, 4).Value = ""
                    .Cells(curRows, 5).Value = sDesc & sHead
                    With .Range(.Cells(curRows, 4), .Cells(curRows, 5))
                        .Borders.LineStyle = XlLineStyle.xlContinuous
                    End With
                End If
            Next idx
            ' Section 3 restarts group numbering at 3-1; sDesc is reset a few lines below, so a
            ' first list-3 entry matching the last list-2 description still opens a new group.
            upNum = "3-"
            n = 0
            dt = 0
            curRows = curRows + 1
            With .Cells(curRows, 1)
                .Value = "3 支出"
                .Font.Size = 14
                .Font.Bold = True
                .ShrinkToFit = True
                .Borders.LineStyle = XlLineStyle.xlContinuous
                .Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                .Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlMedium
            End With
            With .Cells(curRows, 2)
                .Value = "全支出金額"
                .Font.Size = 12
                .ShrinkToFit = True
                .Borders.LineStyle = XlLineStyle.xlContinuous
                .Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                .Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
            End With
            .Cells(curRows, 4).Value = ""
            .Cells(curRows, 5).Value = "支出"
            With .Range(.Cells(curRows, 4), .Cells(curRows, 5))
                .Borders.LineStyle = XlLineStyle.xlContinuous
            End With
            ' D4 records the section 3 heading row, just as D3 marks the row before section 2.
            .Cells(4, 4).Value = curRows   '支出はRows(4)
            sDesc = ""
            ' Same grouping, numbering and D-column rule as section 2, applied to the third list.
            For idx = 1 To nArray3
                sHead = nameArray3(1, idx - 1)
                strTemp = nameArray3(0, idx - 1)
                If strTemp <> sDesc Then
                    dt = 0
                    sDesc = strTemp
                    curRows = curRows + 1
                    n = n + 1
                    strTemp = n
                    sCode = upNum & strTemp
                    With .Cells(curRows, 1)
                        .Value = sCode & " " & sDesc
                        .Font.Size = 12
                        .IndentLevel = 1
                        .ShrinkToFit = True
                        .Borders.LineStyle = XlLineStyle.xlContinuous
                        .Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlMedium
                    End With
                    With .Cells(curRows, 2)
                        .Font.Size = 12
                        .ShrinkToFit = True
                        .Borders.LineStyle = XlLineStyle.xlContinuous
                        .Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
                    End With
                    If sHead = "" Then
                        .Cells(curRows, 2).Value = nameArray3(2, idx - 1)
                        .Cells(curRows, 4).Value = ""
                        .Cells(curRows, 5).Value = sDesc
                        With .Range(.Cells(curRows, 4), .Cells(curRows, 5))
                            .Borders.LineStyle = XlLineStyle.xlContinuous
                        End With
                    Else
                        .Cells(curRows, 2).Value = "左記項目の合計金額"
                        Dim nMatch As Integer = 1
                        If idx < nArray3 Then
                            For j = idx + 1 To nArray3
                                If nameArray3(0, j - 1) <> sDesc Then
                                    Exit For
                                End If
                                nMatch = nMatch + 1
                            Next j
                        End If
                        .Cells(curRows, 4).Value = curRows + nMatch
                        .Cells(curRows, 5).Value = sDesc & "（全額）"
                        With .Range(.Cells(curRows, 4), .Cells(curRows, 5))
                            .Borders.LineStyle = XlLineStyle.xlContinuous
                        End With
                        curRows = curRows + 1
                        dt = dt + 1
                        strTemp = dt
                        strTemp = sCode & "-" & strTemp
                        With .Cells(curRows, 1)
                            .Value = strTemp & " " & sHead
                            .Font.Size = 12
                            .IndentLevel = 2
                            .ShrinkToFit = True
                            .Borders.LineStyle = XlLineStyle.xlContinuous
                            .Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlMedium
                        End With
                        With .Cells(curRows, 2)
                            .Value = nameArray3(2, idx - 1)
                            .Font.Size = 12
                            .ShrinkToFit = True
                            .Borders.LineStyle = XlLineStyle.xlContinuous
                            .Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
                        End With
                        .Cells(curRows, 4).Value = ""
                        .Cells(curRows, 5).Value = sDesc & sHead
                        With .Range(.Cells(curRows, 4), .Cells(curRows, 5))
                            .Borders.LineStyle = XlLineStyle.xlContinuous
                        End With
                    End If
                Else
                    curRows = curRows + 1
                    dt = dt + 1
                    strTemp = dt
                    strTemp = sCode & "-" & strTemp
                    With .Cells(curRows, 1)
                        .Value = strTemp & " " & sHead
                        .Font.Size = 12
                        .IndentLevel = 2
                        .ShrinkToFit = True
                        .Borders.LineStyle = XlLineStyle.xlContinuous
                        .Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlMedium
                    End With
                    With .Cells(curRows, 2)
                        .Value = nameArray3(2, idx - 1)
                        .Font.Size = 12
                        .ShrinkToFit = True
                        .Borders.LineStyle = XlLineStyle.xlContinuous
                        .Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
                    End With
                    .Cells(curRows, 4).Value = ""
                    .Cells(curRows, 5).Value = sDesc & sHead
                    With .Range(.Cells(curRows, 4), .Cells(curRows, 5))
                        .Borders.LineStyle = XlLineStyle.xlContinuous
                    End With
                End If
            Next idx
            curRows = curRows + 1
            '仮払いの収支
            With .Cells(curRows, 1)
                .Value = "4 仮払い"
                .Font.Size = 14
                .Font.Bold = True
                .ShrinkToFit = True
                .Borders.LineStyle = XlLineStyle.xlContinuous
                .Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                .Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlMedium
                .Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlMedium
            End With
            With .Cells(curRows, 2)
                .Value = "仮払いの収支［決算時には収支合計がゼロ（仕掛かりナシ）となるよう管理する］"
                .Font.Size = 12
                .ShrinkToFit = True
                .Borders.LineStyle = XlLineStyle.xlContinuous
                .Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                .Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlMedium
                .Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlMedium
            End With
            ' D5 records the final row; the next rebuild reads it to know how far to clear.
            .Cells(5, 4).Value = curRows   '仮払いの収支はRows(5)
            .Cells(curRows, 5).Value = "仮払いの収支"
            With .Range(.Cells(curRows, 4), .Cells(curRows, 5))
                .Borders.LineStyle = XlLineStyle.xlContinuous
            End With
            '数値書式設定
            With .Range(.Cells(3, 1), .Cells(curRows, 2))
                ' Local number format for A3 to the last row of columns A and B: thousands
                ' separators, a leading minus for negatives, a dash for zero, and padded text.
                .NumberFormatLocal = "_ * #,##0_ ;_ * -#,##0_ ;_ * ""-""_ ;_ @_ "
            End With
        End With
        ProtectSheet(RepReportCover)
        wsht.Dispose()
    End Sub
    ''' <summary>
    ''' Reads three consecutive lists from the replacement-master sheet. Each list has its count
    ''' in column iCol of row curRow1, a header row that is skipped, then one row per entry from
    ''' curRow1 + 2. Fields 0, 1 and 2 come from columns iColDesc, iColDesc + 1 and iColDesc +
    ''' 3. The next count row is curRow1 + the larger of this count and the column 5 count + 2,
    ''' as the sheet is laid out. Example: counts of 4 on row 6 give the next count on row 12.
    ''' </summary>
    Private Sub GetDescription(ByRef iOpCode As Integer, ByRef nameArray1(,) As String, ByRef nArray1 As Integer,
                               ByRef nameArray2(,) As String, ByRef nArray2 As Integer, ByRef nameArray3(,) As String,
                               ByRef nArray3 As Integer)
        Dim iCol, iColDesc As Integer
        If iOpCode = 1 Then
            iCol = 5 : iColDesc = 2
        Else
            iCol = 7 : iColDesc = 8
        End If
        Dim wsht As Worksheet = MyBook.Sheets(WshtReplaceMaster)
        With wsht
            'nameArray1
            Dim idx, curRow1 As Integer
            curRow1 = 6
            ' A count of 0 gives ReDim(2, -1), an array with no entries, and the loop below is
            ' skipped.
            nArray1 = .Cells(curRow1, iCol).Value
            ReDim nameArray1(2, nArray1 - 1)
            For idx = 1 To nArray1
                nameArray1(0, idx - 1) = .Cells(curRow1 + 1 + idx, iColDesc).Value
                nameArray1(1, idx - 1) = .Cells(curRow1 + 1 + idx, iColDesc + 1).Value
                nameArray1(2, idx - 1) = .Cells(curRow1 + 1 + idx, iColDesc + 3).Value
            Next idx
            'nameArray2
            curRow1 = curRow1 + Math.Max(nArray1, CInt(.Cells(curRow1, 5).Value)) + 2
            nArray2 = .Cells(curRow1, iCol).Value
            ReDim nameArray2(2, nArray2 - 1)
            For idx = 1 To nArray2
                nameArray2(0, idx - 1) = .Cells(curRow1 + 1 + idx, iColDesc).Value
                nameArray2(1, idx - 1) = .Cells(curRow1 + 1 + idx, iColDesc + 1).Value
                nameArray2(2, idx - 1) = .Cells(curRow1 + 1 + idx, iColDesc + 3).Value
            Next idx
            'nameArray3
            curRow1 = curRow1 + Math.Max(nArray2, CInt(.Cells(curRow1, 5).Value)) + 2
            nArray3 = .Cells(curRow1, iCol).Value
            ReDim nameArray3(2, nArray3 - 1)
            For idx = 1 To nArray3
                nameArray3(0, idx - 1) = .Cells(curRow1 + 1 + idx, iColDesc).Value
                nameArray3(1, idx - 1) = .Cells(curRow1 + 1 + idx, iColDesc + 1).Value
                nameArray3(2, idx - 1) = .Cells(curRow1 + 1 + idx, iColDesc + 3).Value
            Next idx
        End With
        wsht.Dispose()
    End Sub
    ''' <summary>
    ''' Makes the new master the live one: trims the new-master sheet, copies it over the master
    ''' sheet as plain values, empties and hides the new-master sheet, disposes the four code-list
    ''' forms and reloads program data.
    ''' </summary>
    Private Sub ReplaceMaster()
        '暫定マスターをコピー(マスター更新)
        UnprotectSheet(WshtNewMaster)
        ' TrimMaster must run before the copy, because it cuts unused columns and rows on the
        ' new-master sheet and rewrites the formulas that refer to them.
        TrimMaster()
        Dim wsht As Worksheet = MyBook.Sheets(WshtNewMaster)
        DeleteAllShapes(wsht, "All")
        CopyCellsAll(WshtNewMaster, WshtMaster)
        wsht = MyBook.Sheets(WshtMaster)
        With wsht
            With .UsedRange
                ' Replaces every formula in the master's used range with its current result, so
                ' the master holds constants and nothing that points back to the new-master sheet,
                ' which is cleared next.
                .Value = .Value
            End With
        End With
        ProtectSheet(WshtMaster)
        wsht = MyBook.Sheets(WshtNewMaster)
        With wsht
            With .Cells
                ' Cells are cleared and marked Locked so the emptied sheet accepts no input once
                ' protected.
                .Clear() : .Locked = True
            End With
            .Visible = XlSheetVisibility.xlSheetVeryHidden
        End With
        ProtectSheet(WshtNewMaster)
        wsht.Dispose()
        '科目一覧表
        If Not InstFormAcct.IsDisposed Then
            InstFormAcct.Close() : InstFormAcct.Dispose()
        End If
        '収入コード一覧表
        If Not InstFormReveCode.IsDisposed Then
            InstFormReveCode.Close() : InstFormReveCode.Dispose()
        End If
        '支出コード一覧表
        If Not InstFormExpeCode.IsDisposed Then
            InstFormExpeCode.Close() : InstFormExpeCode.Dispose()
        End If
        '銀行コード一覧表
        If Not InstFormBank.IsDisposed Then
            InstFormBank.Close() : InstFormBank.Dispose()
        End If
        ' InitData runs last, after the master sheet holds the new data.
        InitData()
    End Sub
    ''' <summary>
    ''' Cuts the new-master sheet down to the columns and rows its entries use. B9 holds the last
    ''' used column. B5, B6 and B7 hold rows whose next row has the entry count in column A, and B8
    ''' holds the last row of the lowest block. Entries take three columns each, starting at column
    ''' 2.
    ''' </summary>
    Private Sub TrimMaster()
        '幅の狭い方の大きさにカットする
        Dim wsht As Worksheet = MyBook.Sheets(WshtNewMaster)
        Dim nCol, nLastCol, nn1, nn2, nnX, nnY As Integer
        Dim strTemp, strTemp2, str1, rep1, rep2, strFrom, strTo, colName As String
        Dim r, nRow, nRowNext, nRowC, idx As Integer
        With wsht
            nCol = CInt(.Range("B9").Value)
            nRow = CInt(.Range("B5").Value) + 1
            nRowC = CInt(.Cells(nRow, 1).Value)
            nRow = CInt(.Range("B6").Value) + 1
            nnX = CInt(.Cells(nRow, 1).Value)
            ' nRowC ends as the largest of the three entry counts, which sets the width that is
            ' kept.
            If nnX > nRowC Then
                nRowC = nnX
            End If
            nRowNext = CInt(.Range("B7").Value) + 1
            nnY = CInt(.Cells(nRowNext, 1).Value)
            If nnY > nRowC Then
                nRowC = nnY
            End If
            ' Three columns per entry plus column A. Example: a largest count of 4 gives nLastCol
            ' = 13 (column M); with nCol = 31 columns N to AE are deleted.
            nLastCol = nRowC * 3 + 1
            If nLastCol < nCol Then
                .Range(.Columns(nLastCol + 1), .Columns(nCol)).Delete()
                strTemp = CStr(nRow)
                ' Formula ends such as "AE16)" in column A of the B6 and B7 count rows are
                ' rewritten to end at the new last column, such as "M16)". IntToAlphabet supplies
                ' the column letters.
                rep1 = IntToAlphabet(nCol) & strTemp & ")"
                rep2 = IntToAlphabet(nLastCol) & strTemp & ")"
                str1 = CStr(.Cells(nRow, 1).Formula)
                .Cells(nRow, 1).Formula = Replace(str1, rep1, rep2, 1, -1, CompareMethod.Binary)
                strTemp = CStr(nRowNext)
                rep1 = IntToAlphabet(nCol) & strTemp & ")"
                rep2 = IntToAlphabet(nLastCol) & strTemp & ")"
                str1 = CStr(.Cells(nRowNext, 1).Formula)
                .Cells(nRowNext, 1).Formula = Replace(str1, rep1, rep2, 1, -1, CompareMethod.Binary)
            End If
            ' nn1 becomes the largest row count stored at column 3 × idx - 1 of the lowest block's
            ' count row, with a floor of 2; that is how many rows the block keeps.
            nn1 = 2
            For idx = 1 To nnY
                If CInt(.Cells(nRowNext, 3 * idx - 1).Value) > nn1 Then
                    nn1 = CInt(.Cells(nRowNext, 3 * idx - 1).Value)
                End If
            Next idx
            nn2 = CInt(.Range("B8").Value)
            ' Example: nRowNext = 40, nn1 = 5 and B8 = 60 delete rows 46 to 60. In every third
            ' column's formula ",21)" becomes ",6)", and ends such as "B60)" become "B45)".
            If nn2 > (nRowNext + nn1) Then
                .Range(.Rows(nRowNext + nn1 + 1), .Rows(nn2)).Delete()
                strFrom = ")," & CStr(nn2 - nRowNext + 1) & ")"
                strTo = ")," & CStr(nn1 + 1) & ")"
                strTemp = CStr(nn2)
                strTemp2 = CStr(nRowNext + nn1)
                ' Steps through the first column of each three-column entry. The three letters of
                ' that entry are replaced in the formula, while the row-count argument is replaced
                ' once for the whole formula.
                For idx = 2 To nCol Step 3
                    str1 = CStr(.Cells(nRowNext, idx).Formula)
                    str1 = Replace(str1, strFrom, strTo, 1, -1, CompareMethod.Binary)
                    For r = 1 To 3
                        colName = IntToAlphabet(idx + r - 1)
                        rep1 = colName & strTemp & ")"
                        rep2 = colName & strTemp2 & ")"
                        str1 = Replace(str1, rep1, rep2, 1, -1, CompareMethod.Binary)
                    Next r
                    .Cells(nRowNext, idx).Formula = str1
                Next idx
            End If
            ' B8 is recalculated because later steps read cells after the rows above them were
            ' deleted.
            .Range("B8").Calculate()
            nn1 = 2
            For idx = 1 To nnX
                If CInt(.Cells(nRow, 3 * idx - 1).Value) > nn1 Then
                    nn1 = CInt(.Cells(nRow, 3 * idx - 1).Value)
                End If
            Next idx
            ' The middle block ends one row above B7. Trimming the lower block first keeps nRow
            ' valid; trimming this block first would shift the lower block's rows and leave
            ' nRowNext pointing at the wrong row.
            nn2 = CInt(.Range("B7").Value) - 1
            If nn2 > (nRow + nn1) Then
                .Range(.Rows(nRow + nn1 + 1), .Rows(nn2)).Delete()
                strFrom = ")," & CStr(nn2 - nRow + 1) & ")"
                strTo = ")," & CStr(nn1 + 1) & ")"
                strTemp = CStr(nn2)
                strTemp2 = CStr(nRow + nn1)
                For idx = 2 To nCol Step 3
                    str1 = CStr(.Cells(nRow, idx).Formula)
                    str1 = Replace(str1, strFrom, strTo, 1, -1, CompareMethod.Binary)
                    For r = 1 To 3
                        colName = IntToAlphabet(idx + r - 1)
                        rep1 = colName & strTemp & ")"
                        rep2 = colName & strTemp2 & ")"
                        str1 = Replace(str1, rep1, rep2, 1, -1, CompareMethod.Binary)
                    Next r
                    .Cells(nRow, idx).Formula = str1
                Next idx
            End If
            ' A full recalculation so the copied values reflect the trimmed ranges.
            .Calculate()
        End With
        wsht.Dispose()
    End Sub
    ''' <summary>
    ''' Builds the four report sheets from the carry-forward total. ArrangeActMonthlyRst must run
    ''' first: the other three copy formulas that refer to RepMonthlyAct, and ArrangeRepMonthlyRst
    ''' reads its E5 row.
    ''' </summary>
    Private Sub MakeAnnualReport()
        Dim totalCarriedForward As Long
        Dim wsht As Worksheet = MyBook.Sheets(WshtAccount)
        With wsht
            '繰越金額
            totalCarriedForward = CLng(.Cells(AcctSt, 14).Value)
        End With
        wsht.Dispose()
        '年度報告書作成
        ArrangeActMonthlyRst(totalCarriedForward)
        ArrangeRepMonthlyRst(totalCarriedForward)
        ArrangeRepInterimRst(totalCarriedForward)
        ArrangeRepAnnualRst(totalCarriedForward)
    End Sub
    ''' <summary>
    ''' Fills RepMonthlyAct from its settings template. Row 5 and row 12 are frozen to values, the
    ''' carry-forward total goes in column C, and each ledger row of the two blocks gets either
    ''' copies of its column C formula in D to P or a SUM of E to P with E to P emptied.
    ''' </summary>
    Private Sub ArrangeActMonthlyRst(ByVal totalCarriedForward As Long)
        Dim account3Cell As String
        Dim account0Cell As String
        Dim iRow, iCol As Integer
        Dim strTemp, strTemp2 As String
        ' CopyCellsAll runs before anything else, so every later edit applies to the fresh copy of
        ' the template.
        CopyCellsAll(SetRepMonthlyAct, RepMonthlyAct)
        Dim wsht As Worksheet = MyBook.Sheets(RepMonthlyAct)
        With wsht
            .Cells.Font.Name = FontName
            .Range("E3").Value = FYearStDate
            '配分繰越額
            With .Range("E5:P5")
                ' Formulas in E5:P5 are turned into their values; FormulaHidden is lifted only for
                ' that write and set back afterwards.
                .FormulaHidden = False
                .Value = .Value
                .FormulaHidden = True
            End With
            ' The freeze comes before F3:P3 is cleared, so values already captured do not change
            ' when those cells empty.
            .Range("F3:P3").ClearContents()
            '月別集計
            With .Range("E12:P12")
                .FormulaHidden = False
                .Value = .Value
                .FormulaHidden = True
            End With
            Dim endRow As Integer
            Dim cRange As Range
            ' MakeSheetFromTemplate returns endRow; the row markers RstOrg, RedAft, EstAft, EedAft
            ' and DifAft are then used to address the report blocks.
            MakeSheetFromTemplate(RepMonthlyAct, 16, endRow)
            .Cells(RstOrg + 1, 3).Value = totalCarriedForward
            For iRow = RstOrg + 1 To RedAft
                strTemp = CStr(iRow)
                ' The carry-forward row shows its C value in D; the twelve monthly columns are
                ' left as the template has them.
                If iRow = RstOrg + 1 Then
                    'D20
                    .Cells(iRow, 4).Formula = "=C" & strTemp
                Else
                    cRange = .Cells(iRow, 3)
                    If cRange.HasFormula Then
                        ' Every capital C is replaced, not only column references. Example:
                        ' "=SUM(C21:C25)" becomes "=SUM(E21:E25)" in column E. The column C
                        ' formulas from the template must therefore contain no other capital C.
                        account3Cell = cRange.Formula
                        For iCol = 4 To 16
                            strTemp2 = IntToAlphabet(iCol)
                            .Cells(iRow, iCol).Formula = Replace(account3Cell, "C", strTemp2, 1, -1, CompareMethod.Binary)
                        Next iCol
                    Else
                        ' Plain rows get a row total in D and empty monthly cells. Example: row 22
                        ' gets "=SUM(E22:P22)".
                        account3Cell = "=SUM(E" & strTemp & ":P" & strTemp & ")"
                        .Cells(iRow, 4).Formula = account3Cell
                        .Range(.Cells(iRow, 5), .Cells(iRow, 16)).Value = ""
                    End If
                End If
            Next iRow
            For iRow = EstAft + 1 To EedAft
                strTemp = CStr(iRow)
                cRange = .Cells(iRow, 3)
                If cRange.HasFormula Then
                    account3Cell = cRange.Formula
                    For iCol = 4 To 16
                        strTemp2 = IntToAlphabet(iCol)
                        .Cells(iRow, iCol).Formula = Replace(account3Cell, "C", strTemp2, 1, -1, CompareMethod.Binary)
                    Next iCol
                Else
                    account3Cell = "=SUM(E" & strTemp & ":P" & strTemp & ")"
                    .Cells(iRow, 4).Formula = account3Cell
                    .Range(.Cells(iRow, 5), .Cells(iRow, 16)).Value = ""
                End If
            Next iRow
            ' The difference row is copied across from its column C formula without a HasFormula
            ' check, so C at DifAft is expected to hold a formula.
            account0Cell = .Cells(DifAft, 3).Formula
            For iCol = 4 To 16
                strTemp2 = IntToAlphabet(iCol)
                .Cells(DifAft, iCol).Formula = Replace(account0Cell, "C", strTemp2, 1, -1, CompareMethod.Binary)
            Next iCol
        End With
        ProtectSheet(RepMonthlyAct)
        wsht.Dispose()
    End Sub
    ''' <summary>
    ''' Fills RepMonthlyRst from its settings template. Two formulas are taken from lookup tables
    ''' and retargeted to RepMonthlyAct, and D5 becomes a dropdown of the row-5 carry-forward
    ''' values. For each ledger row, column D shows the chosen column and E the running sum up to
    ''' it. Cross-sheet formulas below the difference row are frozen to values.
    ''' </summary>
    Private Sub ArrangeRepMonthlyRst(ByVal totalCarriedForward As Long)
        '前処理
        '年度報告書（集計）完成
        Dim fundCF As String = "=" & RepMonthlyAct & "!$E$5:$P$5"
        ' "+" is a placeholder for the row number. Example: row 22 gives
        ' "=INDEX(<sheet>!$A$22:$P$22,,$E$3)", and with $E$3 = 7 it returns column G of that row.
        Dim tranCumul As String = "=INDEX(" & RepMonthlyAct & "!$A$+:$P$+,,$E$3)"
        ' Sums from column 5 (E) to the column named by $E$3. Example: $E$3 = 7 sums E:G of the
        ' given row.
        Dim tranCumF As String = "=SUM(INDEX(" & RepMonthlyAct & "!$A$+:$P$+,,5):" & "INDEX(" & RepMonthlyAct & "!$A$+:$P$+,,$E$3))"
        Dim avlfund As String
        Dim wsht As Worksheet = MyBook.Sheets(RepMonthlyAct)
        ' Read before wsht is pointed at RepMonthlyRst. This value becomes the default choice in
        ' D5.
        avlfund = CStr(wsht.Range("E5").Value)

        '年度決算　月次結果
        UnprotectSheet(RepMonthlyRst)
        ' From here on wsht is RepMonthlyRst; its shapes are removed before the template is copied
        ' over it.
        wsht = MyBook.Sheets(RepMonthlyRst)
        DeleteAllShapes(wsht, "All")
        ProtectSheet(RepMonthlyRst)
        CopyCellsAll(SetRepMonthlyRst, RepMonthlyRst)
        Dim curFUND, curMONTH, rFundCode, rMonthCode, field As String
        Dim iRow, iCol, nCount As Integer
        With wsht
            .Cells.Font.Name = FontName
            ' N2 and O2 give two text codes. The fragment code&" in a found formula is replaced by
            ' "code, with the quote moved from after the first code to before the second.
            rFundCode = .Range("N2").Value
            rMonthCode = .Range("O2").Value
            curFUND = rFundCode & "&"""
            curMONTH = """" & rMonthCode
            ' P2 holds how many candidate rows follow in column Q, starting at Q3, and Q2 holds
            ' the value to find. Example: P2 = 4 checks Q3 to Q6 and takes the first match. iCol
            ' here is a row number.
            nCount = .Range("P2").Value
            field = .Range("Q2").Value
            Dim curFound As String = ""
            For iRow = 1 To nCount
                iCol = iRow + 2
                If field = CStr(.Range("Q" & CStr(iCol)).Value) Then
                    curFound = .Range("Q" & CStr(iCol)).Formula
                    ' Formulas copied from the template still name the settings sheet, so its name
                    ' is swapped for RepMonthlyAct.
                    curFound = Replace(curFound, SetRepMonthlyAct, RepMonthlyAct, 1, -1, CompareMethod.Binary)
                    curFound = Replace(curFound, curFUND, curMONTH, 1, -1, CompareMethod.Binary)
                    Exit For
                End If
            Next iRow
            nCount = .Range("R2").Value
            field = .Range("S2").Value
            Dim durFound As String = ""
            For iRow = 1 To nCount
                iCol = iRow + 2
                If field = CStr(.Range("S" & CStr(iCol)).Value) Then
                    durFound = .Range("S" & CStr(iCol)).Formula
                    durFound = Replace(durFound, SetRepMonthlyAct, RepMonthlyAct, 1, -1, CompareMethod.Binary)
                    durFound = Replace(durFound, curFUND, curMONTH, 1, -1, CompareMethod.Binary)
                    Exit For
                End If
            Next iRow
            ' When no row matched, the empty string is written as the formula, which leaves E1 or
            ' F1 empty.
            .Range("E1").Formula = curFound
            .Range("F1").Formula = durFound
            ' E3 and E5 keep their template formulas but are pointed at RepMonthlyAct instead of
            ' the settings sheet.
            .Range("E3").Formula = Replace(CStr(.Range("E3").Formula), SetRepMonthlyAct, RepMonthlyAct, 1, -1, CompareMethod.Binary)
            .Range("E5").Formula = Replace(CStr(.Range("E5").Formula), SetRepMonthlyAct, RepMonthlyAct, 1, -1, CompareMethod.Binary)
            With .Range("D5")
                With .Validation
                    ' Any existing rule is deleted before the list is added. Warning style lets a
                    ' user keep a value outside the list after a prompt.
                    .Delete()
                    .Add(XlDVType.xlValidateList, XlDVAlertStyle.xlValidAlertWarning, XlFormatConditionOperator.xlBetween, fundCF)
                End With
                ' The dropdown starts on the value read earlier from E5 of RepMonthlyAct.
                .Value = avlfund
            End With
            .Columns("I:S").Clear()
            DeleteAllShapes(wsht, "Special Figure 1")
            Dim endRow As Integer
            Dim strTemp As String
            MakeSheetFromTemplate(RepMonthlyRst, 6, endRow)
            .Cells(RstOrg + 1, 3).Value = totalCarriedForward
            For iRow = RstOrg + 1 To RedAft
                If iRow = RstOrg + 1 Then
                    ' The carry-forward row has no single-column value; E points at C6.
                    .Cells(iRow, 4).Value = ""
                    .Cells(iRow, 5).Formula = "=C6"
                Else
                    If .Cells(iRow, 3).HasFormula Then
                        avlfund = .Cells(iRow, 3).Formula
                        .Cells(iRow, 4).Formula = Replace(avlfund, "C", "D", 1, -1, CompareMethod.Binary)
                        .Cells(iRow, 5).Formula = Replace(avlfund, "C", "E", 1, -1, CompareMethod.Binary)
                    Else
                        strTemp = CStr(iRow)
                        ' Rows without a formula in C take their values from RepMonthlyAct: D the
                        ' column chosen by E3, E the sum from column E to it.
                        .Cells(iRow, 4).Formula = Replace(tranCumul, "+", strTemp, 1, -1, CompareMethod.Binary)
                        .Cells(iRow, 5).Formula = Replace(tranCumF, "+", strTemp, 1, -1, CompareMethod.Binary)
                    End If
                End If
            Next iRow
            For iRow = EstAft + 1 To EedAft
                If .Cells(iRow, 3).HasFormula Then
                    avlfund = .Cells(iRow, 3).Formula
                    .Cells(iRow, 4).Formula = Replace(avlfund, "C", "D", 1, -1, CompareMethod.Binary)
                    .Cells(iRow, 5).Formula = Replace(avlfund, "C", "E", 1, -1, CompareMethod.Binary)
                Else
                    strTemp = CStr(iRow)
                    .Cells(iRow, 4).Formula = Replace(tranCumul, "+", strTemp, 1, -1, CompareMethod.Binary)
                    .Cells(iRow, 5).Formula = Replace(tranCumF, "+", strTemp, 1, -1, CompareMethod.Binary)
                End If
            Next iRow
            avlfund = .Cells(DifAft, 3).Formula
            .Cells(DifAft, 4).Formula = Replace(avlfund, "C", "D", 1, -1, CompareMethod.Binary)
            .Cells(DifAft, 5).Formula = Replace(avlfund, "C", "E", 1, -1, CompareMethod.Binary)
            ' Below the difference row, any formula naming another sheet (containing "!") is
            ' written back, calculated and replaced by its value; formulas that stay on this sheet
            ' are kept.
            If endRow > DifAft Then
                Dim cRange As Range = .Range(.Cells(DifAft + 1, 1), .Cells(endRow, 6))
                For Each myCell As Range In cRange
                    If myCell.HasFormula Then
                        avlfund = myCell.Formula
                        If InStr(avlfund, "!") <> 0 Then
                            With .Cells(myCell.Row, myCell.Column)
                                .Formula = avlfund
                                .Calculate()
                                .Value = .Value
                            End With
                        End If
                    End If
                Next myCell
            End If
            ' Formulas in A to F down to the difference row are hidden, and column F of both
            ' ledger blocks is unlocked so it can still be edited once the sheet is protected.
            .Range(.Cells(1, 1), .Cells(DifAft, 6)).FormulaHidden = True
            With .Range(.Cells(RstOrg + 1, 6), .Cells(RedAft, 6))
                .Locked = False : .FormulaHidden = False
            End With
            With .Range(.Cells(EstAft + 1, 6), .Cells(DifAft, 6))
                .Locked = False : .FormulaHidden = False
            End With
            ' The sheet is shown only for this step because a very hidden sheet cannot be
            ' activated; it is hidden again after the print setup.
            .Visible = XlSheetVisibility.xlSheetVisible
            .Activate() : .Range("A1").Select()
            ' PrintCommunication is off while PageSetup changes so they are sent together; the
            ' print area is cleared and then set to columns A to F.
            MyApp.PrintCommunication = False
            With .PageSetup
                .PrintArea = ""
                .PrintArea = "A:F"
            End With
            MyApp.PrintCommunication = True
            .Visible = XlSheetVisibility.xlSheetVeryHidden
        End With
        ProtectSheet(RepMonthlyRst)
        wsht.Dispose()
    End Sub
    ''' <summary>
    ''' Same build as ArrangeRepMonthlyRst, but for the first six of the twelve columns. E1, F1 and
    ''' E2 are frozen to values, and column E shows D minus C instead of a running sum. Unlike the
    ''' monthly report, this sheet is not shown or activated.
    ''' </summary>
    Private Sub ArrangeRepInterimRst(ByVal totalCarriedForward As Long)
        Dim avlfund As String
        '前処理
        '中間報告（前半６ヵ月）完成
        Dim tranCumulF As String = "=SUM(" & RepMonthlyAct & "!$E$+:$J$+)"
        ' Example: row 22 gives "=D22-C22".
        Dim incDec As String = "=D+-C+"
        UnprotectSheet(RepInterimRst)
        Dim wsht As Worksheet = MyBook.Sheets(RepInterimRst)
        DeleteAllShapes(wsht, "All")
        ProtectSheet(RepInterimRst)
        CopyCellsAll(SetRepInterimRst, RepInterimRst)
        Dim iRow, iCol, nCount As Integer
        Dim field, strTemp As String
        '中間報告（前半６ヵ月）
        With wsht
            Dim curFUND, rFundCode, rMonthCode As String
            .Cells.Font.Name = FontName
            rFundCode = .Range("N2").Value
            rMonthCode = .Range("O2").Value
            curFUND = rFundCode & "&"""
            rMonthCode = """" & rMonthCode
            nCount = .Range("P2").Value
            field = .Range("Q2").Value
            Dim curFound As String = ""
            For iRow = 1 To nCount
                iCol = iRow + 2
                If field = CStr(.Range("Q" & CStr(iCol)).Value) Then
                    curFound = .Range("Q" & CStr(iCol)).Formula
                    curFound = Replace(curFound, SetRepMonthlyAct, RepMonthlyAct, 1, -1, CompareMethod.Binary)
                    ' rMonthCode already carries the added leading quote, so it serves as the
                    ' replacement text.
                    curFound = Replace(curFound, curFUND, rMonthCode, 1, -1, CompareMethod.Binary)
                    Exit For
                End If
            Next iRow
            ' F1 takes the template's own F1 formula rather than a lookup result, retargeted the
            ' same way.
            avlfund = .Range("F1").Formula
            avlfund = Replace(avlfund, SetRepMonthlyAct, RepMonthlyAct, 1, -1, CompareMethod.Binary)
            avlfund = Replace(avlfund, curFUND, rMonthCode, 1, -1, CompareMethod.Binary)
            nCount = .Range("R2").Value
            field = .Range("S2").Value
            Dim durFound As String = ""
            For iRow = 1 To nCount
                iCol = iRow + 2
                If field = CStr(.Range("S" & CStr(iCol)).Value) Then
                    durFound = .Range("S" & CStr(iCol)).Formula
                    durFound = Replace(durFound, SetRepMonthlyAct, RepMonthlyAct, 1, -1, CompareMethod.Binary)
                    durFound = Replace(durFound, curFUND, rMonthCode, 1, -1, CompareMethod.Binary)
                    Exit For
                End If
            Next iRow
            ' Formulas in A1:F5 are unhidden while E1, F1 and E2 are written, calculated and
            ' turned into values, then hidden again.
            .Range("A1:F5").FormulaHidden = False
            With .Range("E1")
                .Formula = curFound : .Calculate() : .Value = .Value
            End With
            With .Range("F1")
                .Formula = avlfund : .Calculate() : .Value = .Value
            End With
            With .Range("E2")
                .Formula = durFound : .Calculate() : .Value = .Value
            End With
            .Range("A1:F5").FormulaHidden = True
            .Columns("I:S").Clear()
            DeleteAllShapes(wsht, "Special Figure 1")
            Dim endRow As Integer
            MakeSheetFromTemplate(RepInterimRst, 6, endRow)
            .Cells(RstOrg + 1, 3).Value = totalCarriedForward
            For iRow = RstOrg + 1 To RedAft
                strTemp = CStr(iRow)
                If iRow = RstOrg + 1 Then
                    strTemp = CStr(iRow)
                    ' Carry-forward row: D repeats C6 and E shows the difference D minus C.
                    .Cells(iRow, 4).Formula = "=C6"
                    .Cells(iRow, 5).Formula = Replace(incDec, "+", strTemp, 1, -1, CompareMethod.Binary)
                Else
                    If .Cells(iRow, 3).HasFormula Then
                        avlfund = .Cells(iRow, 3).Formula
                        .Cells(iRow, 4).Formula = Replace(avlfund, "C", "D", 1, -1, CompareMethod.Binary)
                        .Cells(iRow, 5).Formula = Replace(avlfund, "C", "E", 1, -1, CompareMethod.Binary)
                    Else
                        strTemp = CStr(iRow)
                        ' Plain rows take their six-column total from RepMonthlyAct and show the
                        ' change against column C.
                        .Cells(iRow, 4).Formula = Replace(tranCumulF, "+", strTemp, 1, -1, CompareMethod.Binary)
                        .Cells(iRow, 5).Formula = Replace(incDec, "+", strTemp, 1, -1, CompareMethod.Binary)
                    End If
                End If
            Next iRow
            For iRow = EstAft + 1 To EedAft
                If .Cells(iRow, 3).HasFormula Then
                    avlfund = .Cells(iRow, 3).Formula
                    .Cells(iRow, 4).Formula = Replace(avlfund, "C", "D", 1, -1, CompareMethod.Binary)
                    .Cells(iRow, 5).Formula = Replace(avlfund, "C", "E", 1, -1, CompareMethod.Binary)
                Else
                    strTemp = CStr(iRow)
                    .Cells(iRow, 4).Formula = Replace(tranCumulF, "+", strTemp, 1, -1, CompareMethod.Binary)
                    .Cells(iRow, 5).Formula = Replace(incDec, "+", strTemp, 1, -1, CompareMethod.Binary)
                End If
            Next iRow
            avlfund = .Cells(DifAft, 3).Formula
            .Cells(DifAft, 4).Formula = Replace(avlfund, "C", "D", 1, -1, CompareMethod.Binary)
            .Cells(DifAft, 5).Formula = Replace(avlfund, "C", "E", 1, -1, CompareMethod.Binary)
            If endRow > DifAft Then
                Dim cRange As Range = .Range(.Cells(DifAft + 1, 1), .Cells(endRow, 6))
                For Each myCell As Range In cRange
                    If myCell.HasFormula Then
                        avlfund = myCell.Formula
                        If InStr(avlfund, "!") <> 0 Then
                            With .Cells(myCell.Row, myCell.Column)
                                .Formula = avlfund
                                .Calculate()
                                .Value = .Value
                            End With
                        End If
                    End If
                Next myCell
            End If
            .Range(.Cells(1, 1), .Cells(DifAft, 6)).FormulaHidden = True
            With .Range(.Cells(RstOrg + 1, 6), .Cells(RedAft, 6))
                .Locked = False : .FormulaHidden = False
            End With
            With .Range(.Cells(EstAft + 1, 6), .Cells(DifAft, 6))
                .Locked = False : .FormulaHidden = False
            End With
            MyApp.PrintCommunication = False
            With .PageSetup
                .PrintArea = ""
                .PrintArea = "A:F"
            End With
            MyApp.PrintCommunication = True
        End With
        ProtectSheet(RepInterimRst)
        wsht.Dispose()
    End Sub
    ''' <summary>
    ''' Same build as ArrangeRepInterimRst, except that column D of plain rows takes the row total
    ''' from column D of RepMonthlyAct, which ArrangeActMonthlyRst set to SUM of E to P.
    ''' </summary>
    Private Sub ArrangeRepAnnualRst(ByVal totalCarriedForward As Long)
        Dim avlfund As String
        '前処理
        '年度報告書（年度決算）完成
        Dim tranAnnual As String = "=" & RepMonthlyAct & "!$D$+"
        Dim incDec As String = "=D+-C+"
        '年度決算
        UnprotectSheet(RepAnnualRst)
        Dim wsht As Worksheet = MyBook.Sheets(RepAnnualRst)
        DeleteAllShapes(wsht, "All")
        ProtectSheet(RepAnnualRst)
        CopyCellsAll(SetRepAnnualRst, RepAnnualRst)
        Dim iRow, iCol, nCount As Integer
        Dim field, strTemp As String
        With wsht
            Dim curFUND, rFundCode, rMonthCode As String
            .Cells.Font.Name = FontName
            rFundCode = .Range("N2").Value
            rMonthCode = .Range("O2").Value
            curFUND = rFundCode & "&"""
            rMonthCode = """" & rMonthCode
            nCount = .Range("P2").Value
            field = .Range("Q2").Value
            Dim curFound As String = ""
            For iRow = 1 To nCount
                iCol = iRow + 2
                If field = CStr(.Range("Q" & CStr(iCol)).Value) Then
                    curFound = .Range("Q" & CStr(iCol)).Formula
                    curFound = Replace(curFound, SetRepMonthlyAct, RepMonthlyAct, 1, -1, CompareMethod.Binary)
                    curFound = Replace(curFound, curFUND, rMonthCode, 1, -1, CompareMethod.Binary)
                    Exit For
                End If
            Next iRow
            avlfund = .Range("F1").Formula
            avlfund = Replace(avlfund, SetRepMonthlyAct, RepMonthlyAct, 1, -1, CompareMethod.Binary)
            avlfund = Replace(avlfund, curFUND, rMonthCode, 1, -1, CompareMethod.Binary)
            nCount = .Range("R2").Value
            field = .Range("S2").Value
            Dim durFound As String = ""
            For iRow = 1 To nCount
                iCol = iRow + 2
                If field = CStr(.Range("S" & CStr(iCol)).Value) Then
                    durFound = .Range("S" & CStr(iCol)).Formula
                    durFound = Replace(durFound, SetRepMonthlyAct, RepMonthlyAct, 1, -1, CompareMethod.Binary)
                    durFound = Replace(durFound, curFUND, rMonthCode, 1, -1, CompareMethod.Binary)
                    Exit For
                End If
            Next iRow
            .Range("A1:F5").FormulaHidden = False
            With .Range("E1")
                .Formula = curFound : .Calculate() : .Value = .Value
            End With
            With .Range("F1")
                .Formula = avlfund : .Calculate() : .Value = .Value
            End With
            With .Range("E2")
                .Formula = durFound : .Calculate() : .Value = .Value
            End With
            .Range("A1:F5").FormulaHidden = True
            .Columns("I:S").Clear()
            DeleteAllShapes(wsht, "Special Figure 1")
            Dim endRow As Integer
            MakeSheetFromTemplate(RepAnnualRst, 6, endRow)
            .Cells(RstOrg + 1, 3).Value = totalCarriedForward
            For iRow = RstOrg + 1 To RedAft
                If iRow = RstOrg + 1 Then
                    strTemp = CStr(iRow)
                    .Cells(iRow, 4).Formula = "=C6"
                    .Cells(iRow, 5).Formula = Replace(incDec, "+", strTemp, 1, -1, CompareMethod.Binary)
                Else
                    If .Cells(iRow, 3).HasFormula Then
                        avlfund = .Cells(iRow, 3).Formula
                        .Cells(iRow, 4).Formula = Replace(avlfund, "C", "D", 1, -1, CompareMethod.Binary)
                        .Cells(iRow, 5).Formula = Replace(avlfund, "C", "E", 1, -1, CompareMethod.Binary)
                    Else
                        strTemp = CStr(iRow)
                        .Cells(iRow, 4).Formula = Replace(tranAnnual, "+", strTemp, 1, -1, CompareMethod.Binary)
                        .Cells(iRow, 5).Formula = Replace(incDec, "+", strTemp, 1, -1, CompareMethod.Binary)
                    End If
                End If
            Next iRow
            For iRow = EstAft + 1 To EedAft
                If .Cells(iRow, 3).HasFormula Then
                    avlfund = .Cells(iRow, 3).Formula
                    .Cells(iRow, 4).Formula = Replace(avlfund, "C", "D", 1, -1, CompareMethod.Binary)
                    .Cells(iRow, 5).Formula = Replace(avlfund, "C", "E", 1, -1, CompareMethod.Binary)
                Else
                    strTemp = CStr(iRow)
                    .Cells(iRow, 4).Formula = Replace(tranAnnual, "+", strTemp, 1, -1, CompareMethod.Binary)
                    .Cells(iRow, 5).Formula = Replace(incDec, "+", strTemp, 1, -1, CompareMethod.Binary)
                End If
            Next iRow
            avlfund = .Cells(DifAft, 3).Formula
            .Cells(DifAft, 4).Formula = Replace(avlfund, "C", "D", 1, -1, CompareMethod.Binary)
            .Cells(DifAft, 5).Formula = Replace(avlfund, "C", "E", 1, -1, CompareMethod.Binary)
            If endRow > DifAft Then
                Dim cRange As Range = .Range(.Cells(DifAft + 1, 1), .Cells(endRow, 6))
                For Each myCell As Range In cRange
                    If myCell.HasFormula Then
                        avlfund = myCell.Formula
                        If InStr(avlfund, "!") <> 0 Then
                            With .Cells(myCell.Row, myCell.Column)
                                .Formula = avlfund
                                .Calculate()
                                .Value = .Value
                            End With
                        End If
                    End If
                Next myCell
            End If
            .Range(.Cells(1, 1), .Cells(DifAft, 6)).FormulaHidden = True
            With .Range(.Cells(RstOrg + 1, 6), .Cells(RedAft, 6))
                .Locked = False : .FormulaHidden = False
            End With
            With .Range(.Cells(EstAft + 1, 6), .Cells(DifAft, 6))
                .Locked = False : .FormulaHidden = False
            End With
            MyApp.PrintCommunication = False
            With .PageSetup
                .PrintArea = ""
                .PrintArea = "A:F"
            End With
            MyApp.PrintCommunication = True
        End With
        ProtectSheet(RepAnnualRst)
        wsht.Dispose()
    End Sub
    ''' <summary>
    ''' Empties the three report settings templates and makes them very hidden. It must run after
    ''' the Arrange methods, which copy from these sheets.
    ''' </summary>
    Private Sub HideReportSettingSheets()
        UnprotectSheet(SetRepMonthlyRst)
        Dim wsMonthly As Worksheet = MyBook.Sheets(SetRepMonthlyRst)
        DeleteAllShapes(wsMonthly, "All")
        wsMonthly.Cells.Clear()
        ProtectSheet(SetRepMonthlyRst)
        UnprotectSheet(SetRepInterimRst)
        Dim wsInterim As Worksheet = MyBook.Sheets(SetRepInterimRst)
        DeleteAllShapes(wsInterim, "All")
        wsInterim.Cells.Clear()
        ProtectSheet(SetRepInterimRst)
        UnprotectSheet(SetRepAnnualRst)
        Dim wsAnnual As Worksheet = MyBook.Sheets(SetRepAnnualRst)
        DeleteAllShapes(wsAnnual, "All")
        wsAnnual.Cells.Clear()
        ProtectSheet(SetRepAnnualRst)
        ' Visibility changes come after all three sheets are cleared and reprotected.
        wsMonthly.Visible = XlSheetVisibility.xlSheetVeryHidden
        wsInterim.Visible = XlSheetVisibility.xlSheetVeryHidden
        wsAnnual.Visible = XlSheetVisibility.xlSheetVeryHidden
        wsMonthly.Dispose()
        wsInterim.Dispose()
        wsAnnual.Dispose()
    End Sub
    ''' <summary>
    ''' Converts the ledger to a changed master. Every number the user entered on the
    ''' replacement-master sheet is checked. If all are valid, a table mapping each current code to
    ''' a new code, account and item is built and applied to the ledger, and the shared steps of
    ''' RegInitMaster_Click follow, without the ledger reset, scrolling or save-as.
    ''' </summary>
    Private Sub RegReplMaster_Click()
        If TempConvert = False Then
            Exit Sub
        End If
        Dim cnvArray() As MasterConversionData
        Dim startRow(2), nData(2) As Integer
        Dim nn, nRow, inValidCount As Integer
        Erase cnvArray
        'マスタ変換表の設定値チェック
        UnprotectSheet(WshtReplaceMaster)
        inValidCount = 0
        ' The first list's entries start on the row after 7; its counts sit on row 6, the same
        ' layout that GetDescription reads.
        startRow(0) = 7
        Dim wsht As Worksheet = MyBook.Sheets(WshtReplaceMaster)
        Dim idx, idr As Integer
        With wsht
            For idx = 0 To 2
                ' nData is the count of current entries (column 5) and nRow the count of new
                ' entries (column 7), both on the row above startRow.
                nData(idx) = .Cells(startRow(idx) - 1, 5).Value
                nRow = .Cells(startRow(idx) - 1, 7).Value
                With .Range(.Cells(startRow(idx) + 1, 5), .Cells(startRow(idx) + nData(idx), 5))
                    ' All input cells are reset to the normal fill first, so pink marks from an
                    ' earlier failed check disappear for corrected cells.
                    .Interior.Color = RGB(255, 242, 204)
                End With
                For idr = 1 To nData(idx)
                    ' Each entry must hold a number from 1 to the new-entry count; anything else
                    ' is painted pink and fails the whole check.
                    If IsNumeric(.Cells(startRow(idx) + idr, 5).Value) Then
                        nn = CType(.Cells(startRow(idx) + idr, 5).Value, Integer)
                        If nn < 1 Or nn > nRow Then
                            inValidCount = 1
                            .Cells(startRow(idx) + idr, 5).Interior.Color = RGB(255, 153, 204)
                        End If
                    Else
                        inValidCount = 1
                        .Cells(startRow(idx) + idr, 5).Interior.Color = RGB(255, 153, 204)
                    End If
                Next idr
                If idx < 2 Then
                    nn = nData(idx)
                    If nRow > nn Then
                        nn = nRow
                    End If
                    ' The next list starts two rows past the longer of its two columns. Example:
                    ' startRow 7 with 5 current and 8 new entries gives 17.
                    startRow(idx + 1) = startRow(idx) + nn + 2
                End If
            Next idx
            ' inValidCount is an Integer used as a flag; any nonzero value counts as True.
            If inValidCount Then
                MessageOut("ピンクのセルに適切な[新No.]を示す数値が入力されていません。" & vbCrLf &
                           "データを見直し再度[登録実施]ボタンをクリックするか" & vbCrLf &
                           "キャンセルしてください。", MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
            Else
                '配列宣言
                ReDim cnvArray(nData(0) + nData(1) + nData(2) - 1)
                'マスタ変換表
                nn = -1
                ' One table entry per current entry, in list order across all three lists.
                Dim iCash As Integer
                For idx = 0 To 2
                    iCash = nData(idx)
                    For idr = 1 To iCash
                        nRow = CType(.Cells(startRow(idx) + idr, 5).Value, Integer)
                        nn = nn + 1
                        cnvArray(nn).CurCode = CType(.Cells(startRow(idx) + idr, 4).Value, Integer)
                        cnvArray(nn).NewCode = CType(.Cells(startRow(idx) + nRow, 10).Value, Integer)
                        cnvArray(nn).NewAcct = CType(.Cells(startRow(idx) + nRow, 8).Value, String)
                        cnvArray(nn).NewItem = CType(.Cells(startRow(idx) + nRow, 9).Value, String)
                    Next idr
                Next idx
            End If
        End With
        ProtectSheet(WshtReplaceMaster)
        ' Nothing after the check runs when any input was invalid; the sheet stays visible with
        ' its pink cells for correction.
        If inValidCount = 0 Then
            'メニュー閉じ
            InstMenuCnvM.Close() : CnvMButtonEventCollection = Nothing
            '高速化
            StartSpeedup()
            '科目群コード再設定処理
            RegAccount(cnvArray)
            '年度報告書
            MakeReportCover(2)
            '暫定マスター削除
            UnprotectSheet(WshtReplaceMaster)
            ' wsht still refers to the replacement-master sheet from the check above, so this
            ' clears that sheet. It runs after MakeReportCover(2), which reads it.
            With wsht
                With .Cells
                    .Clear()
                End With
                DeleteAllShapes(wsht, "All")
                .Visible = XlSheetVisibility.xlSheetVeryHidden
            End With
            ProtectSheet(WshtReplaceMaster)
            'マスター読込
            wsht = MyBook.Sheets(WshtNewMaster)
            wsht.Activate()
            'メニュー閉じ
            InstMenuNewM.Close() : NewMButtonEventCollection = Nothing
            '新マスターコピー（マスター登録）
            TempConvert = False
            ReplaceMaster()
            '暫定マスター削除
            TempMaster = False
            '年度報告書設定関連
            MakeAnnualReport()
            '年度報告書設定関連非表示
            HideReportSettingSheets()
            'シート調整
            wsht = MyBook.Sheets(WshtAccount)
            wsht.Activate()
            'メニュー表示
            ShowOrHideMenuForm()
            EndSpeedup()
            ' Shown after EndSpeedup, once all sheets are updated.
            MessageOut("マスターおよび出納帳データを更新しました。", MessageBoxButtons.OK, "Info", MessageBoxIcon.Exclamation)
        End If
        ' Disposes whichever sheet wsht last pointed to: the replacement-master sheet on the
        ' invalid path, the account sheet otherwise.
        wsht.Dispose()
    End Sub
    ''' <summary>
    ''' One row of the conversion table: the current code and the new code, account and item chosen
    ''' for it.
    ''' </summary>
    Private Structure MasterConversionData
        Friend CurCode, NewCode As Integer
        Friend NewAcct, NewItem As String
    End Structure
    ''' <summary>
    ''' Rewrites columns D, E and S of every ledger row from the conversion table. A code is matched
    ''' by its absolute value, and the first table entry that matches wins.
    ''' </summary>
    Private Sub RegAccount(ByRef cnvArray() As MasterConversionData)
        Dim lowerBound, upperBound, idx, idv, iCode As Integer
        Dim replCode() As MasterConversionData
        lowerBound = LBound(cnvArray) : upperBound = UBound(cnvArray)
        ' One slot per ledger row. Slots left unmatched keep the structure defaults: code 0 and
        ' Nothing for account and item.
        ReDim replCode(AcctCur - 1)
        Dim wsht As Worksheet = MyBook.Sheets(WshtAccount)
        With wsht
            For idx = 0 To AcctCur - 1
                iCode = CType(.Cells(AcctSt + idx, 19).Value, Integer)
                For idv = lowerBound To upperBound
                    ' The sign of the ledger code is kept. Example: code -12 with an entry mapping
                    ' 12 to 30 becomes -30.
                    If cnvArray(idv).CurCode = Math.Abs(iCode) Then
                        replCode(idx).NewCode = cnvArray(idv).NewCode
                        If iCode < 0 Then
                            replCode(idx).NewCode = -replCode(idx).NewCode
                        End If
                        replCode(idx).NewAcct = cnvArray(idv).NewAcct
                        replCode(idx).NewItem = cnvArray(idv).NewItem
                        Exit For
                    End If
                Next idv
            Next idx
        End With
        ' All lookups are done before the sheet is unprotected, and the writes then go out in a
        ' single pass.
        UnprotectSheet(WshtAccount)
        With wsht
            For idx = 0 To AcctCur - 1
                ' Rows whose code had no match get the default values, so their account, item and
                ' code cells are overwritten as well.
                .Cells(AcctSt + idx, 4).Value = replCode(idx).NewAcct
                .Cells(AcctSt + idx, 5).Value = replCode(idx).NewItem
                .Cells(AcctSt + idx, 19).Value = replCode(idx).NewCode
            Next idx
        End With
        wsht.Dispose()
        ProtectSheet(WshtAccount)
    End Sub
    ''' <summary>
    ''' Drops the pending conversion: clears and hides the replacement-master sheet and empties the
    ''' report settings templates. The master sheet and the ledger are left unchanged.
    ''' </summary>
    Private Sub CancelReg_Click()
        If TempConvert = False Then
            Exit Sub
        End If
        'メニュー閉じ
        InstMenuCnvM.Close() : CnvMButtonEventCollection = Nothing
        '高速化
        StartSpeedup()
        '暫定マスター削除
        UnprotectSheet(WshtReplaceMaster)
        Dim wsht As Worksheet = MyBook.Sheets(WshtReplaceMaster)
        With wsht
            With .Cells
                .Clear()
            End With
            DeleteAllShapes(wsht, "All")
            .Visible = XlSheetVisibility.xlSheetVeryHidden
        End With
        ProtectSheet(WshtReplaceMaster)
        'マスター読込
        wsht = MyBook.Sheets(WshtNewMaster)
        ' The new-master sheet is only activated; ReplaceMaster is not called, so it is neither
        ' copied nor cleared here.
        wsht.Activate()
        wsht.Dispose()
        '新マスターコピー（マスター登録）
        TempConvert = False
        ' Runs after TempConvert is cleared, emptying the templates that only a registration would
        ' have used.
        HideReportSettingSheets()
        'メニュー表示
        ShowOrHideMenuForm()
        EndSpeedup()
    End Sub
End Class
