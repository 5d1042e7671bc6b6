' Works out which element faces to draw for a 3D view, builds the rotation and translation
' matrices for that view, and provides a few small helpers. SurfSort collects each face with
' KSelem zero from the drawn elements in a range into KEorder/KSorder, sets the count NSdraw, and
' reorders that list pair by pair using DistComp. SurfPileCheck reads that same list, so SurfSort
' must run first. It takes each face's Xscreen/Yscreen coordinates and clears KAppSide for faces
' that overlap on screen. SurfaceSet supplies the eight node numbers of a face to both routines
' through the shared KsurfPoint buffer. The remaining routines merge repeated temperature
' definitions, time a run, and save or load two values in a temporary file.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Module FlowTh3DCom

    '********************************************************
    '*立体要素の節点を結び、面を構成する。                  *
    '*    --     N u l l --                                 *
    '********************************************************
    Public Sub SurfaceSet(ByVal ib As Integer, ByVal kb As Integer,
                          ByRef kbuf() As Integer)
        ' Copies the eight node numbers of face kb (1 to 6) of element ib from NNelem into
        ' kbuf(1..8), in a fixed order that callers index as 1 to 8. Face 1 takes element
        ' positions 1 to 8 as they stand. Any other kb leaves kbuf untouched, so a reused buffer
        ' would still hold the previous face.
        Select Case kb
            Case 1
                kbuf(1) = NNelem(ib, 1)
                kbuf(2) = NNelem(ib, 2)
                kbuf(3) = NNelem(ib, 3)
                kbuf(4) = NNelem(ib, 4)
                kbuf(5) = NNelem(ib, 5)
                kbuf(6) = NNelem(ib, 6)
                kbuf(7) = NNelem(ib, 7)
                kbuf(8) = NNelem(ib, 8)
            Case 2
                ' Face 2 uses positions 13 to 20: it starts at 13 and then counts down from 20 to
                ' 14.
                kbuf(1) = NNelem(ib, 13)
                kbuf(2) = NNelem(ib, 20)
                kbuf(3) = NNelem(ib, 19)
                kbuf(4) = NNelem(ib, 18)
                kbuf(5) = NNelem(ib, 17)
                kbuf(6) = NNelem(ib, 16)
                kbuf(7) = NNelem(ib, 15)
                kbuf(8) = NNelem(ib, 14)
            Case 3
                ' Faces 3 to 6 each reuse three positions from face 1's group, three from face 2's
                ' group, and two from positions 9 to 12; here those are 1, 2, 3, then 13, 14, 15,
                ' then 9 and 10.
                kbuf(1) = NNelem(ib, 1)
                kbuf(2) = NNelem(ib, 9)
                kbuf(3) = NNelem(ib, 13)
                kbuf(4) = NNelem(ib, 14)
                kbuf(5) = NNelem(ib, 15)
                kbuf(6) = NNelem(ib, 10)
                kbuf(7) = NNelem(ib, 3)
                kbuf(8) = NNelem(ib, 2)
            Case 4
                kbuf(1) = NNelem(ib, 5)
                kbuf(2) = NNelem(ib, 11)
                kbuf(3) = NNelem(ib, 17)
                kbuf(4) = NNelem(ib, 18)
                kbuf(5) = NNelem(ib, 19)
                kbuf(6) = NNelem(ib, 12)
                kbuf(7) = NNelem(ib, 7)
                kbuf(8) = NNelem(ib, 6)
            Case 5
                kbuf(1) = NNelem(ib, 3)
                kbuf(2) = NNelem(ib, 10)
                kbuf(3) = NNelem(ib, 15)
                kbuf(4) = NNelem(ib, 16)
                kbuf(5) = NNelem(ib, 17)
                kbuf(6) = NNelem(ib, 11)
                kbuf(7) = NNelem(ib, 5)
                kbuf(8) = NNelem(ib, 4)
            Case 6
                kbuf(1) = NNelem(ib, 7)
                kbuf(2) = NNelem(ib, 12)
                kbuf(3) = NNelem(ib, 19)
                kbuf(4) = NNelem(ib, 20)
                kbuf(5) = NNelem(ib, 13)
                kbuf(6) = NNelem(ib, 9)
                kbuf(7) = NNelem(ib, 1)
                kbuf(8) = NNelem(ib, 8)
        End Select
    End Sub

    '********************************************************
    '*表面の法線ベクトルの算出                              *
    '*planevec(1) 　平面代表法線ベクトルx軸方向成分           *
    '*planevec(2) 　平面代表法線ベクトルy軸方向成分           *
    '*planevec(3) 　平面代表法線ベクトルz軸方向成分           *
    '********************************************************
    Public Sub SurfaceVector(ByRef planevec() As Single, ByVal xbuf() As Single,
                             ByVal ybuf() As Single, ByVal zbuf() As Single)
        ' Forms the cross product (p2−p1)×(p3−p1) of the first three points and scales it to unit
        ' length; no other buffer entries are read. For example, p1=(0,0,0), p2=(1,0,0),
        ' p3=(0,1,0) gives (0,0,1), and swapping p2 and p3 gives (0,0,−1), so point order decides
        ' which side the normal faces.
        Dim ax As Single
        Dim ay As Single
        Dim az As Single
        Dim dd As Single

        ax = (ybuf(2) - ybuf(1)) * (zbuf(3) - zbuf(1))
        ax = ax - (zbuf(2) - zbuf(1)) * (ybuf(3) - ybuf(1))
        '
        ay = (zbuf(2) - zbuf(1)) * (xbuf(3) - xbuf(1))
        ay = ay - (xbuf(2) - xbuf(1)) * (zbuf(3) - zbuf(1))
        '
        az = (xbuf(2) - xbuf(1)) * (ybuf(3) - ybuf(1))
        az = az - (ybuf(2) - ybuf(1)) * (xbuf(3) - xbuf(1))
        '
        dd = CType(Math.Sqrt(ax * ax + ay * ay + az * az), Single)
        '
        planevec(1) = ax / dd
        planevec(2) = ay / dd
        planevec(3) = az / dd
    End Sub

    '********************************************************
    '*描画対象表面を節点データに基づき求め、さらに座標軸    *
    '*直交座標変換データに基づきスクリーン座標を求め、奥に *
    '*重なる面の表示の有無を決定する。                      *
    '*    --     N u l l --                                 *
    '********************************************************
    Public Sub SurfPileCheck(ByVal nb As Integer)
        ' Takes the listed faces still marked visible in KAppSide and compares each pair, using
        ' screen extents, overlap area and DistComp in turn. Of each pair that passes all three
        ' tests, one face gets its KAppSide entry cleared. nb sizes ipc and isc, so it must be at
        ' least the number of visible faces among the first NSdraw entries.
        Dim i As Integer
        Dim j As Integer
        Dim jb As Integer
        Dim n As Integer
        Dim kc As Integer
        Dim ke As Integer
        Dim kj As Integer
        Dim ks As Integer
        Dim nc As Integer
        Dim np As Integer
        Dim nk As Integer
        Dim ns As Integer
        Dim md As Integer
        Dim ja As Integer
        Dim ia() As Integer = New Integer(8) {}
        Dim ipc() As Integer = New Integer(nb) {}
        Dim isc() As Integer = New Integer(nb) {}
        Dim fnbufa() As Single = New Single(8) {}
        Dim fnbufb() As Single = New Single(8) {}
        Dim xub() As Single = New Single(2) {}
        Dim xvb() As Single = New Single(2) {}
        Dim fnbufx() As Single = New Single(8) {}
        Dim fnbufy() As Single = New Single(8) {}
        Dim xwb() As Single = New Single(2) {}
        Dim xzb() As Single = New Single(2) {}
        Dim dd As Single
        Dim fb As Single
        Dim lc As Single
        '
        md = 8 'マトリックス数
        ' nk counts the gathered faces. ipc(k) and isc(k) hold the element and face numbers;
        ' ipc(k)=0 later marks a face that has been removed.
        nk = 0
        ' ******************** 面の配列データKEorder,KSorderの作成
        For i = 1 To NSdraw
            ke = KEorder(i)
            ks = KSorder(i)
            If KAppSide(ke, ks) <= 0 Then GoTo comjump1
            nk = nk + 1
            ipc(nk) = ke
            isc(nk) = ks
