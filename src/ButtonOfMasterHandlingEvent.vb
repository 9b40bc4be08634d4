' Handles a menu button whose name suffix picks an action: 7 opens a dialog for initial master
' setup and 8 starts a master change. Both paths copy the master sheet onto the new-master sheet,
' write formulas that locate its section rows and last column, lock the header and computed cells,
' protect the sheet and prepare a confirmation menu form. Clicks are ignored while a cell is being
' edited or without a valid license, and are turned away while a conversion or new-master sheet is
' already open. The book is unprotected around the action and protected again after it. Control
' must be set before any click.
Imports NetOffice.ExcelApi
Imports NetOffice.ExcelApi.Enums

Friend Class ButtonOfMasterHandlingEvent

    Private WithEvents MenuButton As Button
    ''' <summary>
    ''' Holds the same object as MenuButton so IX can read its Name.
    ''' </summary>
    Dim myCtrl As Control

    Friend WriteOnly Property Control As Control
        Set(value As Control)
            ' Assigning the WithEvents field is what attaches MenuButton_Click to this control.
            MenuButton = value
            myCtrl = value
        End Set
    End Property

    Friend ReadOnly Property IX As Integer
        Get
            Dim aName As String = myCtrl.Name
            ' Every "Button" is removed: "Button7" gives 7, while "Button" or "ButtonX" gives 0,
            ' which matches no case below.
            aName = Replace(aName, "Button", "")
            IX = 0
            If aName <> "" Then
                If IsNumeric(aName) Then
                    IX = aName
                End If
            End If
        End Get
    End Property

    Private Sub MenuButton_Click(sender As Object, e As EventArgs) Handles MenuButton.Click

        If CheckIfCellEdited() = True Then Return

        If LicenseOK Then

            ' While a working sheet is open the user is sent back to it, and the book is never
            ' unprotected.
            If TempConvert Then
                Dim aStr As String = "[マスター更新]シートで処理を続けてください。"
                MessageOut(aStr, MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
                Return
            End If

            If TempMaster Then
                Dim aStr As String = "[新マスター]シートで処理を続けてください。"
                MessageOut(aStr, MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
                Return
            End If

            ' The chosen action must edit protected sheets. ProtectMyBook is skipped if the action
            ' throws.
            UnprotectMyBook()

            Select Case IX
                Case 7      ' マスター設定
                    If LicenseOK Then InitializeMaster_Click()
                Case 8      ' マスター変更
                    If LicenseOK Then ReplaceMaster_Click()
            End Select

            ProtectMyBook()
        End If

    End Sub

    ' マスター設定
    Private Sub InitializeMaster_Click()

        ' A MasterExistence of zero ends setup before the dialog is shown.
        If MasterExistence = 0 Then Return

        Dim aInitForm As New InitForm With {
            .StartPosition = FormStartPosition.CenterScreen
        }
        Dim aReturn As DialogResult = aInitForm.ShowDialog()
        If aReturn = Windows.Forms.DialogResult.OK Then
            With NewFiscalYearProperty
                .StDate = aInitForm.TextBox1.Text
                ' The end date is twelve months after the start, less one day. A start on the
                ' first of a month ends on the last day of the month before it, one year later.
                .EdDate = DateAdd("m", 12, .StDate)
                .EdDate = DateAdd("d", -1, .EdDate)
                .SlipDep = aInitForm.TextBox2.Text
                .SlipPay = aInitForm.TextBox3.Text
                .SlipTrn = aInitForm.TextBox4.Text
                .CFCash = aInitForm.TextBox5.Text
                .CFBank = aInitForm.TextBox6.Text
            End With
            StartSpeedup()
            Dim aYear1 As Integer = Year(FYearStDate)
            Dim aYear2 As Integer = Year(NewFiscalYearProperty.StDate)
            ' Setup is refused only when AcctCur is above 1 and the new start year equals the
            ' current fiscal year's start year.
            If AcctCur > 1 And aYear1 = aYear2 Then
                Dim aStr As String = "既にデータが入力されているため[初期化]はできません。" & vbCrLf & "変更する場合は[マスター変更]ボタンをクリックしてください。"
                MessageOut(aStr, MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
            Else
                CopyMaster(1)
            End If
            EndSpeedup()
        End If
        ' The form is closed and disposed whatever the dialog returned.
        aInitForm.Close()
        aInitForm.Dispose()

    End Sub

    ' [新マスター]シートを作成
    Private Sub CopyMaster(iOpCode As Integer)

        ' ShowOrHideMenuForm is called here and again at the end of MakeButton1.
        ShowOrHideMenuForm()

        CopyCellsAll(WshtMaster, WshtNewMaster)

        With MyBook
            Dim iWsht As Worksheet
            Dim aFRow As Integer, aLCol As Integer

            iWsht = .Sheets(WshtNewMaster)
            With iWsht
                .Visible = XlSheetVisibility.xlSheetVisible
                .Activate()

                ' These two values are read before SetFormula writes its formulas on this sheet,
                ' so they come from the copied master.
                aFRow = .Range("B8").Value
                aLCol = .Range("B9").Value
                ' Zooming to this selection fits the used area to the window. Reselecting A1 then
                ' resets the cursor.
                .Range("A1:" & IntToAlphabet(aLCol) & aFRow).Select()
                MyApp.ActiveWindow.Zoom = True  ' Zoom to selection.
                .Range("A1").Select()
            End With

            ' While this flag is set, later menu clicks are turned away.
            TempMaster = True   ' [新マスター]シート表示中の判定フラグ

            SetFormula(WshtNewMaster)

            With iWsht
                Dim aHcRow As Integer = .Range("B4").Value
                Dim aHaRow As Integer = .Range("B5").Value
                Dim aHbRow As Integer = .Range("B6").Value
                Dim aHdRow As Integer = .Range("B7").Value

                ' Everything is unlocked first, then only headers and computed cells are locked.
                ' ProtectSheet later makes the locks take effect.
                .Cells.Locked = False   ' セルの入力をロック解除
                .Rows("1:11").Locked = True ' ヘッダー部はロックする
                .Range(.Cells(aHcRow + 1, 1), .Cells(aFRow + 1, 1)).Locked = True
                .Range(.Cells(aHcRow + 1, 2), .Cells(aHcRow + 3, aLCol + 1)).Locked = True
                .Range(.Cells(aHaRow + 1, 2), .Cells(aHaRow + 1, aLCol)).Locked = True
                .Range(.Cells(aHbRow + 1, 2), .Cells(aHbRow + 1, aLCol)).Locked = True
                .Range(.Cells(aHdRow + 1, 2), .Cells(aHdRow + 1, aLCol)).Locked = True
                ' Columns form blocks of three starting at B. For i = 2 the block is B, C and D,
                ' and C:D plus D are locked in the section header rows.
                For i As Integer = 2 To aLCol Step 3
                    .Range(.Cells(aHaRow, i + 1), .Cells(aHaRow, i + 2)).Locked = True   ' 部門
                    .Cells(aHbRow, i + 2).Locked = True                                 ' 支払口座
                    .Cells(aHdRow, i + 2).Locked = True                                 ' 取引口座
                Next i
            End With

            iWsht.Dispose()
        End With

        ProtectSheet(WshtNewMaster)

        MakeButton1(iOpCode)

    End Sub


    ' シート内の数式を設定する
    Private Sub SetFormula(sheetName As String)

        Dim iWsht As Worksheet = MyBook.Sheets(sheetName)

        With iWsht
            .Range("$B$4").Formula = "=ROW($A$11)"
            ' MATCH counts from row 15, so adding B4 (11) and 3 gives the label's own row:
            ' position 1 gives 15. B8 adds 2 and so lands one row above its label.
            .Range("$B$5").Formula = "=MATCH($A5,$A$15:$A$1014,0)+$B$4+3"
            .Range("$B$6").Formula = "=MATCH($A6,$A$15:$A$1014,0)+$B$4+3"
            .Range("$B$7").Formula = "=MATCH($A7,$A$15:$A$1014,0)+$B$4+3"
            .Range("$B$8").Formula = "=MATCH($A8,$A$15:$A$1014,0)+$B$4+2"
            .Range("$B$9").Formula = "=MATCH($A9,$12:$12,0)-1"

            Dim iLCol As Integer = .Range("$B$9").Value

            Dim FJsStr As String = IntToAlphabet(iLCol)

            ' Pass 1 spans the rows from B6 to one row before B7. Pass 2 spans the rows from B7 to
            ' B8.
            For iX As Integer = 1 To 2

                Dim aHaSt = "$B$" & iX + 5
                Dim aHbSt = "$B$" & iX + 6
                Dim iHaRow As Integer = .Range(aHaSt).Value
                Dim iHbRow As Integer = .Range(aHbSt).Value

                If iX = 1 Then iHbRow = iHbRow - 1

                ' aHbSt is reused to hold the row span, which serves as the fallback when no blank
                ' cell is found.
                aHbSt = iHbRow - iHaRow
                Dim R1str As String = iHaRow + 1        ' 行番号を文字列に変換
                Dim RIrow = "B" & R1str & ":" & FJsStr & R1str
                ' The column A total adds only columns whose number is divisible by 3 (C, F, ...),
                ' which are the third column of each block.
                Dim Fstr = "=SUMPRODUCT((MOD(COLUMN(" & RIrow & "),3)=0)*(" & RIrow & "))"
                .Range("A" & R1str).Formula = Fstr
                Dim Ri1 As String
                Ri1 = iHaRow + 2    ' 前期残高行（2行目）
                Dim Hd2 As String
                Hd2 = iHbRow
                For H1 As Integer = 2 To iLCol Step 3
                    Dim Fc1 As String, Fp1 As String, Ft1 As String
                    Fc1 = IntToAlphabet(H1)         ' 列番号をアルファベットに変換
                    Fp1 = IntToAlphabet(H1 + 1)
                    Ft1 = IntToAlphabet(H1 + 2)
                    Dim rngCstr As String = Fc1 & Ri1 & ":" & Fc1 & Hd2
                    Dim rngPstr As String = Fp1 & Ri1 & ":" & Fp1 & Hd2
                    Dim rngTstr As String = Ft1 & Ri1 & ":" & Ft1 & Hd2
                    ' Each block's count is the first blank row found in any of its three columns,
                    ' minus one. A first blank at position 4 gives 3.
                    Fstr = "=MIN(IFERROR(MATCH(0,INDEX(LEN(TRIM(" & rngCstr & ")),,),0)," & aHbSt & "),IFERROR(MATCH(0,INDEX(LEN(TRIM(" & rngPstr & ")),,),0)," & aHbSt _
                                        & "),IFERROR(MATCH(0,INDEX(LEN(TRIM(" & rngTstr & ")),,),0)," & aHbSt & "))-1"
                    .Cells(iHaRow + 1, H1).Formula = Fstr

                    Dim RixCstr, RixKstr As String
                    Dim HxKstr As String
                    HxKstr = Fc1 & R1str
                    RixCstr = Fc1 & iHaRow
                    RixKstr = Fp1 & iHaRow
                    ' The result is 1 only when the block's first column is non-blank and its
                    ' second holds a positive number.
                    Fstr = "=IF(TRIM(" & RixCstr & ")<>""""" & ",1,0)*IF(" & "ISNUMBER(" & RixKstr & ")" & ",IF(" & RixKstr & ">0,1,0),0)"
                    .Cells(iHaRow + 1, H1 + 1).Formula = Fstr

                    Dim Hi1 As String
                    Hi1 = Ft1 + ":" & Ft1
                    ' aHaSt is kept as a cell reference, so INDEX starts at the row stored in B6
                    ' or B7. A count of zero takes the single cell at Ri1 instead of a sum.
                    Fstr = "=IF(" & HxKstr & "=" & 0 & "," & Ft1 & Ri1 & "," & "SUM(INDEX(" & Hi1 & "," & aHaSt & "+2):INDEX(" & Hi1 & "," & aHaSt & "+" & HxKstr & "+1)))"
                    .Cells(iHaRow, H1 + 2).Formula = Fstr
                Next
            Next
            ' Recalculating makes the new formula results available before the sheet is used.
            .Calculate()
        End With

        iWsht.Dispose()

    End Sub

    ' ボタンをセットする
    Private Sub MakeButton1(iOpCode As Integer)

        ' The collection and the form are replaced on every call. Op code 1 labels Button1 for
        ' initialization confirmation, and any other code labels it for change confirmation.
        NewMButtonEventCollection = New Collection
        InstMenuNewM = New MenuOfMasterSheet1Form
        With InstMenuNewM
            Dim aButton As Control = .Controls("Button1")       ' 新マスターシート
            If iOpCode = 1 Then
                aButton.Text = "初期化確認"
            Else
                aButton.Text = "変更確認"
            End If
        End With

        ShowOrHideMenuForm()

    End Sub

    ' マスター変更
    Private Sub ReplaceMaster_Click()

        ' A master change skips the date dialog and the data check, and copies directly with op
        ' code 2.
        If MasterExistence = 0 Then Return

        StartSpeedup()
        CopyMaster(2)
        EndSpeedup()

    End Sub

End Class
