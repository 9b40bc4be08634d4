<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportForm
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.ReportBox2 = New System.Windows.Forms.CheckBox()
        Me.ReportBox5 = New System.Windows.Forms.CheckBox()
        Me.ReportBox4 = New System.Windows.Forms.CheckBox()
        Me.ReportBox3 = New System.Windows.Forms.CheckBox()
        Me.ReportBox1 = New System.Windows.Forms.CheckBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ComboBox1)
        Me.GroupBox1.Controls.Add(Me.ReportBox2)
        Me.GroupBox1.Controls.Add(Me.ReportBox5)
        Me.GroupBox1.Controls.Add(Me.ReportBox4)
        Me.GroupBox1.Controls.Add(Me.ReportBox3)
        Me.GroupBox1.Controls.Add(Me.ReportBox1)
        Me.GroupBox1.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(10, 12)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(384, 234)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "報告書選択"
        '
        'ComboBox1
        '
        Me.ComboBox1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.Font = New System.Drawing.Font("Yu Gothic UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(268, 33)
        Me.ComboBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(79, 28)
        Me.ComboBox1.TabIndex = 5
        '
        'ReportBox2
        '
        Me.ReportBox2.AutoSize = True
        Me.ReportBox2.Location = New System.Drawing.Point(27, 72)
        Me.ReportBox2.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportBox2.Name = "ReportBox2"
        Me.ReportBox2.Size = New System.Drawing.Size(109, 25)
        Me.ReportBox2.TabIndex = 4
        Me.ReportBox2.Text = "決算報告書"
        Me.ReportBox2.UseVisualStyleBackColor = True
        '
        'ReportBox5
        '
        Me.ReportBox5.Font = New System.Drawing.Font("Yu Gothic UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ReportBox5.Location = New System.Drawing.Point(27, 186)
        Me.ReportBox5.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportBox5.Name = "ReportBox5"
        Me.ReportBox5.Size = New System.Drawing.Size(340, 24)
        Me.ReportBox5.TabIndex = 3
        Me.ReportBox5.Text = "会計報告書［支出出納帳］"
        Me.ReportBox5.UseVisualStyleBackColor = True
        '
        'ReportBox4
        '
        Me.ReportBox4.Font = New System.Drawing.Font("Yu Gothic UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ReportBox4.Location = New System.Drawing.Point(27, 148)
        Me.ReportBox4.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportBox4.Name = "ReportBox4"
        Me.ReportBox4.Size = New System.Drawing.Size(340, 24)
        Me.ReportBox4.TabIndex = 2
        Me.ReportBox4.Text = "会計報告書［収入出納帳］"
        Me.ReportBox4.UseVisualStyleBackColor = True
        '
        'ReportBox3
        '
        Me.ReportBox3.Font = New System.Drawing.Font("Yu Gothic UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ReportBox3.Location = New System.Drawing.Point(27, 110)
        Me.ReportBox3.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportBox3.Name = "ReportBox3"
        Me.ReportBox3.Size = New System.Drawing.Size(340, 24)
        Me.ReportBox3.TabIndex = 1
        Me.ReportBox3.Text = "会計報告書［表紙＆現金出納帳 & 口座出納帳］"
        Me.ReportBox3.UseVisualStyleBackColor = True
        '
        'ReportBox1
        '
        Me.ReportBox1.Font = New System.Drawing.Font("Yu Gothic UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ReportBox1.Location = New System.Drawing.Point(27, 34)
        Me.ReportBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportBox1.Name = "ReportBox1"
        Me.ReportBox1.Size = New System.Drawing.Size(340, 24)
        Me.ReportBox1.TabIndex = 0
        Me.ReportBox1.Text = "月別収支報告書　　　出力月："
        Me.ReportBox1.UseVisualStyleBackColor = True
        '
        'Accept
        '
        Me.Accept.BackColor = System.Drawing.Color.PapayaWhip
        Me.Accept.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Accept.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Accept.Font = New System.Drawing.Font("Yu Gothic UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Accept.Location = New System.Drawing.Point(198, 263)
        Me.Accept.Margin = New System.Windows.Forms.Padding(0)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(86, 31)
        Me.Accept.TabIndex = 1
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
        Me.Cancel.Location = New System.Drawing.Point(308, 263)
        Me.Cancel.Margin = New System.Windows.Forms.Padding(0)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(86, 31)
        Me.Cancel.TabIndex = 2
        Me.Cancel.TabStop = False
        Me.Cancel.Text = "キャンセル"
        Me.Cancel.UseVisualStyleBackColor = False
        '
        'ReportForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Ivory
        Me.ClientSize = New System.Drawing.Size(406, 311)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ReportForm"
        Me.ShowIcon = False
        Me.Text = "各種報告書作成"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ReportBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents ReportBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents ReportBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents ReportBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents ReportBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
End Class
