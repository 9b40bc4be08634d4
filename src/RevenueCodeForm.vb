''' <summary>
''' Dialog for choosing a revenue code through radio buttons in GroupBox2. Accept closes it with OK
''' only when one of the radio buttons whose name contains "AcctButton" is checked. Double-click
''' zoom works as in the report dialog.
''' </summary>
Friend Class RevenueCodeForm
    Private preZoom As Integer
    Friend Sub New()

        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.DoubleBuffered = True
        preZoom = 100

    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        HideFormWithoutFlicker(Me)
    End Sub

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' Cleared first, so a click with no code chosen leaves the result at None and the form
        ' stays open.
        Me.DialogResult = DialogResult.None
        For Each cntrl As Control In GroupBox2.Controls
            ' Checks both the type and the name, so other controls in the group are skipped and
            ' cannot satisfy the check.
            If TypeName(cntrl) = "RadioButton" And InStr(cntrl.Name, "AcctButton") <> 0 Then
                If CType(cntrl, RadioButton).Checked Then
                    Me.DialogResult = DialogResult.OK
                    HideFormWithoutFlicker(Me)
                    Exit For
                End If
            End If
        Next
    End Sub
    Private Sub RevenueCodeForm_DoubleClick(sender As Object, e As EventArgs) Handles Me.DoubleClick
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
            ' A relative factor, as in the report form: 70 to 100 gives about 1.43, which restores
            ' the original size.
            Dim cur As Single = newZoom / preZoom
            Dim ofSize As New SizeF(cur, cur)
            Me.SuspendLayout()
            ResetFontSize(Me, cur)
            preZoom = newZoom
            Me.Scale(ofSize)
            Me.ResumeLayout()
        End If

    End Sub
End Class
