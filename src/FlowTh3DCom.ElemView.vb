' Selects which 20-node elements and faces are displayed and builds the tables the display and the
' flow data rely on. Element and face visibility comes from material filters, mouse rubber-band
' boxes, faces shared by two elements and faces turned away from the eye. Other routines order two
' faces by depth, set a graph scale, find element volume by Gauss quadrature, number the fluid
' materials and remove duplicate flux entries. The routines share module arrays: KdrawElem
' (elements drawn), KSelem (face marks: 1 shared, -1 back face), KsurfPoint (the node loop
' SurfaceSet last filled) and the model and screen node coordinates. Elem3DPrep must size these
' arrays first, and GausSetStd must fill the Gauss tables before ElemCalc.
Option Strict Off
Option Explicit On

Partial Module FlowTh3DCom
	
	'要素集合に対して面(節点)の対面関係の作成
	
    Private Sub DistComp(ByRef ic As Integer, ByVal kbuf() As Integer)
        ' Decides which of two faces is nearer the eye: the face whose loop is in KsurfPoint or
        ' the one in kbuf. ic returns 0 when the KsurfPoint face is nearer and 1 otherwise. Each
        ' edge of the first face is tested against each edge of the second in screen coordinates.
        ' At the first crossing, the model-space points on both edges are compared by squared
        ' distance from the eye point (0, -Rlenmodel, Eyeh).
        Dim i As Integer, j As Integer, k As Integer, L As Integer, M As Integer
        Dim sb As Single, sl As Single, sm As Single, sn As Single, spx As Single
        Dim ds As Single '距離計測閾値
        Dim xbui() As Single = New Single(2) {}, ybui() As Single = New Single(2) {} '検査線分座標
        Dim xbbi() As Single = New Single(2) {}, ybbi() As Single = New Single(2) {} '比較線分座標
        Dim nci As Integer '検査要素頂点数
        Dim nbi As Integer, nbj As Integer '比較要素頂点数
        Dim bm As Single, pb As Single '検査線分の係数
        Dim jc As Integer, js As Integer, xbb As Single, ybb As Single, zbb As Single
        Dim dj1 As Single, dj2 As Single
        Dim xbt As Single, ybt As Single, zbt As Single

        ' Edges join loop positions i and i+2, wrapping 9 back to 1, so the four edges are 1-3,
        ' 3-5, 5-7 and 7-1. spx = 1/4 averages those four nodes in the fallback below.
        nci = 8 'depthキューブ型６面のループ数
        spx = 0.25 'ループ点群の重心率

        '   要素の辺を形成する2節点配列
        ic = -1
        For i = 1 To nci - 1 Step 2
            nbi = KsurfPoint(i)
            j = i + 2
            If j > nci Then j = 1
            nbj = KsurfPoint(j)

            '       検査線分
            xbui(1) = Xscreen(nbi)
            ybui(1) = Yscreen(nbi)
            xbui(2) = Xscreen(nbj)
            ybui(2) = Yscreen(nbj)
            sl = Xmodel(nbi) - Xmodel(nbj)
            sm = Ymodel(nbi) - Ymodel(nbj)
            sn = Zmodel(nbi) - Zmodel(nbj)
            ' The tolerance handed to CrosPoint scales with the edge's 3D length: an edge of
            ' length 2 gives ds = 0.0002.
            ds = 0.0001 * Math.Sqrt(sl * sl + sm * sm + sn * sn)
            '
            For j = 1 To nci - 1 Step 2
                L = kbuf(j)
                k = j + 2
                If k > nci Then k = 1
                M = kbuf(k)
                ' Compared edges that share a node with the test edge are skipped (jc = 1), since
                ' they meet at that node anyway.
                jc = 0
                If nbi = L Or nbi = M Then
                    jc = 1
                ElseIf nbj = L Or nbj = M Then
                    jc = 1
                End If
                If jc = 0 Then
                    xbbi(1) = Xscreen(L)
                    ybbi(1) = Yscreen(L)
                    xbbi(2) = Xscreen(M)
                    ybbi(2) = Yscreen(M)
                    CrosPoint(bm, pb, ds, xbui, ybui, xbbi, ybbi)
                    ' A non-negative bm is treated as a crossing. bm and pb are then used as
                    ' fractions along the test edge and along the compared edge. For bm = 0.25,
                    ' the point is 0.75 of node nbi plus 0.25 of node nbj.
                    If bm >= 0 Then '
                        '視点と要素重心との距離を算出
                        sb = 1 - bm
                        xbb = sb * Xmodel(nbi) + bm * Xmodel(nbj)
                        ' Adding Rlenmodel to Y and subtracting Eyeh from Z makes dj1 the squared
                        ' distance from the eye point. Only squares are compared, so no square
                        ' root is taken.
                        ybb = sb * Ymodel(nbi) + bm * Ymodel(nbj) + Rlenmodel
                        zbb = sb * Zmodel(nbi) + bm * Zmodel(nbj) - Eyeh
                        dj1 = xbb * xbb + ybb * ybb + zbb * zbb
                        '
                        sb = 1 - pb
                        xbt = sb * Xmodel(L) + pb * Xmodel(M)
                        ybt = sb * Ymodel(L) + pb * Ymodel(M) + Rlenmodel
                        zbt = sb * Zmodel(L) + pb * Zmodel(M) - Eyeh
                        dj2 = xbt * xbt + ybt * ybt + zbt * zbt
                        If dj1 < dj2 Then
                            ic = 0
                        Else
                            ic = 1
                        End If
                        ' jc = -1 stops both loops, so the first crossing found decides the order.
                        jc = -1
                        Exit For
                    End If
                End If
            Next j
            If jc < 0 Then Exit For
        Next i
        ' With no crossing found, the averages of loop nodes 1, 3, 5 and 7 of each face are
        ' compared by the same squared distance.
        If ic < 0 Then '浮動面によって面の交点が求まらなかった場合の処理
            xbt = 0
            ybt = 0
            zbt = 0
            For i = 1 To nci - 1 Step 2
                nbi = KsurfPoint(i)
                xbt += Xmodel(nbi)
                ybt += Ymodel(nbi)
                zbt += Zmodel(nbi)
            Next i
            xbt = spx * xbt
            ybt = spx * ybt + Rlenmodel
            zbt = spx * zbt - Eyeh
            dj1 = xbt * xbt + ybt * ybt + zbt * zbt
            '
            xbt = 0
            ybt = 0
            zbt = 0
            For i = 1 To nci - 1 Step 2
                M = kbuf(i)
                xbt += Xmodel(M)
                ybt += Ymodel(M)
                zbt += Zmodel(M)
            Next i
            xbt = spx * xbt
            ybt = spx * ybt + Rlenmodel
            zbt = spx * zbt - Eyeh
            dj2 = xbt * xbt + ybt * ybt + zbt * zbt
            ' Equal distances give ic = 1, as in the crossing case.
            If dj1 < dj2 Then
                ic = 0
            Else
                ic = 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Clears the draw flag of each element in k1..k2 whose material has MatRF = 0, which FlowSet
    ''' gives to materials not of kind 0. It then narrows k1 and k2 to the first and last elements
    ''' still flagged. If none remain, istart and iend keep their default 0 and both bounds return
    ''' 0.
    ''' </summary>
    Public Sub DrawElemSet(ByRef k1 As Integer, ByRef k2 As Integer)  'dataset displayの対象要素の絞り込み（データ直接照会の場合)
		Dim i As Integer, j As Integer, istart As Integer, iend As Integer
		Dim k As Integer
		For i = k1 To k2
			If MatRF(NumMat(i)) = 0 Then
				KdrawElem(i) = 0
			End If
		Next i
		' k stays 0 until the first flagged element is seen. Because i rises, each later flagged
		' element moves iend, so iend ends as the last one.
		k = 0
		For i = k1 To k2
			If KdrawElem(i) > 0 Then
				If k = 0 Then
					istart = i
					iend = i
					k = k + 1
				ElseIf i > iend Then 
					iend = i
				End If
			End If
		Next i
		k1 = istart
		k2 = iend
	End Sub
	''' <summary>
	''' Narrows the range like DrawElemSet but keeps only elements whose MatRF equals kfb. With
	''' MatRF from FlowSet, kfb = 0 keeps materials not of kind 0, and kfb = n keeps the nth kind-0
	''' material. Elements already unflagged stay unflagged.
	''' </summary>
	Public Sub DrawElemSet2(ByRef k1 As Integer, ByRef k2 As Integer, ByVal kfb As Integer)  'dataset displayの対象要素の絞り込み（fluid/solid　select)
		Dim i As Integer, j As Integer, istart As Integer, iend As Integer
		Dim k As Integer
		For i = k1 To k2
			If MatRF(NumMat(i)) <> kfb Then KdrawElem(i) = 0
		Next i
		'
		k = 0
		For i = k1 To k2
			If KdrawElem(i) > 0 Then
				If k = 0 Then
					istart = i
					iend = i
					k = k + 1
				ElseIf i > iend Then 
					iend = i
				End If
			End If
		Next i
		k1 = istart
		k2 = iend
	End Sub
	''' <summary>
	''' Draws the mouse drag rectangle in dark gray. The corners are reordered so width and height
	''' are never negative: a drag from x = 50 to x = 20 gives X = 20 and Width = 30.
	''' </summary>
	Public Sub DrawFocusRect(ByRef gr As System.Drawing.Graphics)
		Dim mrect As System.Drawing.Rectangle
		Dim pss As System.Drawing.Point, pee As System.Drawing.Point
        If Xmouse(1) <= Xmouse(2) Then
            pss.X = CInt(Xmouse(1))
            pee.X = CInt(Xmouse(2))
        Else
            pss.X = CInt(Xmouse(2))
            pee.X = CInt(Xmouse(1))
        End If
        If Ymouse(1) <= Ymouse(2) Then
            pss.Y = CInt(Ymouse(1))
            pee.Y = CInt(Ymouse(2))
        Else
            pss.Y = CInt(Ymouse(2))
            pee.Y = CInt(Ymouse(1))
        End If
        mrect.X = pss.X
        mrect.Y = pss.Y
        mrect.Width = pee.X - pss.X
        mrect.Height = pee.Y - pss.Y
        gr.DrawRectangle(Pens.DarkGray, mrect)
    End Sub

    ''' <summary>
    ''' Draws a label with a one-pixel white halo. The text is drawn in white at offsets left,
    ''' right, up and down, then in purple (kind 0) or gray on top. The font is created and disposed
    ''' on each call.
    ''' </summary>
    Public Sub DrawNodeVar(ByRef gr As System.Drawing.Graphics, ByVal kind As Integer, ByVal aa As String, ByVal xb As Single, ByVal yb As Single)
        Dim xbf As Single, ybf As Single
        Dim mfs As New Font("ＭＳ ゴシック", 10, FontStyle.Bold)
        '
        xbf = xb - 1
        ybf = yb
        gr.DrawString(aa, mfs, Brushes.White, xbf, ybf)
        xbf = xb + 1
        gr.DrawString(aa, mfs, Brushes.White, xbf, ybf)
        xbf = xb
        ybf = yb - 1
        gr.DrawString(aa, mfs, Brushes.White, xbf, ybf)
        ybf = yb + 1
        gr.DrawString(aa, mfs, Brushes.White, xbf, ybf)
        If kind = 0 Then
            gr.DrawString(aa, mfs, Brushes.Purple, xb, yb)
        Else
            gr.DrawString(aa, mfs, Brushes.Gray, xb, yb)
        End If
        mfs.Dispose()
    End Sub
    ''' <summary>
    ''' Sets Cfix to the vertical over horizontal dpi ratio, and XYscale to one length-per-data-unit
    ''' factor used for both axes. The ratio multiplies the x factor when Cfix &gt;= 1 and divides
    ''' the y factor when it is below 1. The smaller factor wins so that both ranges fit. When one
    ''' range is zero, the other axis decides.
    ''' </summary>
    Public Sub DrawScale(ByVal dpixb As Single, ByVal dpiyb As Single, ByVal xlen As Single, ByVal ylen As Single, ByVal xmin As Single, ByVal xmax As Single, ByVal ymin As Single, ByVal ymax As Single) 'グラフ図面のスケール設定
        Dim zs As Single
        Dim xzs As Single, xlz As Single, ylz As Single
        '
        Cfix = dpiyb / dpixb
        zs = xmax - xmin
        xzs = ymax - ymin
        If Cfix < 1 Then
            If zs <> 0 Then xlz = xlen / zs
            If xzs <> 0 Then ylz = ylen / xzs / Cfix
        Else
            If zs <> 0 Then xlz = Cfix * xlen / zs
            If xzs <> 0 Then ylz = ylen / xzs
        End If
        ' Example with Cfix = 1: xlen 400 over an x range of 10 gives 40, and ylen 300 over a y
        ' range of 5 gives 60, so XYscale = 40. If both ranges are zero, ylz is never set and
        ' XYscale becomes 0.
        If zs = 0 Then
            XYscale = ylz
        ElseIf xzs = 0 Then
            XYscale = xlz
        ElseIf ylz < xlz Then
            XYscale = ylz
        Else
            XYscale = xlz
        End If
    End Sub
    ''' <summary>
    ''' Sizes the per-element draw flags and the per-node model, screen and view coordinate arrays
    ''' from Nelem and Npoint, so both counts must be set first. ReDim also clears earlier contents.
    ''' Every element from 1 to Nelem is then flagged for drawing, and the display options and
    ''' DistFactor are reset.
    ''' </summary>
    Public Sub Elem3DPrep() '3D形態表示準備
        ReDim KdrawElem(Nelem)
        ReDim Xmodel(Npoint), Ymodel(Npoint), Zmodel(Npoint)
        ReDim Xscreen(Npoint), Yscreen(Npoint)
        ReDim Xview(Npoint), Yview(Npoint), Zview(Npoint)
        KE1 = 1
        KE2 = Nelem
        KnumDisp = 0
        KnumSize = 8
        For I As Integer = KE1 To KE2
            KdrawElem(I) = 1
        Next
        KrearTreat = 1
        KnumDisp = 0
        KdispENum = 0
        KdispPNum = 0
        KdispSNum = 0
        Rlenmax = 0
        DistFactor = 0 'マウスによる拡大縮小率のデフォールト
    End Sub
    ''' <summary>
    ''' Returns in vbuf the volume of element ie. Its 20 node coordinates are copied into XE, YE and
    ''' ZE. At each of the Ngaus cubed Gauss points, ShapeFunc and JacobElem are run, and the dj
    ''' they give, times the three point weights, is summed. L numbers the points in nested-loop
    ''' order and is passed to JacobElem.
    ''' </summary>
    Private Sub ElemCalc(ByVal ie As Integer, ByRef vbuf As Single) '要素の体積計算(uses PosGaus,WeightG,...)
        Dim m As Integer, L As Integer, k As Integer, k1 As Integer, k2 As Integer
        Dim ix As Single, iy As Single, iz As Single, ibt As Single, izt As Single, dj As Double
        '
        For k = 1 To 20
            k1 = NNelem(ie, k)
            XE(k) = Xdata(k1)
            YE(k) = Ydata(k1)
            ZE(k) = Zdata(k1)
        Next k
        vbuf = 0
        L = 0
        For k1 = 1 To Ngaus
            ix = PosGaus(k1)
            For k2 = 1 To Ngaus
                iy = PosGaus(k2)
                For k = 1 To Ngaus
                    L = L + 1
                    iz = PosGaus(k)
                    ShapeFunc(1, ix, iy, iz)
                    JacobElem(ie, 1, L, dj) 'これを実行すると 1要素分の VC(28) が求まる　35 us
                    ' With Ngaus 3 the weight products sum to 8, the volume of the reference cube
                    ' from -1 to 1. A constant dj = v therefore gives vbuf = 8v.
                    izt = dj * WeightG(k1) * WeightG(k2) * WeightG(k)
                    vbuf = vbuf + izt
                Next k
            Next k2
        Next k1
    End Sub
	''' <summary>
	''' Sets icc = 1 and returns as soon as elements ie and ib share a node. Only NNelem positions
	''' 1, 3, 5, 7 and 13, 15, 17, 19 of each element are compared, up to 64 comparisons. When no
	''' node is shared, icc is left untouched, so the caller must set it first; InnerCheck2 calls
	''' this only while cbuf = 0.
	''' </summary>
	Public Sub ElemRelation(ByRef icc As Integer, ByVal ie As Integer, ByVal ib As Integer) '隣接要素の存在チェック
		Dim i As Integer, j As Integer, isb As Integer
		i = 1
		Do 
			isb = NNelem(ie, i)
			j = 1
			Do 
				If isb = NNelem(ib, j) Then
					icc = 1
					Exit Sub
				End If
				j = j + 2
			Loop While j <= 7
			j = 13
			Do 
				If isb = NNelem(ib, j) Then
					icc = 1
					Exit Sub
				End If
				j = j + 2
			Loop While j <= 19
			i = i + 2
		Loop While i <= 7
		i = 13
		Do 
			isb = NNelem(ie, i)
			j = 1
			Do 
				If isb = NNelem(ib, j) Then
					icc = 1
					Exit Sub
				End If
				j = j + 2
			Loop While j <= 7
			j = 13
			Do 
				If isb = NNelem(ib, j) Then
					icc = 1
					Exit Sub
				End If
				j = j + 2
			Loop While j <= 19
			i = i + 2
		Loop While i <= 19
	End Sub
    ''' <summary>
    ''' Rubber-band selection of elements. A currently drawn element keeps KdrawElem = 1 only if all
    ''' 20 of its nodes have screen X within Xmouse(1)..Xmouse(2) and screen Y within
    ''' Ymouse(2)..Ymouse(1). The first node outside clears its flag. k1 and k2 return the first and
    ''' last element kept; elements not drawn before keep their flags.
    ''' </summary>
    Public Sub ElemSearch(ByRef k1 As Integer, ByRef k2 As Integer) 'display要素のマウス指定による要素絞り込み
        Dim sb As Single
        Dim i As Integer, j As Integer, kst As Integer, ken As Integer, kpnt As Integer, npnt As Integer, kal As Integer
        Dim KbackDraw() As Integer '要素表示状態のバックアップ
        kpnt = 20
        ReDim KbackDraw(Nelem)
        kst = 0
        For i = 1 To Nelem
            KbackDraw(i) = KdrawElem(i)
            If KdrawElem(i) <= 0 Then Continue For
            For j = 1 To kpnt
                npnt = NNelem(i, j)
                sb = Xscreen(npnt) - Xmouse(1)
                If sb >= 0 Then
                    sb = Xscreen(npnt) - Xmouse(2)
                    If sb <= 0 Then
                        sb = Yscreen(npnt) - Ymouse(2)
                        If sb >= 0 Then
                            sb = Yscreen(npnt) - Ymouse(1)
                            If sb <= 0 Then
                                ' The element is accepted only once the 20th node has passed all
                                ' four bounds.
                                If j = kpnt Then
                                    KdrawElem(i) = 1
                                    If kst = 0 Then
                                        kst = 1
                                        ken = i
                                        kal = i
                                    ElseIf i < ken Then 
                                        ken = i
                                    ElseIf i > kal Then 
                                        kal = i
                                    End If
                                End If
                            Else
                                KdrawElem(i) = 0
                                Exit For
                            End If
                        Else
                            KdrawElem(i) = 0
                            Exit For
                        End If
                    Else
                        KdrawElem(i) = 0
                        Exit For
                    End If
                Else
                    KdrawElem(i) = 0
                    Exit For
                End If
            Next j
        Next i
        k1 = ken
        k2 = kal
        ' ken stays 0 when no element is kept. The selection is then undone from the KbackDraw
        ' copy, and k1 = k2 = 0 is returned.
        If k1 = 0 Then 'キャンセル指示の場合
            For i = 1 To Nelem
                KdrawElem(i) = KbackDraw(i)
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Marks in KAppSide each drawn face whose eight loop nodes all lie inside the mouse box, using
    ''' the same bounds as ElemSearch, and counts these faces in nd. Faces are taken in drawing
    ''' order from KEorder and KSorder over NSdraw entries, and faces with a nonzero KEInside are
    ''' skipped. KAppSide is cleared for all six faces of every element first.
    ''' </summary>
    Public Sub ElemSearch3(ByRef nd As Integer)  'display面のマウス指定による要素面の設定
        Dim sb As Single
        Dim i As Integer, j As Integer, kal As Integer, lnum As Integer, n As Integer, npnt As Integer
        lnum = 6
        n = 8
        For i = 1 To Nelem
            For j = 1 To lnum
                KAppSide(i, j) = 0
            Next
        Next
        nd = 0
        For j = 1 To NSdraw
            i = KEorder(j)
            kal = KSorder(j)
            If KEInside(i, kal) = 0 Then 'inside面でない場合
                SurfaceSet(i, kal, KsurfPoint) 'ループ面設定
                For L As Integer = 1 To n
                    npnt = KsurfPoint(L) 'ループの節点番号設定
                    sb = Xscreen(npnt) - Xmouse(1)
                    If sb >= 0 Then
                        sb = Xscreen(npnt) - Xmouse(2)
                        If sb <= 0 Then
                            sb = Yscreen(npnt) - Ymouse(2)
                            If sb >= 0 Then
                                sb = Yscreen(npnt) - Ymouse(1)
                                If sb <= 0 Then
                                    ' Reaching L = 8 means every earlier node passed. Any node
                                    ' outside the box leaves the face unmarked through Exit For.
                                    If L = n Then
                                        KAppSide(i, kal) = 1
                                        nd = nd + 1
                                    End If
                                Else
                                    Exit For
                                End If
                            Else
                                Exit For
                            End If
                        Else
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Back-face test for drawn elements in k1..k2. Each face whose KSelem is 0 gets KSelem = -1
    ''' when its normal points away from the eye point (0, -Rlenmodel, Eyeh). Faces already marked,
    ''' such as 1 from InnerCheck2, are not retested.
    ''' </summary>
    Public Sub EyeCheck(ByVal k1 As Integer, ByVal k2 As Integer) '面裏表チェック(uses KdrawElem,KSelem(KsurfPoint),Xmodel,Ymodel,Zmodel,Eyeh)
        Dim i As Integer, j As Integer, L As Integer, M As Integer, k As Integer
        Dim sa As Single, sb As Single, sc As Single, sd As Single, se As Single, sf As Single, sn As Single
        Dim p1() As Single = New Single(3) {}, p2() As Single = New Single(3) {}, p3() As Single = New Single(3) {}
        Dim s1() As Single = New Single(3) {}, s2() As Single = New Single(3) {}, s3() As Single = New Single(3) {}
        Dim kface As Integer, npnt As Integer
        '
        kface = 6
        npnt = 8
        M = 4
        For i = k1 To k2
            If KdrawElem(i) <= 0 Then Continue For
            For j = 1 To kface
                If KSelem(i, j) = 0 Then
                    SurfaceSet(i, j, KsurfPoint) 'マトリックス内ポインターへの面番号格納
                    sa = 0
                    sb = 0
                    sc = 0
                    ' The nodes at even loop positions 2, 4, 6 and 8 are averaged (M = 4) to give
                    ' the face centre s(1). The nodes at positions 2 and 4 are also kept as s(2)
                    ' and s(3) to span the face plane. Z is taken relative to Eyeh throughout.
                    For L = 2 To npnt Step 2
                        k = KsurfPoint(L)
                        sa = sa + Xmodel(k) 'ループ面角点より面の重心部分計算
                        sb = sb + Ymodel(k)
                        sc = sc + Zmodel(k) - Eyeh
                        If L = 2 Then
                            s1(2) = Xmodel(k)
                            s2(2) = Ymodel(k)
                            s3(2) = Zmodel(k) - Eyeh
                        ElseIf L = 4 Then 
                            s1(3) = Xmodel(k)
                            s2(3) = Ymodel(k)
                            s3(3) = Zmodel(k) - Eyeh
                        End If
                    Next L
                    s1(1) = sa / M
                    s2(1) = sb / M
                    s3(1) = sc / M
                    ' 面ループによる面外法線ベクトル(視線方向)をp1,p2,p3に求める。
                    sd = -s1(1)
                    se = -(Rlenmodel + s2(1))
                    sf = -s3(1)
                    sn = Math.Sqrt(sd * sd + se * se + sf * sf)
                    p1(1) = sd / sn
                    p1(2) = se / sn
                    p1(3) = sf / sn
                    ' 三角形スクリーン座標による面ベクトル計算
                    sd = (s2(2) - s2(1)) * (s3(3) - s3(1))
                    sd = sd - (s3(2) - s3(1)) * (s2(3) - s2(1))
                    se = (s3(2) - s3(1)) * (s1(3) - s1(1))
                    se = se - (s1(2) - s1(1)) * (s3(3) - s3(1))
                    sf = (s1(2) - s1(1)) * (s2(3) - s2(1))
                    sf = sf - (s2(2) - s2(1)) * (s1(3) - s1(1))
                    sn = Math.Sqrt(sd * sd + se * se + sf * sf)
                    p2(1) = sd / sn
                    p2(2) = se / sn
                    p2(3) = sf / sn
                    ' スクリーン要素内積
                    sd = 0
                    For L = 1 To 3
                        sd += p1(L) * p2(L)
                    Next L
                    ' A non-positive dot product means the normal points away from the eye or lies
                    ' edge-on, so the face is marked -1. Example: a normal of (0, 0, 1) with the
                    ' eye straight above gives 1 and the face is kept; a normal of (0, 0, -1)
                    ' gives -1 and the face is marked.
                    If sd <= 0 Then
                        KSelem(i, j) = -1
                    End If
                End If
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' Shows abuf(1) to abuf(num) one per line in a message box. When kind &gt; 0, a line saying
    ''' the data check was stopped is appended.
    ''' </summary>
    Private Sub ErrorDisp(ByVal kind As Integer, ByVal num As Integer, ByRef abuf() As String) 'データチェックエラー表示
		Dim jb As String, aa As String
		jb = vbCrLf
		aa = ""
		For i As Integer = 1 To num
			aa = aa & abuf(i) & jb
		Next
		If kind > 0 Then
			aa = aa & "データチェックを打切りました！！"
		End If
		MsgBox(aa, , "データエラー")
	End Sub
	''' <summary>
	''' Removes later duplicates from the flux list and returns their count in nd; two entries match
	''' when both KsurfFlux columns are equal. The first entry of each group stays in place but
	''' takes the Pnorm of the last duplicate found. Example: entries (5,2), (3,1), (5,2) give nd =
	''' 1; entry 1 gets the old Pnorm(3), and Nflux becomes 2.
	''' </summary>
	Public Sub FDatDupCheck(ByRef nd As Integer)
		Dim L As Integer, j As Integer, k As Integer, k1 As Integer
		Dim kdb() As Integer = New Integer(Nflux) {} '重複番号
		Dim nkb(,) As Integer
		Dim jx As Integer
		Dim pnb() As Single
		'
		nd = 0
		For L = 1 To Nflux - 1
			' Entries already marked as duplicates are not used as a reference again, so three
			' equal entries count as two duplicates, not three.
			If kdb(L) = 0 Then
				For k = L + 1 To Nflux
					If KsurfFlux(L, 1) = KsurfFlux(k, 1) AndAlso KsurfFlux(L, 2) = KsurfFlux(k, 2) Then
						nd = nd + 1
						kdb(k) = -1
						Pnorm(L) = Pnorm(k)
					End If
				Next k
			End If
		Next L
		If nd > 0 Then
			' ReDim without Preserve clears KsurfFlux and Pnorm, so both are copied to nkb and pnb
			' first. They are then refilled with the unmarked entries in their original order, and
			' Nflux and Nfluxb are set to the new count.
			ReDim nkb(Nflux, 2)
			ReDim pnb(Nflux)
			For L = 1 To Nflux
				For jx = 1 To 2
					nkb(L, jx) = KsurfFlux(L, jx)
				Next jx
				pnb(L) = Pnorm(L)
			Next L
			k1 = Nflux - nd
			ReDim KsurfFlux(k1, 2)
			ReDim Pnorm(k1)
			k1 = 0
			For L = 1 To Nflux
				If kdb(L) = 0 Then
					k1 = k1 + 1
					KsurfFlux(k1, 1) = nkb(L, 1)
					KsurfFlux(k1, 2) = nkb(L, 2)
					Pnorm(k1) = pnb(L)
				End If
			Next L
			Nflux = k1
			Nfluxb = k1
		End If
	End Sub
	''' <summary>
	''' Builds the fluid numbering. Each material with KindMat = 0 gets a fluid index in material
	''' order: MatFlow maps index to material, and MatRF maps material to index, with 0 for other
	''' materials. Example: KindMat 0, 1, 0 for materials 1 to 3 gives MFlow = 2, MatFlow = (1, 3)
	''' and MatRF = (1, 0, 2). nmax returns the largest node count of any group.
	''' </summary>
	Public Sub FlowSet(ByRef nmax As Integer)
		Dim i As Integer, j As Integer, k As Integer, kbuf As Integer
		'kindmatの内容まま
		ReDim MatRF(Nmat)
		MFlow = 0
		For i = 1 To Nmat
			If KindMat(i) = 0 Then MFlow = MFlow + 1
		Next i
		ReDim MatFlow(MFlow), NelemF(MFlow), NpointF(MFlow)
		kbuf = 0
		For i = 1 To Nmat
			If KindMat(i) = 0 Then
				kbuf = kbuf + 1
				MatFlow(kbuf) = i
				MatRF(i) = kbuf
			End If
		Next i
		'要素の節点を参照し、属性mat番目を探す、matが流体節点なら流体節点番号に変換
		ReDim NumTransF(Npoint)
		' Each node of a fluid element gets that element's fluid index in NumTransF. A node shared
		' by elements of two fluid materials keeps the index of the last such element, so it is
		' counted in that group only.
		For i = 1 To Nelem
			kbuf = MatRF(NumMat(i))
			If kbuf > 0 Then
				For j = 1 To 20
					k = NNelem(i, j)
					NumTransF(k) = kbuf
				Next j
			End If
		Next i
		' NelemF counts the elements of each fluid material, and NpointF counts the nodes tagged
		' with its index. nmax sizes the second dimension of NumTransRP.
		nmax = 0
		For i = 1 To MFlow
			k = MatFlow(i)
			kbuf = 0
			For j = 1 To Nelem
				If NumMat(j) = k Then kbuf = kbuf + 1
			Next j
			NelemF(i) = kbuf
			'
			kbuf = 0
			For j = 1 To Npoint
				If NumTransF(j) = i Then kbuf = kbuf + 1
			Next j
			NpointF(i) = kbuf
			If kbuf > nmax Then nmax = kbuf
		Next i
		'流体節点に関する変換マトリックス
		ReDim NumTransP(Npoint)
		ReDim NumTransRP(MFlow, nmax)
		For i = 1 To MFlow
			kbuf = 0
			For j = 1 To Npoint
				If NumTransF(j) = i Then
					kbuf = kbuf + 1
					NumTransF(j) = i
					NumTransP(j) = kbuf
					NumTransRP(i, kbuf) = j
				End If
			Next j
		Next i
	End Sub
	''' <summary>
	''' Returns in fxb the path with the file name cut at its first dot. The search starts after the
	''' last backslash or slash, so dots in folder names are ignored. Example: dir.x/model.v1.dat
	''' gives dir.x/model. A name with no dot is returned unchanged.
	''' </summary>
	Public Sub FileName(ByVal fxx As String, ByRef fxb As String)
		Dim j As Integer
		j = InStr(Math.Max(InStrRev(fxx, "\"), InStrRev(fxx, "/")) + 1, fxx, ".")
		If j > 0 Then
			fxb = Left(fxx, j - 1)
		Else
			fxb = fxx
		End If
	End Sub
    ''' <summary>
    ''' Returns available physical memory in kilobytes from the Memory "Available KBytes"
    ''' performance counter. When the counter reads 0, it falls back to AvailablePhysicalMemory /
    ''' 1024.
    ''' </summary>
    Public Function FreeMemoryGet() As Single 'メモリ空き容量のチェック関数
        Dim memCounter As New System.Diagnostics.PerformanceCounter()
        memCounter.CategoryName = "Memory"
        memCounter.CounterName = "Available KBytes"
        Dim u As Single
        u = memCounter.NextValue
        If u = 0 Then u = My.Computer.Info.AvailablePhysicalMemory / 1024
        memCounter.Dispose()
        Return u
    End Function
    ''' <summary>
    ''' Fills the three-point Gauss-Legendre rule on -1 to 1: points -sqrt(3/5), 0 and sqrt(3/5),
    ''' with weights 5/9, 8/9 and 5/9, which sum to 2 per axis.
    ''' </summary>
    Public Sub GausSetStd() 'ガウス分点を計算するときの初期設定 Ngaus=3の場合
        PosGaus(3) = CSng(Math.Sqrt(3 / 5))
        PosGaus(1) = -PosGaus(3)
        PosGaus(2) = 0
        WeightG(1) = 5 / 9
        WeightG(3) = WeightG(1)
        WeightG(2) = 8 / 9
    End Sub
	''' <summary>
	''' Finds faces shared by two drawn elements in k1..k2. Both faces get KSelem = 1, and the four
	''' side lines of each face get KinnerLine = 1. cbuf holds the ElemRelation result, and element
	''' pairs are skipped while it is not positive. kdb stops a face from being paired twice. Faces
	''' match when their nodes at loop positions 1, 3, 5 and 7 appear in reverse order on the other
	''' face.
	''' </summary>
	Public Sub InnerCheck2(ByVal k1 As Integer, ByVal k2 As Integer)
		Dim i As Integer, j As Integer, k As Integer, kk As Integer, w As Integer, h As Integer, L As Integer
		Dim cbuf As Integer, j1 As Integer, j2 As Integer, kstart As Integer
		Dim nbuf() As Integer = New Integer(8) {}
		Dim kn1 As Integer, kl1 As Integer, kc1 As Integer, ic As Integer
		Dim jb As Integer
		'
		kn1 = 6
		kc1 = 4
		kl1 = 7
		' KinnerLine is resized and cleared on each call with 12 * Nelem entries, indexed by
		' KSideLine values.
		ReDim KinnerLine(12 * Nelem)
		Dim kdb(Nelem, kn1) As Integer
		' j1 stops at k2 - 1 because each face is compared only with faces of later elements.
		For j1 = k1 To k2 - 1
			If KdrawElem(j1) <= 0 Then Continue For
			For w = 1 To kn1 'element face loop
				If w = 1 Then cbuf = 0
				If kdb(j1, w) = 0 Then
					SurfaceSet(j1, w, KsurfPoint)
					ic = 0
					For j2 = j1 + 1 To k2
						If KdrawElem(j2) <= 0 Then
							cbuf = 0
							Continue For
						End If
						If cbuf = 0 Then
							ElemRelation(cbuf, j1, j2) '隣接してないなら cbuf=0 で抜ける
						End If
						If cbuf <= 0 Then Continue For
						For h = 1 To kn1 'element face loop
							If kdb(j2, h) <> 0 Then Continue For
							SurfaceSet(j2, h, nbuf)
							kstart = KsurfPoint(1)
							jb = 0
							'
							For i = 1 To kl1 Step 2 'get the count where the face is construct.
								If kstart = nbuf(i) Then
									k = i
									For L = 3 To kl1 Step 2
										k -= 2
										If k < 1 Then k = kl1
										If KsurfPoint(L) <> nbuf(k) Then
											jb = 1
											Exit For
										End If
									Next L
									' A mismatch after the first-node hit abandons face h and
									' moves on to the next face.
									If jb <> 0 Then Exit For '違っていたら抜けて次の面に行く
									ic = 1
									KSelem(j1, w) = 1
									KSelem(j2, h) = 1
									kdb(j1, w) = 1
									kdb(j2, h) = 1
									For L = 1 To kc1
										kk = KSideLine(j1, w, L)
										KinnerLine(kk) = 1
										kk = KSideLine(j2, h, L)
										KinnerLine(kk) = 1
									Next L
									Exit For
								End If
							Next i
							If ic = 1 Then Exit For
						Next h
						If ic = 1 Then Exit For
					Next j2
				End If
			Next w
		Next j1
	End Sub
    ''' <summary>
    ''' Marks with KSelem = 1 the faces shared by two elements over the whole mesh; KSelem is
    ''' cleared first. All eight loop nodes are matched, walking nbuf backwards by 1 with a wrap to
    ''' 8. Every later element is checked, with no adjacency test and no KinnerLine update.
    ''' </summary>
    Private Sub InnerCheck2S() 'inner element should be rarely exist ,,,,(check the 2nd level ok)
        Dim i As Integer, j As Integer, k As Integer, w As Integer, h As Integer, L As Integer
        Dim cbuf As Integer, j1 As Integer, j2 As Integer, kstart As Integer
        Dim nbuf(8) As Integer
        Dim kn1 As Integer, kl1 As Integer, ic As Integer
        Dim jb As Integer
        kn1 = 6
        kl1 = 8
        Dim kdb(Nelem, kn1) As Integer
        ReDim KSelem(Nelem, kn1)
        For j1 = 1 To Nelem
            For w = 1 To kn1 'element face loop
                If kdb(j1, w) = 0 Then
                    '要素面の点列を作る
                    SurfaceSet(j1, w, KsurfPoint)
                    ic = 0
                    For j2 = j1 + 1 To Nelem
                        For h = 1 To kn1 'element face loop
                            If kdb(j2, h) <> 0 Then Continue For
                            SurfaceSet(j2, h, nbuf)
                            kstart = KsurfPoint(1)
                            jb = 0
                            ' Example: when KsurfPoint(1) is found at nbuf(3), KsurfPoint(2) to
                            ' KsurfPoint(8) are compared with nbuf(2), nbuf(1), nbuf(8), nbuf(7),
                            ' nbuf(6), nbuf(5) and nbuf(4).
                            For i = 1 To kl1 'ループ節点について順番が逆順に即して連続しているかを調べ、連続していれば同じ面 
                                If kstart = nbuf(i) Then
                                    k = i
                                    For L = 2 To kl1
                                        k = k - 1
                                        If k < 1 Then k = kl1
                                        If KsurfPoint(L) <> nbuf(k) Then
                                            jb = 1
                                            Exit For
                                        End If
                                    Next L
                                    If jb = 0 Then
                                        ic = 1
                                        KSelem(j1, w) = 1
                                        KSelem(j2, h) = 1
                                        kdb(j1, w) = 1
                                        kdb(j2, h) = 1
                                        Exit For
                                    End If
                                End If
                            Next i
                            If ic = 1 Then Exit For
                        Next h
                        If ic = 1 Then Exit For
                    Next j2
                End If
            Next w
        Next j1
    End Sub
End Module
