' Assembles and solves finite-element equation systems for one flow block `kfb` and post-processes
' the results. FlowAnalysisD and FlowAnalysisDT solve a steady system in successive windows of NxF
' equations. FlowAnalysisT assembles the whole banded system at once. Each assembly does three
' things in order: it passes every element whose material matches MatFlow(kfb) through ElemMatrix
' and StoreD/Store into the shared Tk and Tf arrays, it applies fixed values from JfixF/VfixF, and
' it calls a forward solver (Solver1SD/Solver1) and then a backward one (Solver2SD/Solver2).
' Progress text is drawn on PictureBox2, with DoEvents between stages. FluctCheckT/FluctCheckV
' measure change against Told/Vold, FvolumeCalc integrates normal velocity over element faces to
' flag unbalanced flow paths through `kh`, and HeatFluxSet subtracts surface heat-flux terms from
' Tf.
Partial Public Class FlowTh3DCal4
    Inherits System.Windows.Forms.Form
#Region "全体"
    ''' <summary>
    ''' Solves block `kfb` in several passes of `j`, from NDmatrix down to 1. Each pass covers the
    ''' first `j` windows of NxF equations. It assembles and forward-solves each window `i` in Tk,
    ''' which has Neu columns and is indexed by row within the window. Then it calls Solver2SD on
    ''' the last window's rows only. A negative `ierror` from Solver1SD stops all passes.
    ''' </summary>
    Private Sub FlowAnalysisD(ByVal kfb As Integer,
                              ByRef ierror As Integer, ByVal ik As Integer)

        '↓ 速度、濃度の計算開始
        'ただし、ik=0:連続を含む  、ik=1:連続を含まない
        Dim i, j, k,
            j1, j2, k1, k2, k3, ks, ke, ii As Integer
        Dim l, m, n As Integer
        Dim buff, tbuff As String
        Dim mset As Integer
        Dim vfix As Double
        Dim Neu, Ntot, kst, kb, ke1, msta, Kcon, ikc As Integer
        Dim Me1, Nst, kc As Integer
        Dim Mband As Integer
        Dim Kstart, Kend, Kend1 As Integer
        Dim kv As Integer

        ''↓ ============================== グラフ表示準備
        Dim MyGraphics As System.Drawing.Graphics
        ' The text is drawn straight onto the control surface; the objects created here are
        ' released at the closing label on every exit path.
        MyGraphics = PictureBox2.CreateGraphics()
        Const FontSizeG = 9
        Dim MyFont As New System.Drawing.Font("ＭＳ ゴシック", FontSizeG)
        '文字の色
        Dim aBrush As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

        '' ============================== 画面表示
        System.Windows.Forms.Application.DoEvents()

        tbuff = ""

        '1----接点数の計算
        Mband = MbandF(kfb)

        ' Tk rows hold Neu = 2*Mband-1 columns with column Mband in the centre; for example
        ' Mband=5 gives 9 columns, with column 5 central.
        Neu = 2 * Mband - 1
        ' Ntot is the equation count of the block: Ndim equations per point.
        Ntot = NpointF(kfb) * Ndim

        ''↓ ============================== 定常解析
        For j = NDmatrix To 1 Step -1

            ' The first pass (j = NDmatrix) runs to the last equation; each shorter pass stops at
            ' the end of window `j`, e.g. NxF=100, j=3 gives Me1=300.
            If j = NDmatrix Then
                Me1 = Ntot    'S/Wの最終位置
            Else
                Me1 = NxF * j    'S/Wの最終位置
            End If

            '2----方程式数割当
            For kst = 1 To Me1
                ' Only entries up to Me1 are cleared; Tf entries past Me1 keep what the previous,
                ' longer pass left and are read by the out-of-band step below.
                Tf(kst) = 0.0
            Next

            For i = 1 To j
                '2----パラメータリセット
                Nst = (i - 1) * NxF

                ' Windows after the first start clearing at row Neu, because rows 1..Neu-1 are
                ' carried over from the previous window just below.
                If i = 1 Then
                    ks = 1
                    kb = 1
                Else
                    ks = Neu
                    kb = Mband
                End If

                ' A non-final window spans NxF rows plus Neu-1 overlap rows; the final one ends at
                ' Me1. With NxF=100 and Neu=9, ke=108 and ke1=104.
                If i < j Then
                    ke = NxF + Neu - 1
                    ke1 = NxF + Mband - 1
                Else
                    ke = Me1 - Nst
                    ke1 = ke
                End If

                'プロフィール初期化
                If i > 1 Then
                    ' Copies overlap rows NxF+1..NxF+Neu-1 to the top of Tk, so element terms
                    ' already added to those rows are kept for the next window (e.g. rows 101..108
                    ' become rows 1..8).
                    For k = 1 To Neu - 1
                        j1 = NxF + k
                        For l = 1 To Neu
                            Tk(k, l) = Tk(j1, l)
                        Next
                    Next
                End If

                ' For i>1 this clears rows Neu..ke and leaves the carried rows intact.
                For k = ks To ke
                    For l = 1 To Neu
                        Tk(k, l) = 0.0
                    Next l
                Next k

                If i < j Then
                    msta = NxF    'S/W行列の最終位置
                Else
                    msta = ke
                End If

                ' Fixed values are applied for global equations Kstart..Kend. The previous window
                ' ended at Nst+Mband-1, and this one starts at Nst+Mband, so each fixed equation
                ' is handled in exactly one window.
                Kstart = Nst + kb
                Kend = Nst + ke1

                ' Kend1 is the last row that can hold a coupling term to an equation up to Kend,
                ' limited to the end of this pass.
                Kend1 = Kend + Mband - 1
                If Kend1 > Me1 Then Kend1 = Me1

                If ik = 1 Then
                    Kcon = 0
                    ikc = 0
                Else
                    Kcon = 1
                    ikc = 1
                End If

                System.Windows.Forms.Application.DoEvents()
                '↓↓ 方程式作成

                '要素ループ
                kc = 0
                For ii = 1 To Nelem

                    ' Elements of other materials are skipped entirely, including the DoEvents
                    ' counter below.
                    If NumMat(ii) <> MatFlow(kfb) Then GoTo 200

                    buff = "要素" & Str(ii) & "   "

                    kv = 1
                    Call TimCal(kv, tbuff)
                    buff = buff + tbuff

                    MyGraphics.Clear(Color.White)
                    MyGraphics.DrawString(buff, MyFont, aBrush, 1, 1)

                    ' The window bounds Nst, ks and ke are passed so the element routine works
                    ' within the current window; `mset` reports whether there is anything to
                    ' store.
                    Call ElemMatrix(kfb, ii, Kcon, ikc, Mband, Nst, ks, ke, mset)

                    '要素マトリクスの格納

                    If mset > 0 Then
                        ' Only elements for which ElemMatrix sets mset positive are added to the
                        ' window.
                        StoreD(Mband, Nst, ks, ke)

                    End If

                    ' `kc` runs 0..99, so DoEvents is called once every 100 matching elements.
                    If kc < 99 Then

                        kc = kc + 1

                    Else

                        System.Windows.Forms.Application.DoEvents()
                        kc = 0

                    End If
