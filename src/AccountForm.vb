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
        ' As in RevenueCodeForm, the dialog stays open until the input is complete: GetFormData
        ' uses CDate and CLng, and with no cash button chosen the amount would silently go to the
        ' bank column. The button has no DialogResult of its own (under Mono a designer OK closes
        ' the dialog even when the handler resets it to None); OK is set here.
        If CheckEntry(TextBox1, TextBox2, NumButton4, NumTextBox) And
           (CashButton1.Checked Or CashButton2.Checked Or CashButton3.Checked) Then
            Me.DialogResult = DialogResult.OK
            HideFormWithoutFlicker(Me)
        End If
    End Sub

    Private Sub NumButton_CheckedChanged(sender As Object, e As EventArgs) _
        Handles NumButton1.CheckedChanged, NumButton3.CheckedChanged, NumButton4.CheckedChanged
        SetSlipBox(NumButton1, NumButton3, NumButton4, NumTextBox)
    End Sub

    ''' <summary>
    ''' True when the date, the amount (a whole number) and a typed slip number convert.
    ''' Otherwise the first wrong box gets the focus with its text selected. Shared with BankForm.
    ''' </summary>
    Friend Shared Function CheckEntry(ByVal dateBox As TextBox, ByVal amountBox As TextBox,
                                      ByVal manualButton As RadioButton, ByVal numBox As TextBox) As Boolean
        Dim wrongBox As TextBox = Nothing
        If Not IsDate(dateBox.Text) Then
            wrongBox = dateBox
        ElseIf Not IsNumeric(amountBox.Text) OrElse CDbl(amountBox.Text) <> Fix(CDbl(amountBox.Text)) Then
            wrongBox = amountBox
        ElseIf manualButton.Checked And Not IsNumeric(numBox.Text) Then
            wrongBox = numBox
        End If
        If wrongBox Is Nothing Then Return True
        wrongBox.Focus()
        wrongBox.SelectAll()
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
