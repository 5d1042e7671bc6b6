' Shows a 3D velocity-vector diagram of flow results and lets the user turn, zoom, pan and step
' back through views. Load reads three velocity components per node into Tfp, and DrawExecute
' offsets every node by its scaled velocity to build a second point set of arrow tips. Both sets
' get the same rotations and projection, and each sorted surface is painted with its edges and
' arrows into the bitmap PicImage. The flags InitFlag, KparamChange, KindRot and KmouseDrag are
' set by the handlers before a redraw, and they choose how much DrawExecute recomputes. Each plain
' redraw also saves the display settings into one of nine history slots, which Button6 restores in
' reverse order.
Option Explicit On
Imports System
Imports System.IO
Imports System.Math
Imports System.Drawing
Public Class FlowTh3DPos6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Off-screen drawing target shown through PictureBox1.Image. Pan and wheel zoom only repaint
    ''' scaled copies of it onto the control, so they never re-project the model. It is recreated
    ''' whenever the picture box changes size.
    ''' </summary>
    Dim PicImage As Bitmap
    Protected LabBuf, LabBuf2 As String
    ''' <summary>
    ''' InitFlag 0 makes DrawExecute rebuild the model coordinates and arrow tips, while 2 reuses
    ''' the current ones. KparamChange above 0 asks for a new projection, and Kbackward is nonzero
    ''' only while Button6 restores a saved view. KmouseDrag is 1 once a zoom drag starts and 2
    ''' while its dashed frame is on screen.
    ''' </summary>
    Dim InitFlag, Kbackward, KeyShift, KindRot, KmouseDrag, KparamChange, KwallDisp, LineWidth, Nstore As Integer
    Dim Carrow, DispFactor, DispmagStd, DispRatio As Single
    ''' <summary>
    ''' DrawRatio, Xmove and Ymove scale and offset the bitmap on the control. A control point e
    ''' maps back to a bitmap point as (e - move) / DrawRatio.
    ''' </summary>
    Dim DrawRatio, Xm0, Ym0, Xm1, Ym1, Xmb, Ymb, Xmove, Ymove As Single
    Dim XYfocus As Rectangle
    ''' <summary>
    ''' History slots indexed 0 to 8, with Nstore as the current slot. KdrawStore holds each slot's
    ''' per-element draw flags.
    ''' </summary>
    Dim KcomStore(8), KdispFlStore(8), KdrawStore(,) As Integer
    Dim KE1Store(8), KE2Store(8), KMDragStore(8), LineWStore(8) As Integer
    Dim CarrStore(8), DispFStore(8), DistFStore(8), HFactStore(8) As Single
    ''' <summary>
    ''' Arrow-tip points: each node's model position plus its velocity times DispmagStd *
    ''' DispFactor, kept in step with Xmodel/Ymodel/Zmodel through every transform.
    ''' </summary>
    Dim Xmodel2(), Ymodel2(), Zmodel2() As Single
    Dim Xscreen2(), Yscreen2(), Xview2(), Yview2(), Zview2() As Single

    ''' <summary>
    ''' Fills Tfp with node velocities. For node kp of flow path kd, the global node k3 =
    ''' NumTransRP(kd, kp) gets columns 1 to 3 of its row in Tfp(3*k3-2) to Tfp(3*k3); for example,
    ''' k3 = 5 fills slots 13, 14 and 15. With Mstat = 0 each flow-path block has three header lines
    ''' to skip. Otherwise the reader first looks for the time-mesh header numbered kset, and each
    ''' block then has two header lines.
    ''' </summary>
    Protected Overridable Sub CfileInput1U(ByVal kset As Integer, ByVal fxx As String)
        Dim kd, kp, k1, k3 As Integer
        Dim fin As StreamReader
        fin = New StreamReader(fxx)
        Using fin
        Dim bufd() As String

        If Mstat = 0 Then
            For kd = 1 To MFlow
' Loops back to this label until the first field matches the flow-path marker. The loop has no
' end-of-file test of its own.
TagC:           bufd = fin.ReadLine.Split(",")
                If bufd(0) <> "流路番号" Then GoTo TagC

                fin.ReadLine() ' 節点番号
                fin.ReadLine() ' 温度
                fin.ReadLine() ' 流速

                For kp = 1 To NpointF(kd)
                    k3 = NumTransRP(kd, kp) : k1 = 3 * k3 - 2

                    bufd = fin.ReadLine().Split(",")
                    Tfp(k1) = CType(bufd(1), Single)
                    Tfp(k1 + 1) = CType(bufd(2), Single)
                    Tfp(k1 + 2) = CType(bufd(3), Single)
                Next kp
            Next kd
        Else

TagNoUse:   bufd = fin.ReadLine.Split(",")
            If bufd(0) <> "＜時間メッシュ番号、時間＞" Then GoTo TagNoUse
            ' A time header whose number differs from kset is skipped, so earlier time steps in
            ' the file are passed over.
            If CInt(bufd(1)) <> kset Then GoTo TagNoUse

            For kd = 1 To MFlow    ' 流路ループ
