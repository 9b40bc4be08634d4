<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AccountForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CashButton1 = New System.Windows.Forms.RadioButton()
        Me.CashButton2 = New System.Windows.Forms.RadioButton()
        Me.CashButton3 = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.NumButton1 = New System.Windows.Forms.RadioButton()
        Me.NumButton2 = New System.Windows.Forms.RadioButton()
        Me.NumButton3 = New System.Windows.Forms.RadioButton()
        Me.NumButton4 = New System.Windows.Forms.RadioButton()
        Me.NumTextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(14, 15)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(70, 28)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "日付"
        '
        'TextBox1
        '
        Me.TextBox1.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(90, 12)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(150, 29)
        Me.TextBox1.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 51)
        Me.Label2.Margin = New System.Windows.Forms.Padding(0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(70, 28)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "金額"
        '
        'TextBox2
        '
        Me.TextBox2.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(90, 48)
        Me.TextBox2.Margin = New System.Windows.Forms.Padding(0)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(150, 29)
        Me.TextBox2.TabIndex = 3
        Me.TextBox2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CashButton1)
        Me.GroupBox1.Controls.Add(Me.CashButton2)
        Me.GroupBox1.Controls.Add(Me.CashButton3)
        Me.GroupBox1.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(10, 88)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(420, 64)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "現金・口座"
        '
        'CashButton1
        '
        Me.CashButton1.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CashButton1.Location = New System.Drawing.Point(16, 26)
        Me.CashButton1.Margin = New System.Windows.Forms.Padding(0)
        Me.CashButton1.Name = "CashButton1"
        Me.CashButton1.Size = New System.Drawing.Size(90, 28)
        Me.CashButton1.TabIndex = 5
        Me.CashButton1.TabStop = True
        Me.CashButton1.Text = "現金"
        Me.CashButton1.UseVisualStyleBackColor = False
        '
        'CashButton2
        '
        Me.CashButton2.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CashButton2.Location = New System.Drawing.Point(110, 26)
        Me.CashButton2.Margin = New System.Windows.Forms.Padding(0)
        Me.CashButton2.Name = "CashButton2"
        Me.CashButton2.Size = New System.Drawing.Size(90, 28)
        Me.CashButton2.TabIndex = 6
        Me.CashButton2.TabStop = True
        Me.CashButton2.Text = "口座"
        Me.CashButton2.UseVisualStyleBackColor = False
        '
        'CashButton3
        '
        Me.CashButton3.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CashButton3.Location = New System.Drawing.Point(204, 26)
        Me.CashButton3.Margin = New System.Windows.Forms.Padding(0)
        Me.CashButton3.Name = "CashButton3"
        Me.CashButton3.Size = New System.Drawing.Size(200, 28)
        Me.CashButton3.TabIndex = 7
        Me.CashButton3.TabStop = True
        Me.CashButton3.Text = ""
        Me.CashButton3.UseVisualStyleBackColor = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.NumButton1)
        Me.GroupBox2.Controls.Add(Me.NumButton2)
        Me.GroupBox2.Controls.Add(Me.NumButton3)
        Me.GroupBox2.Controls.Add(Me.NumButton4)
        Me.GroupBox2.Controls.Add(Me.NumTextBox)
        Me.GroupBox2.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(10, 160)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(420, 98)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "伝票番号"
        '
        'NumButton1
        '
        Me.NumButton1.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.NumButton1.Location = New System.Drawing.Point(16, 26)
        Me.NumButton1.Margin = New System.Windows.Forms.Padding(0)
        Me.NumButton1.Name = "NumButton1"
        Me.NumButton1.Size = New System.Drawing.Size(80, 28)
        Me.NumButton1.TabIndex = 9
        Me.NumButton1.TabStop = True
        Me.NumButton1.Text = "なし"
        Me.NumButton1.UseVisualStyleBackColor = False
        '
        'NumButton2
        '
        Me.NumButton2.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.NumButton2.Location = New System.Drawing.Point(100, 26)
        Me.NumButton2.Margin = New System.Windows.Forms.Padding(0)
        Me.NumButton2.Name = "NumButton2"
        Me.NumButton2.Size = New System.Drawing.Size(150, 28)
        Me.NumButton2.TabIndex = 10
        Me.NumButton2.TabStop = True
        Me.NumButton2.Text = "新規"
        Me.NumButton2.UseVisualStyleBackColor = False
        '
        'NumButton3
        '
        Me.NumButton3.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.NumButton3.Location = New System.Drawing.Point(254, 26)
        Me.NumButton3.Margin = New System.Windows.Forms.Padding(0)
        Me.NumButton3.Name = "NumButton3"
        Me.NumButton3.Size = New System.Drawing.Size(150, 28)
        Me.NumButton3.TabIndex = 11
        Me.NumButton3.TabStop = True
        Me.NumButton3.Text = "現行"
        Me.NumButton3.UseVisualStyleBackColor = False
        '
        'NumButton4
        '
        Me.NumButton4.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.NumButton4.Location = New System.Drawing.Point(16, 60)
        Me.NumButton4.Margin = New System.Windows.Forms.Padding(0)
        Me.NumButton4.Name = "NumButton4"
        Me.NumButton4.Size = New System.Drawing.Size(80, 28)
        Me.NumButton4.TabIndex = 12
        Me.NumButton4.TabStop = True
        Me.NumButton4.Text = "手入力"
        Me.NumButton4.UseVisualStyleBackColor = False
        '
        'NumTextBox
        '
        Me.NumTextBox.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.NumTextBox.Location = New System.Drawing.Point(100, 58)
        Me.NumTextBox.Margin = New System.Windows.Forms.Padding(0)
        Me.NumTextBox.Name = "NumTextBox"
        Me.NumTextBox.Size = New System.Drawing.Size(120, 29)
        Me.NumTextBox.TabIndex = 13
        Me.NumTextBox.Enabled = False
        Me.NumTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(14, 275)
        Me.Label3.Margin = New System.Windows.Forms.Padding(0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 28)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "摘要"
        '
        'TextBox3
        '
        Me.TextBox3.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox3.Location = New System.Drawing.Point(90, 272)
        Me.TextBox3.Margin = New System.Windows.Forms.Padding(0)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(340, 29)
        Me.TextBox3.TabIndex = 15
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(14, 311)
        Me.Label4.Margin = New System.Windows.Forms.Padding(0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(70, 28)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "備考"
        '
        'TextBox4
        '
        Me.TextBox4.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox4.Location = New System.Drawing.Point(90, 308)
        Me.TextBox4.Margin = New System.Windows.Forms.Padding(0)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(340, 29)
        Me.TextBox4.TabIndex = 17
        '
        'Accept
        '
        Me.Accept.BackColor = System.Drawing.Color.PapayaWhip
        Me.Accept.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Accept.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Accept.Location = New System.Drawing.Point(200, 356)
        Me.Accept.Margin = New System.Windows.Forms.Padding(0)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(110, 34)
        Me.Accept.TabIndex = 18
        Me.Accept.TabStop = False
        Me.Accept.Text = "OK"
        Me.Accept.UseVisualStyleBackColor = False
        '
        'Cancel
        '
        Me.Cancel.BackColor = System.Drawing.Color.PapayaWhip
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cancel.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Cancel.Location = New System.Drawing.Point(320, 356)
        Me.Cancel.Margin = New System.Windows.Forms.Padding(0)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(110, 34)
        Me.Cancel.TabIndex = 19
        Me.Cancel.TabStop = False
        Me.Cancel.Text = "キャンセル"
        Me.Cancel.UseVisualStyleBackColor = False
        '
        'AccountForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Ivory
        Me.ClientSize = New System.Drawing.Size(440, 405)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.TextBox4)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AccountForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "収入・支出データ"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CashButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents CashButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents CashButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents NumButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents NumButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents NumButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents NumButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents NumTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
