' Report-selection dialog where the user ticks one or more of five report checkboxes and picks a
' month from a combo box. The constructor reads the month labels from the monthly report sheet and
' preselects the month reached in the current fiscal year, using the period end date on the
' account sheet. Accept closes the dialog with OK only when a report is ticked. Double-clicking
' the form cycles its zoom, and the combo box draws its items centred.
Imports NetOffice.ExcelApi

Friend Class ReportForm
    Private preZoom As Integer
    Friend Sub New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        preZoom = 100

        'チェックボックスを初期化
        ReportBox1.Checked = False
        ReportBox2.Checked = False
        ReportBox3.Checked = False
        ReportBox4.Checked = False
        ReportBox5.Checked = False

        'コンボボックスのラベル数と各シートのセル数に合わせる
        Dim WshtRep As Worksheet = MyBook.Sheets(RepMonthlyAct)
        ' Row 5, columns 5 to 16, holds twelve month labels, so a combo index equals the month
        ' offset from the start of the fiscal year.
        For indx As Integer = 5 To 16 Step 1
            ComboBox1.Items.Add(CStr(WshtRep.Cells(5, indx).Value))
        Next
        WshtRep.Dispose()
        WshtRep = Nothing
        '会計年度内月数
        With CType(MyBook.Sheets(WshtAccount), Worksheet)
            Dim mthindx As Integer
            Dim nw As Date = Date.Now
            ' Only when today lies between the fiscal year start and the end date in B3 is the
            ' current month preselected; otherwise the first label is chosen.
            If nw >= FYearStDate And nw <= CDate(.Range("B3").Value) Then
                '会計年度開始月からの経過月数
                mthindx = nw.Month - FYearStDate.Month
                ' Wraps across the calendar year: with an April start and today in February, 2 - 4
                ' = -2, plus 12 gives 10, the eleventh label.
                If mthindx < 0 Then mthindx += 12
            Else
                mthindx = 0
            End If
            ComboBox1.SelectedIndex = mthindx
            .Dispose()
        End With
    End Sub
    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        HideFormWithoutFlicker(Me)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' With nothing ticked the click is ignored and the form stays open.
        If ReportBox1.Checked Or ReportBox2.Checked Or ReportBox3.Checked Or ReportBox4.Checked Or ReportBox5.Checked Then
            Me.DialogResult = DialogResult.OK
            HideFormWithoutFlicker(Me)
        End If
    End Sub

    Private Sub ReportForm_DoubleClick(sender As Object, e As EventArgs) Handles MyBase.DoubleClick
        If Me.WindowState <> FormWindowState.Minimized Then
            Dim newZoom As Integer
            Select Case preZoom
                Case 100
                    newZoom = 85
                Case 85
                    newZoom = 70
                Case 70
                    newZoom = 100
            End Select
            ' The factor is relative to the current zoom, so each step takes the cumulative scale
            ' to newZoom percent: 85 to 70 gives about 0.82, and 70 to 100 gives about 1.43.
            Dim cur As Single = newZoom / preZoom
            Dim ofSize As New SizeF(cur, cur)
            Me.SuspendLayout()
            ResetFontSize(Me, cur)
            preZoom = newZoom
            Me.Scale(ofSize)
            Me.ResumeLayout()
        End If
    End Sub

    Private Sub ComboBox1_DrawItem(sender As Object, e As DrawItemEventArgs) Handles ComboBox1.DrawItem
        If (e.Index >= 0) Then

            '背景を描画する
            e.DrawBackground()

            Dim s As String = ComboBox1.Items(e.Index).ToString()
            Dim mz As SizeF = e.Graphics.MeasureString(s, e.Font)
            ' Centres the text in the item box: a box 100 wide with text 40 wide starts 30 in from
            ' the left.
            Dim px As Single = e.Bounds.Left + (e.Bounds.Width - mz.Width) / 2
            Dim py As Single = e.Bounds.Top + (e.Bounds.Height - mz.Height) / 2

            e.Graphics.DrawString(s, e.Font, Brushes.Black, px, py, StringFormat.GenericDefault)

            'フォーカスを示す四角を描画する
            e.DrawFocusRectangle()
        End If
    End Sub
End Class