200:            Next

                '固定境界の代入(1次元)
                For m = 1 To Npoint
                    ' Only points belonging to block `kfb` carry fixed values into this system.
                    If NumTransF(m) <> kfb Then GoTo 210

                    n = NumTransP(m)
                    ' Point n owns global equations l+1..l+Ndim; with Ndim=3 and n=4 these are
                    ' 10..12.
                    l = Ndim * (n - 1)

                    For k = 1 To Ndim
                        If JfixF(m, k) <= 0 Then GoTo 140
                        j1 = l + k
                        ' A fixed equation outside Kstart..Kend is left for the window that owns
                        ' it.
                        If j1 >= Kstart And j1 <= Kend Then
                            vfix = VfixF(m, k)

                            For k1 = Nst + 1 To Kend1
                                ' `ks` is reused here as the local row index; it is reassigned at
                                ' the start of the next window before its other use.
                                ks = k1 - Nst    'S/Mの要素番号

                                ' Column Mband of row `ks` corresponds to equation k1 itself, so
                                ' the row becomes 1.0 there and 0 elsewhere, with the fixed value
                                ' on the right-hand side.
                                If k1 = j1 Then
                                    '要素の抽出（0も代入）
                                    For k2 = 1 To Neu
                                        If k2 = Mband Then
                                            Tk(ks, k2) = 1.0
                                        Else
                                            Tk(ks, k2) = 0.0
                                        End If
                                    Next k2
                                    Tf(k1) = vfix
                                Else
                                    ' Equation j1 appears in row k1 at column j1+Mband-k1. For
                                    ' Mband=5: row j1-2 uses column 7, row j1+4 uses column 1, and
                                    ' row j1+5 gives 0 and is skipped. The known term moves to Tf
                                    ' and its coefficient is cleared.
                                    k2 = j1 + Mband - k1    '幅
                                    If k2 <= 0 Then GoTo 150
                                    If k2 > Neu Then GoTo 150
                                    Tf(k1) = Tf(k1) - Tk(ks, k2) * vfix
                                    Tk(ks, k2) = 0.0
                                End If
150:                        Next k1
                        End If
140:                Next k

