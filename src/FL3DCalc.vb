Imports System.IO

''' <summary>
''' 計算条件の設定: opened by 定常解析 (Mstat 0) and 非定常解析 (Mstat 1). Sets the conditions that the
''' solver form FlowTh3DCal4 reads, writes TmpFileOut, closes and opens FlowTh3DCal4, whose Load
''' runs the whole analysis.
''' </summary>
Public Class FL3DCalc
    Inherits System.Windows.Forms.Form

    Private Sub FL3DCalc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Nelem < 1 Or Npoint < 1 Then
            MsgBox("構造データが入力されていません！", MsgBoxStyle.OkOnly, "データエラー")
            Me.Close()
            Exit Sub
        End If
        Dim Fxx As String = ""
        '---DATファイル名を流用------
        If Fm <> "" Then
            FileName(Fm, Fxx)
            TextBox1.Text = Fxx & ".rep"
        End If
        Label2.Text = "解析種類：" & If(Mstat = 0, "定常解析", "非定常解析")
        GroupBox1.Enabled = (Mstat = 0)
        GroupBox2.Enabled = (Mstat > 0)
        ' Conditions set by an earlier run are shown again; the designer's values stand until then.
        If NKmax > 0 Then TextBox2.Text = NKmax
        If EpsCalc > 0 Then TextBox3.Text = EpsCalc
        If TimeMax > 0 Then TextBox4.Text = TimeMax
        If Ntime > 0 Then TextBox5.Text = Ntime
        If DtimeInit > 0 Then TextBox6.Text = DtimeInit
        If DvelMax > 0 Then TextBox7.Text = DvelMax
        If Cratio > 0 Then TextBox8.Text = Cratio
        RadioButton2.Checked = (KindFlow > 0)
        RadioButton1.Checked = Not RadioButton2.Checked
        CheckBox1.Checked = (KindWall = 0)
        CheckBox2.Checked = (Kconv > 0)
        ' Per-node initial temperatures (InitDataT > 0) replace the material ones.
        GroupBox4.Visible = (InitDataT = 0)
        For m = 1 To Nmat
            DataGridView1.Rows.Add(CStr(m), If(TempiF IsNot Nothing AndAlso UBound(TempiF) >= m, LTrim(Str(TempiF(m))), "20"))
        Next m
    End Sub

    ''' <summary>
    ''' True when the box holds a number above low (or equal to it when equal is allowed);
    ''' otherwise names the condition in an 入力エラー message and puts the focus on the box.
    ''' </summary>
    Private Function ValueOK(ByVal box As TextBox, ByVal name As String, ByVal low As Single, ByVal equal As Boolean) As Boolean
        If IsNumeric(box.Text) AndAlso (CSng(box.Text) > low Or (equal And CSng(box.Text) = low)) Then Return True
        MsgBox(name & "を" & LTrim(Str(low)) & If(equal, "以上の", "より大きい") & "数値で入力してください！", MsgBoxStyle.OkOnly, "入力エラー")
        box.Focus()
        Return False
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If TextBox1.Text = "" Then
            MsgBox("計算結果ファイルを指定してください！", MsgBoxStyle.OkOnly, "入力エラー")
            Exit Sub
        End If
        If Mstat = 0 Then
            If Not ValueOK(TextBox2, "最大繰り返し計算回数", 2, True) Then Exit Sub
            If Not ValueOK(TextBox3, "収束基準誤差率", 0, False) Then Exit Sub
        Else
            If Not ValueOK(TextBox4, "計算打切り時間", 0, False) Then Exit Sub
            If Not ValueOK(TextBox5, "出力時間メッシュ数", 1, True) Then Exit Sub
            If Not ValueOK(TextBox6, "計算時間間隔の初期値", 0, False) Then Exit Sub
            If Not ValueOK(TextBox7, "計算1回の速度変化許容値", 0, False) Then Exit Sub
        End If
        If Not ValueOK(TextBox8, "安定化τpの追加係数", 0, False) Then Exit Sub
        If InitDataT = 0 Then
            For m = 1 To Nmat
                If Not IsNumeric(DataGridView1.Rows(m - 1).Cells(1).Value) Then
                    MsgBox("材料" & Str(m) & "の初期温度を数値で入力してください！（-1：なし）", MsgBoxStyle.OkOnly, "入力エラー")
                    Exit Sub
                End If
            Next m
        End If
        Try
            Dim objWriter As New StreamWriter(TextBox1.Text)
            objWriter.Close()
        Catch
            MsgBox("計算結果ファイルが開けません！", MsgBoxStyle.OkOnly, "オープンエラー")
            Exit Sub
        End Try

        Fy = TextBox1.Text
        If Mstat = 0 Then
            NKmax = CInt(TextBox2.Text)
            EpsCalc = CSng(TextBox3.Text)
        Else
            TimeMax = CSng(TextBox4.Text)
            Ntime = CInt(TextBox5.Text)
            DtimeInit = CSng(TextBox6.Text)
            DvelMax = CSng(TextBox7.Text)
        End If
        KindFlow = If(RadioButton2.Checked, 1, 0)
        KindWall = If(CheckBox1.Checked, 0, 1)
        Kconv = If(CheckBox2.Checked, 1, 0)
        Cratio = CSng(TextBox8.Text)
        If InitDataT = 0 Then
            ReDim TempiF(Nmat)
            For m = 1 To Nmat
                TempiF(m) = CSng(DataGridView1.Rows(m - 1).Cells(1).Value)
            Next m
        End If
        TmpFileOut()

        ' FlowTh3DCal4's Load returns only when the solve is over, so this form goes first.
        Me.Close()
        Dim F1 As New FlowTh3DCal4
        F1.Show()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '---結果ファイルを指定する
        KfileOK = 0
        SaveFileDialog1.Filter = "計算結果ファイル(*.rep)|*.rep"
        If TextBox1.Text <> "" Then SaveFileDialog1.FileName = TextBox1.Text
        SaveFileDialog1.ShowDialog()
        If KfileOK > 0 Then TextBox1.Text = SaveFileDialog1.FileName
    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
