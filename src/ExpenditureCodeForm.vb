''' <summary>
''' Lets the user pick an account radio button, and the caller reads the choice through
''' DialogResult. A double-click cycles the form's zoom through 100, 85 and 70 percent, and preZoom
''' remembers the current step.
''' </summary>
Friend Class ExpenditureCodeForm
    Private preZoom As Integer

    Friend Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.DoubleBuffered = True
        Me.preZoom = 100
    End Sub
    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        SharedFormArrangementClass.HideFormWithoutFlicker(Me)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        Dim AcctButton As Control
        ' DialogResult starts at None so the form stays open unless a checked radio button whose
        ' name contains AcctButton is found.
        Me.DialogResult = DialogResult.None
        For Each AcctButton In GroupBox2.Controls
            If TypeName(AcctButton) = "RadioButton" And InStr(AcctButton.Name, "AcctButton") Then
                If DirectCast(AcctButton, RadioButton).Checked Then
                    Me.DialogResult = DialogResult.OK
                    SharedFormArrangementClass.HideFormWithoutFlicker(Me)
                    Exit Sub
                End If
            End If
        Next
    End Sub

    Private Sub ExpenditureCodeForm_DoubleClick(sender As Object, e As EventArgs) Handles Me.DoubleClick
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        Dim newZoom As Integer
        Select Case Me.preZoom
            Case 100
                newZoom = 85
            Case 85
                newZoom = 70
            Case 70
                newZoom = 100
        End Select
        ' Scale works relative to the current size, so the ratio is the new zoom over the old one.
        ' Going from 100 to 85 gives 0.85, and going from 70 back to 100 gives about 1.43, which
        ' restores the original size.
        Dim scRate As Single = newZoom / Me.preZoom
        Dim newSize as New SizeF(scRate, scRate)
        Me.SuspendLayout()
        SharedCommonClass.ResetFontSize(Me, scRate)
        Me.preZoom = newZoom
        Me.Scale(newSize)
        Me.ResumeLayout()
    End Sub
End Class
