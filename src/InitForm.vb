Imports NetOffice.ExcelApi

Friend Class InitForm
    Friend Sub New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' The defaults are the next fiscal year, slips from 1 and the cash and bank balances of
        ' the last ledger row (columns L and M) as the amounts carried forward.
        TextBox1.Text = DateAdd("yyyy", 1, FYearStDate).ToString("yyyy/MM/dd")
        TextBox2.Text = "1" : TextBox3.Text = "1" : TextBox4.Text = "1"
        Dim iWsht As Worksheet = MyBook.Sheets(WshtAccount)
        TextBox5.Text = CLng(iWsht.Cells(AcctSt + AcctCur - 1, 12).Value)
        TextBox6.Text = CLng(iWsht.Cells(AcctSt + AcctCur - 1, 13).Value)
        iWsht.Dispose()

    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' The dialog stays open on the first box that is not a date or a whole number. As in
        ' AccountForm, the button has no DialogResult of its own (under Mono a designer OK closes
        ' the dialog even when the handler resets it to None); OK is set here.
        If Not IsDate(TextBox1.Text) Then
            TextBox1.Focus()
            Return
        End If
        For Each aBox As TextBox In {TextBox2, TextBox3, TextBox4, TextBox5, TextBox6}
            If Not IsNumeric(aBox.Text) OrElse CDbl(aBox.Text) <> Fix(CDbl(aBox.Text)) Then
                aBox.Focus()
                Return
            End If
        Next
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