210:
                Next m
                '↑↑ フラックスの格納後に代入

                '帯幅外の項の消去(Model D)
                If j < NDmatrix And i = j Then

                    ' Runs only on the last window of a shortened pass. Columns k3 = Mband+k-1 of
                    ' its final rows refer to equations k2 beyond Me1, which this pass does not
                    ' solve. Their terms move to the right side using the Tf values left from the
                    ' longer pass. For example, Mband=5, msta=100: row 100 uses columns 6..9
                    ' (equations Nst+101..Nst+104), and row 97 uses column 9 only.
                    For k1 = msta - Mband + 2 To msta
                        For k = msta - k1 + 2 To Mband
                            ks = k1 + Nst    'S/W行列位置
                            k2 = ks + k - 1
                            k3 = k + Mband - 1
                            Tf(ks) = Tf(ks) - Tk(k1, k3) * Tf(k2)
                            Tk(k1, k3) = 0.0
                        Next
                    Next

                End If

                j1 = Nst + 1
                j2 = Nst + msta

                ' Kend1 is now counted within the window (from msta), not as a global row number
                ' as above; non-final windows include the Mband-1 rows that couple to the next
                ' window.
                If i < j Then
                    Kend1 = msta + Mband - 1
                Else
                    Kend1 = msta
                End If

                ' Forward step over global rows j1..j2 of this window.
                Call Solver1SD(ierror, Mband, j1, j2, Kend1)
                ' A failed block ends the solve, so no later block overwrites its negative ierror.
                If ierror < 0 Then GoTo 2000

                System.Windows.Forms.Application.DoEvents()
            Next i

            ' The backward step covers only the last window of this pass (rows NxF*(j-1)+1..Me1);
            ' the next, shorter pass then ends one window earlier.
            Nst = NxF * (j - 1)
            j1 = Nst + 1
            j2 = Me1

            Call Solver2SD(Mband, j1, j2)

            System.Windows.Forms.Application.DoEvents()
        Next j

2000:
        ' Reached both after the last pass and from the error jump, so the drawing objects are
        ' released either way.
        MyGraphics.Dispose()
        MyFont.Dispose()
        aBrush.Dispose()

    End Sub

#End Region

#Region "温度"
    'Steady state analysis
    'Calculation of  temperatures
    Private Sub FlowAnalysisDT(ByVal kfb As Integer,
                                ByRef ierror As Integer)

        ' Same windowed scheme and fixed-value handling as FlowAnalysisD, but Kcon is always 1,
        ' the ElemMatrix flag follows Kconv, and RateMAmax is reset before each window's element
        ' loop.
        Dim i, j, k,
            j1, j2, k1, k2, k3, ks, ke, ii As Integer
        Dim l, m, n As Integer
        Dim buff, tbuff As String
        Dim mset As Integer
        Dim vfix As Double
        Dim Neu, Ntot, kst, kb, ke1, msta, Kcon, ik As Integer
        Dim Me1, Nst, kc As Integer
        Dim Mband As Integer
        Dim Kstart, Kend, Kend1 As Integer
        Dim kv As Integer

        ''↓ ============================== グラフ表示準備
        Dim MyGraphics As System.Drawing.Graphics
        MyGraphics = PictureBox2.CreateGraphics()
        Const FontSizeG = 9
        Dim MyFont As New System.Drawing.Font("ＭＳ ゴシック", FontSizeG)
        '文字の色
        Dim aBrush As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

        '' ============================== 画面表示
        System.Windows.Forms.Application.DoEvents()

        tbuff = ""

        '1----接点数の計算
        Mband = MbandF(kfb)

        Neu = 2 * Mband - 1
        Ntot = NpointF(kfb) * Ndim

        ''↓ ============================== 定常解析
        For j = NDmatrix To 1 Step -1

            If j = NDmatrix Then
                Me1 = Ntot    'S/Wの最終位置
            Else
                Me1 = NxF * j    'S/Wの最終位置
            End If

            '2----方程式数割当
            For kst = 1 To Me1
                Tf(kst) = 0.0
            Next

            For i = 1 To j
                '2----パラメータリセット
                Nst = (i - 1) * NxF

                If i = 1 Then
                    ks = 1
                    kb = 1
                Else
                    ks = Neu
                    kb = Mband
                End If

                If i < j Then
                    ke = NxF + Neu - 1
                    ke1 = NxF + Mband - 1
                Else
                    ke = Me1 - Nst
                    ke1 = ke
                End If

                'プロフィール初期化
                If i > 1 Then
                    For k = 1 To Neu - 1
                        j1 = NxF + k
                        For l = 1 To Neu
                            Tk(k, l) = Tk(j1, l)
                        Next
                    Next
                End If

                For k = ks To ke
                    For l = 1 To Neu
                        Tk(k, l) = 0.0
                    Next l
                Next k

                If i < j Then
                    msta = NxF    'S/W行列の最終位置
                Else
                    msta = ke
                End If

                Kstart = Nst + kb
                Kend = Nst + ke1

                Kend1 = Kend + Mband - 1
                If Kend1 > Me1 Then Kend1 = Me1

                '↓↓ 方程式作成

                '要素ループ
                Kcon = 1

                ' `ik` here is a local flag passed to ElemMatrix, set from the Kconv setting
                ' rather than received as a parameter.
                If Kconv = 0 Then
                    ik = 0
                Else
                    ik = 1
                End If

                ' Restarts the limit at a very large value for every window, so any lowering of it
                ' during element assembly reflects only that window.
                RateMAmax = 1.0E+32F

                System.Windows.Forms.Application.DoEvents()
                kc = 0

                ''↓ ============================== SD
                For ii = 1 To Nelem

                    If NumMat(ii) <> MatFlow(kfb) Then GoTo 220

                    buff = "要素" & Str(ii) & "   "

                    kv = 1
                    Call TimCal(kv, tbuff)
                    buff = buff + tbuff

                    MyGraphics.Clear(Color.White)
                    MyGraphics.DrawString(buff, MyFont, aBrush, 1, 1)

                    Call ElemMatrix(kfb, ii, Kcon, ik, Mband, Nst, ks, ke, mset)

                    '要素マトリクスの格納
                    If mset > 0 Then
                        ' Elements with `mset` ≤ 0 add nothing to the window.
                        StoreD(Mband, Nst, ks, ke)

                    End If

                    If kc < 99 Then

                        kc = kc + 1

                    Else

                        System.Windows.Forms.Application.DoEvents()
                        kc = 0

                    End If
