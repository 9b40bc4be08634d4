''' <summary>
''' The entry form for transfers between cash and bank (InstFormBank). AcctButton1 and 2 carry
''' the names of specials 1 and 2 (set by InitData). The instance is reused: it is hidden, never
''' disposed, when the dialog ends.
''' </summary>
Friend Class BankForm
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
        ' As in AccountForm, the dialog stays open until the input is complete. Without a chosen
        ' account SetParm would find no transfer code.
        If AccountForm.CheckEntry(TextBox1, TextBox2, NumButton4, NumTextBox) And
           (AcctButton1.Checked Or AcctButton2.Checked) Then
            Me.DialogResult = DialogResult.OK
            HideFormWithoutFlicker(Me)
        End If
    End Sub

    ' GetFormData stores the box's number for codes 1 and 2 without testing NumButton1, so
    ' "none" must empty the box.
    Private Sub NumButton_CheckedChanged(sender As Object, e As EventArgs) _
        Handles NumButton1.CheckedChanged, NumButton3.CheckedChanged, NumButton4.CheckedChanged
        AccountForm.SetSlipBox(NumButton1, NumButton3, NumButton4, NumTextBox)
    End Sub
End Class
