' Deletes the rows marked invalid from the account worksheet when its menu button is clicked. The
' Control property must be set first, so that the button's Click event reaches MenuButton_Click.
' That handler refuses to run while a cell is being edited or while TempConvert or TempMaster is
' set. Otherwise it unprotects the workbook, runs DeleteInactive_Click and protects the workbook
' again, and the work reads and updates shared state such as AcctSt and AcctCur.
Imports NetOffice.ExcelApi
Class ButtonOfRowRemovalEvent
    Dim WithEvents MenuButton As Button
    ''' <summary>
    ''' Assigning the button here connects its Click event through WithEvents, and the value must be
    ''' a Button or DirectCast throws.
    ''' </summary>
    Friend WriteOnly Property Control() As Control
        Set(ByVal value As Control)
            Me.MenuButton = DirectCast(value, Button)
        End Set
    End Property
    Private Sub MenuButton_Click(sender As Object, e As EventArgs) Handles MenuButton.Click

        If SharedCommonClass.CheckIfCellEdited() Then Exit Sub

        If TempConvert Then
            SharedCommonClass.MessageOut( _
                "[マスター更新]シートで処理を続けてください。", MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If TempMaster Then
            SharedCommonClass.MessageOut( _
                "[新マスター]シートで処理を続けてください。", MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        SharedCommonClass.UnprotectMyBook()
        DeleteInactive_Click()
        SharedCommonClass.ProtectMyBook()

    End Sub

    Private Sub DeleteInactive_Click()
        Dim MyWsheet As Worksheet
        MyWsheet = MyBook.Sheets(WshtAccount)

        With MyWsheet
            ' InactiveRed becomes 1 only when J1 is not blank, is numeric and equals 1, and in any
            ' other case the method ends without asking anything.
            InactiveRed = 0
            If Not CheckIfBlank(.Range("J1").Value) Then
                If IsNumeric(.Range("J1").Value) Then
                    If CInt(.Range("J1").Value) = 1 Then InactiveRed = 1
                End If
            End If
        End With
        If InactiveRed = 0 Then
            MyWsheet.Dispose()
            Exit Sub
        End If

        If MasterExistence = 0 Then
            MyWsheet.Dispose()
            Exit Sub
        End If

        Dim okAnswer As String
        okAnswer = InputBox("削除または修正により無効（赤字の取り消し線）になった行を削除します。" & vbCrLf & vbCrLf & _
            "実行すると削除履歴もなくなります。" & vbCrLf & _
            "実行するには、下記に秘密のキーワードを入力しOKボタンをクリックしてください。", "削除確認")
        ' Nothing on the sheet changes unless the typed text matches the fixed keyword exactly, so
        ' Cancel or any other input goes straight to disposal.
        If okAnswer = "不正はしません" Then
            SharedCommonClass.StartSpeedup()
            SharedCommonClass.UnprotectSheet(WshtAccount)
            Dim deletedCount, rr As Integer
            Dim lCur As Integer
            deletedCount = 0
            With MyWsheet
                ' The loop walks from the last data row upward so that deleting a row never shifts
                ' the rows still to be checked. With AcctSt 5 and AcctCur 4 it checks rows 8, 7
                ' and 6, and it never deletes row AcctSt itself.
                For rr = AcctCur To 2 Step -1
                    lCur = AcctSt + rr - 1
                    ' A negative value in column 19 marks a row for deletion, and on each row that
                    ' is kept the modification note in column 20 is cleared.
                    If CLng(.Cells(lCur, 19).Value) < 0 Then
                        deletedCount = deletedCount + 1
                        .Rows(lCur).Delete()
                    Else
                        If InStr(CStr(.Cells(lCur, 20).Value), "のデータを修正") Then .Cells(lCur, 20).Value = ""
                    End If
                Next
                ' The reduced count is written to D3 so that the sheet and AcctCur stay in step.
                AcctCur = AcctCur - deletedCount
                .Range("D3").Value = AcctCur
                Dim myRange As Range
                Dim myConditions As FormatCondition
                ' This rebuilds the rule on column B below the first row, so that cells equal to
                ' column B of row AcctSt get a white font without strikethrough, and the rule is
                ' checked first.
                If AcctCur > 1 Then
                    myRange = .Range("B" & AcctSt + 1 & ":B" & AcctSt + AcctCur - 1)
                    myRange.FormatConditions.Delete
                    myConditions = myRange.FormatConditions.Add(NetOffice.ExcelApi.Enums.XlFormatConditionType.xlCellValue, _
                        NetOffice.ExcelApi.Enums.XlFormatConditionOperator.xlEqual, "=$B" & AcctSt)
                    myConditions.SetFirstPriority()
                    With myConditions.Font
                        .Strikethrough = False
                        .Color = RGB(255, 255, 255)
                        .TintAndShade = 0
                    End With
                    myConditions.StopIfTrue = False
                    myConditions.Dispose
                End If
            End With

            SharedCommonClass.ProtectSheet(WshtAccount)
            SharedCommonClass.EndSpeedup()

        End If

        MyWsheet.Dispose()

    End Sub

End Class