220:            Next

                '固定境界の代入(1次元)
                For m = 1 To Npoint
                    If NumTransF(m) <> kfb Then GoTo 210

                    n = NumTransP(m)
                    l = Ndim * (n - 1)

                    For k = 1 To Ndim
                        If JfixF(m, k) <= 0 Then GoTo 140
                        j1 = l + k
                        If j1 >= Kstart And j1 <= Kend Then
                            vfix = VfixF(m, k)

                            For k1 = Nst + 1 To Kend1
                                ks = k1 - Nst    'S/Mの要素番号

                                If k1 = j1 Then
                                    '要素の抽出（0も代入）
                                    For k2 = 1 To Neu
                                        If k2 = Mband Then
                                            Tk(ks, k2) = 1.0
                                        Else
                                            Tk(ks, k2) = 0.0
                                        End If
                                    Next k2
                                    Tf(k1) = vfix
                                Else
                                    k2 = j1 + Mband - k1    '幅
                                    If k2 <= 0 Then GoTo 150
                                    If k2 > Neu Then GoTo 150
                                    Tf(k1) = Tf(k1) - Tk(ks, k2) * vfix
                                    Tk(ks, k2) = 0.0
                                End If
150:                        Next k1
                        End If
140:                Next k

210:
                Next m
                '↑↑ フラックスの格納後に代入

                '帯幅外の項の消去(Model D)
                If j < NDmatrix And i = j Then

                    For k1 = msta - Mband + 2 To msta
                        For k = msta - k1 + 2 To Mband
                            ks = k1 + Nst    'S/W行列位置
                            k2 = ks + k - 1
                            k3 = k + Mband - 1
                            Tf(ks) = Tf(ks) - Tk(k1, k3) * Tf(k2)
                            Tk(k1, k3) = 0.0
                        Next
                    Next

                End If

                j1 = Nst + 1
                j2 = Nst + msta

                If i < j Then
                    Kend1 = msta + Mband - 1
                Else
                    Kend1 = msta
                End If

                ' `ierror` from each window's forward step is what the caller receives, since
                ' nothing here checks it before the next window.
                Call Solver1SD(ierror, Mband, j1, j2, Kend1)

                System.Windows.Forms.Application.DoEvents()
            Next i

            Nst = NxF * (j - 1)
            j1 = Nst + 1
            j2 = Me1

            Call Solver2SD(Mband, j1, j2)

            System.Windows.Forms.Application.DoEvents()
        Next j

        ' Released only after all passes finish; this routine has no early exit.
        MyGraphics.Dispose()
        MyFont.Dispose()
        aBrush.Dispose()
    End Sub
    'Unsteady state analysis
    'Calculation of  temperatures
    Private Sub FlowAnalysisT(ByVal kfb As Integer, ByRef ierror As Integer)

        ' Builds and solves the whole banded system for block `kfb` in one pass, unlike the
        ' windowed steady routines.
        Dim i, j, k, ii As Integer
        Dim l, m As Integer
        Dim buff, tbuff As String
        Dim Neu, Mband, NST, Kcon, ik, kc As Integer
        Dim vfix As Double
        Dim icon As Single


        ''↓ ============================== グラフ表示準備
        Dim MyGraphics As System.Drawing.Graphics
        MyGraphics = PictureBox2.CreateGraphics()
        Const FontSizeG = 9
        Dim MyFont As New System.Drawing.Font("ＭＳ ゴシック", FontSizeG)
        '文字の色
        Dim aBrush As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

        tbuff = ""

        '1----接点数の計算
        Mband = MbandF(kfb)

        Neu = 2 * Mband - 1
        ' NST holds the total equation count here. Because VB names are case-insensitive, this is
        ' the same identifier that holds the window offset in the steady routines, with a
        ' different meaning.
        NST = NpointF(kfb) * Ndim
        'Dimension of Matrix
        For i = 1 To NST
            Tf(i) = 0.0
            For j = 1 To Neu
                Tk(i, j) = 0.0
            Next j
        Next i

        '2----パラメータリセット
        Kcon = 1
        ' The ElemMatrix flag follows the Kconv setting, as in the steady temperature solve.
        If Kconv = 0 Then
            ik = 0
        Else
            ik = 1
        End If
        ' Starts very large so the time-step check after assembly passes unless element assembly
        ' lowers it.
        RateMAmax = 1.0E+32F
        '要素ループ
        kc = 0
        ''↓ ============================== SD
        For ii = 1 To Nelem

            If NumMat(ii) <> MatFlow(kfb) Then GoTo 220

            buff = "要素" & Str(ii) & "   "

            Call TimCal(1, tbuff)
            buff = buff + tbuff

            MyGraphics.Clear(Color.White)
            MyGraphics.DrawString(buff, MyFont, aBrush, 1, 1)

            ' The window arguments are zero because Store works on the full system; Store is
            ' called for every matching element without an `mset` test.
            Call ElemMatrix(kfb, ii, Kcon, ik, Mband, 0, 0, 0, 0)

            '要素マトリクスの格納

            Call Store(Mband)

            If kc < 99 Then

                kc = kc + 1

            Else

                System.Windows.Forms.Application.DoEvents()
                kc = 0

            End If
