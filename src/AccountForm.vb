''' <summary>
''' The entry form for revenue and expense rows (InstFormAcct). The instance is reused: it is
''' hidden, never disposed, when the dialog ends.
''' </summary>
Friend Class AccountForm
    Friend Sub New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.DoubleBuffered = True

    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        HideFormWithoutFlicker(Me)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' The button's DialogResult is applied before this handler runs. Resetting it to None
        ' keeps the dialog open until the input converts: GetFormData uses CDate and CLng, and
        ' with no cash button chosen the amount would silently go to the bank column.
        Me.DialogResult = DialogResult.None
        If Not CheckEntry(TextBox1, TextBox2, NumButton4, NumTextBox) Then Exit Sub
        If Not (CashButton1.Checked Or CashButton2.Checked Or CashButton3.Checked) Then
            MessageOut("現金・口座を選択してください。", MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Me.DialogResult = DialogResult.OK
        HideFormWithoutFlicker(Me)
    End Sub

    Private Sub NumButton_CheckedChanged(sender As Object, e As EventArgs) _
        Handles NumButton1.CheckedChanged, NumButton3.CheckedChanged, NumButton4.CheckedChanged
        SetSlipBox(NumButton1, NumButton3, NumButton4, NumTextBox)
    End Sub

    ''' <summary>
    ''' True when the date, the amount (a whole number) and a typed slip number convert.
    ''' Otherwise tells the user which one is wrong. Shared with BankForm.
    ''' </summary>
    Friend Shared Function CheckEntry(ByVal dateBox As TextBox, ByVal amountBox As TextBox,
                                      ByVal manualButton As RadioButton, ByVal numBox As TextBox) As Boolean
        Dim msg As String = ""
        If Not IsDate(dateBox.Text) Then
            msg = "日付を正しく入力してください。（例：2024/04/01）"
        ElseIf Not IsNumeric(amountBox.Text) Then
            msg = "金額を数字で入力してください。"
        ElseIf CDbl(amountBox.Text) <> Fix(CDbl(amountBox.Text)) Then
            msg = "金額を整数で入力してください。"
        ElseIf manualButton.Checked And Not IsNumeric(numBox.Text) Then
            msg = "伝票番号を数字で入力してください。"
        End If
        If msg = "" Then Return True
        MessageOut(msg, MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
        Return False
    End Function

    ''' <summary>
    ''' Keeps the slip number box in step with the slip choice: only "manual" lets it be typed,
    ''' "none" empties it, and "current" shows again the number in its caption ("現行 [n]"), so
    ''' that a number typed and then abandoned is not stored.
    ''' </summary>
    Friend Shared Sub SetSlipBox(ByVal noneButton As RadioButton, ByVal currentButton As RadioButton,
                                 ByVal manualButton As RadioButton, ByVal numBox As TextBox)
        numBox.Enabled = manualButton.Checked
        If noneButton.Checked Then
            numBox.Text = ""
        ElseIf currentButton.Checked Then
            numBox.Text = Split(Split(currentButton.Text, "[")(1), "]")(0)
        End If
    End Sub
End Class
