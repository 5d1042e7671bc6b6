' Reads a result file named by Fy, keeps one value per node in Tfp and shows that value's range on
' the form so the user can set the display limits before the plot form opens. CfileInputU finds
' the analysis-kind line, then, for each time block and each flow region, skips to the
' velocity/pressure header and hands the StreamReader to VarDataU, which reads that region's node
' rows. The running min and max stay in z1/z2 across every block, so the range covers all times
' read, while Tfp keeps only the last block's values. Load sizes Tfp before the read, and Button1
' stores the display settings before calling Elem3DPrep and opening FlowTh3DPos3.
Imports System.IO
Public Class FlowTh3DPos2

    Private Sub CfileInputU(ByVal fxx As String, ByRef z1 As Single, ByRef z2 As Single)
        '上位計算機の節点データ処理
        Dim fd, n, k1, k2, i1 As Integer
        Dim cc As String
        Dim nblock As Single

        Using fp As New StreamReader(fxx)

        '計算種類、次元数、計算パラメータ
        Dim x00() As String
        Do
            cc = fp.ReadLine
            x00 = Split(cc, ",")
        Loop Until x00(0) = "解析種類（0:定常、1:非定常）" Or cc Is Nothing
        Mstat = CInt(x00(1))
        If (Mstat > 0) Then
            cc = fp.ReadLine
            x00 = Split(cc, ",")
            TimeMax = CSng(x00(1))
            Ntime = CInt(x00(3))
        End If
        ' A steady run has one block. An unsteady run reads blocks 0..Ntime when Kvalue < 3, and
        ' 1..Ntime otherwise. For example, Ntime = 5 and Kvalue = 2 give nblock = 6.
        If (Mstat = 0) Then
            k1 = 1
            k2 = 1
        Else
            If (Kvalue < 3) Then
                k1 = 0
            Else
                k1 = 1
            End If
            k2 = Ntime
        End If
        ' i1 is passed ByRef, so VarDataU seeds z1/z2 from the first node it reads and then sets
        ' i1 to 1. Later blocks only widen that range.
        i1 = 0
        nblock = k2 - k1 + 1
        For n = k1 To k2
            For fd = 1 To MFlow
                Do
                    cc = fp.ReadLine
                Loop Until cc = "＊＊ 速度・圧力の出力 ＊＊" Or cc Is Nothing
                ' The line just after the header is discarded; data rows start on the next line.
                cc = fp.ReadLine
                Call VarDataU(i1, fd, z1, z2, fp)
            Next fd
            'プログレスバーへの出力
            ProgressBar1.Value = CInt(100 * (n + 1.0 - k1) / nblock)
            Application.DoEvents()
        Next n
        End Using
    End Sub

    Private Sub VarDataU(ByRef ic As Integer, ByVal kfb As Integer, ByRef z1 As Single, ByRef z2 As Single, ByVal sr As StreamReader)
        Dim i0, np As Integer
        Dim u1, u2, u3 As Single
        Dim nc As String
        Dim x00() As String

        ' Exactly NpointF(kfb) rows are read. Column 0 is the node index into Tfp, so it must lie
        ' within the bound set by ReDim in Load.
        For i0 = 1 To NpointF(kfb)
            nc = sr.ReadLine()
            x00 = Split(nc, ",")
            np = CInt(x00(0))
            ' When Kvalue = 1, column 4 is used. Otherwise the value is the magnitude of columns
            ' 1–3, so 3, 4, 0 gives 5.
            If (Kvalue = 1) Then
                Tfp(np) = CSng(x00(4))
            Else
                u1 = CSng(x00(1))
                u2 = CSng(x00(2))
                u3 = CSng(x00(3))
                Tfp(np) = CSng(Math.Sqrt(u1 * u1 + u2 * u2 + u3 * u3))
            End If
            If (ic = 0) Then
                z1 = Tfp(np)
                z2 = z1
                ic = 1
            Else
                If (Tfp(np) < z1) Then
                    z1 = Tfp(np)
                Else
                    If (Tfp(np) > z2) Then
                        z2 = Tfp(np)
                    End If
                End If
            End If
        Next i0
    End Sub


    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        If Not IsNumeric(TextBox1.Text) Or Not IsNumeric(TextBox2.Text) Or Not IsNumeric(TextBox3.Text) Then
            MsgBox("表示変数MIN・MAXと表示分割数を数値で入力してください！", MsgBoxStyle.OkOnly, "入力エラー")
            Exit Sub
        End If
        VdispMin = CSng(TextBox1.Text)
        VdispMax = CSng(TextBox2.Text)
        NDisp = CInt(TextBox3.Text)

        If (CheckBox1.Checked = True) Then
            Kcolorfill = 1
        Else
            Kcolorfill = 0
        End If

        ' A division count above 20 becomes 256 and forces colour fill, whatever CheckBox1 says.
        If (NDisp > 20) Then
            NDisp = 256
            Kcolorfill = 1
        End If


        If (Mstat > 0) Then
            Ktime = CInt(Val(TextBox4.Text))
            '入力データチェック
            If (Ktime > Ntime) Then
                MsgBox("指定の計算メッシュ番号がオーバーです！", MsgBoxStyle.OkOnly, "入力エラー")
                Exit Sub
            End If
            ' Block 0 is read only when Kvalue < 3, which is why 0 is rejected for larger Kvalue.
            If (Ktime = 0 And Kvalue > 2) Then
                MsgBox("計算メッシュ番号0は指定できません！", MsgBoxStyle.OkOnly, "入力エラー")
                Exit Sub
            End If
        End If


        If (CheckBox2.Checked = True) Then
            KcontourPoint = 1
        Else
            KcontourPoint = 0
        End If

        '等高線図の表示     
        Elem3DPrep()
        Dim ff2 As New FlowTh3DPos3
        ff2.Show()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Me.Close()

    End Sub
    Private Sub FlowTh3DPos2_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Dim cc, cc2 As String
        Dim tt As Single
        If (Mstat > 0 And KindPost = 1) Then
            '経過時間の表示
            cc = "出力時間メッシュ数は" + Str(Ntime)
            cc2 = "計算打切り時間は" + Str(TimeMax)
            Label10.Text = cc + "      " + cc2

            ' This runs on every activation. A Ktime of 0 or above Ntime falls back to Ntime, and
            ' the shown time is TimeMax*Ktime/Ntime, so TimeMax 10, Ntime 5 and Ktime 2 give 4.
            If (Ktime = 0 Or Ktime > Ntime) Then
                Ktime = Ntime
            End If
            TextBox4.Text = LTrim(Str(Ktime))
            tt = TimeMax * Ktime / Ntime
            Label12.Text = "左記指定時の時間は" + Str(tt)

        End If

    End Sub

    Private Sub FlowTh3DPos2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim zMin, zMax As Single
        VdispMin = 0.0!
        VdispMax = 0.0!
        NDisp = 0

        ' NDisp was just zeroed, so the default division count is always 10 here.
        If (NDisp = 0) Then
            NDisp = 10
        End If

        TextBox3.Text = CStr(NDisp)

        Dim cc As String
        Label3.Text = "変数値メッシュを設定してください。"
        Kcolorfill = 1
        KcontourPoint = 1
        CheckBox1.Checked = True
        If (KindPost = 1) Then
            CheckBox2.Checked = True
        Else
            CheckBox2.Visible = False
            CheckBox2.Enabled = False
        End If

        cc = "［対象変数］"
        Select Case Kvalue
            Case 1
                cc = cc + "圧力"
            Case 2
                cc = cc + "全速"
        End Select

        Label2.Text = cc
        Label4.Text = ""

        If (Mstat = 0) Then
            Label10.Visible = False
            Label11.Visible = False
            Label12.Visible = False
            TextBox4.Visible = False
            TextBox4.Enabled = False
        Else
            Label10.Text = ""
            Label12.Text = ""
            TextBox4.Visible = True
            TextBox4.Enabled = True
        End If

        ' The form is shown before the read so the progress bar is visible while the file loads.
        Me.Show()
        ReDim Tfp(Npoint)

        '節点データの入力
        ' A file that ends before a block that is looked for throws in the reads after the search.
        Try
            Call CfileInputU(Fy, zMin, zMax)
        Catch
            MsgBox("解析結果ファイルではありません！", MsgBoxStyle.OkOnly, "データエラー")
            Me.Close()
            Return
        End Try
        ' Both limits were zeroed at the start of Load, so the file's min and max become the
        ' initial display range.
        If (VdispMin = 0 And VdispMax = 0) Then
            VdispMin = zMin
            VdispMax = zMax
        End If
        TextBox1.Text = CStr(VdispMin)
        TextBox2.Text = CStr(VdispMax)

        Label4.Text = "   最小値" + Str(zMin) + "      最大値" + Str(zMax)

    End Sub

    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress

        Dim kk As Integer
        Dim cc = ""
        Dim tt As Single


        Dim keyPress As Char = e.KeyChar

        If keyPress = ChrW(Keys.Enter) Then ' Enterキーを押された時
            kk = 0
            ' Enter only checks the upper bound and updates the time label. The zero check is left
            ' to Button1.
            Ktime = CInt(Val(TextBox4.Text))
            If (Ktime > Ntime) Then
                cc = "指定の計算メッシュ番号がオーバーです！"
                kk = 1
            Else
                tt = TimeMax * Ktime / Ntime
                Label12.Text = "上記指定時の時間は" + Str(tt)
            End If
            If (kk > 0) Then
                MsgBox(cc, MsgBoxStyle.OkOnly, "入力エラー")
            End If
        End If


    End Sub

End Class