comjump1:
        Next
        ' ******************** 判定表面データ作成
        For i = 1 To nk
            nc = ipc(i)
            ' A zero here means an earlier comparison already removed this face, so it is not used
            ' as the reference.
            If nc <= 0 Then GoTo comjump4
            ns = isc(i)
            ' KsurfPoint is a module-level buffer and keeps face i's node numbers for the whole
            ' inner loop. fnbufa and fnbufx receive those nodes' screen x and y.
            Call SurfaceSet(nc, ns, KsurfPoint)
            For j = 1 To md
                n = KsurfPoint(j)
                fnbufa(j) = Xscreen(n)
                fnbufx(j) = Yscreen(n)
            Next
            Call AxisCheckSet(md, xub, xzb, fnbufa, fnbufx)
            ' The larger of the two extents from AxisCheckSet sets the tolerance: fb is 0.1% of it
            ' and lc is its square. For example, extents 200 and 150 give dd=200, fb=0.2 and
            ' lc=0.04. fb goes to RangeCheck and lc goes to AreaCheck.
            dd = xub(2) - xub(1)
            fb = xzb(2) - xzb(1)
            If fb > dd Then dd = fb
            '
            fb = 0.001 * dd
            lc = fb * fb
            ' ******************** 比較データと被比較データの表面積の判定
            For j = i + 1 To nk
                np = ipc(j)
                If np <= 0 Then GoTo comjump3
                ja = isc(j)
                Call SurfaceSet(np, ja, ia)
                For jb = 1 To md
                    n = ia(jb)
                    fnbufb(jb) = Xscreen(n)
                    fnbufy(jb) = Yscreen(n)
                Next
                Call AxisCheckSet(md, xvb, xwb, fnbufb, fnbufy)
                ' A pair goes on only if RangeCheck returns kj=0 and then AreaCheck returns kj>0.
                ' Otherwise both faces stay as they are.
                Call RangeCheck(kj, fb, xub, xvb, xzb, xwb)
                If kj <> 0 Then GoTo comjump3
                Call AreaCheck(kj, md, lc, fnbufa, fnbufb, fnbufx, fnbufy)
                If kj <= 0 Then GoTo comjump3
                Call DistComp(kc, ia)
                If kc <> 0 Then GoTo comjump2
                ' ******************** 登録済みの面の抹消
                KAppSide(np, isc(j)) = 0
                ipc(j) = 0
                GoTo comjump3