220:    Next ii

        ' Stops the whole program with `End` when the step is too large. For example, Dtime=0.5
        ' and RateMAmax=0.1 give a ratio of 5, reported as "about 5 times too large".
        If Dtime > RateMAmax Then
            icon = Dtime / RateMAmax
            buff = "計算時間間隔が" & Str(icon) & "倍ぐらい大き過ぎます！"
            MsgBox(buff, MsgBoxStyle.OkOnly, "計算エラー")
            End
        End If

        For i = 1 To Npoint
            If NumTransF(i) <> kfb Then GoTo 600

            j = NumTransP(i)
            l = Ndim * (j - 1)

            For m = 1 To Ndim
                If JfixF(i, m) <= 0 Then GoTo 540
                ' `k` is the global equation of component m of point j; RestCond applies its fixed
                ' value across the NST rows with band Mband.
                k = l + m
                vfix = VfixF(i, m)
                '行列への代入
                Call RestCond(k, Mband, NST, vfix)
540:
            Next m
600:    Next i

        System.Windows.Forms.Application.DoEvents()

        ' A negative `ierror` skips the backward step and goes straight to releasing the drawing
        ' objects.
        Call Solver1(ierror, Mband, NST)
        If ierror < 0 Then GoTo 2000

        '温度分布
        Tf(NST) = Tf(NST) / Tk(NST, Mband)

        System.Windows.Forms.Application.DoEvents()

        ' Solver2 runs only after the last entry has been divided by its column-Mband coefficient.
        Call Solver2(Mband, NST)

2000:
        MyGraphics.Dispose()
        MyFont.Dispose()
        aBrush.Dispose()

        Return
    End Sub


#End Region