TagD:           bufd = fin.ReadLine.Split(",")
                If bufd(0) <> "流路番号" Then GoTo TagD

                fin.ReadLine() ' 節点番号
                fin.ReadLine() ' 温度

                For kp = 1 To NpointF(kd)   ' 節点ループ
                    k3 = NumTransRP(kd, kp) : k1 = 3 * k3 - 2

                    bufd = fin.ReadLine().Split(",")
                    Tfp(k1) = CType(bufd(1), Single)
                    Tfp(k1 + 1) = CType(bufd(2), Single)
                    Tfp(k1 + 2) = CType(bufd(3), Single)
                Next kp
            Next kd
        End If

        End Using

    End Sub
    Private Sub CfileInput2U(ByVal fxx As String)
        Dim buf As String
        Dim kp, k3 As Integer
        Dim fin As StreamReader
        fin = New StreamReader(fxx)

        Do
            buf = fin.ReadLine
        Loop Until buf = "＊＊ 節点の結果出力 ＊＊"

        buf = fin.ReadLine
        For kp = 1 To Npoint
            k3 = 3 * kp - 2
            buf = fin.ReadLine
            Dim bufd = buf.Split(",")
        Next kp

        fin.Close()
    End Sub 'CfileInput2U
    ''' <summary>
    ''' Turns the arrow-tip model points into view coordinates: X stays, view Y takes model Z, and
    ''' view Z takes model Y pushed back by the eye-to-model distance. For example, (1, 2, 3) with
    ''' Rlenmodel 10 becomes (1, 3, 12). DrawExecute calls it with the same Rlenmodel as
    ''' CoordiChange so that arrow tails and tips line up.
    ''' </summary>
    Private Sub CoordiChange2(ByVal Rlenmodel As Single)
        Dim kp As Integer

        For kp = 1 To Npoint
            Xview2(kp) = Xmodel2(kp)
            Yview2(kp) = Zmodel2(kp) ' Y座標とZ座標を交換
            Zview2(kp) = Ymodel2(kp) + Rlenmodel
        Next kp

    End Sub
    ''' <summary>
    ''' Draws the arrows for the eight points SurfaceSet last put in KsurfPoint. Each shaft runs
    ''' from the node's base screen point to its tip screen point, and two barbs leave the tip at
    ''' ThetaA plus and minus a.
    ''' </summary>
    Protected Overridable Sub DispDraw(ByVal gr As Graphics)
        Dim ks, k1, k As Integer
        Dim L As Single
        Dim ThetaA As Single
        Dim ThetaB As Single
        Dim x1, y1, x2, y2, x3, y3 As Single
        Dim dx, dy As Single
        Dim pns As Pen
        pns = New Pen(System.Drawing.Color.Blue)
        pns.Width = LineWidth

        ' Eight points per surface, the same count SurfaceDraw2 uses when it fills Xdraw and
        ' Ydraw.
        Const klineA As Integer = 8
        Const a As Single = 2.618
        Const b As Single = 1.570796

        For ks = 1 To klineA
            k1 = KsurfPoint(ks) : x1 = Xscreen(k1) : y1 = Yscreen(k1)
            XYCalc(x1, y1)
            x2 = Xscreen2(k1) : y2 = Yscreen2(k1)
            XYCalc(x2, y2)
            gr.DrawLine(pns, x1, y1, x2, y2)
            dx = x2 - x1 : dy = y2 - y1
            ' Atan alone gives only -pi/2 to pi/2, so a leftward shaft gets pi added. For example,
            ' dx = -3 and dy = 0 gives ThetaA = pi, pointing left. A vertical shaft uses plus or
            ' minus b, which is half of pi.
            If dx <> 0 Then
                If dx > 0 Then
                    ThetaA = Atan(dy / dx)
                Else
                    ThetaA = Atan(dy / dx) + CSng(PI)
                End If
            Else
                If dy >= 0 Then
                    ThetaA = b
                Else
                    ThetaA = -b
                End If
            End If
            ' Barb length is 30% of the shaft times Carrow: a 20 px shaft with Carrow 1 gets 6 px
            ' barbs. A zero-length shaft gives zero-length barbs.
            L = CType(Sqrt(dx * dx + dy * dy), Single) * 0.3 * Carrow
            For k = 1 To 2
                If k = 1 Then
                    ThetaB = ThetaA + a
                Else
                    ThetaB = ThetaA - a
                End If
                x3 = x2 + L * Cos(ThetaB)
                y3 = y2 + L * Sin(ThetaB)
                gr.DrawLine(pns, x2, y2, x3, y3)
            Next k

        Next ks
        pns.Dispose()

    End Sub 'DispDraw
    ''' <summary>
    ''' Finds the largest velocity magnitude over the 20 nodes of each element in k1 to k2 whose
    ''' KdrawElem is above 0. Magnitudes are compared squared, and one Sqrt is taken at the end.
    ''' dispmag = dratio * diagonal / deltamax, where diagonal is the axis-box diagonal from
    ''' AxisMin/AxisMax, so the longest arrow spans dratio of the diagonal. For example, deltamax 2,
    ''' diagonal 10 and dratio 0.05 give dispmag 0.25. If every velocity is zero, deltamax stays 0
    ''' and dispmag is 1.
    ''' </summary>
    Private Sub DispScale(ByVal k1 As Integer, ByVal k2 As Integer, ByRef deltamax As Single, ByVal dratio As Single, ByRef dispmag As Single)
        Const max As Integer = 20
        Dim ke, kn, kd, k3, k, kk As Integer
        Dim delta2, deltam As Single

        deltamax = 0 : k3 = k1
        For ke = k3 To k2
            If KdrawElem(ke) > 0 Then
                For k = 1 To max
                    kn = NNelem(ke, k) : kd = 3 * (kn - 1)
                    delta2 = 0
                    For kk = 1 To 3
                        delta2 = delta2 + Tfp(kd + kk) ^ 2
                    Next kk
                    If delta2 > deltamax Then deltamax = delta2
                Next k
            End If
        Next ke

        If deltamax > 0 Then
            deltamax = Sqrt(deltamax)
            deltam = 0
            For kk = 1 To 3
                deltam = deltam + (AxisMax(kk) - AxisMin(kk)) ^ 2
            Next kk
            deltam = Sqrt(deltam)

            dispmag = dratio / (deltamax / deltam)

        Else
            dispmag = 1
        End If

    End Sub 'DispScale
    ''' <summary>
    ''' Keeps a 40 px margin on each side of the picture box. Callers run it after resizing the box
    ''' and before drawing.
    ''' </summary>
    Protected Overridable Sub DrawAreaSet()
        Xlower = 40 : Xupper = PictureBox1.Width - 40
        Ylower = 40 : Yupper = PictureBox1.Height - 40

    End Sub 'DrawAreaSet
    ''' <summary>
    ''' Main drawing pass. ParamInp first, which can itself lower InitFlag or raise KparamChange.
    ''' With InitFlag 0 the model is rebuilt from data: centred, arrow tips computed, and the start
    ''' rotation ZRotate applied. With KparamChange above 0 both point sets are re-projected and the
    ''' surfaces sorted. Every pass then draws, marks any picked node, and may save a history slot.
    ''' </summary>
    Private Sub DrawExecute(ByRef gr As Graphics)
        Dim buf As String
        Dim kp, kp2, k, k1, kelem As Integer

        Dim dpix As Single = gr.DpiX : Dim dpiy As Single = gr.DpiY
        Dim xlen, ylen, rlen, rlenm, deltamax, dispmag As Single
        xlen = Xupper - Xlower : ylen = Yupper - Ylower

        ParamInp()

        If InitFlag = 0 Then
            ' AxisCheck has to run before DispScale, which reads AxisMin/AxisMax for the diagonal.
            ' Rlenmax is taken only while it is 0 (Load resets it), so zooming into a subset keeps
            ' the same eye distance and height scale.
            AxisCheck(KE1, KE2, rlenm)
            If Rlenmax = 0 Then Rlenmax = rlenm
            ' After a zoom selection KmouseDrag is still 1, so recentring is skipped and the model
            ' keeps its current orientation.
            If KmouseDrag = 0 Then
                ' 座標軸の中心の座標をセット
                For k = 1 To 3
                    CenterPos(k) = 0.5 * (AxisMin(k) + AxisMax(k))
                Next k

                ' モデルの座標 ＝ モデルの座標 － CenterPos
                For kp = 1 To Npoint
                    Xmodel(kp) = Xdata(kp) - CenterPos(1)
                    Ymodel(kp) = Ydata(kp) - CenterPos(2)
                    Zmodel(kp) = Zdata(kp) - CenterPos(3)
                Next kp
            End If

            buf = "X座標 " + Str(AxisMin(1)) + "～" + Str(AxisMax(1))
            buf = buf + "    Y座標 " + Str(AxisMin(2)) + "～" + Str(AxisMax(2))
            buf = buf + "    Z座標 " + Str(AxisMin(3)) + "～" + Str(AxisMax(3))
            Label12.Text = buf

            DispScale(KE1, KE2, deltamax, DispRatio, dispmag)
            LabBuf = "速度ベクトル図    作画範囲の最大速度＝" + Str(deltamax)
            Label1.Text = Title + Cr + LabBuf + Space(7) + LabBuf2
            ' DispmagStd is fixed on the first pass, so arrows keep their scale when fewer
            ' elements are shown. The label above still reports the maximum for the current
            ' subset.
            If DispmagStd = 0 Then DispmagStd = dispmag

            If KmouseDrag = 0 Then
                ' モデルベクトル要素変位 成分の計算
                rlen = DispmagStd * DispFactor
                For kp = 1 To Npoint
                    ' For example, node 4 takes its components from Tfp(10) to Tfp(12).
                    kp2 = 3 * (kp - 1)
                    Xmodel2(kp) = Xmodel(kp) + rlen * Tfp(kp2 + 1)
                    Ymodel2(kp) = Ymodel(kp) + rlen * Tfp(kp2 + 2)
                    Zmodel2(kp) = Zmodel(kp) + rlen * Tfp(kp2 + 3)
                Next kp

                ' 視点の高さを計算
                Eyeh = Rlenmax * HFactor

                ' The same Z rotation goes to both point sets so arrows stay attached to their
                ' nodes. ZRotate is 30 for a fresh layout and 0 when handlers want no extra turn.
                TmatrixCalD(0.0, 0.0, ZRotate, TransMat)
                ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                ModelTrans(Npoint, Xmodel2, Ymodel2, Zmodel2)
            End If
        End If

        ' KparamChange 1 recomputes eye height from HFactor. 2, set after a shift-drag rotation,
        ' keeps the current Eyeh.
        If KparamChange > 0 Then
            ' 視点の高さを計算
            If KparamChange = 1 Then Eyeh = Rlenmax * HFactor
            ' 視点とモデルの距離を計算
            Rlenmodel = Rlenmax * DistFactor

            CoordiChange(Rlenmodel) : CoordiChange2(Rlenmodel)

            ' deltamax is reused here as a projection bound of 0.8 * Rlenmax, because the velocity
            ' maximum was only needed for the label.
            deltamax = 0.8 * Rlenmax

            PerspecCalc(KE1, KE2, deltamax, Xview, Yview, Zview, Xscreen, Yscreen)
            PerspecCalc(KE1, KE2, deltamax, Xview2, Yview2, Zview2, Xscreen2, Yscreen2)
            AxisCheck2(KE1, KE2, XaxisMin, XaxisMax, YaxisMin, YaxisMax)

            ' 座標軸の作画
            DrawScale(dpix, dpiy, xlen, ylen, XaxisMin, XaxisMax, YaxisMin, YaxisMax)

            ' A normal redraw rebuilds KSelem and the inner-line check. After a rotation or resize
            ' (KindRot 1), OuterReset runs instead.
            If KindRot = 0 Then
                ReDim KSelem(Nelem, 6)
                InnerCheck2(KE1, KE2)
            Else
                ' 画面外の要素を描画しないようにする
                OuterReset(KE1, KE2)
            End If

            EyeCheck(KE1, KE2)
            SurfSort(KE1, KE2)
        End If

        ' 速度ベクトル図の表示
        SurfaceDraw2(gr, KE1, KE2)

        If KmousePoint > 0 Then
            MousePointDisp(gr)
        End If

        ' 描画の保存
        If KindRot = 0 And Kbackward = 0 And KmousePoint = 0 Then
            ' When Nstore passes 8, slots 1 to 8 move down to 0 to 7 and the oldest is dropped.
            ' For example, Nstore 9 becomes 8, and the new state goes into slot 8.
            If Nstore > 8 Then
                Nstore = 8
                For k = 1 To Nstore
                    k1 = k - 1
                    For kelem = 1 To Nelem
                        KdrawStore(k1, kelem) = KdrawStore(k, kelem)
                    Next
                    KE1Store(k1) = KE1Store(k)
                    KE2Store(k1) = KE2Store(k)
                    KcomStore(k1) = KcomStore(k)
                    KMDragStore(k1) = KMDragStore(k)
                    KdispFlStore(k1) = KdispFlStore(k)
                    CarrStore(k1) = CarrStore(k)
                    DispFStore(k1) = DispFStore(k)
                    DistFStore(k1) = DistFStore(k)
                    HFactStore(k1) = HFactStore(k)
                    LineWStore(k1) = LineWStore(k)
                Next k
            End If

            ' Only elements KE1 to KE2 are saved, and Button6 restores the same range.
            For kelem = KE1 To KE2
                KdrawStore(Nstore, kelem) = KdrawElem(kelem)
            Next
            KE1Store(Nstore) = KE1
            KE2Store(Nstore) = KE2
            KcomStore(Nstore) = KcomSide
            KMDragStore(Nstore) = KmouseDrag
            KdispFlStore(Nstore) = KdispFlow
            CarrStore(Nstore) = Carrow
            DispFStore(Nstore) = DispFactor
            DistFStore(Nstore) = DistFactor
            HFactStore(Nstore) = HFactor
            LineWStore(Nstore) = LineWidth

        End If

        ' Clears the one-shot flags, so a later ReDrawExe only repaints unless a handler sets them
        ' again.
        KparamChange = 0
        KindRot = 0
        Application.DoEvents()
    End Sub 'DrawExecute
    ''' <summary>
    ''' Builds the dashed frame from the two corners in screen coordinates, which
    ''' DrawReversibleFrame needs. Drawing the same rectangle a second time erases it, which is how
    ''' MouseMove removes the previous frame.
    ''' </summary>
    Private Sub DrawFocusRect2()
        Dim wp As New Rectangle
        Dim p1, p2 As New Point
        ' Rectangle の各パラメータの設定
        If Xmouse(1) <= Xmouse(2) Then
            p1.X = Xmouse(1) : p2.X = Xmouse(2)
        Else
            p1.X = Xmouse(2) : p2.X = Xmouse(1)
        End If
        If Ymouse(1) <= Ymouse(2) Then
            p1.Y = Ymouse(1) : p2.Y = Ymouse(2)
        Else
            p1.Y = Ymouse(2) : p2.Y = Ymouse(1)
        End If

        ' 座標系の変換( クライアント → スクリーン )
        p1 = PictureBox1.PointToScreen(p1)
        p2 = PictureBox1.PointToScreen(p2)
        wp.X = p1.X : wp.Y = p1.Y
        wp.Width = p2.X - p1.X : wp.Height = p2.Y - p1.Y
        ControlPaint.DrawReversibleFrame(wp, Color.DarkGray, FrameStyle.Dashed)
    End Sub

    ''' <summary>
    ''' Renders into PicImage and resets zoom to 1 and pan to 0. InitFlag 2 makes later passes reuse
    ''' the model coordinates built here.
    ''' </summary>
    Private Sub InitDrawExe()
        PictureBox1.Image = PicImage
        Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
        gr.Clear(Color.White)
        DrawExecute(gr)
        DrawRatio = 1 : InitFlag = 2
        Xmove = 0 : Ymove = 0
        gr.Dispose()

        Application.DoEvents()
    End Sub 'InitDrawExe
    ''' <summary>
    ''' Applies the rotation part and the translation column of TransMat to the arrow-tip points in
    ''' place. pos holds the old coordinates so all three outputs are computed from them.
    ''' </summary>
    Private Sub ModelTrans2(ByVal nb As Integer)
        Dim kp, k, l As Integer
        Dim a As Single
        Dim pos(3) As Single
        For kp = 1 To nb
            pos(1) = Xmodel2(kp) : pos(2) = Ymodel2(kp) : pos(3) = Zmodel2(kp)
            For k = 1 To 3
                a = 0.0
                For l = 1 To 3
                    a = a + TransMat(k, l) * pos(l)
                Next l
                a = a + TransMat(k, 4)
                Select Case k
                    Case 1
                        Xmodel2(kp) = a
                    Case 2
                        Ymodel2(kp) = a
                    Case 3
                        Zmodel2(kp) = a
                End Select
            Next k
        Next kp
    End Sub
    ''' <summary>
    ''' Circles the picked node KmousePoint at its base screen point. Beside it, the node's speed
    ''' and its U, V and W components are written; for example, components (3, 4, 0) show a speed of
    ''' 5.
    ''' </summary>
    Protected Overridable Sub MousePointDisp(ByRef gr As Graphics)
        Dim buf As String
        Dim l, nlen, nelen, k3, mp As Integer
        Dim dxx, dyy, vel, xmc, ymc, xc, yc As Single
        Dim pos(3) As Single
        Dim pne As Pen : pne = New Pen(System.Drawing.Color.Purple)
        pne.Width = 3

        mp = KmousePoint

        k3 = 3 * mp - 2
        pos(1) = Tfp(k3) : pos(2) = Tfp(k3 + 1) : pos(3) = Tfp(k3 + 2)
        dxx = Xscreen(mp) : dyy = Yscreen(mp)
        XYCalc(dxx, dyy)

        Dim radius As Single : radius = 8.0
        Dim radius2 As Single = 2.0 * radius
        pne.DashStyle = Drawing2D.DashStyle.Solid
        gr.DrawEllipse(pne, dxx - radius, dyy - radius, radius2, radius2)
        pne.Dispose()
        dxx = dxx - radius

        ' Near the right edge, the label is moved left by an estimated 7 px per character of the
        ' longest component text plus 3.
        If Xupper - dxx < 121 Then
            nlen = Len(Str(pos(1)))
            For l = 2 To 3
                nelen = Len(Str(pos(l)))
                If nelen > nlen Then nlen = nelen
            Next l
            xmc = Xupper - 7 * (3 + nlen)
            If xmc < dxx Then dxx = xmc
        End If

        xc = 0.5 * (XaxisMax + XaxisMin)
        yc = 0.5 * (YaxisMax + YaxisMin)
        XYCalc(xc, yc)
        ymc = dyy
        ' Screen Y grows downward, so a node above the plot centre gets its label 54 px above. The
        ' label flips below if it would start above y 10, and a node below the centre flips up
        ' when its label would come within 50 px of Yupper.
        If dyy < yc Then
            dyy = ymc - radius - 54
            If dyy < 10 Then dyy = ymc + radius + 5
        Else
            dyy = ymc + radius + 5
            If Yupper < dyy + 50 Then dyy = ymc - radius - 54
        End If

        vel = Sqrt(pos(1) ^ 2 + pos(2) ^ 2 + pos(3) ^ 2)
        buf = "全速" + Str(vel) + vbCrLf

        buf = buf + "Ｕ " + Str(pos(1)) + vbCrLf
        buf = buf + "Ｖ " + Str(pos(2)) + vbCrLf
        buf = buf + "Ｗ " + Str(pos(3))

        DrawNodeVar(gr, 0, buf, dxx, dyy)

    End Sub
    ''' <summary>
    ''' Copies the values into the text boxes and KcomSide into the radio buttons. ParamInp reads
    ''' them back, so a later draw keeps what ParamDisp set.
    ''' </summary>
    Private Sub ParamDisp()
        TextDispAll()
        If KcomSide = 0 Then
            RadioButton3.Checked = True
        Else
            RadioButton4.Checked = True
        End If
    End Sub
    Private Sub ParamInp()
        TextInputAll()
        If RadioButton3.Checked Then
            KcomSide = 0
        Else
            KcomSide = 1
        End If
    End Sub
    ''' <summary>
    ''' Like InitDrawExe, but afterwards repaints the control with the current DrawRatio and pan.
    ''' This keeps the zoomed view, for example a 600 px bitmap at ratio 1.1 drawn 660 px wide.
    ''' </summary>
    Protected Sub ReDrawExe()
        PictureBox1.Image = PicImage
        Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
        gr.Clear(Color.White)
        DrawExecute(gr)
        gr.Dispose()

        Dim g As Graphics = PictureBox1.CreateGraphics()
        Dim kx, kyy As Integer
        kx = DrawRatio * PicImage.Width : kyy = DrawRatio * PicImage.Height
        g.Clear(Color.White)
        g.DrawImage(PicImage, Xmove, Ymove, kx, kyy)
        g.Dispose()

        Application.DoEvents()
    End Sub 'ReDrawExe
    ''' <summary>
    ''' Walks the NSdraw surfaces in the order given by KEorder/KSorder. For each one it fills the
    ''' polygon white, draws its arrows, then its four sides. Later surfaces paint over what earlier
    ''' ones drew.
    ''' </summary>
    Protected Overridable Sub SurfaceDraw2(ByRef gr As Graphics, ByVal k1 As Integer, ByVal k2 As Integer)
        Const klineA As Integer = 8
        Const klineB As Integer = 4
        Dim ke, ks, ksi, kp, kp1, kp2, kp3, k, kln, kp2chk As Integer
        Dim xx1, yy1, xx2, yy2 As Single

        For ks = 1 To NSdraw

            ke = KEorder(ks) : ksi = KSorder(ks)

            SurfaceSet(ke, ksi, KsurfPoint)

            For kp = 1 To klineA
                kp1 = KsurfPoint(kp)
                xx1 = Xscreen(kp1) : yy1 = Yscreen(kp1)

                XYCalc(xx1, yy1)
                Xdraw(kp) = xx1 : Ydraw(kp) = yy1
            Next kp

            PaintExe(gr, klineA, Color.White, 0)
            DispDraw(gr)

            For kp = 1 To klineB
                kln = KSideLine(ke, ksi, kp)

                kp2chk = 1 ' 共通辺の表示
                ' With KcomSide 0, a side that KinnerLine marks nonzero is not drawn.
                If KcomSide = 0 Then
                    If KinnerLine(kln) <> 0 Then
                        kp2chk = 0 ' 共通辺を描かない
                    End If
                End If

                If kp2chk > 0 Then
                    ' Side kp runs through points 2kp-1, 2kp and 2kp+1, wrapping past 8. For
                    ' example, kp = 4 uses points 7, 8 and 1.
                    kp2 = 2 * kp - 1
                    kp3 = KsurfPoint(kp2)

                    xx1 = Xscreen(kp3) : yy1 = Yscreen(kp3)
                    XYCalc(xx1, yy1)

                    For k = 1 To 2
                        kp2 = kp2 + 1
                        If kp2 > klineA Then kp2 = 1
                        kp3 = KsurfPoint(kp2)
                        xx2 = Xscreen(kp3) : yy2 = Yscreen(kp3)
                        XYCalc(xx2, yy2)
                        gr.DrawLine(Pens.Black, xx1, yy1, xx2, yy2)
                        ' The second segment starts from the middle point, so the side is drawn as
                        ' two joined segments.
                        If k = 1 Then
                            xx1 = xx2 : yy1 = yy2
                        End If
                    Next k
                End If
            Next kp
        Next ks
    End Sub 'SurfaceDraw2
    Private Sub TextDispAll()
        TextBox1.Text = LTrim(Str(DistFactor))
        TextBox2.Text = LTrim(Str(HFactor))
        TextBox3.Text = LTrim(Str(LineWidth))
        TextBox4.Text = LTrim(KdispFlow)
        TextBox5.Text = LTrim(Str(DispFactor))
        TextBox6.Text = LTrim(Str(Carrow))
    End Sub 'TextDispAll
    ''' <summary>
    ''' Reads six boxes with Val, so text that is not numeric becomes 0, and LineWidth is clamped to
    ''' 1 to 3. A new KdispFlow value resets every element to drawn, then narrows the set to the
    ''' chosen flow path (0 means all) and forces a full rebuild.
    ''' </summary>
    Private Sub TextInputAll()
        Dim kp As Integer
        Dim x As Single
        Dim xstore(3) As Single

        If InitFlag > 0 Then
            xstore(1) = DistFactor
            xstore(2) = HFactor
            xstore(3) = DispFactor
        End If

        DistFactor = Val(TextBox1.Text)
        HFactor = Val(TextBox2.Text)
        LineWidth = Val(TextBox3.Text)
        If LineWidth < 1 Then
            LineWidth = 1
        ElseIf LineWidth > 3 Then
            LineWidth = 3
        End If
        Dim k As Integer = KdispFlow
        KdispFlow = Val(TextBox4.Text)
        DispFactor = Val(TextBox5.Text)
        Carrow = Val(TextBox6.Text)

        If k <> KdispFlow Then  '流路表示
            KE1 = 1 : KE2 = Nelem
            For kp = 1 To Nelem
                KdrawElem(kp) = 1
            Next kp
            If KdispFlow = 0 Then '　全表示
                DrawElemSet(KE1, KE2)
            Else
                DrawElemSet2(KE1, KE2, KdispFlow)
            End If
            InitFlag = 0
        End If

        ' The comparison runs only after a first draw. A change to distance or height only asks
        ' for a new projection. A change to DispFactor also rebuilds the arrows and returns the
        ' view to its start orientation.
        If InitFlag > 0 Then
            For k = 1 To 3
                Select Case k
                    Case 1 : x = DistFactor
                    Case 2 : x = HFactor
                    Case 3 : x = DispFactor
                End Select
                If x <> xstore(k) Then
                    KparamChange = 1
                    If k = 3 Then
                        InitFlag = 0 : ZRotate = 30
                    End If
                End If
            Next k
        End If
    End Sub 'TextInputAll

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        PrintDocument1.Print()
        Application.DoEvents()
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Full reset: all elements drawn, start orientation, new history slot.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim kp As Integer

        KE1 = 1 : KE2 = Nelem
        For kp = 1 To Nelem
            KdrawElem(kp) = 1
        Next kp

        Nstore = Nstore + 1
        InitFlag = 0 : KmouseDrag = 0 : KindRot = 0
        KparamChange = 1
        ZRotate = 30

        InitDrawExe()

    End Sub
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Both statements after Then are conditional. A redraw after the first keeps the current
        ' orientation and takes a new history slot.
        If InitFlag > 0 Then InitFlag = 2 : ZRotate = 0
        Nstore = Nstore + 1
        KmouseDrag = 0
        InitDrawExe()
    End Sub
    ''' <summary>
    ''' Puts the default factors in the boxes and sets the same flags as TextInputAll. No redraw
    ''' happens here; the next draw reads the boxes back.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim k As Integer
        Dim x As Single
        Dim xstore(3) As Single

        If InitFlag > 0 Then
            xstore(1) = DistFactor
            xstore(2) = HFactor
            xstore(3) = DispFactor
        End If

        DistFactor = 3
        HFactor = 2
        DispFactor = 1
        Carrow = 1
        LineWidth = 2

        TextDispAll()

        For k = 1 To 3
            Select Case k
                Case 1 : x = DistFactor
                Case 2 : x = HFactor
                Case 3 : x = DispFactor
            End Select
            If x <> xstore(k) Then
                KparamChange = 1
                If k = 3 Then
                    InitFlag = 0 : ZRotate = 30
                End If
            End If
        Next k
    End Sub
    ''' <summary>
    ''' Steps back one view. k3 is the zoom-drag flag of the view being left, and the previous
    ''' slot's settings and element flags are restored. Leaving a zoom-selected view rebuilds from
    ''' data at the start orientation; otherwise current model coordinates are reused. Kbackward
    ''' stops DrawExecute from saving over the slots during this redraw.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim k3, k As Integer

        If Nstore <= 0 Then Exit Sub

        Kbackward = -1
        k3 = KMDragStore(Nstore) : Nstore = Nstore - 1
        KE1 = KE1Store(Nstore) : KE2 = KE2Store(Nstore)
        KcomSide = KcomStore(Nstore) : KdispFlow = KdispFlStore(Nstore)
        Carrow = CarrStore(Nstore) : DispFactor = DispFStore(Nstore)
        DistFactor = DistFStore(Nstore) : HFactor = HFactStore(Nstore)
        LineWidth = LineWStore(Nstore)
        ParamDisp()
        For k = KE1 To KE2
            KdrawElem(k) = KdrawStore(Nstore, k)
        Next
        KmouseDrag = 0 : KindRot = 0

        If k3 > 0 Then
            InitFlag = 0 : ZRotate = 30
        Else
            InitFlag = 2 : ZRotate = 0
        End If
        KparamChange = 1
        InitDrawExe()
        Kbackward = 0

    End Sub
    ''' <summary>
    ''' Toggles between the full working area and a fixed window with a 600x450 picture box. The
    ''' bitmap is then recreated at the new size after DrawAreaSet.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        If Kscreen = 0 Then
            Kscreen = 1
        Else
            Kscreen = 0
        End If
        OptFileOut()

        If Kscreen = 0 Then
            Me.DesktopBounds = Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New Size(Me.ClientSize.Width - 184, Me.ClientSize.Height - 160)

        Else
            Me.SetDesktopBounds(0, 0, 800, 651)
            PictureBox1.Size = New Size(600, 450)
        End If
        InitFlag = 2 : KmouseDrag = 0 : KindRot = 1
        KparamChange = 1
        ZRotate = 0.0
        DrawAreaSet()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        InitDrawExe()

    End Sub
    ''' <summary>
    ''' Rebuilds from data at the start orientation, using the KindRot 1 path in DrawExecute.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ZRotate = 30
        InitFlag = 0 : KmouseDrag = 0 : KindRot = 1
        KparamChange = 1
        InitDrawExe()
    End Sub
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Dim fp As New E3DPlaneCut()
        fp.Show()
    End Sub
    ''' <summary>
    ''' A shift+left press puts both rotation corners at the press point. A plain left press starts
    ''' a zoom frame. A middle press records the pan start. A right press maps the point back to
    ''' bitmap pixels and picks a node; for example, e.X 300, Xmove 50 and DrawRatio 1.25 give 200.
    ''' Presses on the border or outside the box are ignored.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        Dim kmp As Integer
        Dim xm, ym As Single

        Select Case e.Button
            Case MouseButtons.Left
                If KeyShift > 0 Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y
                        Xmouse(1) = Xmb : Ymouse(1) = Ymb
                        Xmouse(2) = Xmb : Ymouse(2) = Ymb
                    End If
                Else
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y
                        Xmouse(1) = Xmb : Ymouse(1) = Ymb
                        KmouseDrag = 1
                    End If
                End If
            Case MouseButtons.Middle
                If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                    Xm0 = e.X : Ym0 = e.Y : Xm1 = Xm0 : Ym1 = Ym0
                End If
            Case MouseButtons.Right
                If KrearTreat > 0 Then
                    xm = (e.X - Xmove) / DrawRatio
                    ym = (e.Y - Ymove) / DrawRatio
                    MousePointSearch(kmp, xm, ym)
                    KmousePoint = kmp
                    ReDrawExe()
                End If

        End Select
    End Sub
    Private Sub PictureBox1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseEnter
        ' Focus on the picture box lets it receive wheel events.
        PictureBox1.Select()
    End Sub
    Private Sub PictureBox1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        Dim kx As Integer

        If e.Button = MouseButtons.Left Then
            If KeyShift > 0 Then
                If (e.X <> Xmb) Or (e.Y <> Ymb) Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y
                        Xmouse(2) = Xmb : Ymouse(2) = Ymb
                    End If
                End If
            Else
                If (e.X <> Xmb) Or (e.Y <> Ymb) Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        ' A frame is still on screen, so drawing it again erases it before the new
                        ' one is drawn.
                        If KmouseDrag > 1 Then
                            DrawFocusRect2() : KmouseDrag = 1
                        End If
                        ' Xmb, Ymb keep the press point, the fixed corner of the frame.
                        Xmouse(1) = Xmb : Ymouse(1) = Ymb
                        Xmouse(2) = e.X : Ymouse(2) = e.Y
                        If Xmouse(1) > Xmouse(2) Then
                            kx = Xmouse(1) : Xmouse(1) = Xmouse(2) : Xmouse(2) = kx
                        End If
                        If Ymouse(1) > Ymouse(2) Then
                            kx = Ymouse(1) : Ymouse(1) = Ymouse(2) : Ymouse(2) = kx
                        End If
                        XYfocus.X = Xmouse(1) : XYfocus.Y = Ymouse(1)
                        XYfocus.Width = Xmouse(2) - Xmouse(1)
                        XYfocus.Height = Ymouse(2) - Ymouse(1)
                        DrawFocusRect2()
                        KmouseDrag = 2
                    End If
                End If
            End If
        ElseIf e.Button = MouseButtons.Middle Then
            ' Panning starts only after a 5 px move from both the press point and the last shown
            ' point. Only the control is repainted here; Xmove/Ymove are set on release.
            kx = 5
            If (Abs(e.X - Xm0) > kx Or Abs(e.Y - Ym0) > kx) And (Abs(e.X - Xm1) > kx Or Abs(e.Y - Ym1) > kx) Then
                If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                    Xm1 = e.X : Ym1 = e.Y
                    Dim x, y As Single
                    Dim kx2, kyy As Integer

                    x = Xmove + Xm1 - Xm0
                    y = Ymove + Ym1 - Ym0
                    Dim g As Graphics = PictureBox1.CreateGraphics()
                    kx2 = DrawRatio * PicImage.Width : kyy = DrawRatio * PicImage.Height
                    g.Clear(Color.White)
                    g.DrawImage(PicImage, x, y, kx2, kyy)
                    g.Dispose()
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' The shift+left release turns the model once the drag exceeds 50 px on either axis. A drag
    ''' kept inside the top or bottom 20% band turns about Z by 3*kx/50, and one inside the left or
    ''' right band turns about X by 3*kyy/50. For example, kx = 100 gives 6. Any other drag chooses
    ''' a quadrant from the drag's midpoint and turns by RotateCalc's angle about the viewing
    ''' direction.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        Dim g As Graphics
        Dim k, kx, kyy, rang As Integer
        Dim x1, y1, x2, y2, xc, camp, ang As Single
        Dim TmatA(4, 4) As Single
        Dim Kfl As Integer

        g = PictureBox1.CreateGraphics()

        If e.Button = MouseButtons.Left Then
            If KeyShift > 0 Then
                KindRot = 1 : InitFlag = 2
                kx = Xmouse(2) - Xmouse(1) : kyy = Ymouse(2) - Ymouse(1)
                If Abs(kx) > 50 Or Abs(kyy) > 50 Then
                    ' 上下左右の外枠に移動した場合は、回転から平行移動に切り替え
                    x1 = 0.2 * PictureBox1.Width : x2 = 0.8 * PictureBox1.Width : y1 = 0.2 * PictureBox1.Height : y2 = 0.8 * PictureBox1.Height
                    If (Ymouse(1) < y1 And Ymouse(2) < y1) Or (Ymouse(1) > y2 And Ymouse(2) > y2) Then
                        ' 左右方向へ移動
                        ang = 3 * kx / 50
                        TmatrixCalD(0.0, 0.0, ang, TransMat)
                        ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                        ModelTrans(Npoint, Xmodel2, Ymodel2, Zmodel2)

                    ElseIf (Xmouse(1) < x1 And Xmouse(2) < x1) Or (Xmouse(1) > x2 And Xmouse(2) > x2) Then
                        ' 上下方向へ移動
                        ang = 3 * kyy / 50
                        TmatrixCalD(ang, 0.0, 0.0, TransMat)
                        ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                        ModelTrans(Npoint, Xmodel2, Ymodel2, Zmodel2)

                    Else
                        ' 上下左右の外枠への移動でない場合は各象限に応じた回転
                        xc = (Xmouse(1) + Xmouse(2))
                        If Ymouse(1) + Ymouse(2) < PictureBox1.Height Then
                            If xc < PictureBox1.Width Then
                                rang = 2 ' 第1象限
                            Else
                                rang = 1 ' 第2象限
                            End If
                        ElseIf xc < PictureBox1.Width Then
                            rang = 3 ' 第3象限
                        Else
                            rang = 4 ' 第4象限
                        End If

                        RotateCalc(rang, camp)

                        If rang > 0 Then
                            ' Tilt angle of the eye line. For example, Eyeh equal to Rlenmodel
                            ' gives 45.
                            EyeAngle = Atan(Eyeh / Rlenmodel) * 180 / CSng(PI)
                            TmatrixCalE(90 - EyeAngle, 0.0, 0.0, TransMat)

                            ' Z軸の回りに評価角度分回転する変換行列 = TransMatC
                            TmatrixCalD(0.0, 0.0, camp, TmatA)
                            ' TransMat2 = TransMatC * TransMat
                            TmatMulti(TransMat, TmatA)

                            ' 最後に視点を直交座標の原点から元に戻す変換行列を掛ける
                            TmatrixCalE(EyeAngle - 90, 0.0, 0.0, TransMat)
                            ' TransMat = TransMat * TransMat2
                            TmatMulti(TmatA, TransMat)

                            ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                            ModelTrans(Npoint, Xmodel2, Ymodel2, Zmodel2)
                        End If

                    End If
                    ' KparamChange 2 keeps the eye height, and the view is redrawn unzoomed.
                    ' Moving corner 1 to corner 2 makes the next drag measure from here.
                    KparamChange = 2 : InitDrawExe()
                    Xmouse(1) = Xmouse(2) : Ymouse(1) = Ymouse(2)
                End If

            Else
                Kfl = 0

                KindRot = 0 : DrawFocusRect(g)

                ' The frame corners are in control pixels, and the two lines below map them back
                ' to bitmap pixels.
                x1 = Xmouse(1) : y1 = Ymouse(1) : x2 = Xmouse(2) : y2 = Ymouse(2)

                If e.Button = MouseButtons.Left Then
                    kx = MsgBox("選択領域を拡大しますか？", MsgBoxStyle.YesNo, "画像の拡大")

                    If kx = MsgBoxResult.Yes Then
                        ' 元の画面座標系に戻し
                        Xmouse(1) = (x1 - Xmove) / DrawRatio : Ymouse(1) = (y1 - Ymove) / DrawRatio
                        Xmouse(2) = (x2 - Xmove) / DrawRatio : Ymouse(2) = (y2 - Ymove) / DrawRatio
                        MouseCalc() ' 拡大領域の設定
                        ' Saves the draw flags so they can be put back if ElemSearch finds no
                        ' element in the frame and leaves KE1 below 1.
                        Dim k11, k22 As Integer : k11 = KE1 : k22 = KE2
                        Dim kdrawstore2(Nelem) As Integer
                        For k = k11 To k22
                            kdrawstore2(k) = KdrawElem(k)
                        Next
                        ElemSearch(KE1, KE2)
                        If KE1 < 1 Then
                            MsgBox("拡大する要素がありません！", MsgBoxStyle.OkOnly, "操作エラー")
                            KE1 = k11 : KE2 = k22
                            For k = k11 To k22
                                KdrawElem(k) = kdrawstore2(k)
                            Next
                        Else
                            Kfl = 1
                        End If
                    End If
                End If

                ' Without a zoom, ReDrawExe clears the leftover frame and keeps pan and zoom. A
                ' zoom takes a new history slot, and KmouseDrag 1 stays set while drawing so the
                ' model is not recentred.
                If Kfl = 0 Then
                    ReDrawExe()
                Else
                    Nstore = Nstore + 1
                    KmouseDrag = 1 : InitFlag = 0 : KparamChange = 1
                    PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                    InitDrawExe()
                End If

                KmouseDrag = 0

            End If

        ElseIf e.Button = MouseButtons.Middle Then
            ' Commits the pan shown during MouseMove.
            KindRot = 0 : Xmove = Xmove + Xm1 - Xm0 : Ymove = Ymove + Ym1 - Ym0

        End If

        g.Dispose()

    End Sub
    ''' <summary>
    ''' Zooms about the cursor by 10% per step, and steps compound: two up-steps give 1.21. xe is
    ''' measured before DrawRatio changes, so the bitmap point under the cursor stays put. For
    ''' example, e.X 200 with Xmove 0 and ratio 1.1 gives Xmove -20, and 200 * 1.1 - 20 = 200.
    ''' </summary>
    Private Sub PictureBox1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel
        If e.Delta = 0 Then Exit Sub
        Dim kx, kyy As Integer
        Dim xe, ye As Integer
        Dim ratio As Single

        xe = e.X - Xmove : ye = e.Y - Ymove
        Dim g As Graphics = PictureBox1.CreateGraphics()

        If e.Delta > 0 Then
            ratio = 1.1
        Else
            ratio = 0.9
        End If
        DrawRatio = ratio * DrawRatio
        Xmove = e.X - ratio * xe : Ymove = e.Y - ratio * ye
        kx = DrawRatio * PicImage.Width : kyy = DrawRatio * PicImage.Height
        g.Clear(Color.White)
        g.DrawImage(PicImage, Xmove, Ymove, kx, kyy)
        g.Dispose()
    End Sub
    ''' <summary>
    ''' Prints the title, labels and factors above the current picture, scaled into 600x450 at (20,
    ''' 120). The time line is printed only for results where Mstat is above 0.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Dim gr As Graphics = e.Graphics
        Dim f12 As New Font("ＭＳ ゴシック", 12)
        Dim f10 As New Font("ＭＳ ゴシック", 10)
        Dim b As Brush = New SolidBrush(Color.Black)
        Dim buf As String
        gr.DrawString(Title, f12, b, 20, 20)
        gr.DrawString(LabBuf, f10, b, 20, 40)
        If Mstat > 0 Then
            gr.DrawString(LabBuf2, f10, b, 20, 60)
        End If

        buf = "    視点とモデルの距離倍率＝"
        buf = buf + Str(DistFactor)
        gr.DrawString(buf, f10, b, 20, 80)
        buf = "    視点の高さ倍率＝"
        buf = buf + Str(HFactor)
        gr.DrawString(buf, f10, b, 20, 100)

        gr.DrawImage(PictureBox1.Image, 20, 120, 600, 450)
        f12.Dispose() : f10.Dispose() : b.Dispose()
    End Sub
    ''' <summary>
    ''' Runs on every activation. A nonzero KE3DCut(1) causes a full rebuild at the start
    ''' orientation and is then cleared. Otherwise the view is redrawn as it stands. Each activation
    ''' takes a new history slot.
    ''' </summary>
    Private Sub FlowTh3DPos6_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If KE3DCut(1) = 0 Then
            InitFlag = 2 : ZRotate = 0
        Else
            InitFlag = 0 : ZRotate = 30
            KparamChange = 1
            KE3DCut(1) = 0
        End If
        Nstore = Nstore + 1 : InitDrawExe()
    End Sub
    Private Sub FlowTh3DPos6_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' KeyShift is 1 while Shift is held, and any key release clears it.
        If (e.Modifiers And Keys.Shift) = Keys.Shift Then
            KeyShift = 1
        End If
    End Sub
    Private Sub FlowTh3DPos6_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Escape removes the node marker.
        If e.KeyChar = ChrW(Keys.Escape) And KmousePoint > 0 Then
            KmousePoint = 0
            ReDrawExe()
        End If
    End Sub
    Private Sub FlowTh3DPos6_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        KeyShift = 0
    End Sub
    ''' <summary>
    ''' Each array is sized Npoint + 1 so nodes use indexes 1 to Npoint, and Tfp must exist before
    ''' CfileInput1U fills it.
    ''' </summary>
    Private Sub FlowTh3DPos6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Xmodel2 = New Single(Npoint) {}
        Ymodel2 = New Single(Npoint) {}
        Zmodel2 = New Single(Npoint) {}
        Xscreen2 = New Single(Npoint) {}
        Yscreen2 = New Single(Npoint) {}
        Xview2 = New Single(Npoint) {}
        Yview2 = New Single(Npoint) {}
        Zview2 = New Single(Npoint) {}
        ReDim Xmouse(2) : ReDim Ymouse(2)

        ReDim Tfp(3 * Npoint)

        OutSideCheck()

        If Kscreen = 0 Then
            Me.DesktopBounds = Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New Size(Me.ClientSize.Width - 184, Me.ClientSize.Height - 160)
        Else
            Me.SetDesktopBounds(0, 0, 810, 651)
            PictureBox1.Size = New Size(600, 450)
        End If
        Dim time As Single
        If Mstat = 0 Then
            Button2.Text = "中止" : LabBuf2 = ""
        Else
            ' For example, TimeMax 10, Ktime 3 and Ntime 5 give a time of 6.
            Button2.Text = "戻る" : time = TimeMax * Ktime / Ntime : LabBuf2 = "時間＝" + Str(time)
        End If

        ' A file that lacks the block it looks for (a run stopped early) throws in the reads.
        Try
            CfileInput1U(Ktime, Fy)
        Catch
            MsgBox("解析結果ファイルではありません！", MsgBoxStyle.OkOnly, "データエラー")
            Me.Close()
            Return
        End Try
        Label1.Text = Title
        KrearTreat = 1
        KcomSide = 1 : KdispFlow = 0
        DispRatio = 0.051948052
        Rlenmax = 0
        ' DistFactor 0 means no factors have been set yet, so defaults are used; otherwise the
        ' values already held are kept.
        If DistFactor = 0 Then
            DistFactor = 3 : HFactor = 2 : DispFactor = 1
            Carrow = 1
        End If
        LineWidth = 2
        ParamDisp()
        ' Nine history slots, each with a flag for every element.
        ReDim KdrawStore(8, Nelem)
        Nstore = 0
        If KindPost < 2 Then DrawElemSet(KE1, KE2) ' the isotherms (KindPost 2, 3) keep the walls
        KmouseDrag = 0
        InitFlag = 0 : KparamChange = 1 : KindRot = 0 : ZRotate = 30 : DispmagStd = 0
        KmousePoint = 0
        ' DrawAreaSet and the new bitmap must follow the picture box sizing above and come before
        ' the first draw.
        DrawAreaSet() : PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        InitDrawExe()

    End Sub
    Private Sub RadioButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        KrearTreat = 0 : KcomSide = 1
        RadioButton4.Checked = True
    End Sub
    Private Sub RadioButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        KrearTreat = 1
    End Sub
    ''' <summary>
    ''' ParamInp reads the button back on the next draw, so this only takes effect after a redraw.
    ''' </summary>
    Private Sub RadioButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton3.Click
        KcomSide = 0
    End Sub
    Private Sub RadioButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton4.Click
        KcomSide = 1
    End Sub
    ''' <summary>
    ''' Acts only after a first draw. It enforces a minimum window size, resizes the picture box,
    ''' and redraws into a new bitmap with zoom and pan reset.
    ''' </summary>
    Private Sub FlowTh3DPos6_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        If InitFlag > 0 Then
            If Me.Width < 810 Then Me.Width = 810
            If Me.Height < 651 Then Me.Height = 651
            PictureBox1.Size = New Size(Me.ClientSize.Width - 184, Me.ClientSize.Height - 160)
            InitFlag = 2 : KparamChange = 1
            PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)

            PictureBox1.Image = PicImage
            Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
            DrawAreaSet()
            gr.Clear(Color.White)
            DrawExecute(gr)
            DrawRatio = 1 : Xmove = 0 : Ymove = 0
            gr.Dispose()
        End If
    End Sub
    Private Sub Label5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label5.Click
        Dim fp As New MouseShift()
        fp.Show()
    End Sub
    ''' <summary>
    ''' Opens the same MouseShift form as clicking Label5.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Dim fp As New MouseShift()
        fp.Show()
    End Sub
End Class
