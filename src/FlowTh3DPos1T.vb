''' <summary>
''' Reads a 3D flow and thermal analysis result file, finds its minimum and maximum temperature, and
''' lets the user choose a display range, a level count and a time step before opening a plot form.
''' On load, the form hides the time-step controls for steady results or when KindPost is above 2.
''' CfileInputU then parses the file named by Fy, filling shared values such as Mstat, TimeMax,
''' Ntime and Tfp, and keeping summary text in Res. Activated and the TextBox4 key handler check
''' Ktime against Ntime and show the matching time. Button1 copies the inputs to shared settings,
''' calls Elem3DPrep and opens FlowTh3DPos2T when KindPost is 2, otherwise FlowTh3DPos3T.
''' </summary>
Public Class FlowTh3DPos1T
    ''' <summary>
    ''' Holds the comment line and the two min/max lines from the result file, joined by Cr, for
    ''' Button3 to show.
    ''' </summary>
    Dim Res As String
    '
    '  <サブルーチン CfileInputU>
    '
    Private Sub CfileInputU(ByVal fxx As String, ByRef temp1 As Single, ByRef temp2 As Single)
        Dim Ascii As String, i, kstep As Integer
        Dim stemp() As String
        Ascii = ""
        Using r1 As New System.IO.StreamReader(fxx)
        '読込ループ
        Ascii = r1.ReadLine              '身出し読込み 3DFlow.poh 
        Ascii = r1.ReadLine              '身出し読込み
        Ascii = r1.ReadLine              '身出し読込み
        Ascii = r1.ReadLine              '身出し読込み
        ' Field 1 of the fourth line sets Mstat, which decides how the rest of the file is walked.
        stemp = Ascii.Split(",") '定常（=0)、非定常(=1)
        Mstat = CInt(stemp(1))
        kstep = 0
        If Mstat = 0 Then
tem1:       Ascii = r1.ReadLine
            ' The search stops on the marker or at end of file; at end of file a later Split gets
            ' Nothing and throws, which the caller catches.
            If Ascii <> "＜節点番号、流路番号、温度＞" And Ascii IsNot Nothing Then GoTo tem1
            ' kstep is 0 here, so TempDataU seeds both limits from the first point.
            Call TempDataU(kstep, temp1, temp2, r1)
            ProgressBar1.Value = 100
        Else
            Ascii = r1.ReadLine
            stemp = Ascii.Split(",")
            ' Field 1 of this line is the cut-off time and field 3 is the number of output time
            ' steps.
            TimeMax = CSng(stemp(1))
            Ntime = CInt(stemp(3))
            ' Only skips past Ntime+1 temperature blocks without reading their values. Example:
            ' with Ntime=4, kstep=1 gives a bar value of 100*2/5=40.
            For kstep = 0 To Ntime          ' Fp 節点情報(温度)
tem2:           Ascii = r1.ReadLine
                If Ascii <> "＜節点番号、流路番号、温度＞" And Ascii IsNot Nothing Then GoTo tem2
                ProgressBar1.Value = 100 * (1 + kstep) / (Ntime + 1)
                Windows.Forms.Application.DoEvents()
            Next kstep

        End If
tem3:   Ascii = r1.ReadLine
        ' Min and max come from this block, not from the skipped steps. Val is used, so a
        ' non-numeric field gives 0 instead of throwing.
        If Ascii <> "＜最低・最高温度データ＞" And Ascii IsNot Nothing Then GoTo tem3
        Ascii = r1.ReadLine 'コメント
        Res = Ascii
        For i = 1 To 2
            Ascii = r1.ReadLine '最低温度（i=１）、最高温度（i=2）
            Res = Res + Cr + Ascii
            stemp = Ascii.Split(",")
            If i = 1 Then
                temp1 = CSng(Val(stemp(1)))
            Else
                temp2 = CSng(Val(stemp(1)))
            End If
        Next i
        End Using
    End Sub
    '
    '  <サブルーチン TempDataU>
    '
    Private Sub TempDataU(ByRef ic As Integer, ByRef temp1 As Single, ByRef temp2 As Single _
                          , ByVal sr As IO.StreamReader)
        Dim Ascii As String
        Dim i As Integer
        Dim stemp() As String
        Ascii = ""
        ' Reads exactly Npoint lines after the marker and takes the temperature from field 2.
        For i = 1 To Npoint
            Ascii = sr.ReadLine
            stemp = Ascii.Split(",")
            Tfp(i) = CSng(stemp(2))
            If ic = 0 Then
                ' The first point sets both limits and flips ic, which is ByRef, so the caller's
                ' counter also becomes 1. Example: 5, 3, 8 give temp1=3 and temp2=8.
                temp1 = Tfp(i) : temp2 = temp1 : ic = 1
            ElseIf Tfp(i) < temp1 Then
                temp1 = Tfp(i)
            ElseIf Tfp(i) > temp2 Then
                temp2 = Tfp(i)
            End If
        Next i
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim Ascii As String = ""
        VdispMin = CSng(Val(TextBox1.Text))
        VdispMax = CSng(Val(TextBox2.Text))
        NDisp = CInt(Val(TextBox3.Text))
        If CheckBox1.Checked = True Then
            Kcolorfill = 1
        Else
            Kcolorfill = 0
        End If
        ' More than 20 levels switches to 256 levels and forces colour fill on.
        If NDisp > 20 Then NDisp = 256 : Kcolorfill = 1
        ' Only unsteady flow-and-temperature results use a time step, so only they check it
        ' against Ntime.
        If Mstat > 0 And KindPost = 2 Then
            Dim itime As Integer = 0
            Ktime = CInt(Val(TextBox4.Text))
            If Ktime > Ntime Then
                Ascii = "指定の計算メッシュ番号がオーバーです！"
                itime = 1
            End If
            If itime > 0 Then
                MsgBox(Ascii, , "入力エラー")
                Exit Sub
            End If
        End If

        Elem3DPrep()
        If KindPost = 2 Then     '流動及び温度
            If CheckBox2.Checked = True Then
                KcontourPoint = 1
            Else
                KcontourPoint = 0
            End If

            Dim fForm As New FlowTh3DPos2T

            fForm.Show()
        Else                    '温度
            Dim fForm As New FlowTh3DPos3T

            fForm.Show()
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        MsgBox(Res, , "最低・最高温度データ")
    End Sub

    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim Ascii As String = ""
        'エンターキーが押されたとき
        If e.KeyChar = Chr(Keys.Enter) Then
            Dim itime As Integer = 0
            Ktime = CInt(Val(TextBox4.Text))
            If Ktime > Ntime Then
                Ascii = "指定の計算メッシュ番号がオーバーです！"
                itime = 1
            Else
                ' Time is in proportion to the step. Example: TimeMax=10, Ntime=20, Ktime=5 gives
                ' 2.5.
                Dim timevalue As Single = TimeMax * Ktime / Ntime
                Label12.Text = "左記指定時の時間は" + Str(timevalue)
            End If
            If itime > 0 Then
                MsgBox(Ascii, , "入力エラー")
            End If
        End If

    End Sub

    Private Sub FlowTh3DPos1T_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Mstat > 0 And KindPost = 2 Then
            Dim Ascii1 As String = "出力時間メッシュ数は" + Str(Ntime)
            Dim Ascii2 As String = "計算打切り時間は" + Str(TimeMax)
            Label10.Text = Ascii1 + "      " + Ascii2
            ' Defaults to the last step, and also pulls back a step that is out of range.
            If Ktime = 0 Or Ktime > Ntime Then Ktime = Ntime
            TextBox4.Text = LTrim(Str(Ktime))
            Dim timevalue As Single = TimeMax * Ktime / Ntime
            Label12.Text = "左記指定時の時間は" + Str(timevalue)

        End If
    End Sub

    Private Sub FlowTh3DPos1T_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label10.Text = ""
        Label11.Text = ""
        Label12.Text = ""
        If Mstat = 0 Or KindPost > 2 Then
            Label10.Visible = False
            Label11.Visible = False
            Label12.Visible = False
            TextBox4.Visible = False
        Else
            Label10.Visible = True
            Label11.Visible = True
            Label12.Visible = True
            TextBox4.Visible = True
            Label11.Text = "時間メッシュ番号"
        End If
        ' Shown before parsing so the progress bar updates are seen while the file is read.
        Me.Show()
        Dim temperature1, temperature2 As Single

        ' A file that ends before a block that is looked for throws in the reads after the search.
        Try
            Call CfileInputU(Fy, temperature1, temperature2)
        Catch
            MsgBox("解析結果ファイルではありません！", MsgBoxStyle.OkOnly, "データエラー")
            Me.Close()
            Return
        End Try
        Label3.Text = "温度範囲は" + Str(temperature1) + "～" + Str(temperature2)
        ' Cleared so that a result of zero from Rounding can be detected below.
        VdispMin = 0.0# : VdispMax = 0.0# : NDisp = 0 : Ktime = 0
        Call Rounding(0, 1, temperature1)
        Call Rounding(1, 1, temperature2)
        ' If Rounding left both limits at zero, the unrounded temperatures are used instead.
        If VdispMin = 0.0# And VdispMax = 0.0# Then
            VdispMin = temperature1
            VdispMax = temperature2
        End If
        TextBox1.Text = CStr(VdispMin)
        TextBox2.Text = CStr(VdispMax)
        If NDisp = 0 Then NDisp = 10
        TextBox3.Text = CStr(NDisp)
        Kcolorfill = 1
        KcontourPoint = 1
        CheckBox1.Checked = True
        ' In a single-line If, both statements after Else belong to the Else branch.
        If KindPost = 2 Then CheckBox2.Checked = True _
        Else CheckBox2.Visible = False : CheckBox2.Enabled = False
    End Sub

End Class