#Region "定常解析"
    ''' <summary>
    ''' Returns in `aat` the largest |Tf| and in `bbt` the largest |Tf-Told| over entries 1..Npoint;
    ''' both stay 0 when Npoint is 0.
    ''' </summary>
    Private Sub FluctCheckT(ByRef aat As Double, ByRef bbt As Double)
        '' ============================== 変動判定
        Dim j As Integer
        Dim dd, ddz As Double

        aat = 0.0
        bbt = 0.0


        For j = 1 To Npoint

            dd = Math.Abs(Tf(j))
            ddz = Math.Abs(Tf(j) - Told(j))

            If dd > aat Then aat = dd
            If ddz > bbt Then bbt = ddz

        Next

    End Sub
    ''' <summary>
    ''' For points of block `kfb`, returns in `bb` the largest change of Tf against Vold(kfb) over
    ''' three components per point, and in `bba` the largest |Tf| times EpsCalc, the tolerance to
    ''' compare `bb` against.
    ''' </summary>
    Private Sub FluctCheckV(ByVal kfb As Integer, ByRef bb As Double,
                            ByRef bba As Double)
        Dim i, j, jjst, jj As Integer
        Dim aa, dd, ddz As Double

        aa = 0.0 : bb = 0.0

        For i = 1 To Npoint
            If NumTransF(i) <> kfb Then GoTo 300

            ' First equation of the point's components, as in the solvers: (NumTransP-1)*Ndim+1.
            jjst = (NumTransP(i) - 1) * Ndim + 1

            For j = 0 To 2
                jj = jjst + j
                ' Skips non-positive indices. With Ndim=3 and NumTransP(i)=0, jjst=-2, so -2, -1
                ' and 0 are all skipped.
                If jj <= 0 Then GoTo 200
                dd = Math.Abs(Tf(jj))
                ddz = Math.Abs(Tf(jj) - Vold(kfb, jj))
                If dd > aa Then aa = dd
                If ddz > bb Then bb = ddz
200:        Next j
300:    Next i

        bba = aa * EpsCalc

    End Sub
#End Region

#Region "要素面の流出入量の計算"
    ''' <summary>
    ''' For each flow path m, integrates the normal velocity over element faces. It writes a
    ''' per-face table and inflow/outflow totals to SwK when kout &gt; 0. It sets `kh` to -1 when a
    ''' path's inflow and outflow magnitudes differ too much. `kh` is reset once before the path
    ''' loop, so any bad path marks the whole call.
    ''' </summary>
    Private Sub FvolumeCalc(ByRef kh As Integer, ByVal kout As Integer)
        Dim isys, i, j, k, m, Ns, m1, m2 As Integer
        Dim jie, isn, istart, ie, [is], kg, mm, k9, m9, h9, KNN, KeyS As Integer
        Dim Kside, Nside4 As Integer
        Dim buf, msg As String
        Dim alfa0, alfaT, Uave As Single
        Dim Sum1, UaveI, Eps1, Utau6, VarM6, A0, Tgp As Single
        Dim SumS, SumTG As Single
        Dim Sum1I, SumI, SumSideI, Sum1O, SumO, SumSideO As Single
        Dim KeySurf(8) As Integer
        Dim GITA1(3), RXG(2, 3), VecN(3), RXG1(2, 3) As Double
        Dim JacoD, PosS, PosT, sum3, dd, Ugp, Vgp, Wgp, SNV As Double

        ' ReDim reallocates both arrays zeroed on every call.
        ReDim KdrawElem(Nelem), KSelem(Nelem, 6)
        Kside = 6
        Nside4 = 20

        '' ============================== クリア
        buf = "-------------------------------------------------------"
        If kout > 0 Then
            SwK.WriteLine(buf)
            SwK.WriteLine("＊＊ 要素面の流出入量の出力 ＊＊")
        End If

        kh = 0

        For m = 1 To MFlow
            Eps1 = 0.0

            For j = 1 To 2
                Utau6 = Math.Abs(VarMax(m, j))
                If Utau6 > Eps1 Then Eps1 = Utau6
            Next

            ' Faces whose mean normal velocity is within 1e-5 of the path's largest VarMax
            ' magnitude are ignored; e.g. a max of 2.0 gives a cutoff of 2e-5.
            VarM6 = Eps1 * 1.0E-05

            For i = 1 To Nelem

                ' Marks only elements whose material maps through MatRF to path m.
                If MatRF(NumMat(i)) = m Then
                    KdrawElem(i) = 1
                Else
                    KdrawElem(i) = 0
                End If
            Next

            ' Face loop below integrates only faces whose KSelem entry is still zero after this
            ' call.
            Call InnerCheck2(1, Nelem)

            If kout > 0 Then
                buf = "＊ 流路番号 ＊,  " & Str(m)
                SwK.WriteLine(buf)
                SwK.WriteLine("＜要素番号、面番号、面積、流出量、平均流速、平均温度＞")
            End If

            'Initialize
            SumI = 0.0

            SumO = 0.0

            Sum1I = 0.0

            Sum1O = 0.0

            SumSideI = 0.0

            SumSideO = 0.0

            '要素ループ
            '
            '添字 I: 要素
            '    E：面の接点番号
            '   EG:面のガウス点番号
            'ループ順  要素ループ⇒　面ループ，⇒　面のガウス点ループ

            For ie = 1 To Nelem

                If KdrawElem(ie) <= 0 Then GoTo 20
                '要素面ループ
                For Ns = 1 To Kside
                    If KSelem(ie, Ns) <> 0 Then GoTo 30
                    '要素面の境界条件を求める
                    Call SurfaceCond(Ns, KeyS, KeySurf, GITA1)
                    '面のノードの座標値、温度値、速度値を得る
                    For [is] = 1 To Nside4
                        jie = NNelem(ie, [is])
                        isn = NumTransP(jie)

                        XE([is]) = Xdata(jie)
                        YE([is]) = Ydata(jie)
                        ZE([is]) = Zdata(jie)
                        ' Velocities come from Tff through the NumTransP mapping, while the
                        ' temperature comes from Tft indexed by node number directly.
                        istart = (isn - 1) * Ndim + 1

                        For j = 0 To 2
                            i = istart + j
                            Select Case j
                                Case 0
                                    UE([is]) = Tff(m, i)
                                Case 1
                                    VE([is]) = Tff(m, i)
                                Case 2
                                    WE([is]) = Tff(m, i)
                            End Select
                        Next
                        TE([is]) = Tft(jie)
                    Next
                    '面の境界の補間パラメータを求める
                    Sum1 = 0.0
                    SumS = 0.0
                    SumTG = 0.0

                    ' KeyS chooses which two local coordinates (k, m1) vary over the Gauss points;
                    ' GITA1(m2) is not assigned here and keeps what SurfaceCond left in it.
                    Select Case KeyS
                        Case 1
                            k = 1 : m1 = 2 : m2 = 3
                        Case 2
                            k = 1 : m1 = 3 : m2 = 2
                        Case 3
                            k = 2 : m1 = 3 : m2 = 1
                    End Select

                    isys = 0

                    ' `isys` numbers the Ngaus*Ngaus face points 1, 2, … in order and selects the
                    ' UG/VG/WG/TG values and the XG/YG/ZG positions used below.
                    For kg = 1 To Ngaus
                        PosS = PosGaus(kg)

                        For mm = 1 To Ngaus

                            GITA1(k) = PosS
                            GITA1(m1) = PosGaus(mm)
                            PosT = GITA1(m1)
                            isys = isys + 1
                            '面のガウス点の形状関数の計算
                            Call ShapeFunc(1, GITA1(1), GITA1(2), GITA1(3))
                            Call JacobElem2S(1, ie, isys, JacoD, KeySurf)

                            Ugp = UG(isys)
                            Vgp = VG(isys)
                            Wgp = WG(isys)
                            Tgp = TG(isys)
                            sum3 = 0.0
                            '要素面のジャコビアの計算
                            For i = 1 To 3
                                dd = RinvJ(i, m2)
                                sum3 = sum3 + dd * dd
                            Next
                            ' Area weight of this Gauss point: length of column m2 of RinvJ times
                            ' both Gauss weights; Sum1 therefore accumulates the face area.
                            sum3 = Math.Sqrt(sum3) * WeightG(kg) * WeightG(mm)
                            Sum1 = Sum1 + sum3
                            ' The normal is found numerically: for each tangent direction,
                            ' positions at ±0.01 in local coordinates give a difference vector,
                            ' and their cross product is the normal.
                            For k9 = 1 To 2
                                For m9 = 1 To 2

                                    If m9 = 1 Then
                                        Select Case k9
                                            Case 1
                                                GITA1(k) = PosS - 0.01
                                            Case 2
                                                ' Resets the k coordinate to PosS, which the first
                                                ' direction left at PosS+0.01, before perturbing the
                                                ' m1 coordinate.
                                                GITA1(k) = PosS
                                                GITA1(m1) = PosT - 0.01
                                        End Select

                                    Else
                                        Select Case k9
                                            Case 1
                                                GITA1(k) = PosS + 0.01
                                            Case 2
                                                GITA1(m1) = PosT + 0.01
                                        End Select
                                    End If

                                    Call ShapeFunc(1, GITA1(1), GITA1(2), GITA1(3))
                                    Call JacobElem2S(0, ie, isys, JacoD, KeySurf)

                                    RXG(m9, 1) = XG(isys)
                                    RXG(m9, 2) = YG(isys)
                                    RXG(m9, 3) = ZG(isys)
                                Next

                                For h9 = 1 To 3
                                    RXG1(k9, h9) = RXG(2, h9) - RXG(1, h9)
                                Next
                            Next

                            '面に垂直な法線ベクトルの計算

                            VecN(1) = RXG1(1, 2) * RXG1(2, 3) - RXG1(1, 3) * RXG1(2, 2)
                            VecN(2) = RXG1(1, 3) * RXG1(2, 1) - RXG1(1, 1) * RXG1(2, 3)
                            VecN(3) = RXG1(1, 1) * RXG1(2, 2) - RXG1(1, 2) * RXG1(2, 1)

                            KNN = 0

                            ' Normal sign rule: for KeyS 2 the normal is flipped on the face where
                            ' GITA1(2) is positive, for the other keys where GITA1(m2) is
                            ' negative.
                            If KeyS = 2 Then
                                If GITA1(2) > 0 Then KNN = 1
                            Else
                                If GITA1(m2) < 0 Then KNN = 1
                            End If
                            If KNN > 0 Then
                                For m9 = 1 To 3
                                    VecN(m9) = -VecN(m9)
                                Next
                            End If

                            dd = 0.0
                            For m9 = 1 To 3
                                dd = dd + VecN(m9) * VecN(m9)
                            Next

                            ' The normal is scaled to unit length, so SNV is the velocity
                            ' component along it.
                            dd = Math.Sqrt(dd)

                            For m9 = 1 To 3
                                VecN(m9) = VecN(m9) / dd
                            Next
                            'Side velocity on area unit
                            SNV = Ugp * VecN(1) + Vgp * VecN(2)
                            SNV = SNV + Wgp * VecN(3)
                            ' SumS is the signed flow through the face; SumTG weights temperature
                            ' by the absolute flow, so mixed-sign faces still add positive weight.
                            SumS = SumS + SNV * sum3                           'terms of velocity
                            SumTG = SumTG + Tgp * Math.Abs(SNV) * sum3          'terms of temperature
                        Next
                    Next
                    ' A0 is the area-mean normal velocity, tested against the cutoff VarM6.
                    A0 = SumS / Sum1

                    If Math.Abs(A0) > VarM6 Then

                        ' Flow-weighted mean temperature; e.g. SumS=-2, SumTG=40 gives 20.
                        alfaT = SumTG / Math.Abs(SumS)
                        If kout > 0 Then
                            msg = Str(ie)
                            msg = msg & ",  " & Str(Ns)
                            msg = msg & ",  " & Str(Sum1)
                            msg = msg & ",  " & Str(SumS)
                            msg = msg & ",  " & Str(A0)
                            msg = msg & ",  " & Str(alfaT)
                            SwK.WriteLine(msg)
                        End If

                        ' Negative total flow counts the face as inflow, otherwise as outflow;
                        ' area, flow and temperature sums are kept per side.
                        If SumS < 0.0 Then
                            Sum1I = Sum1I + SumS
                            SumI = SumI + Sum1
                            SumSideI = SumSideI + SumTG
                        Else
                            Sum1O = Sum1O + SumS
                            SumO = SumO + Sum1
                            SumSideO = SumSideO + SumTG
                        End If


                    End If

30:             Next Ns

20:         Next ie

            ' Guards the mean inflow velocity when no inflow face passed the cutoff.
            If SumI = 0.0 Then
                UaveI = 0.0
            Else
                UaveI = Sum1I / SumI
            End If

            If kout > 0 Then

                If SumO = 0.0 Then
                    Uave = 0.0
                Else
                    Uave = Sum1O / SumO
                End If

                alfa0 = -SumSideI / Sum1I
                alfaT = SumSideO / Sum1O

                SwK.WriteLine("［流入側合計］面積、流量、平均流速、平均温度")

                msg = "    " & Str(SumI)
                msg = msg & ",  " & Str(Sum1I)
                msg = msg & ",  " & Str(UaveI)
                msg = msg & ",  " & Str(alfa0)
                SwK.WriteLine(msg)
                SwK.WriteLine("［流出側合計］面積、流量、平均流速、平均温度")
                msg = "    " & Str(SumO)
                msg = msg & ",  " & Str(Sum1O)
                msg = msg & ",  " & Str(Uave)
                msg = msg & ",  " & Str(alfaT)

                SwK.WriteLine(msg)
            End If

            ' The inflow total is negated, so both values compare as positive magnitudes.
            alfa0 = -Sum1I
            alfaT = Sum1O

            ' And binds tighter than Or, so this flags a path with flow on exactly one side; a
            ' path with no counted flow at all leaves `kh` unchanged.
            If alfa0 > 0.0 And alfaT = 0.0 Or
                            alfa0 = 0.0 And alfaT > 0.0 Then
                kh = -1
            ElseIf alfa0 > 0.0 And alfaT > 0.0 Then

                ' Swaps so the ratio is smaller over larger: inflow 10, outflow 8.5 gives 0.85,
                ' which sets kh=-1; 10 and 9.5 gives 0.95, which passes.
                If alfa0 > alfaT Then
                    alfaT = alfa0
                    alfa0 = Sum1O
                End If

                alfa0 = alfa0 / alfaT

                If alfa0 < 0.9 Then kh = -1
            End If
        Next m

    End Sub
#End Region

    '' ============================== 熱流束の設定
    Private Sub HeatFluxSet()

        ' For each entry of KsurfFlux (element, face), integrates the flux value Pnorm times the
        ' shape functions over that face and subtracts the result from Tf at the face's 8 nodes.
        ' It adds onto whatever Tf already holds and never clears it.
        Dim i, ne, [IS], nb, NuQT, jj, NP, i9 As Integer
        Dim Ns As Integer
        Dim KeyS, k, m2, n2 As Integer
        Dim KeySurf(8) As Integer
        Dim gpos(3) As Double
        Dim JacoD, XWeight, gg, heatflux As Double

        nb = 20

        For NuQT = 1 To Nflux

            '成分の抽出
            [IS] = KsurfFlux(NuQT, 1)    '要素番号

            '要素面の境界条件を求める（要素の面番号）
            Call SurfaceCond(KsurfFlux(NuQT, 2), KeyS, KeySurf, gpos)

            '要素の面を構成するノード毎の座標を読み込む

            For i = 1 To nb
                NP = NNelem([IS], i)
                XE(i) = Xdata(NP)
                YE(i) = Ydata(NP)
                ZE(i) = Zdata(NP)
            Next
            '法線単位ベクトルの要素方向成分を求める
            heatflux = Pnorm(NuQT)
            'Gauss積分幅の計算
            Select Case KeyS
                Case 1
                    k = 1 : m2 = 2 : n2 = 3
                Case 2
                    k = 1 : m2 = 3 : n2 = 2
                Case 3
                    k = 2 : m2 = 3 : n2 = 1
            End Select


            ' `ne` numbers the Ngaus*Ngaus face points for JacobElem2; gpos(n2) is not set here
            ' and keeps what SurfaceCond left.
            ne = 0

            For Ns = 1 To Ngaus

                gpos(k) = PosGaus(Ns)
                For i9 = 1 To Ngaus

                    gpos(m2) = PosGaus(i9)

                    ne = ne + 1

                    Call ShapeFunc(1, gpos(1), gpos(2), gpos(3))

                    Call JacobElem2([IS], ne, JacoD, KeySurf)


                    XWeight = 0.0

                    For i = 1 To 3

                        gg = RinvJ(i, n2)

                        XWeight = XWeight + (gg * gg)

                    Next

                    ' Area weight: length of column n2 of RinvJ times both Gauss weights, the same
                    ' construction as in FvolumeCalc.
                    XWeight = Math.Sqrt(XWeight) * WeightG(Ns) * WeightG(i9)
                    '分担幅を求める
                    For i = 1 To 8

                        ' KeySurf gives the element-local numbers of the 8 face nodes. Tf is
                        ' indexed by the global node number NP here, without the NumTransP mapping
                        ' used for equations elsewhere.
                        jj = KeySurf(i)
                        NP = NNelem([IS], jj)
                        Tf(NP) = Tf(NP) - heatflux * Shape(jj) * XWeight

                    Next

                Next
            Next
        Next

    End Sub

End Class
