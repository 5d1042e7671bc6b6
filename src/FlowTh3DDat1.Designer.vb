<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FlowTh3DDat1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TextBox14 As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TextBox15 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.TextBox6 = New System.Windows.Forms.TextBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextBox5 = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.TextBox7 = New System.Windows.Forms.TextBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.TextBox9 = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.TextBox10 = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.TextBox11 = New System.Windows.Forms.TextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.TextBox12 = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.TextBox13 = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.TextBox8 = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.TextBox14 = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.TextBox15 = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(176, 16)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "データを入力してください。"
        Me.Label2.Location = New System.Drawing.Point(24, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 16)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "タイトル"
        Me.Label4.Location = New System.Drawing.Point(24, 67)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(48, 16)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "節点数"
        Me.Label5.Location = New System.Drawing.Point(190, 67)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 16)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "要素数"
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(24, 94)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(129, 12)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "速度・圧力固定の節点数"
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(24, 150)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(99, 24)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "温度固定の節点数" & vbCrLf & "（非等温の場合）"
        Me.TextBox1.Location = New System.Drawing.Point(80, 32)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(360, 19)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.Text = "TextBox1"
        Me.TextBox2.Location = New System.Drawing.Point(72, 64)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(64, 19)
        Me.TextBox2.TabIndex = 1
        Me.TextBox2.Text = "TextBox2"
        Me.TextBox3.Location = New System.Drawing.Point(239, 61)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(64, 19)
        Me.TextBox3.TabIndex = 2
        Me.TextBox3.Text = "TextBox3"
        Me.TextBox4.Location = New System.Drawing.Point(184, 92)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(64, 19)
        Me.TextBox4.TabIndex = 3
        Me.TextBox4.Text = "TextBox4"
        Me.TextBox6.Location = New System.Drawing.Point(134, 147)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(64, 19)
        Me.TextBox6.TabIndex = 5
        Me.TextBox6.Text = "TextBox6"
        Me.Button1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Button1.Location = New System.Drawing.Point(90, 363)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(80, 24)
        Me.Button1.TabIndex = 9
        Me.Button1.Text = "設定"
        Me.Button1.UseVisualStyleBackColor = False
        Me.Button2.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Button2.Location = New System.Drawing.Point(224, 363)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(80, 24)
        Me.Button2.TabIndex = 10
        Me.Button2.Text = "中止"
        Me.Button2.UseVisualStyleBackColor = False
        Me.Button3.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Button3.Location = New System.Drawing.Point(360, 363)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(80, 24)
        Me.Button3.TabIndex = 11
        Me.Button3.Text = "すべて確定"
        Me.Button3.UseVisualStyleBackColor = False
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(272, 109)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(316, 24)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "非定常解析の流出入口は、速度でなく圧力固定にしてください。" & vbCrLf & "壁面は速度・圧力を固定しなくても、計算時に自動設定できます。"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(24, 121)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(127, 12)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "速度・圧力固定の面の数"
        Me.TextBox5.Location = New System.Drawing.Point(184, 118)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(64, 19)
        Me.TextBox5.TabIndex = 4
        Me.TextBox5.Text = "TextBox5"
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(257, 150)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(97, 12)
        Me.Label21.TabIndex = 21
        Me.Label21.Text = "温度固定の面の数"
        Me.TextBox7.Location = New System.Drawing.Point(360, 147)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Size = New System.Drawing.Size(64, 19)
        Me.TextBox7.TabIndex = 6
        Me.TextBox7.Text = "TextBox7"
        Me.Label23.Location = New System.Drawing.Point(24, 286)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(160, 16)
        Me.Label23.TabIndex = 25
        Me.Label23.Text = "物体力の有無（0:なし、1:有り）"
        Me.TextBox9.Location = New System.Drawing.Point(184, 283)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(56, 19)
        Me.TextBox9.TabIndex = 8
        Me.TextBox9.Text = "TextBox9"
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(24, 327)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(214, 12)
        Me.Label14.TabIndex = 34
        Me.Label14.Text = "速度・圧力の初期値の有無（0:なし、1:有り）"
        Me.TextBox10.Location = New System.Drawing.Point(244, 323)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Size = New System.Drawing.Size(56, 19)
        Me.TextBox10.TabIndex = 35
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(336, 326)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(184, 12)
        Me.Label18.TabIndex = 36
        Me.Label18.Text = "温度の初期値の有無（0:なし、1:有り）"
        Me.TextBox11.Location = New System.Drawing.Point(526, 323)
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Size = New System.Drawing.Size(56, 19)
        Me.TextBox11.TabIndex = 37
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(24, 191)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(109, 24)
        Me.Label20.TabIndex = 38
        Me.Label20.Text = "熱流束境界の面の数" & vbCrLf & "（壁外郭面）"
        Me.TextBox12.Location = New System.Drawing.Point(142, 188)
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Size = New System.Drawing.Size(64, 19)
        Me.TextBox12.TabIndex = 39
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(354, 65)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(69, 12)
        Me.Label22.TabIndex = 42
        Me.Label22.Text = "材料データ数"
        Me.TextBox13.Location = New System.Drawing.Point(429, 62)
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Size = New System.Drawing.Size(50, 19)
        Me.TextBox13.TabIndex = 43
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(257, 188)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(109, 24)
        Me.Label8.TabIndex = 44
        Me.Label8.Text = "熱伝達境界の面の数" & vbCrLf & "（壁外郭面）"
        Me.TextBox8.Location = New System.Drawing.Point(372, 185)
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Size = New System.Drawing.Size(64, 19)
        Me.TextBox8.TabIndex = 45
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(24, 234)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(109, 24)
        Me.Label9.TabIndex = 46
        Me.Label9.Text = "熱放射境界の面の数" & vbCrLf & "（壁外郭面）"
        Me.TextBox14.Location = New System.Drawing.Point(142, 230)
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Size = New System.Drawing.Size(64, 19)
        Me.TextBox14.TabIndex = 47
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(258, 231)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(99, 24)
        Me.Label11.TabIndex = 48
        Me.Label11.Text = "内部加熱の要素数" & vbCrLf & "（壁内部）"
        Me.TextBox15.Location = New System.Drawing.Point(363, 229)
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Size = New System.Drawing.Size(64, 19)
        Me.TextBox15.TabIndex = 49
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ClientSize = New System.Drawing.Size(606, 405)
        Me.Controls.Add(Me.TextBox15)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.TextBox14)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TextBox8)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TextBox13)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.TextBox12)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.TextBox11)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.TextBox10)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.TextBox9)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.TextBox7)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.TextBox5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TextBox6)
        Me.Controls.Add(Me.TextBox4)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "FL3DDat1"
        Me.Text = "FlowTh3DDat1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