comjump2:
                ' ******************** 被比較データの抹消
                KAppSide(nc, isc(i)) = 0
                ipc(i) = 0
                GoTo comjump4
comjump3:
            Next
comjump4:
        Next
    End Sub

    '********************************************************
    '*表面で奥に後ろに重なる面が無いよう表面配列データの並 *
    '*び変えを行う。                                        *
    '*    --     N u l l --                                 *
    '********************************************************
    Public Sub SurfSort(ByVal k1 As Integer, ByVal k2 As Integer)
        ' Rebuilds KEorder/KSorder and NSdraw from elements k1 to k2, then reorders the list
        ' pairwise with DistComp.
        Dim i As Integer
        Dim j As Integer
        Dim ke As Integer
        Dim ks As Integer
        Dim kj As Integer
        Dim kb As Integer
        Dim nb As Integer
        Dim nc As Integer
        Dim nd As Integer
        Dim ia() As Integer = New Integer(8) {}
        Dim a1 As Integer
        Dim a2 As Integer
        '
        a1 = 6
        a2 = 8
        NSdraw = 0
        ' ******************** 有効表面数NSdraw計算
        For i = k1 To k2
            If KdrawElem(i) <= 0 Then GoTo JumpSet
            For j = 1 To a1
                If KSelem(i, j) <> 0 Then GoTo JumpSet1
                NSdraw = NSdraw + 1
