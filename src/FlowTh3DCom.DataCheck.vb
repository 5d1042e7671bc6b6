' Validates the mesh, material and boundary data held in module-level state before an analysis
' runs. It also finds where two straight 2-D edges cross, and asks before unsaved changes are
' discarded. DataCheck runs its checks in a fixed order, from counts, element connectivity and
' coordinates to materials, restraints and heat boundaries. Each failure increments num and writes
' one numbered message into s. Reaching ten messages hands s to ErrorDisp with first argument 1
' and exits; a full pass hands any errors over with argument 0. CrosPoint reports no crossing as
' alphab = -1, and DataStoreCheck reads and may clear the KdataChange flag.
Imports Microsoft.VisualBasic.Interaction
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Partial Module FlowTh3DCom
    ''' <summary>
    ''' Returns the number of messages collected through num. kdisp = 1 shows an "OK" message box
    ''' only when no error is found. Every increment of num is either one of the first four checks,
    ''' which can add at most four, or is followed by a num = 10 test that stops. So num never
    ''' exceeds 10 and s(num) stays inside the array.
    ''' </summary>
    Public Sub DataCheck(ByVal kdisp As Integer, ByRef num As Integer)
        Dim a As String, b As String
        Dim i As Integer, kdim As Integer, nselemax As Integer
        Dim n As Integer, iq As Integer
        Dim iii As Integer, nn As Integer
        Dim mm As Integer, j As Integer
        Dim n1 As Integer, n2 As Integer
        Dim ib As Integer, nb As Integer, nc As Integer
        Dim x1 As Single, x2 As Single, x3 As Single
        ' Indices run 0 to 10; messages occupy 1..num and index 0 is never written.
        Dim s(10) As String
        ' One flag per node number, 0..Npoint. Reallocated twice below, so each pass starts with
        ' every flag at zero.
        Dim kelem() As Integer
        '   番号定数
        kdim = 6
        nselemax = 20
        '
        b = "になっています！"
        num = 0
        '   節点数
        If Npoint < 20 Then
            num = num + 1
            a = "Error" + LTrim(Str(num))
            s(num) = a + "  節点数が不足です！"
        End If
        '   要素数
        If Nelem < 1 Then
            num = num + 1
            a = "Error" + LTrim(Str(num))
            s(num) = a + "  要素数が" + Str(Nelem) + b
        End If
        '   材料数
        If Nmat < 2 Then
            num = num + 1
            a = "Error" + LTrim(Str(num))
            s(num) = a + "  材料データ数が不足です！"
        End If
        '   速度・圧力固定がない場合
        If NboundP < 1 And NboundS < 1 Then
            num = num + 1
            a = "Error" + LTrim(Str(num))
            s(num) = a + "  節点や面の速度・圧力固定がありません！"
        End If
        '   要素内部節点番号のチェック
        For i = 1 To Nelem
            '
            '   材料番号
            iq = NumMat(i)
            ' Material numbers must lie in 1..Nmat, because later code indexes the material arrays
            ' with them.
            If iq < 1 Or iq > Nmat Then
                num = num + 1
                a = "Error" + LTrim(Str(num))
                a = a + "  要素番号" + Str(i) + "で"
                s(num) = a + " 材料番号が" + Str(iq) + b
                If num = 10 Then
                    '   エラー数が１０になったら停止
                    ErrorDisp(1, num, s)
                    Exit Sub
                End If
            End If
            '   節点番号のチェック
            For n = 1 To nselemax
                iq = NNelem(i, n)
                ' Unlike other checks, this one stops at once whatever num is. Later loops use
                ' NNelem values directly as indices into kelem(Npoint), so an out-of-range node
                ' number would index outside that array.
                If iq < 1 Or iq > Npoint Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  要素番号" + Str(i) + "の"
                    a = a + " 節点番号" + Str(iq)
                    s(num) = a + "は定義されていません！"
                    ErrorDisp(1, num, s)
                    Exit Sub
                Else
                    '   同じ節点番号の存在チェック
                    If n < nselemax Then
                        For j = n + 1 To nselemax
                            mm = NNelem(i, j)
                            If iq = mm Then
                                num = num + 1
                                a = "Error" + LTrim(Str(num))
                                a = a + "  要素番号" + Str(i) + "で"
                                a = a + " ２つの節点番号が" + Str(iq)
                                s(num) = a + b
                                If num = 10 Then
                                    '   エラー数が１０になったら停止
                                    ErrorDisp(1, num, s)
                                    Exit Sub
                                End If
                            End If
                        Next j
                    End If
                End If
            Next n
        Next i
        '   同じ座標位置チェック
        For n1 = 1 To Npoint - 1
            For n2 = n1 + 1 To Npoint
                x1 = Xdata(n1) - Xdata(n2)
                x2 = Ydata(n1) - Ydata(n2)
                x3 = Zdata(n1) - Zdata(n2)
                If x1 = 0 And x2 = 0 And x3 = 0 Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  節点番号" + Str(n1) + "、" + Str(n2)
                    s(num) = a + "が 同じ座標位置" + b
                    If num = 10 Then
                        '   エラー数が１０になったら停止
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
            Next n2
        Next n1
        '   使われていない節点のチェック
        ReDim kelem(Npoint)
        For i = 1 To Nelem
            For n = 1 To 20
                kelem(NNelem(i, n)) = 1
            Next n
        Next i
        For n = 1 To Npoint
            If kelem(n) = 0 Then
                num = num + 1
                a = "Error" + LTrim(Str(num))
                s(num) = a + "  節点番号" + Str(n) + "が使われていません！"
                '   エラー数が１０になったら停止
                If num = 10 Then
                    ErrorDisp(1, num, s)
                    Exit Sub
                End If
            End If
        Next n
        '   同一要素内で２重使用される節点のチェック
        ReDim kelem(Npoint)
        For i = 1 To Nelem
            '    角節点
            For n = 1 To 7 Step 2
                iq = NNelem(i, n)
                If kelem(iq) = 0 Then
                    kelem(iq) = 1
                End If
            Next n
            '   辺の中間節点
            For n = 13 To 19 Step 2
                iq = NNelem(i, n)
                If kelem(iq) = 0 Then
                    kelem(iq) = 1
                End If
            Next n
        Next i
        '   角節点と中間節点の２重使用チェック
        For i = 1 To Nelem
            '   辺の中間節点
            For n = 2 To 8 Step 2
                iq = NNelem(i, n)
                ' A node in one of the eight flagged slots of any element that also appears here
                ' in any element is reported. The report is repeated for each such occurrence.
                If kelem(iq) > 0 Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    s(num) = a + "  節点番号" + Str(iq) + "が頂点と中間節点に使われています！"
                    ' エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
            Next n
            '   面の中間節点
            For n = 9 To 12
                iq = NNelem(i, n)
                If kelem(iq) > 0 Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    s(num) = a + "  節点番号" + Str(iq) + "が頂点と中間節点に使われています！"
                    ' エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
            Next n
            '   辺の中間節点
            For n = 14 To 20 Step 2
                iq = NNelem(i, n)
                If kelem(iq) > 0 Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    s(num) = a + "  節点番号" + Str(iq) + "が頂点と中間節点に使われています！"
                    ' エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
            Next n
        Next i
        '   材料定数のチェック
        For n = 1 To Nmat
            If Rou(n) <= 0 Then
                num = num + 1
                a = "Error" + LTrim(Str(num))
                a = a + "  材料番号" + Str(n) + "で"
                s(num) = a + " 密度が" + Str(Rou(n)) + b
                '   エラー数が１０になったら停止
                If num = 10 Then
                    ErrorDisp(1, num, s)
                    Exit Sub
                End If
            End If
            x1 = Ctherm(n)
            If x1 <= 0 Then
                num = num + 1
                a = "Error" + LTrim(Str(num))
                a = a + "  材料番号" + Str(n) + "で"
                s(num) = a + " 比熱が" + Str(x1) + b
                '   エラー数が１０になったら停止
                If num = 10 Then
                    ErrorDisp(1, num, s)
                    Exit Sub
                End If
            End If
            x1 = Rlamda(n)
            If x1 <= 0 Then
                num = num + 1
                a = "Error" + LTrim(Str(num))
                a = a + "  材料番号" + Str(n) + "で"
                s(num) = a + " 熱伝導率が" + Str(x1) + b
                '   エラー数が１０になったら停止
                If num = 10 Then
                    ErrorDisp(1, num, s)
                    Exit Sub
                End If
            End If
            If KindMat(n) = 0 Then
                '  粘度（基準）
                If Rmyu(n) = 0 Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  材料番号" + Str(n) + "で"
                    s(num) = a + "  材料の粘度（基準）が入力されていません！"
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
                '  粘度式の番号
                If Kvisc(n) < 0 Or Kvisc(n) > 4 Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  材料番号" + Str(n) + "で"
                    s(num) = a + "  粘度式の番号が" + Str(Kvisc(n)) + b
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
                '  粘度式の係数チェック
                If Kvisc(n) > 0 Then
                    ' nn is the highest coefficient index required, so 1 and 4 need A0..A2 and 2
                    ' and 3 need A0..A5. Any coefficient that is exactly zero is treated as not
                    ' entered.
                    Select Case Kvisc(n)
                        Case 1
                            nn = 2
                        Case 2
                            nn = 5
                        Case 3
                            nn = 5
                        Case 4
                            nn = 2
                    End Select
                    For j = 0 To nn
                        x1 = Avisc(n, j)
                        If x1 = 0 Then
                            num = num + 1
                            a = "Error" + LTrim(Str(num))
                            a = a + "  材料番号" + Str(n) + "で"
                            a = a + "  粘度式番号" + Str(Kvisc(n)) + "で"
                            a = a + "係数A" + LTrim(Str(j))
                            s(num) = a + "が入力されていません！"
                            '   エラー数が１０になったら停止
                            If num = 10 Then
                                ErrorDisp(1, num, s)
                                Exit Sub
                            End If
                        End If
                    Next j
                End If
            End If
        Next n
        '   速度・圧力固定節点の範囲チェック
        If NboundP > 0 Then
            For ib = 1 To NboundP
                n1 = NrestP(ib)
                If n1 < 1 Or n1 > Npoint Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  速度・圧力固定節点の固定番号" + Str(ib)
                    a = a + "の 節点番号" + Str(n1)
                    s(num) = a + "は定義されていません！"
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
                '   固定の有無
                nb = 0
                For j = 1 To Ndim
                    If JfixP(ib, j) Then
                        nb = 1
                        Exit For
                    End If
                Next j
                If nb = 0 Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  速度・圧力固定節点の固定番号" + Str(ib)
                    s(num) = a + "で固定がありません！"
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
            Next ib
        End If
        '   速度・圧力固定面の範囲チェック
        If NboundS > 0 Then
            For ib = 1 To NboundS
                '   要素番号チェック
                iii = KsurfRest(ib, 1)
                If iii < 1 Or iii > Nelem Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  速度・圧力固定面の固定番号" + Str(ib)
                    s(num) = a + "で　要素番号が" + Str(iii) + b
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
                '   面番号チェック
                iii = KsurfRest(ib, 2)
                If iii < 1 Or iii > kdim Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  速度・圧力固定面の固定番号" + Str(ib)
                    s(num) = a + "で 面番号が" + Str(iii) + b
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
                '   固定の有無
                nb = 0
                For j = 1 To Ndim
                    If JfixS(ib, j) Then
                        nb = 1
                        Exit For
                    End If
                Next j
                If nb = 0 Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  速度・圧力固定面の固定番号" + Str(ib)
                    s(num) = a + "で 固定がありません！"
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
            Next ib
        End If
        '   温度固定節点のチェック
        If NBtempP > 0 Then
            For ib = 1 To NBtempP
                ' 節点番号チェック
                n1 = NTrestP(ib)
                If n1 < 1 Or n1 > Npoint Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  温度固定節点の固定番号" + Str(ib) + "の"
                    a = a + " 節点番号" + Str(n1)
                    s(num) = a + "は定義されていません！"
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
            Next ib
        End If
        '   温度固定面のチェック
        If NBtempS > 0 Then
            For ib = 1 To NBtempS
                '   要素番号チェック
                iii = KsurfTrest(ib, 1)
                If iii < 1 Or iii > Nelem Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  温度固定面の固定番号" + Str(ib) + "で"
                    s(num) = a + " 要素番号が" + Str(iii) + b
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
                '   面番号チェック
                iii = KsurfTrest(ib, 2)
                If iii < 1 Or iii > kdim Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  温度固定面の固定番号" + Str(ib) + "で"
                    s(num) = a + " 面番号が" + Str(iii) + b
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
            Next ib
        End If
        ' Lets the user interface process pending messages between the long loops above and the
        ' face check that follows.
        Application.DoEvents()
        '   面のデータチェック
        InnerCheck2S()
        Application.DoEvents()
        '   熱流束境界のチェック
        If Nflux > 0 Then
            For ib = 1 To Nflux
                '   要素番号チェック
                nb = KsurfFlux(ib, 1)
                If nb < 1 Or nb > Nelem Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  熱流束境界の番号" + Str(ib) + "で"
                    s(num) = a + " 要素番号が" + Str(nb) + b
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
                '   面番号チェック
                nc = KsurfFlux(ib, 2)
                If nc < 1 Or nc > kdim Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  熱流束境界の番号" + Str(ib) + "で"
                    s(num) = a + " 面番号が" + Str(nc) + b
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                ElseIf nb >= 1 And nb <= Nelem Then
                    '   内部面指定チェック
                    If KSelem(nb, nc) > 0 Then
                        num = num + 1
                        a = "Error" + LTrim(Str(num))
                        a = a + "  熱流束境界の番号" + Str(ib) + "で"
                        s(num) = a + " 内部面が指定されています！"
                        '   エラー数が１０になったら停止
                        If num = 10 Then
                            ErrorDisp(1, num, s)
                            Exit Sub
                        End If
                    End If
                End If
            Next ib
        End If
        '   熱伝達境界のチェック
        If Namb > 0 Then
            For ib = 1 To Namb
                '   要素番号チェック
                nb = KsurfAmb(ib, 1)
                If nb < 1 Or nb > Nelem Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  熱伝達データの番号" + Str(ib) + "で"
                    s(num) = a + " 要素番号が" + Str(nb) + b
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
                '   面番号チェック
                nc = KsurfAmb(ib, 2)
                If nc < 1 Or nc > kdim Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  熱伝達データの番号" + Str(ib) + "で"
                    s(num) = a + " 面番号が" + Str(nc) + b
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                ElseIf nb >= 1 And nb <= Nelem Then
                    '   内部面指定チェック
                    If KSelem(nb, nc) > 0 Then
                        num = num + 1
                        a = "Error" + LTrim(Str(num))
                        a = a + "  熱伝達データの番号" + Str(ib) + "で"
                        s(num) = a + " 内部面が指定されています！"
                        '   エラー数が１０になったら停止
                        If num = 10 Then
                            ErrorDisp(1, num, s)
                            Exit Sub
                        End If
                    End If
                End If
            Next ib
        End If
        '   熱放射境界のチェック
        If Nrad > 0 Then
            For ib = 1 To Nrad
                '   要素番号チェック
                nb = KsurfRad(ib, 1)
                If nb < 1 Or nb > Nelem Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  熱放射データの番号" + Str(ib) + "で"
                    s(num) = a + " 要素番号が" + Str(nb) + b
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
                '   面番号チェック
                nc = KsurfRad(ib, 2)
                If nc < 1 Or nc > kdim Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  熱放射データの番号" + Str(ib) + "で"
                    s(num) = a + " 面番号が" + Str(nc) + b
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                ElseIf nb >= 1 And nb <= Nelem Then
                    '   内部面指定チェック
                    If KSelem(nb, nc) > 0 Then
                        num = num + 1
                        a = "Error" + LTrim(Str(num))
                        a = a + "  熱放射データの番号" + Str(ib) + "で"
                        s(num) = a + " 内部面が指定されています！"
                        '   エラー数が１０になったら停止
                        If num = 10 Then
                            ErrorDisp(1, num, s)
                            Exit Sub
                        End If
                    End If
                End If
            Next ib
        End If
        '   内部発熱のチェック
        If Nqint > 0 Then
            For ib = 1 To Nqint
                '   要素番号チェック
                n1 = Kelemq(ib)
                If n1 < 1 Or n1 > Nelem Then
                    num = num + 1
                    a = "Error" + LTrim(Str(num))
                    a = a + "  内部発熱の番号" + Str(ib) + "で"
                    s(num) = a + " 要素番号が" + Str(n1) + b
                    '   エラー数が１０になったら停止
                    If num = 10 Then
                        ErrorDisp(1, num, s)
                        Exit Sub
                    End If
                End If
            Next ib
        End If
        '   物体力のチェック
        If KBodyForce > 0 Then
            ' When body force is switched on, at least one acceleration component must be
            ' non-zero.
            If Accel(1) = 0 And Accel(2) = 0 And Accel(3) = 0 Then
                num = num + 1
                a = "Error" + LTrim(Str(num))
                s(num) = a + "  物体力の加速度が入力されていません！"
                '   エラー数が１０になったら停止
                If num = 10 Then
                    ErrorDisp(1, num, s)
                    Exit Sub
                End If
            End If
        End If
        '
        If num = 0 Then
            '   エラーチェックの最後の処理
            If kdisp = 1 Then
                a = "データのエラーチェックが終了しました！"
                MsgBox(a, MsgBoxStyle.OkOnly, "データＯＫ")
            End If
        Else
            ' Reached after a full pass with 1 to 9 errors; the early exits above pass 1 instead
            ' of 0.
            ErrorDisp(0, num, s)
        End If
    End Sub
    '   　要素辺同士の交点を計算する
    Private Sub CrosPoint(ByRef alphab As Single, ByRef beta As Single, ByVal eps As Single, _
                              ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal xbufc() As Single, _
                              ByVal ybufc() As Single)
        ' Finds where edge (xbuf(1),ybuf(1))–(xbuf(2),ybuf(2)) meets edge
        ' (xbufc(1),ybufc(1))–(xbufc(2),ybufc(2)). On success, alphab and beta are the crossing's
        ' distance from each edge's first point divided by that edge's length, i.e. fractions near
        ' 0..1. On failure alphab stays -1 and beta is left untouched.
        Dim a As Single, b As Single, c As Single, d As Single
        Dim e As Single, f As Single, g As Single, h As Single
        Dim xx As Single, yy As Single
        Dim temp1 As Single, temp2 As Single
        Dim ai As Single, aj As Single, eps2 As Single
        '
        alphab = -1
        eps2 = eps * eps
        '
        '   長さ初期化
        a = ybuf(2) - ybuf(1)
        c = -(xbuf(2) - xbuf(1))
        h = a * a + c * c
        ai = Math.Sqrt(h)
        b = ybufc(2) - ybufc(1)
        d = -(xbufc(2) - xbufc(1))
        h = (b * b + d * d)
        aj = Math.Sqrt(h)
        ' An edge shorter than eps has no usable direction, so no crossing is reported.
        If ai < eps Or aj < eps Then
            Exit Sub
        End If
        '   ２つの辺が平行の時
        If Math.Abs(a) < eps And Math.Abs(d) < eps Then
            xx = xbufc(1)
            yy = ybuf(1)
            c = xx - xbuf(1)
            d = yy - ybufc(1)
            temp1 = c * (xx - xbuf(2))
            temp2 = d * (yy - ybufc(2))
            ' A product (xx−x1)·(xx−x2) is negative when xx lies between the two endpoints.
            ' Allowing it up to eps² tolerates a point just past an end.
            If temp1 < eps2 And temp2 < eps2 Then
                alphab = Math.Abs(c) / ai
                beta = Math.Abs(d) / aj
            End If
            Exit Sub
        ElseIf Math.Abs(c) < eps And Math.Abs(b) < eps Then
            xx = xbuf(1)
            yy = ybufc(1)
            c = yy - ybuf(1)
            d = xx - xbufc(1)
            temp1 = c * (yy - ybuf(2))
            temp2 = d * (xx - xbufc(2))
            If temp1 < eps2 And temp2 < eps2 Then
                alphab = Math.Abs(c) / ai
                beta = Math.Abs(d) / aj
            End If
            Exit Sub
        End If
        '   ２辺が平行でない時
        e = a * xbuf(1) + c * ybuf(1)
        f = b * xbufc(1) + d * ybufc(1)
        ' g is the determinant of the two line equations, solved by Cramer's rule; |g| ≤ eps² is
        ' treated as parallel, with no crossing. Example: (0,0)–(2,2) and (0,2)–(2,0) give a=2,
        ' c=−2, e=0, b=−2, d=−2, f=−4 and g=−8. That yields xx=1, yy=1, and alphab = beta = √2/√8
        ' = 0.5.
        g = a * d - c * b
        If Math.Abs(g) <= eps2 Then
            Exit Sub
        End If
        xx = (e * d - f * c) / g
        yy = (f * a - e * b) / g
        '   ab上の辺内部にあるか否か
        c = xx - xbuf(1)
        d = yy - ybuf(1)
        temp1 = c * (xx - xbuf(2))
        temp2 = d * (yy - ybuf(2))
        If temp1 >= eps2 Or temp2 >= eps2 Then
            Exit Sub
        End If
        '   cd上の辺内部にあるか否か
        e = xx - xbufc(1)
        f = yy - ybufc(1)
        temp1 = e * (xx - xbufc(2))
        temp2 = f * (yy - ybufc(2))
        If temp1 < eps2 And temp2 < eps2 Then
            alphab = Math.Sqrt(c * c + d * d) / ai
            beta = Math.Sqrt(e * e + f * f) / aj
        End If
    End Sub
    '   データ保存のチェック
    Public Sub DataStoreCheck(ByRef ix As Integer)
        ' Returns ix = 0 when nothing has changed. Otherwise ix holds the MsgBoxResult of the
        ' Yes/No prompt, whose text begins with Fm.
        Dim a As String
        '
        '   データを変更しているとき
        ix = 0
        If KdataChange > 0 Then
            a = Fm + "ファイルが変更されていますが、保存なしでよいですか？"
            ix = MsgBox(a, MsgBoxStyle.YesNo, "データ変更の警告")
            ' Answering Yes clears the change flag, so a second call does not ask again until data
            ' is changed.
            If ix = MsgBoxResult.Yes Then
                KdataChange = 0
            End If
        End If
    End Sub
    
End Module
