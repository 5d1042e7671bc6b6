''' <summary>
''' A form where the user picks an output time-mesh number Ktime between 1 and Ntime and sees the
''' matching time, TimeMax * Ktime / Ntime. It then opens FlowTh3DPos6 for that step. Ktime, Ntime,
''' TimeMax and KindPost are shared with code outside this class. CfileInp1Ux reads a result file
''' step by step, updating the progress bar and the running maximum VecMaxb.
''' </summary>
Public Class FlowTh3DPos5
    Private Sub CfileInp1Ux(fxx As String)
        Dim F_inp As System.IO.StreamReader
        F_inp = New System.IO.StreamReader(fxx)
        Dim Data() As String
        Dim Dat2() As String
        Dim Kstep As Integer
        Dim kp As Integer
        Dim ii As Integer
        Dim Fraction As Double
        Dim Ntime1 As Single
        Dim VecMax As Single
        ' Steps run from 0 to Ntime, so there are Ntime + 1 blocks. For example, with Ntime = 9,
        ' step 4 gives 100 * 5 / 10 = 50 percent.
        Ntime1 = Ntime + 1
        Using F_inp
        Do
            If F_inp.EndOfStream Then MsgBox("解析結果ファイルではありません！", MsgBoxStyle.OkOnly, "データエラー") : Exit Do
            Data = F_inp.ReadLine().Split(",")
            ' The step number is in Data(1). After two skipped lines, each of the Npoint rows
            ' fills three slots of Tfp. For kp = 2, ii = 4, so slots 4, 5 and 6 are filled.
            If Data(0) = "＜時間メッシュ番号、時間＞" Then
                Kstep = CInt(Data(1))
                F_inp.ReadLine()
                F_inp.ReadLine()
                For kp = 1 To Npoint
                    ii = 3 * kp - 2
                    Dat2 = F_inp.ReadLine().Split(",")
                    Tfp(ii) = CSng(Dat2(1))
                    Tfp(ii + 1) = CSng(Dat2(2))
                    Tfp(ii + 2) = CSng(Dat2(3))
                Next kp
                VecMaxCalc(KE1, KE2, VecMax)
                Fraction = 100 * (Kstep + 1.0) / Ntime1
                ProgressBar1.Value = Fraction
                System.Windows.Forms.Application.DoEvents()
                ' VecMaxb keeps the largest value over every step read. It is never reset here.
                If VecMax > VecMaxb Then VecMaxb = VecMax
                ' Reading stops at the block for step Ntime, or with a message at the end of a
                ' file that lacks it.
                If Kstep = Ntime Then Exit Do
            End If
        Loop
        End Using

    End Sub

    Private Sub FlowTh3DPos5_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        Dim TimeT1 As Single
        ' For example, TimeMax = 10, Ktime = 3 and Ntime = 5 show a time of 6.
        TimeT1 = TimeMax * Ktime / Ntime
        Label4.Text = "上記指定時の時間は" & Str(TimeT1)

    End Sub

    Private Sub FlowTh3DPos5_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Line1, Line2 As String
        If KindPost = 0 Then
            ProgressBar1.Visible = False
            Line1 = "出力時間メッシュ数は" & Str(Ntime)
            Line2 = "計算打切り時間は" & Str(TimeMax)
            Label2.Text = Line1 & "      " & Line2

            ' A missing (0) or too-large step falls back to the last step, Ntime.
            If Ktime = 0 Or Ktime > Ntime Then
                Ktime = Ntime
            End If
            TextBox1.Text = LTrim(Str(Ktime))

        End If

    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim err As Integer
        Dim msg As String
        Dim TimeT1 As Single

        msg = ""
        'リターン・キーが押された時は、次の処理へ
        If e.KeyChar = ChrW(Keys.Return) Then
            '文字列の数値への変換
            err = 0
            ' Val returns 0 for non-numeric text, and only the upper bound is checked.
            Ktime = Val(TextBox1.Text)
            If Ktime > Ntime Then
                msg = "指定の計算メッシュ番号がオーバーです！"
                err = 1
            Else
                TimeT1 = TimeMax * Ktime / Ntime
                Label4.Text = "上記指定時の時間は" & Str(TimeT1)
            End If

            If err > 0 Then
                MsgBox(msg, MsgBoxStyle.OkOnly, "入力エラー")
                Exit Sub
            End If

        End If


    End Sub


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim frm1 As FlowTh3DPos6

        ' When KindPost is not 0, the button does nothing.
        If KindPost = 0 Then
            Ktime = Val(TextBox1.Text)
            If Ktime > Ntime Then
                MsgBox("指定の計算メッシュ番号がオーバーです！", MsgBoxStyle.OkOnly, "入力エラー")
                Exit Sub
            End If


            ' Elem3DPrep runs only after Ktime has passed the check, and before the next form
            ' opens.
            Elem3DPrep()

            frm1 = New FlowTh3DPos6()
            frm1.Show()
        End If

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()

    End Sub
End Class