JumpSet1:
            Next
JumpSet:
        Next
        ' ******************** 対象要素番号ke
        ' ******************** 対象要素のその面の面番号ks
        ' ******************** 要素番号値変換値kj
        ' ******************** 面番号値変換値kb
        ReDim KEorder(NSdraw), KSorder(NSdraw)
        kj = 0
        For i = k1 To k2
            If KdrawElem(i) <= 0 Then GoTo JumpSet2
            For j = 1 To a1
                If KSelem(i, j) <> 0 Then GoTo JumpSet3
                kj = kj + 1
                KEorder(kj) = i
                KSorder(kj) = j
JumpSet3:
            Next
JumpSet2:
        Next
        '
        For i = 1 To NSdraw - 1
            ke = KEorder(i)
            ks = KSorder(i)
            Call SurfaceSet(ke, ks, KsurfPoint)
            For j = i + 1 To NSdraw
                nb = KEorder(j)
                nc = KSorder(j)
                Call SurfaceSet(nb, nc, ia)
                Call DistComp(nd, ia)
                If nd <> 0 Then GoTo comjump1
                ' ******************** 交換処理
                KEorder(i) = nb
                KSorder(i) = nc
                KEorder(j) = ke
                KSorder(j) = ks
                ke = nb
                ks = nc
                ' KsurfPoint is refreshed from ia so the shared buffer keeps matching the entry
                ' now at position i.
                For kb = 1 To a2
                    KsurfPoint(kb) = ia(kb)
                Next
comjump1:
            Next
        Next
    End Sub

    '********************************************************
    '*指定された温度と重複する定義を削除する                *
    '*nd          重複項目数                                *
    '********************************************************
    Public Sub TDatDupCheck(ByRef nd As Integer)
        ' Merges entries that share an NTrestP value. The first entry of each value stays and
        ' takes the TempFixP of its last later duplicate. For example, (5,10),(7,20),(5,30)
        ' becomes (5,30),(7,20), with nd=1. NBtempP and NBtempPb are reset only when something is
        ' removed.
        Dim i As Integer
        Dim j As Integer
        Dim ka As Integer
        Dim nb As Integer
        Dim nc As Integer
        Dim ja() As Integer = New Integer(NBtempP) {}
        '
        nd = 0
        ' ja marks dropped entries with −1, and marked entries are skipped as references. This way
        ' each duplicate is counted once, and nd equals the number of entries removed.
        For i = 1 To NBtempP - 1
            If ja(i) <> 0 Then GoTo JumpCheck1
            nc = i + 1
            For j = nc To NBtempP
                If NTrestP(i) <> NTrestP(j) Then GoTo JumpCheck2
                nd = nd + 1
                ja(j) = -1
                ' Each later match overwrites TempFixP(i), so the last match's value wins.
                TempFixP(i) = TempFixP(j)
JumpCheck2:
            Next
JumpCheck1:
        Next
        '
        If nd <= 0 Then GoTo TRETURN
        ' The copies are needed because the ReDim below, which has no Preserve, clears NTrestP and
        ' TempFixP.
        Dim ip() As Integer = New Integer(NBtempP) {}
        Dim tp() As Single = New Single(NBtempP) {}
        For i = 1 To NBtempP
            ip(i) = NTrestP(i)
            tp(i) = TempFixP(i)
        Next
        nb = NBtempP - nd
        ReDim NTrestP(nb), TempFixP(nb)
        ka = 0
        For i = 1 To NBtempP
            If ja(i) <> 0 Then GoTo JumpCheck3
            ka = ka + 1
            NTrestP(ka) = ip(i)
            TempFixP(ka) = tp(i)
JumpCheck3:
        Next
        NBtempP = ka
        NBtempPb = ka
