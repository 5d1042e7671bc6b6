' Runs the whole flow and temperature calculation from the form's Load event, so the form closes
' itself when the run ends. It sets up and sizes the shared module arrays, then either iterates a
' steady solution up to NKmax passes (Mstat = 0) or steps a transient solution through time until
' Ntime outputs are written. In each pass, every flow is solved with the PDiffVelCalc and
' MatrixCalc routines before the temperature matrix, so the temperature step sees that pass's
' velocities. Progress is shown through PictureBox2, the labels and ProgressBar1, and the run is
' logged to SwK, which is closed at the end.
Partial Public Class FlowTh3DCal4
    Inherits System.Windows.Forms.Form

    Private Sub FlowTh3DCal4_Load(ByVal sender As System.Object,
    ByVal e As System.EventArgs) Handles MyBase.Load

        Dim StrHH, StrK, StrT As String
        Dim Np, NLE, Ngadit, Icv, Nconv, Nvel, K, Kk, N, m, NvelF, Mband, MbandMax1, MbandMax, ntt, Nset As Integer
        Dim Remain, Fw, Dvel, Tleft, Ts, Dtold, FreeMemory, Nga, RmeshSum, RateTA, Time1, Time2, Time3, TsNLE As Single
        Dim Dvelx As Double
        Dim Clock1 As Date
        Dim Clock2 As Date
        Dim Clock3 As Date
        Dim ClockNow As Date

        ' The status surface, font and brush are reused for every progress line and are disposed
        ' just before the form closes.
        Dim oGraphics As Graphics = PictureBox2.CreateGraphics
        Dim oFont As New Font("ＭＳ ゴシック", 9)
        Dim oBrush As Brush = New SolidBrush(Color.Black)

        ' The form is shown before the long calculation starts so it can paint; the DoEvents calls
        ' in the loops keep it responsive.
        Show()
        StrT = ""
        TimCal(0, StrT)

        Label1.Text = "計算実施中！"
        Label2.Text = "しばらくお待ちください。"
        Label3.Text = ""

        ' Fw1 accumulates transient progress and is measured against Fw2 to drive ProgressBar1.
        Fw1 = 0.0
        Fw2 = 100.0

        FlowSet(Nset)
        ResFile1U()
        GausSetStd()
        TrSet(Tr)
        ReDim JfixF(Npoint, Ndim), VfixF(Npoint, Ndim)
        '
        '  時刻出力
        StrHH = "初期設定処理  "
        TimCal(1, StrT)
        StrHH += StrT
        oGraphics.Clear(Color.White)
        oGraphics.DrawString(StrHH, oFont, oBrush, 1, 1)
        '
        '  体積計算
        VolumeCalc()

        ReDim Iconv(MFlow), MbandF(MFlow), NumEff(MFlow)

        ntt = 0
        For m = 1 To MFlow
            If NpointF(m) > ntt Then ntt = NpointF(m)
        Next
        ' Each flow has Ndim unknowns per point, so the per-flow arrays below are sized for the
        ' flow with the most points.
        NeffMax = Ndim * ntt

        ReDim KRelax(MFlow, NeffMax)
        ReDim Tff(MFlow, NeffMax), Vold(MFlow, NeffMax), DvelFmax(MFlow)

        Nvf = 80
        ReDim NPrefer(Nvf)
        ReDim NPrefT(20)

        MbandMax = 0

        ' Each flow's band width is kept in MbandF, and the largest is kept so that one matrix
        ' size can serve every flow.
        For m = 1 To MFlow
            '  初期設定
            InitialSet1(m)
            '  バンド幅計算など
            BandWidthF(m, Mband)
            MbandF(m) = Mband
            If Mband > MbandMax Then MbandMax = Mband
        Next

        ' Tf is sized to hold either a flow's unknowns or the temperature points, whichever is
        ' larger.
        ntt = NeffMax
        If Npoint > ntt Then ntt = Npoint
        ReDim Tf(ntt)
        NxMax = ntt
        ReDim KVarMax(MFlow, 6), VarMax(MFlow, 6), TimeVMax(MFlow, 6)

        BandWidthT(MbandMax1)
        '
        '  初期設定
        InitialSet1T()

        ReDim Tft(Npoint), Told(Npoint), Toldx(Npoint)

        ' Transient runs need extra copies of the flow and temperature values for time stepping,
        ' while steady runs need only Voldx for the value history.
        If Mstat > 0 Then
            ReDim Tffx(MFlow, NeffMax), Tff0(MFlow, NeffMax)
            ReDim Tftx(Npoint)
        Else
            ReDim Voldx(MFlow, NeffMax)
        End If

        ReDim PDVel(Npoint, 9), PDVelX(Npoint, 9), PDVelXX(Npoint, 9)

        If MbandMax < MbandMax1 Then MbandMax = MbandMax1
        ' The full matrix width is derived from the half band width: for example, MbandMax = 5
        ' gives MbfMax = 9.
        MbfMax = MbandMax + MbandMax - 1

        MemorySet()
        '  要素長さ計算
        ElemLengthCalc()
        '  結果ファイル出力(1)
        ResFile2U()
        '
        If NDmatrix > 1 Then Label2.Text = "分割計算を実施しています。"

        '  初期設定
        Ngadit = 0

        If Mstat = 0 Then  ' 定常 

            '  定常
            '
            '  定常解析の繰り返し
            '
            '  初期温度セット
            TempInitSet()

            ' Steady progress is counted in passes out of NKmax.
            RmeshSum = NKmax
            Nga = 0

            NLE = 0

            For K = 1 To NKmax

                StrHH = "計算No." + Str(K) + "   "
                TimCal(1, StrT)
                StrHH = StrHH + StrT
                oGraphics.Clear(Color.White)
                oGraphics.DrawString(StrHH, oFont, oBrush, 1, 1)

                ' Nconv stays 1 only if every flow in this pass reports Icv other than 0.
                Nconv = 1
                For m = 1 To MFlow
                    ' 準定常項の計算 Ver7
                    PDiffVelCalc(m, K)
                    Application.DoEvents()
                    '
                    '  マトリックス作成・解
                    MatrixCalc(m, Icv, Nvel, K, Dvelx)
                    Iconv(m) = Icv
                    If Icv = 0 Then Nconv = 0
                    ' A failed flow ends the pass, so no later flow overwrites its negative Nvel.
                    If Nvel < 0 Then Exit For
                    '
                    Application.DoEvents()
                Next
                '  流速、温度は計算法が異なる！

                MatrixTempCalc(K, MbandMax1)

                Application.DoEvents()

                ' Nvel is negative when a flow's MatrixCalc failed.
                If Nvel < 0 Then Exit For

                ' From the second pass on, a pass where all flows converged ends the loop through
                ' NLE. Otherwise, the current values become Vold and Told, and the previous ones
                ' move to Voldx and Toldx.
                If K > 1 And Nconv > 0 Then
                    NLE = 1
                Else
                    '  値の保存
                    For m = 1 To MFlow
                        ntt = NpointF(m) * Ndim
                        For Np = 1 To ntt
                            Voldx(m, Np) = Vold(m, Np)
                            Vold(m, Np) = Tff(m, Np)
                        Next
                    Next
                    For Np = 1 To Npoint
                        Toldx(Np) = Told(Np)
                        Told(Np) = Tft(Np)
                    Next
                End If
                '
                If NLE = 0 Then
                    Nga = Nga + 1
                Else
                    ' On convergence, the passes that were not run are counted as done so the bar
                    ' reaches 100: with NKmax = 10 and convergence at K = 4, Nga goes from 3 to 3
                    ' + 7 = 10.
                    Nga = Nga + (NKmax - K + 1)
                End If

                ProgressBar1.Value = 100 * Nga / RmeshSum

                ' No time estimate is made after the first pass, because there is not yet an
                ' elapsed time to base a rate on.
                If K > 1 Then
                    ClockNow = Now()  '   ver8.0
                    RateTA = TimeLap(Timst, ClockNow)
                    Remain = RmeshSum - Nga
                    ReqTime(Nga, Remain, RateTA)
                End If

                ' Kk keeps the last pass run, for the result file and the final message.
                Kk = K
                If NLE > 0 Then Exit For

            Next
            Application.DoEvents()

            ' Results and face flows are written only when no flow reported a failure through
            ' Nvel.
            If Nvel = 0 Then

                ResFile3U(Kk)
                '
                Application.DoEvents()
                StrHH = "面の流出入量 計算中   "
                TimCal(1, StrT)
                StrHH = StrHH + StrT
                oGraphics.Clear(Color.White)
                oGraphics.DrawString(StrHH, oFont, oBrush, 1, 1)
                '
                FvolumeCalc(NvelF, 1)

            End If

        Else    '  非定常

            '  非定常解析
            '
            N = 0
            ' Each output time adds Fw to the bar: with Ntime = 4, each output adds 25, which is
            ' out of 100.
            Fw = 100 / Ntime

            RmeshSum = Ntime
            TimeNew = 0.0
            InitDataSet()
            '
            ResFile3TU(0)
            '
            Clock2 = Now()

            Time2 = 0
            Clock3 = Clock2

            Time3 = 0

            N = 1
            Dtime = DtimeInit
            Dvel = Dtime
            ' Ts is the spacing between output times, and TsNLE is the next output time; the first
            ' output is at TimeMax / Ntime.
            Ts = TimeMax / Ntime
            TimeNew = Dtime
            TsNLE = Ts

            ' Kinit = 0 makes the first step save TimeStd and Tff0 once; it is then set to 1 and
            ' never cleared.
            Kinit = 0

            Do
                Application.DoEvents()
                '   時刻進める
                NLE = 0

                StrHH = "時間" + Str(TimeNew) + "   "
                TimCal(1, StrT)
                StrHH = StrHH + StrT
                oGraphics.Clear(Color.White)
                oGraphics.DrawString(StrHH, oFont, oBrush, 1, 1)

                ' 各流路について速度計算
                For m = 1 To MFlow

                    ' ver7 非定常  Different Velocity Calc
                    PDiffVelCalcT(m)

                    Application.DoEvents()

                    ' matrix
                    MatrixCalcT(m, Nvel)
                Next

                Application.DoEvents()

                ' Temp calc 
                MatrixTempCalcT(MbandMax1)

                Dtold = Dtime

                Application.DoEvents()

                ' The last three wall-clock times and simulated times are shifted like a queue, so
                ' the time estimate can use either the step before or the latest step.
                Clock1 = Clock2
                Time1 = Time2
                Clock2 = Clock3
                Time2 = Time3
                Clock3 = Now()
                Time3 = TimeNew

                ' Within 0.00001 of the next output time, the simulated time is snapped onto it,
                ' results are written, and TsNLE moves to TimeMax * N / Ntime.
                If TimeNew >= TsNLE - 0.00001 Then  '  出力
                    TimeNew = TsNLE
                    ResFile3TU(N)
                    '
                    Application.DoEvents()
                    StrHH = "面の流出入量 計算中   "
                    TimCal(1, StrT)
                    StrHH = StrHH + StrT
                    oGraphics.Clear(Color.White)
                    oGraphics.DrawString(StrHH, oFont, oBrush, 1, 1)
                    '
                    FvolumeCalc(NvelF, 1)
                    Nga = N
                    '
                    '  REMAINING TIME
                    Remain = Time2 - Time1
                    ' If the step before covered at least Dtime of simulated time, its wall-clock
                    ' rate is used; otherwise the latest step's rate is used with Remain set to
                    ' Dtime.
                    If Remain >= Dtime Then
                        RateTA = TimeLap(Clock1, Clock2)
                    Else
                        Remain = Dtime
                        RateTA = TimeLap(Clock2, Clock3)
                    End If

                    ReqTimeT(Nga, RmeshSum, Remain, RateTA)
                    Fw1 = Fw1 + Fw
                    ProgressBar1.Value = 100 * Fw1 / Fw2

                    N = N + 1
                    TsNLE = TimeMax * N / Ntime
                End If
                '
                If N > Ntime Then Ngadit = 1

                ' The step size is set only while outputs remain. Dvel grows by 1.5 when the
                ' velocity change Dvelx is at most half of DvelMax, but only if the last step was
                ' not shortened to hit an output time. Dvel is then capped at 0.5 * RateMAmax and
                ' at Ts.
                If Ngadit = 0 Then
                    '   Dtimeの決定

                    If Dvel < Ts AndAlso Dvel = Dtime Then
                        '  流速変化による決定
                        DvelCalc(Dvelx)
                        If Dvelx <= 0.5 * DvelMax Then Dvel = 1.5 * Dtime
                        If Dvel > 0.5 * RateMAmax Then Dvel = 0.5 * RateMAmax
                        If Dvel > Ts - 0.00001 Then Dvel = Ts
                    End If
                    '
                    Tleft = TsNLE - TimeNew
                    ' The step is cut so it lands on the next output time: with TsNLE = 10,
                    ' TimeNew = 8 and Dvel = 3, Tleft = 2, so Dtime = 2.
                    If Tleft < Dvel + 0.00001 Then
                        Dtime = Tleft
                    Else
                        Dtime = Dvel
                    End If
                    '
                    If Kinit = 0 Then
                        '  値の保存
                        TimeStd = TimeNew
                        For m = 1 To MFlow
                            ntt = NpointF(m) * Ndim
                            For Np = 1 To ntt
                                Tff0(m, Np) = Tff(m, Np)
                            Next
                        Next
                    End If

                    '   次の時刻求めるため計算始める。
                    TimeNew = TimeNew + Dtime
                    '   所要変数の値を保存
                    For m = 1 To MFlow
                        ntt = NpointF(m) * Ndim
                        For Np = 1 To ntt
                            Tffx(m, Np) = Tff(m, Np)
                        Next
                    Next

                    ' Tftx, Toldx and Told all take the current temperatures, so the next step
                    ' starts from the accepted state.
                    For Np = 1 To Npoint
                        Tftx(Np) = Tft(Np)
                        Toldx(Np) = Tft(Np)
                        Told(Np) = Tft(Np)
                    Next

                    Stempold = 0
                    Kinit = 1
                End If

                StrHH = "ﾙｰﾌﾟ終了   "
                TimCal(1, StrT)
                StrHH = StrHH + StrT
                oGraphics.Clear(Color.White)
                oGraphics.DrawString(StrHH, oFont, oBrush, 1, 1)

            Loop Until Ngadit = 1

            Application.DoEvents()
            ResFile4TU()

        End If

        Application.DoEvents()

        ProgressBar1.Value = 100

        TimCal(1, StrT)

        ' The free memory reported by FreeMemoryGet is divided by 1000 and labelled in MB in the
        ' final log line.
        FreeMemory = Int(FreeMemoryGet() / 1000)
        StrHH = "END   " + StrT + "   " + Str(FreeMemory) + "MB free"
        SwK.WriteLine(StrHH)
        '
        If Nvel = 0 Then
            ' A transient run counts as finished even without Nconv, while a steady run that never
            ' converged gets the warning text. When Nvel is not 0, StrHH keeps the END log line.
            If Nconv > 0 Or Mstat > 0 Then

                Label1.Text = "計算終了！"
                Label2.Text = "計算結果をファイルへ出力しました。"

                Label3.Text = StrHH

                StrHH = "計算が終了しました。"
                If Mstat = 0 Then
                    StrHH = StrHH + Cr + "繰り返し計算回数" + Str(Kk)
                Else
                    StrHH = StrHH + Cr + "最終前の計算時間間隔" + Str(Dtold)
                    StrK = "最終前の計算時間間隔," + Str(Dtold)
                    SwK.WriteLine(StrK)
                End If

            Else
                StrHH = "計算が収束しませんでしたが、適否は"
                StrHH = StrHH + Cr + "結果ファイルで流出入量の差異等で"
                StrHH = StrHH + Cr + "判断してください!"
                SwK.WriteLine(StrHH)
                StrHH = StrHH + Cr + "計算結果をファイルへ出力しました。"
            End If
        End If

        BringToFront()

        ' A negative NvelF from FvolumeCalc makes the message an error and adds the imbalance note
        ' to the log.
        If NvelF < 0 Then
            StrHH = StrHH + Cr + "流出入量が不釣り合いです！"
            MsgBox(StrHH, , "計算エラー")
            SwK.WriteLine("流出入量が不釣り合いです！")
        Else
            MsgBox(StrHH, , "計算確認")
        End If

        ' The log writer is closed only here, after every message has been written, and then the
        ' form closes itself.
        SwK.Close()
        oGraphics.Dispose()
        oFont.Dispose()
        oBrush.Dispose()
        Close()
    End Sub

End Class