TRETURN:
    End Sub

    '********************************************************
    '*処理時間計測用サブルーチン                            *
    '********************************************************
    Public Sub TimCal(ByRef ktim As Integer, ByRef timn As String)
        ' A call with ktim<=0 stores the current time in Timst and leaves timn untouched. A later
        ' call with ktim>0 writes the elapsed whole seconds since then into timn as hours, minutes
        ' and seconds.
        Dim timnow As Date
        Dim dsec As Single
        Dim fh As Single
        Dim fmin As Single
        Dim fs As Single
        '
        timnow = Now
        '
        If ktim <= 0 Then GoTo JumpTimSet
        '
        dsec = CType(DateDiff(DateInterval.Second, Timst, timnow), Single)
        '
        fh = Int(dsec / 3600)
        dsec = dsec - fh * 3600
        fmin = Int(dsec / 60)
        fs = Int(dsec - fmin * 60)
        timn = Str(fh) + "h" + Str(fmin) + "min" + Str(fs) + "s"
        Exit Sub
JumpTimSet:
        Timst = timnow
    End Sub

    ''' <summary>
    ''' Replaces tr2buf with the product (old tr2buf)·tr1buf over indices 1 to 4 and leaves tr1buf
    ''' unchanged. The copy into trbuf is needed because tr2buf is overwritten while its old entries
    ''' are still being read.
    ''' </summary>
    Public Sub TmatMulti(ByRef tr1buf(,) As Single, ByRef tr2buf(,) As Single)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim dbuf As Single
        Dim trbuf(4, 4) As Single
        '
        trbuf(1, 1) = tr2buf(1, 1) : trbuf(1, 2) = tr2buf(1, 2) : trbuf(1, 3) = tr2buf(1, 3)
        trbuf(1, 4) = tr2buf(1, 4) : trbuf(2, 1) = tr2buf(2, 1) : trbuf(2, 2) = tr2buf(2, 2)
        trbuf(2, 3) = tr2buf(2, 3) : trbuf(2, 4) = tr2buf(2, 4) : trbuf(3, 1) = tr2buf(3, 1)
        trbuf(3, 2) = tr2buf(3, 2) : trbuf(3, 3) = tr2buf(3, 3) : trbuf(3, 4) = tr2buf(3, 4)
        trbuf(4, 1) = tr2buf(4, 1) : trbuf(4, 2) = tr2buf(4, 2) : trbuf(4, 3) = tr2buf(4, 3)
        trbuf(4, 4) = tr2buf(4, 4)
        '
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0#
                For k = 1 To 4
                    dbuf = dbuf + trbuf(i, k) * tr1buf(k, j)
                Next
                tr2buf(i, j) = dbuf
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds TransMat = T·Rx·Ry·Rz from angles in degrees. Applied to a column vector (x,y,z,1),
    ''' it rotates about z first, then y, then x, and then translates by (xs,ys,zs). ReDim starts
    ''' TransMat from zeros, and the ByVal angles are converted without affecting the caller.
    ''' </summary>
    Public Sub TmatrixCalA(ByVal xs As Single, ByVal ys As Single,
                           ByVal zs As Single, ByVal xr As Single,
                           ByVal yr As Single, ByVal zr As Single)
        Dim rdeg As Single
        Dim sbuf As Single
        Dim dbuf As Single
        Dim tr1(4, 4) As Single
        Dim tr2(4, 4) As Single
        Dim tr3(4, 4) As Single
        Dim tr4(4, 4) As Single
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        '
        ReDim TransMat(4, 4)
        ' rdeg converts degrees to radians (about π/180), so 90 becomes about 1.5708.
        rdeg = 0.017453294F
        ' ******************** 回転角計算
        xr = xr * rdeg
        yr = yr * rdeg
        zr = zr * rdeg
        '
        For i = 1 To 4
            ' New local arrays start at zero, so setting the diagonal gives the identity matrix;
            ' column 4 then receives the translation.
            tr1(i, i) = 1.0#
        Next
        tr1(1, 4) = xs
        tr1(2, 4) = ys
        tr1(3, 4) = zs
        dbuf = CType(Math.Cos(xr), Single)
        sbuf = CType(Math.Sin(xr), Single)
        '
        ' ******************** 座標変換マトリックス
        tr2(1, 1) = 1.0# : tr2(1, 2) = 0.0# : tr2(1, 3) = 0.0# : tr2(1, 4) = 0.0#
        tr2(2, 1) = 0.0# : tr2(2, 2) = dbuf : tr2(2, 3) = -sbuf : tr2(2, 4) = 0.0#
        tr2(3, 1) = 0.0# : tr2(3, 2) = sbuf : tr2(3, 3) = dbuf : tr2(3, 4) = 0.0#
        tr2(4, 1) = 0.0# : tr2(4, 2) = 0.0# : tr2(4, 3) = 0.0# : tr2(4, 4) = 1.0#
        '
        ' ******************** 座標変換マトリックス
        dbuf = CType(Math.Cos(yr), Single)
        sbuf = CType(Math.Sin(yr), Single)
        tr3(1, 1) = dbuf : tr3(1, 2) = 0.0# : tr3(1, 3) = sbuf : tr3(1, 4) = 0.0#
        tr3(2, 1) = 0.0# : tr3(2, 2) = 1.0# : tr3(2, 3) = 0.0# : tr3(2, 4) = 0.0#
        tr3(3, 1) = -sbuf : tr3(3, 2) = 0.0# : tr3(3, 3) = dbuf : tr3(3, 4) = 0.0#
        tr3(4, 1) = 0.0# : tr3(4, 2) = 0.0# : tr3(4, 3) = 0.0# : tr3(4, 4) = 1.0#
        '
        ' ******************** 座標変換マトリックス
        dbuf = CType(Math.Cos(zr), Single)
        sbuf = CType(Math.Sin(zr), Single)
        tr4(1, 1) = dbuf : tr4(1, 2) = -sbuf : tr4(1, 3) = 0.0# : tr4(1, 4) = 0.0#
        tr4(2, 1) = sbuf : tr4(2, 2) = dbuf : tr4(2, 3) = 0.0# : tr4(2, 4) = 0.0#
        tr4(3, 1) = 0.0# : tr4(3, 2) = 0.0# : tr4(3, 3) = 1.0# : tr4(3, 4) = 0.0#
        tr4(4, 1) = 0.0# : tr4(4, 2) = 0.0# : tr4(4, 3) = 0.0# : tr4(4, 4) = 1.0#
        '
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0#
                For k = 1 To 4
                    dbuf = dbuf + tr1(i, k) * tr2(k, j)
                Next
                TransMat(i, j) = dbuf
            Next
        Next
        '
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0#
                For k = 1 To 4
                    dbuf = dbuf + TransMat(i, k) * tr3(k, j)
                Next
                tr1(i, j) = dbuf
            Next
        Next
        '
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0#
                For k = 1 To 4
                    dbuf = dbuf + tr1(i, k) * tr4(k, j)
                Next
                TransMat(i, j) = dbuf
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds the same rotation chain as TmatrixCalA without a translation, so trbuf = Rx·Ry·Rz.
    ''' tr1 stays the identity, so the first product only copies tr2. The caller must supply trbuf
    ''' with bounds of at least 4×4; entries 1 to 4 are overwritten.
    ''' </summary>
    Public Sub TmatrixCalD(ByVal xr As Single, ByVal yr As Single,
                           ByVal zr As Single, ByRef trbuf(,) As Single)
        Dim rdeg As Single
        Dim sbuf As Single
        Dim dbuf As Single
        Dim tr1(4, 4) As Single
        Dim tr2(4, 4) As Single
        Dim tr3(4, 4) As Single
        Dim tr4(4, 4) As Single
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        '
        rdeg = 0.017453294F
        ' ******************** 回転角計算
        xr = xr * rdeg
        yr = yr * rdeg
        zr = zr * rdeg
        '
        For i = 1 To 4
            tr1(i, i) = 1.0#
        Next
        '
        dbuf = CType(Math.Cos(xr), Single)
        sbuf = CType(Math.Sin(xr), Single)
        '
        ' ******************** 座標変換マトリックス
        tr2(1, 1) = 1.0# : tr2(1, 2) = 0.0# : tr2(1, 3) = 0.0# : tr2(1, 4) = 0.0#
        tr2(2, 1) = 0.0# : tr2(2, 2) = dbuf : tr2(2, 3) = -sbuf : tr2(2, 4) = 0.0#
        tr2(3, 1) = 0.0# : tr2(3, 2) = sbuf : tr2(3, 3) = dbuf : tr2(3, 4) = 0.0#
        tr2(4, 1) = 0.0# : tr2(4, 2) = 0.0# : tr2(4, 3) = 0.0# : tr2(4, 4) = 1.0#
        '
        ' ******************** 座標変換マトリックス
        dbuf = CType(Math.Cos(yr), Single)
        sbuf = CType(Math.Sin(yr), Single)
        tr3(1, 1) = dbuf : tr3(1, 2) = 0.0# : tr3(1, 3) = sbuf : tr3(1, 4) = 0.0#
        tr3(2, 1) = 0.0# : tr3(2, 2) = 1.0# : tr3(2, 3) = 0.0# : tr3(2, 4) = 0.0#
        tr3(3, 1) = -sbuf : tr3(3, 2) = 0.0# : tr3(3, 3) = dbuf : tr3(3, 4) = 0.0#
        tr3(4, 1) = 0.0# : tr3(4, 2) = 0.0# : tr3(4, 3) = 0.0# : tr3(4, 4) = 1.0#
        '
        ' ******************** 座標変換マトリックス
        dbuf = CType(Math.Cos(zr), Single)
        sbuf = CType(Math.Sin(zr), Single)
        tr4(1, 1) = dbuf : tr4(1, 2) = -sbuf : tr4(1, 3) = 0.0# : tr4(1, 4) = 0.0#
        tr4(2, 1) = sbuf : tr4(2, 2) = dbuf : tr4(2, 3) = 0.0# : tr4(2, 4) = 0.0#
        tr4(3, 1) = 0.0# : tr4(3, 2) = 0.0# : tr4(3, 3) = 1.0# : tr4(3, 4) = 0.0#
        tr4(4, 1) = 0.0# : tr4(4, 2) = 0.0# : tr4(4, 3) = 0.0# : tr4(4, 4) = 1.0#
        '
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0#
                For k = 1 To 4
                    dbuf = dbuf + tr1(i, k) * tr2(k, j)
                Next
                trbuf(i, j) = dbuf
            Next
        Next
        '
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0#
                For k = 1 To 4
                    dbuf = dbuf + trbuf(i, k) * tr3(k, j)
                Next
                tr1(i, j) = dbuf
            Next
        Next
        '
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0#
                For k = 1 To 4
                    dbuf = dbuf + tr1(i, k) * tr4(k, j)
                Next
                trbuf(i, j) = dbuf
            Next
        Next
    End Sub

    ''' <summary>
    ''' Every sine sign is flipped compared with TmatrixCalD, so each factor is the rotation by the
    ''' negative angle, and trbuf equals the transpose of Rz·Ry·Rx. For example, at zr=90°, tr4 maps
    ''' (1,0,0) to (0,−1,0), while TmatrixCalD's tr4 maps it to (0,1,0).
    ''' </summary>
    Public Sub TmatrixCalE(ByVal xr As Single, ByVal yr As Single,
                           ByVal zr As Single, ByRef trbuf(,) As Single)
        Dim rdeg As Single
        Dim sbuf As Single
        Dim dbuf As Single
        Dim tr1(4, 4) As Single
        Dim tr2(4, 4) As Single
        Dim tr3(4, 4) As Single
        Dim tr4(4, 4) As Single
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        '
        rdeg = 0.017453294F
        ' ******************** 回転角計算(ISO-MATRIX)
        xr = xr * rdeg
        yr = yr * rdeg
        zr = zr * rdeg
        '
        For i = 1 To 4
            tr1(i, i) = 1.0#
        Next
        '
        dbuf = CType(Math.Cos(xr), Single)
        sbuf = CType(Math.Sin(xr), Single)
        '
        ' ******************** 座標変換マトリックス
        tr2(1, 1) = 1.0# : tr2(1, 2) = 0.0# : tr2(1, 3) = 0.0# : tr2(1, 4) = 0.0#
        tr2(2, 1) = 0.0# : tr2(2, 2) = dbuf : tr2(2, 3) = sbuf : tr2(2, 4) = 0.0#
        tr2(3, 1) = 0.0# : tr2(3, 2) = -sbuf : tr2(3, 3) = dbuf : tr2(3, 4) = 0.0#
        tr2(4, 1) = 0.0# : tr2(4, 2) = 0.0# : tr2(4, 3) = 0.0# : tr2(4, 4) = 1.0#
        '
        ' ******************** 座標変換マトリックス
        dbuf = CType(Math.Cos(yr), Single)
        sbuf = CType(Math.Sin(yr), Single)
        tr3(1, 1) = dbuf : tr3(1, 2) = 0.0# : tr3(1, 3) = -sbuf : tr3(1, 4) = 0.0#
        tr3(2, 1) = 0.0# : tr3(2, 2) = 1.0# : tr3(2, 3) = 0.0# : tr3(2, 4) = 0.0#
        tr3(3, 1) = sbuf : tr3(3, 2) = 0.0# : tr3(3, 3) = dbuf : tr3(3, 4) = 0.0#
        tr3(4, 1) = 0.0# : tr3(4, 2) = 0.0# : tr3(4, 3) = 0.0# : tr3(4, 4) = 1.0#
        '
        ' ******************** 座標変換マトリックス
        dbuf = CType(Math.Cos(zr), Single)
        sbuf = CType(Math.Sin(zr), Single)
        tr4(1, 1) = dbuf : tr4(1, 2) = sbuf : tr4(1, 3) = 0.0# : tr4(1, 4) = 0.0#
        tr4(2, 1) = -sbuf : tr4(2, 2) = dbuf : tr4(2, 3) = 0.0# : tr4(2, 4) = 0.0#
        tr4(3, 1) = 0.0# : tr4(3, 2) = 0.0# : tr4(3, 3) = 1.0# : tr4(3, 4) = 0.0#
        tr4(4, 1) = 0.0# : tr4(4, 2) = 0.0# : tr4(4, 3) = 0.0# : tr4(4, 4) = 1.0#
        '
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0#
                For k = 1 To 4
                    dbuf = dbuf + tr1(i, k) * tr2(k, j)
                Next
                trbuf(i, j) = dbuf
            Next
        Next
        '
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0#
                For k = 1 To 4
                    dbuf = dbuf + trbuf(i, k) * tr3(k, j)
                Next
                tr1(i, j) = dbuf
            Next
        Next
        '
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0#
                For k = 1 To 4
                    dbuf = dbuf + tr1(i, k) * tr4(k, j)
                Next
                trbuf(i, j) = dbuf
            Next
        Next
    End Sub

    Public Sub TmpFileIn()
        ' Reads Fm and Fy from the first two lines of a fixed file in DirOpen. Any exception, such
        ' as a missing file, is discarded, and Fm and Fy keep their earlier values. If the file
        ' has only one line, ReadLine returns Nothing for Fy.
        Dim FilePath As String = String.Concat(DirOpen, "\FlowTherm3D.tmp")
        Try
            Dim objReader As New StreamReader(FilePath)
            '
            Fm = objReader.ReadLine
            Fy = objReader.ReadLine
            '
            objReader.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub TmpFileOut()
        ' Writes Fm and then Fy, the order TmpFileIn reads them, replacing any existing file.
        ' Unlike TmpFileIn, any errors reach the caller.
        Dim FilePath As String = String.Concat(DirOpen, "\FlowTherm3D.tmp")
        Dim objWriter As New StreamWriter(FilePath)
        '
        objWriter.WriteLine(Fm)
        objWriter.WriteLine(Fy)
        '
        objWriter.Close()
    End Sub

End Module
