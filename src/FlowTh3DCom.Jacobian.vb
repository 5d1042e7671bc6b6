' Computes per-element isoparametric quantities for a 3D finite-element flow and heat model, and
' supports its screen view. The Jacobian routines read node data XE..TE and the local shape values
' Shape, Ds, Dt and Du from module arrays, which the caller must fill first (PDiffVelCalc calls
' ShapeFunc just before JacobElem). They leave RJmat, the adjugate RinvJ, the inverse RinvJT and
' the global derivatives Dx, Dy and Dz in shared arrays for the caller. PDiffVelCalc uses these to
' form velocity gradients at Gauss points, projects them to the nodes and averages them by element
' volume. The remaining routines map faces to line numbers, transform and pick nodes on screen,
' fill polygons, mark coincident faces, and save or restore menu options in a work file.
Option Strict Off
Option Explicit On

Partial Module FlowTh3DCom
    '
    '
    '
    '
    Public Sub JacobElem(ByVal ie As Integer, ByVal kgaus As Integer, ByVal numg As Integer, ByRef dj As Double)
        '面積分下位関数（Jacobianの計算）
        'ie;要素番号
        'kgaus;=1:ガウス積分点の座標計算
        '     =-1:体の積分
        'numg;ガウス点番号
        'dj;(output) ヤコビアン
        Dim ka, k As Integer
        ' Jacobian routine for a 20-node element. RJmat(i,k) sums, over the nodes, the local
        ' derivative of each shape function (Ds, Dt, Du for rows 1 to 3) times node coordinate k.
        ' RinvJ gets the adjugate of RJmat, dj gets its determinant, and Dx, Dy and Dz get the
        ' global shape derivatives at the current point.
        Dim k0 As Double
        Dim msg As String
        Const nshape As Integer = 20
        '
        'jmatrixの初期設定
        For ka = 1 To 3
            ' Both matrices are accumulated or rebuilt below, so values left over from the
            ' previous element or Gauss point must be cleared first.
            For k = 1 To 3
                RinvJ(ka, k) = 0
                RJmat(ka, k) = 0
            Next
        Next
        'ガウス点における状態量を求める
        If kgaus > 0 Then
            ' Runs only when kgaus > 0. It interpolates position, the three velocity components
            ' and TE at Gauss point numg as the sum of nodal value times Shape, so XG..TG(numg)
            ' hold the state at that point for the caller.
            XG(numg) = 0
            YG(numg) = 0
            ZG(numg) = 0
            UG(numg) = 0
            VG(numg) = 0
            WG(numg) = 0
            TG(numg) = 0
            For ka = 1 To nshape
                XG(numg) = XG(numg) + XE(ka) * Shape(ka)
                YG(numg) = YG(numg) + YE(ka) * Shape(ka)
                ZG(numg) = ZG(numg) + ZE(ka) * Shape(ka)
                UG(numg) = UG(numg) + UE(ka) * Shape(ka)
                VG(numg) = VG(numg) + VE(ka) * Shape(ka)
                WG(numg) = WG(numg) + WE(ka) * Shape(ka)
                TG(numg) = TG(numg) + TE(ka) * Shape(ka)
            Next
        End If
        '
        For ka = 1 To nshape
            For k = 1 To 3
                Select Case k
                    Case 1
                        ' k picks the coordinate column, so RJmat(i,k) is the derivative of x, y
                        ' or z with respect to local direction i.
                        k0 = XE(ka)
                    Case 2
                        k0 = YE(ka)
                    Case 3
                        k0 = ZE(ka)
                End Select
                RJmat(1, k) = RJmat(1, k) + Ds(ka) * k0
                RJmat(2, k) = RJmat(2, k) + Dt(ka) * k0
                RJmat(3, k) = RJmat(3, k) + Du(ka) * k0
            Next
        Next
        ' ヤコビアン逆マトリックスの計算
        RinvJ(1, 1) = RJmat(2, 2) * RJmat(3, 3) - RJmat(2, 3) * RJmat(3, 2)  '
        ' RinvJ is the adjugate (transposed cofactor matrix) of RJmat, not yet divided by the
        ' determinant; for example, RinvJ(1,2) is the cofactor of RJmat(2,1). For RJmat = 2I the
        ' adjugate is 4I.
        RinvJ(1, 2) = RJmat(1, 3) * RJmat(3, 2) - RJmat(1, 2) * RJmat(3, 3)  '
        RinvJ(1, 3) = RJmat(1, 2) * RJmat(2, 3) - RJmat(1, 3) * RJmat(2, 2)  '
        RinvJ(2, 1) = RJmat(2, 3) * RJmat(3, 1) - RJmat(2, 1) * RJmat(3, 3)  '
        RinvJ(2, 2) = RJmat(1, 1) * RJmat(3, 3) - RJmat(1, 3) * RJmat(3, 1)  '
        RinvJ(2, 3) = RJmat(1, 3) * RJmat(2, 1) - RJmat(1, 1) * RJmat(2, 3)  '
        RinvJ(3, 1) = RJmat(2, 1) * RJmat(3, 2) - RJmat(2, 2) * RJmat(3, 1)  '
        RinvJ(3, 2) = RJmat(1, 2) * RJmat(3, 1) - RJmat(1, 1) * RJmat(3, 2)  '
        RinvJ(3, 3) = RJmat(1, 1) * RJmat(2, 2) - RJmat(1, 2) * RJmat(2, 1)  '
        'ヤコビアンの計算
        k0 = RJmat(1, 1) * RinvJ(1, 1) + RJmat(1, 2) * RinvJ(2, 1)
        ' Determinant by expanding the first row of RJmat against the first column of the
        ' adjugate; for RJmat = 2I this gives 2*4 = 8.
        dj = k0 + RJmat(1, 3) * RinvJ(3, 1)
        ' A zero or negative determinant means a degenerate or inverted element at this point. The
        ' routine shows the element and Gauss point numbers and End stops the whole program, so
        ' callers never receive such a dj.
        If dj <= 0 Then
            msg = "要素" + LTrim(Str(ie)) + "（ガウス点" + LTrim(Str(numg))
            MsgBox(msg + "）でヤコビアン体積が負か０になりました。", MsgBoxStyle.OkOnly, "計算実行エラー")
            End
        End If
        'ヤコビアンマトリックスの逆マトリックスの計算
        For ka = 1 To 3
            For k = 1 To 3
                ' RinvJT is the true inverse; for RJmat = 2I every diagonal entry becomes 4/8 =
                ' 0.5.
                RinvJT(ka, k) = RinvJ(ka, k) / dj
            Next
        Next
        '形状関数の微分の計算
        For ka = 1 To nshape
            For k = 1 To 3
                ' Global derivative of shape function ka: row k of the adjugate times (Ds, Dt,
                ' Du), divided by dj, which equals multiplying by row k of the inverse. With RJmat
                ' = 2I this gives Dx = Ds/2.
                k0 = RinvJ(k, 1) * Ds(ka) + RinvJ(k, 2) * Dt(ka)
                k0 = (k0 + RinvJ(k, 3) * Du(ka)) / dj
                Select Case k
                    Case 1
                        Dx(ka) = k0
                    Case 2
                        Dy(ka) = k0
                    Case 3
                        Dz(ka) = k0
                End Select
            Next
        Next
    End Sub
    ''' <summary>
    ''' Face variant that uses the 8 nodes listed in knode. It builds RJmat from those nodes only
    ''' and stores the adjugate in RinvJ. Ds, Dt, Du and XE..ZE are indexed by the node number kg
    ''' taken from knode, not by the loop position. dj and numg are not touched, so no determinant,
    ''' inverse or Dx/Dy/Dz is produced here.
    ''' </summary>
    Public Sub JacobElem2(ByVal ie As Integer, ByVal numg As Integer, ByRef dj As Double, ByVal knode() As Integer)
        '要素側面の積分点での面積分
        'jmatrixとヤコビアン逆マトリックスの計算（1次要素用）
        'ie;要素番号
        'numg;節点番号(ガウス点番号）
        'dj;ヤコビアン（本関数では計算しない）
        'knode=8点（20節点要素計算用）
        Dim ka, k, kg, kk As Integer
        Dim k0 As Double
        Const nshape As Integer = 8
        'jmatrixとdの作業領域の初期設定
        For ka = 1 To 3
            For k = 1 To 3
                RinvJ(ka, k) = 0
                RJmat(ka, k) = 0
            Next
        Next
        '
        For kk = 1 To nshape
            ' knode maps positions 1..8 to node numbers within the 20-node element, so knode must
            ' hold at least 8 entries.
            kg = knode(kk)
            For k = 1 To 3
                Select Case k
                    Case 1
                        k0 = XE(kg)
                    Case 2
                        k0 = YE(kg)
                    Case 3
                        k0 = ZE(kg)
                End Select
                RJmat(1, k) = RJmat(1, k) + Ds(kg) * k0
                RJmat(2, k) = RJmat(2, k) + Dt(kg) * k0
                RJmat(3, k) = RJmat(3, k) + Du(kg) * k0
            Next
        Next
        ' ヤコビアン逆マトリックスの計算
        RinvJ(1, 1) = RJmat(2, 2) * RJmat(3, 3) - RJmat(2, 3) * RJmat(3, 2)  '
        RinvJ(1, 2) = RJmat(1, 3) * RJmat(3, 2) - RJmat(1, 2) * RJmat(3, 3)  '
        RinvJ(1, 3) = RJmat(1, 2) * RJmat(2, 3) - RJmat(1, 3) * RJmat(2, 2)  '
        RinvJ(2, 1) = RJmat(2, 3) * RJmat(3, 1) - RJmat(2, 1) * RJmat(3, 3)  '
        RinvJ(2, 2) = RJmat(1, 1) * RJmat(3, 3) - RJmat(1, 3) * RJmat(3, 1)  '
        RinvJ(2, 3) = RJmat(1, 3) * RJmat(2, 1) - RJmat(1, 1) * RJmat(2, 3)  '
        RinvJ(3, 1) = RJmat(2, 1) * RJmat(3, 2) - RJmat(2, 2) * RJmat(3, 1)  '
        RinvJ(3, 2) = RJmat(1, 2) * RJmat(3, 1) - RJmat(1, 1) * RJmat(3, 2)  '
        RinvJ(3, 3) = RJmat(1, 1) * RJmat(2, 2) - RJmat(1, 2) * RJmat(2, 1)  '
    End Sub
    ''' <summary>
    ''' Works like JacobElem2, but always interpolates XG..TG at point numg from the 8 nodes in
    ''' knode. It builds RJmat and its adjugate RinvJ only when ic &gt; 0; with ic &lt;= 0 both
    ''' matrices stay all zero after the reset below. dj is never set.
    ''' </summary>
    Public Sub JacobElem2S(ByVal ic As Integer, ByVal ie As Integer, ByVal numg As Integer, ByRef dj As Double, ByVal knode() As Integer)
        '要素側面の積分点での面積分
        'jmatrixとヤコビアン逆マトリックスの計算（1次要素用）
        'ic;=0; jacob 計算なし
        '  ;>0; jacobの計算
        'ie;要素番号
        'numg;節点番号(ガウス点番号）
        'dj;ヤコビアン（本関数では計算しない）
        'knode=8点（20節点要素計算用）
        Dim ka, k, kg, kk As Integer
        Dim k0 As Double
        Const nshape As Integer = 8
        'jmatrixとdの作業領域の初期設定
        For ka = 1 To 3
            For k = 1 To 3
                RinvJ(ka, k) = 0
                RJmat(ka, k) = 0
            Next
        Next
        XG(numg) = 0
        YG(numg) = 0
        ZG(numg) = 0
        UG(numg) = 0
        VG(numg) = 0
        WG(numg) = 0
        TG(numg) = 0
        For kk = 1 To nshape
            kg = knode(kk)
            ' Only the 8 listed nodes contribute, each weighted by Shape at its own node number;
            ' the other entries of Shape are ignored.
            XG(numg) = XG(numg) + XE(kg) * Shape(kg)
            YG(numg) = YG(numg) + YE(kg) * Shape(kg)
            ZG(numg) = ZG(numg) + ZE(kg) * Shape(kg)
            UG(numg) = UG(numg) + UE(kg) * Shape(kg)
            VG(numg) = VG(numg) + VE(kg) * Shape(kg)
            WG(numg) = WG(numg) + WE(kg) * Shape(kg)
            TG(numg) = TG(numg) + TE(kg) * Shape(kg)
        Next
        '
        If ic > 0 Then
            For kk = 1 To nshape
                kg = knode(kk)
                For k = 1 To 3
                    Select Case k
                        Case 1
                            k0 = XE(kg)
                        Case 2
                            k0 = YE(kg)
                        Case 3
                            k0 = ZE(kg)
                    End Select
                    RJmat(1, k) = RJmat(1, k) + Ds(kg) * k0
                    RJmat(2, k) = RJmat(2, k) + Dt(kg) * k0
                    RJmat(3, k) = RJmat(3, k) + Du(kg) * k0
                Next
            Next
            ' ヤコビアン逆マトリックスの計算
            RinvJ(1, 1) = RJmat(2, 2) * RJmat(3, 3) - RJmat(2, 3) * RJmat(3, 2)  '
            RinvJ(1, 2) = RJmat(1, 3) * RJmat(3, 2) - RJmat(1, 2) * RJmat(3, 3)  '
            RinvJ(1, 3) = RJmat(1, 2) * RJmat(2, 3) - RJmat(1, 3) * RJmat(2, 2)  '
            RinvJ(2, 1) = RJmat(2, 3) * RJmat(3, 1) - RJmat(2, 1) * RJmat(3, 3)  '
            RinvJ(2, 2) = RJmat(1, 1) * RJmat(3, 3) - RJmat(1, 3) * RJmat(3, 1)  '
            RinvJ(2, 3) = RJmat(1, 3) * RJmat(2, 1) - RJmat(1, 1) * RJmat(2, 3)  '
            RinvJ(3, 1) = RJmat(2, 1) * RJmat(3, 2) - RJmat(2, 2) * RJmat(3, 1)  '
            RinvJ(3, 2) = RJmat(1, 2) * RJmat(3, 1) - RJmat(1, 1) * RJmat(3, 2)  '
            RinvJ(3, 3) = RJmat(1, 1) * RJmat(2, 2) - RJmat(1, 2) * RJmat(2, 1)  '
        End If
    End Sub
    ''' <summary>
    ''' Performs the same computation as JacobElem with kgaus &gt; 0 (state interpolation, Jacobian,
    ''' inverse and global derivatives). The difference is that a non-positive determinant is
    ''' reported through kh = -1 instead of stopping the program.
    ''' </summary>
    Public Sub JacobElemC(ByVal ie As Integer, ByVal numg As Integer, _
                                                    ByRef kh As Integer, ByRef dj As Double)
        'jmatrixと形状関数の微分dの計算
        'ie;要素番号
        'numg;節点番号(ガウス点番号）
        'kh;(output) ヤコビアン異常フラグ[0:異常なし,-1:異常]
        'dj;(output) ヤコビアン
        '
        Dim ka, k As Integer
        Dim k0 As Double
        Const nshape As Integer = 20
        '
        'jmatrixとdの作業領域の初期設定
        kh = 0
        For ka = 1 To 3
            For k = 1 To 3
                RinvJ(ka, k) = 0
                RJmat(ka, k) = 0
            Next
        Next
        '
        XG(numg) = 0
        YG(numg) = 0
        ZG(numg) = 0
        UG(numg) = 0
        VG(numg) = 0
        WG(numg) = 0
        TG(numg) = 0
        For ka = 1 To nshape
            XG(numg) = XG(numg) + XE(ka) * Shape(ka)
            YG(numg) = YG(numg) + YE(ka) * Shape(ka)
            ZG(numg) = ZG(numg) + ZE(ka) * Shape(ka)
            UG(numg) = UG(numg) + UE(ka) * Shape(ka)
            VG(numg) = VG(numg) + VE(ka) * Shape(ka)
            WG(numg) = WG(numg) + WE(ka) * Shape(ka)
            TG(numg) = TG(numg) + TE(ka) * Shape(ka)
        Next
        '
        For ka = 1 To nshape
            For k = 1 To 3
                Select Case k
                    Case 1
                        k0 = XE(ka)
                    Case 2
                        k0 = YE(ka)
                    Case 3
                        k0 = ZE(ka)
                End Select
                RJmat(1, k) = RJmat(1, k) + Ds(ka) * k0
                RJmat(2, k) = RJmat(2, k) + Dt(ka) * k0
                RJmat(3, k) = RJmat(3, k) + Du(ka) * k0
            Next
        Next
        'ヤコビアン逆マトリックスの計算
        RinvJ(1, 1) = RJmat(2, 2) * RJmat(3, 3) - RJmat(2, 3) * RJmat(3, 2)  '
        RinvJ(1, 2) = RJmat(1, 3) * RJmat(3, 2) - RJmat(1, 2) * RJmat(3, 3)  '
        RinvJ(1, 3) = RJmat(1, 2) * RJmat(2, 3) - RJmat(1, 3) * RJmat(2, 2)  '
        RinvJ(2, 1) = RJmat(2, 3) * RJmat(3, 1) - RJmat(2, 1) * RJmat(3, 3)  '
        RinvJ(2, 2) = RJmat(1, 1) * RJmat(3, 3) - RJmat(1, 3) * RJmat(3, 1)  '
        RinvJ(2, 3) = RJmat(1, 3) * RJmat(2, 1) - RJmat(1, 1) * RJmat(2, 3)  '
        RinvJ(3, 1) = RJmat(2, 1) * RJmat(3, 2) - RJmat(2, 2) * RJmat(3, 1)  '
        RinvJ(3, 2) = RJmat(1, 2) * RJmat(3, 1) - RJmat(1, 1) * RJmat(3, 2)  '
        RinvJ(3, 3) = RJmat(1, 1) * RJmat(2, 2) - RJmat(1, 2) * RJmat(2, 1)  '
        'ヤコビアンの計算
        k0 = RJmat(1, 1) * RinvJ(1, 1) + RJmat(1, 2) * RinvJ(2, 1)
        dj = k0 + RJmat(1, 3) * RinvJ(3, 1)
        ' On failure the routine returns before RinvJT and Dx, Dy, Dz are updated, so those arrays
        ' still hold values from the previous call; callers must check kh before using them.
        If dj <= 0 Then
            kh = -1
            Exit Sub
        End If
        'ヤコビアンマトリックスの逆マトリックスの計算
        For ka = 1 To 3
            For k = 1 To 3
                RinvJT(ka, k) = RinvJ(ka, k) / dj
            Next
        Next
        '形状関数の微分の計算
        For ka = 1 To nshape
            For k = 1 To 3
                k0 = RinvJ(k, 1) * Ds(ka) + RinvJ(k, 2) * Dt(ka)
                k0 = (k0 + RinvJ(k, 3) * Du(ka)) / dj
                Select Case k
                    Case 1
                        Dx(ka) = k0
                    Case 2
                        Dy(ka) = k0
                    Case 3
                        Dz(ka) = k0
                End Select
            Next
        Next
    End Sub
    ''' <summary>
    ''' Maps corner kk (1..4) of face kb of element ib to a global line number, with 12 lines per
    ''' element: n = 12*(ib-1) + m. Example: ib = 3, kb = 2, kk = 1 gives m = 12 and n = 36.
    ''' </summary>
    Public Function KSideLine(ByVal ib As Integer, ByVal kb As Integer, ByVal kk As Integer) As Integer
        'Line番号計算
        Dim n, m As Integer
        '
        'ib;要素番号
        'kb;面番号（1~6)
        'kk;面を結ぶ節点,側面の角の番号(1~4)
        'ksideline(output)指定節点を含むline番号
        '
        Select Case kb
            ' Face 1 uses the corner number directly. m stays 0 when kb is outside 1..6, or when
            ' kk is outside 1..4 for faces 3 to 6; the result is then 12*(ib-1).
            Case 1 '要素のｘ最小面（解析領域左面）
                m = kk
            Case 2 '要素のｘ最大面（解析領域右面）
                ' Face 2 numbers its corners in reverse: kk = 1..4 gives m = 12, 11, 10, 9.
                m = 13 - kk
            Case 3 '要素のｙ最小面（解析領域内部前面下部）
                Select Case kk
                    Case 1 'kk番節点が急である側面の番号（1~4)
                        m = 5
                    Case 2
                        m = 9
                    Case 3
                        m = 6
                    Case 4
                        m = 1
                End Select
            Case 4 '要素のｙ最大面（解析領域内部前面上部）
                Select Case kk
                    Case 1 'kk番節点が急である側面の番号（1~4)
                        m = 7
                    Case 2
                        m = 11
                    Case 3
                        m = 8
                    Case 4
                        m = 3
                End Select
            Case 5 '要素のｚ最小面（解析領域下面（裏面））
                Select Case kk
                    Case 1 'kk番節点が急である側面の番号
                        m = 6
                    Case 2
                        m = 10
                    Case 3
                        m = 7
                    Case 4
                        m = 2
                End Select
            Case 6 '要素のｚ最大面（解析領域上面（表面））
                Select Case kk
                    Case 1 'kk番節点が急である側面の番号
                        m = 8
                    Case 2
                        m = 12
                    Case 3
                        m = 5
                    Case 4
                        m = 4
                End Select
        End Select
        '
        n = 12 * (ib - 1) + m  'Line番号
        '
        KSideLine = n   'funtion値
        '
    End Function
    ''' <summary>
    ''' Applies the affine transform held in module array TransMat to nodes 1..nb in place. Each new
    ''' coordinate i is row TransMat(i,1..3) times the old (x,y,z), plus the offset TransMat(i,4).
    ''' </summary>
    Public Sub ModelTrans(ByVal nb As Integer, ByRef xbuf() As Single, _
                    ByRef ybuf() As Single, ByRef zbuf() As Single)
        'モデルの座標を変換する
        'nb:節点数
        'xbuf,ybuf,zbuf;座標変換前,変換後の節点のX,Y,Z座標
        '
        Dim ka, i, k As Integer
        Dim k0 As Single
        Dim xtemp(3) As Single   'z=0平面上に投影したX,Y座標
        '
        For ka = 1 To nb
            ' The old point is copied to xtemp first because xbuf is overwritten at i = 1, while
            ' the ybuf and zbuf results still need the original x.
            xtemp(1) = xbuf(ka)
            xtemp(2) = ybuf(ka)
            xtemp(3) = zbuf(ka)
            '
            For i = 1 To 3
                k0 = 0
                For k = 1 To 3
                    k0 = k0 + TransMat(i, k) * xtemp(k)
                Next
                ' Example: with the first three columns of TransMat as the identity and column 4 =
                ' (5, 0, 0), node (1, 2, 3) becomes (6, 2, 3).
                k0 = k0 + TransMat(i, 4)
                Select Case i
                    Case 1
                        xbuf(ka) = k0
                    Case 2
                        ybuf(ka) = k0
                    Case 3
                        zbuf(ka) = k0
                End Select
                '
            Next  'i
        Next  'ka
    End Sub
    ''' <summary>
    ''' Converts the two stored mouse points Xmouse/Ymouse(1..2) from device to physical coordinates
    ''' in place, so a second call would convert values that are already converted.
    ''' </summary>
    Public Sub MouseCalc()
        ' マウスのX,Y座標を物理座標に変換する
        Dim ka As Integer
        Dim kxsq As Single, kysq As Single, kxt As Single, kyt As Single
        '
        For ka = 1 To 2
            kxsq = Xmouse(ka)
            kysq = Ymouse(ka)
            '③マウス座標を物理座標に変換する
            '１．左下の座標値をXlower,Ylowerのレベルに合せるため平行移動
            '２．変形スケールに合せるため拡大
            '３．物理座標に合せるため拡大
            If Cfix < 1 Then
                kxt = (kxsq - Xlower) / XYscale + XaxisMin
                kyt = (Yupper - kysq) / XYscale / Cfix + YaxisMin
            Else
                kxt = Cfix * (kxsq - Xlower) / XYscale + XaxisMin
                kyt = (Yupper - kysq) / XYscale + YaxisMin
            End If
            Xmouse(ka) = kxt
            Ymouse(ka) = kyt
        Next
    End Sub
    ''' <summary>
    ''' Among the 8 nodes of each drawn face, finds the node whose device position is nearest to
    ''' (xb, yb) by squared distance. kp stays 0 when no face is drawn (NSdraw &lt; 1).
    ''' </summary>
    Public Sub MousePointSearch(ByRef kp As Integer, ByVal xb As Single, ByVal yb As Single)
        '入力点(xb,yb)に近い解析点(節点）番号(kp)を求める  [z=0面で]
        'kp;(output) 解析点の節点番号
        'xb;入力点のデバイス座標（黒点と小さい黒●）
        'yb;
        Dim n1, ii, kpi, ks, ke, nskip As Integer
        Dim xp, yp, d, dp, xr, yr As Single
        ' kskip marks nodes already tested, so a node shared by several faces is measured only
        ' once. It is local, so it starts at zero on each call.
        Dim kskip(Npoint) As Integer  '作業域
        '
        n1 = 8
        kp = 0       'kp=0;解析点 該当なし
        For ks = NSdraw To 1 Step -1  '表示順序で逆方向にとり,一番手前の面,節点を選ぶため
            ke = KEorder(ks)   '要素番号
            nskip = KSorder(ks) '面番号
            Call SurfaceSet(ke, nskip, KsurfPoint)  '面番号より節点を求める
            For ii = 1 To n1
                kpi = KsurfPoint(ii)
                If kskip(kpi) = 0 Then
                    kskip(kpi) = 1
                    xp = Xscreen(kpi)
                    yp = Yscreen(kpi)
                    '
                    Call XYCalc(xp, yp)        'デバイス座標
                    xr = xp - xb
                    yr = yp - yb
                    ' Squared distance is enough for comparison, so no square root is taken.
                    dp = xr * xr + yr * yr
                    ' kp = 0 forces the first node to be taken so that d gets a real value. After
                    ' that, only a strictly closer node replaces it, so on a tie the node met
                    ' first wins, which is the one on a face later in draw order.
                    If kp = 0 Or dp < d Then
                        kp = kpi
                        d = dp
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Restores three Koption values, then Kscreen and KcomSide, one per line in that order, which
    ''' must match OptFileOut. Val turns a non-numeric line into 0. Any error, such as a missing
    ''' file, is caught silently and leaves the values not yet read as they were.
    ''' </summary>
    Public Sub OptFileIn()
        '作業フォルダーのFlowTh3DMenu.tmpから実行オプション及びPicsの描画基準を入力する（フォームロード時に実行）
        Dim kfl As String
        Dim k As Integer
        Dim sts As System.IO.StreamReader
        kfl = DirOpen + "\FlowTh3DMenu.tmp"   'file名
        Try
            sts = New System.IO.StreamReader(kfl)   'fileオープン
            For k = 1 To 3   'オプション入力
                Koption(k) = Val(sts.ReadLine)
            Next
            Kscreen = Val(sts.ReadLine)    '折れ線１の数（>0:視点指定済み）
            KcomSide = Val(sts.ReadLine)   '内部要素の非表示オプション
            sts.Close()   'fileクローズ
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Writes the same five values in the order OptFileIn reads them. The StreamWriter replaces any
    ''' existing file, and errors are not caught here, so an unwritable folder raises an exception
    ''' to the caller.
    ''' </summary>
    Public Sub OptFileOut()
        '作業フォルダーのFlowTh3DMenu.tmpへ実行オプション及びPicsの描画基準を出力する
        Dim kfl As String
        Dim k As Integer
        Dim stw As System.IO.StreamWriter
        kfl = DirOpen + "\FlowTh3DMenu.tmp"   'file名
        stw = New System.IO.StreamWriter(kfl)   'fileオープン
        For k = 1 To 3   'オプション出力
            stw.WriteLine(Koption(k))
        Next
        stw.WriteLine(Kscreen)    '折れ線１の数（>0:視点指定済み）
        stw.WriteLine(KcomSide)    '内部要素の非表示オプション
        stw.Close()   'fileクローズ
    End Sub
    ''' <summary>
    ''' For elements k1..k2, sets every negative face entry of KSelem (faces 1..6) to 0; zero and
    ''' positive entries are kept.
    ''' </summary>
    Public Sub OuterReset(ByVal k1 As Integer, ByVal k2 As Integer)
        '節点の内側面の判定
        ' ＫＳｅｌｅｍ番号が負の面を０に戻す
        Dim naa, ke, na As Integer
        Const nvoln As Integer = 6   '６角形の要素
        naa = nvoln
        For ke = k1 To k2
            For na = 1 To naa
                If KSelem(ke, na) < 0 Then
                    KSelem(ke, na) = 0
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Marks in KEInside every pair of faces of drawn elements (KdrawElem &gt; 0) that consist of
    ''' the same 8 nodes, setting both entries to 1. KEInside is reallocated, and so cleared, on
    ''' each call. Each face is compared only with faces of higher-numbered elements, and faces
    ''' already marked are skipped, so each face is paired at most once.
    ''' </summary>
    Public Sub OutSideCheck()
        '要素が重複している部分を抽出
        Dim kdi As Integer
        Dim nsquad, keno As Integer
        Dim na As Integer
        Dim ns As Integer
        Dim ns1 As Integer
        Dim keno_buf As Integer
        Dim ke As Integer
        Dim ke1 As Integer
        Dim na1 As Integer
        Dim ns0 As Integer
        Dim sstart(8) As Integer
        ReDim KEInside(Nelem, 6)
        nsquad = 8
        Const NVOLN As Integer = 6
        For ke = 1 To Nelem - 1
            If KdrawElem(ke) > 0 Then
                For na = 1 To NVOLN
                    If KEInside(ke, na) = 0 Then
                        Call SurfaceSet(ke, na, KsurfPoint)
                        keno = 0
                        For ke1 = ke + 1 To Nelem
                            If KdrawElem(ke1) > 0 Then
                                For na1 = 1 To NVOLN
                                    If KEInside(ke1, na1) = 0 Then
                                        Call SurfaceSet(ke1, na1, sstart)
                                        kdi = KsurfPoint(1)
                                        keno_buf = 0
                                        ' Locates the first node of face na in the candidate face.
                                        ' From that position the candidate is read backward
                                        ' cyclically while face na is read forward, so a match
                                        ' needs the same 8 nodes in opposite cyclic order.
                                        ' Example: if KsurfPoint(1) = sstart(3), then
                                        ' KsurfPoint(2) must equal sstart(2), KsurfPoint(3) must
                                        ' equal sstart(1), and KsurfPoint(4) must equal sstart(8).
                                        For ns = 1 To nsquad
                                            If kdi = sstart(ns) Then
                                                ns0 = ns
                                                For ns1 = 2 To nsquad
                                                    ns0 = ns0 - 1
                                                    If ns0 < 1 Then ns0 = nsquad
                                                    If KsurfPoint(ns1) <> sstart(ns0) Then
                                                        keno_buf = 1
                                                        Exit For
                                                    End If
                                                Next
                                                ' A mismatch after the first node is found ends the
                                                ' search in this candidate face without trying later
                                                ' positions.
                                                If keno_buf <> 0 Then Exit For
                                                keno = 1
                                                KEInside(ke, na) = 1
                                                KEInside(ke1, na1) = 1
                                                Exit For
                                            End If
                                        Next
                                        ' After a match, the candidate-face and candidate-element
                                        ' loops also end, and the search moves on to the next face
                                        ' na.
                                        If keno = 1 Then Exit For
                                    End If
                                Next
                                If keno = 1 Then Exit For
                            End If
                        Next
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fills a polygon of ncount vertices, taken from Xdraw/Ydraw(1..ncount), with colorx and, when
    ''' kind &gt; 0, outlines it in black. The brush is created on each call and disposed at the
    ''' end.
    ''' </summary>
    Public Sub PaintExe(ByRef gr As System.Drawing.Graphics, _
          ByVal ncount As Integer, ByVal colorx As System.Drawing.Color, ByVal kind As Integer)
        'ncount;Graphの節点数
        'colorx;ポリゴンの色
        'kind;0=表示しない 1=Lineを描く
        '
        Dim ka As Integer
        Dim kkPoint(ncount - 1) As Point   '座標変換、指定色のブラシの作成
        Dim kBrush As New SolidBrush(colorx)  'kc番目の部品に対するブラシ
        'Graphの節点数分ループ
        For ka = 1 To ncount
            ' Xdraw is 1-based while the Point array is 0-based. CInt rounds halves to even, so
            ' adding 0.001 first pushes exact halves upward: 2.5 alone would become 2, but 2.501
            ' becomes 3.
            kkPoint(ka - 1).X = CInt(Xdraw(ka) + 0.001)
            kkPoint(ka - 1).Y = CInt(Ydraw(ka) + 0.001)
        Next
        'ポリゴンの描画（kkPointの全節点を結び面を塗る）
        gr.FillPolygon(kBrush, kkPoint)
        '線を描きたい場合
        If kind > 0 Then gr.DrawPolygon(Pens.Black, kkPoint)
        kBrush.Dispose()
        '
    End Sub
    ''' <summary>
    ''' Each call first shifts the nodal gradient history for nodes of flow material kfb (PDVelXX
    ''' &lt;- PDVelX &lt;- PDVel) and clears PDVel; ik = 1 stops there. For ik &gt; 1 it recomputes
    ''' the 9 velocity-gradient components per node. At each Gauss point of each element of that
    ''' material it forms du/dx..dw/dz, maps the 27 Gauss values to the 20 nodes through Tr, and
    ''' averages over elements weighted by VolE.
    ''' </summary>
    Public Sub PDiffVelCalc(ByVal kfb As Integer, ByVal ik As Integer)
        '節点でグラディエント成分（速度）を計算するために校正する部分を計算する
        'kfb; flowの材料番号
        'ik; 1 の場合, 節点データをＮodeVelに移し, グラディエント成分の計算のための節点データをRP計算用に補間
        '       2 の場合, グラディエント成分の計算のための節点データに対するSRPを求め,節点データにそれを減じる.
        '       3 の場合, グラディエント成分の計算のための節点データへの補正を加え,最後の計算
        Dim ke, ks, kv, k, kc, kr, km As Integer
        Dim kd1, kd2 As Integer
        Dim nd1m, nd2m As Integer
        Dim xx1 As Integer
        Dim wx, wx2 As Double
        Dim dj, wx1, wt1 As Double
        Dim k0, k0x As Double
        ' VolP sums the volume of every element touching each node; it is the divisor of the
        ' volume-weighted average.
        Dim VolP(Npoint) As Single
        Dim tmd(9) As Double
        Dim dx_b(20, 9) As Double   '節点での値
        ' Sized for 27 Gauss points, that is, Ngaus up to 3; nd1m below assumes exactly 27.
        Dim dx_g(27, 9) As Double   'ガウス点での値

        ' 節点
        For km = 1 To Npoint
            If NumTransF(km) = kfb Then
                For kd1 = 1 To 9
                    PDVelXX(km, kd1) = PDVelX(km, kd1)
                    PDVelX(km, kd1) = PDVel(km, kd1)
                    PDVel(km, kd1) = 0
                Next
            End If
        Next
        '
        nd1m = 27      'ガウス点数
        nd2m = 20      '節点数
        If ik > 1 Then
            kv = 0   '最初の場合の制御
            For ke = 1 To Nelem
                If MatFlow(kfb) = NumMat(ke) Then
                    For kd2 = 1 To nd2m       '節点数分(20)ループ(座標・速度取得）
                        kc = NNelem(ke, kd2)  '節点番号取得
                        kr = NumTransP(kc)    'パラメータ番号取得
                        'X,Y,Z座標データを取得
                        XE(kd2) = Xdata(kc)
                        YE(kd2) = Ydata(kc)
                        ZE(kd2) = Zdata(kc)
                        ' Velocity components sit consecutively in Tff per parameter number; for
                        ' example, Ndim = 3 and kr = 2 give indices 4, 5 and 6 for X, Y and Z.
                        xx1 = Ndim * (kr - 1) + 1  'X方向速度データ管理番号
                        For k = 0 To 2
                            kd1 = xx1 + k
                            Select Case k
                                Case 0  'X方向
                                    UE(kd2) = Tff(kfb, kd1)
                                Case 1  'Y方向
                                    VE(kd2) = Tff(kfb, kd1)
                                Case 2  'Z方向
                                    WE(kd2) = Tff(kfb, kd1)
                            End Select
                        Next
                    Next kd2
                    '
                    kr = 0  '番号
                    For kc = 1 To Ngaus             'ガウス数のループ
                        wx1 = PosGaus(kc)                 'X方向
                        For ks = 1 To Ngaus
                            wt1 = PosGaus(ks)             'Y方向
                            For k = 1 To Ngaus
                                wx2 = PosGaus(k)          'Z方向
                                ' kr runs from 1 to Ngaus^3 with the Z position varying fastest;
                                ' this order must match the column order of Tr used below.
                                kr = kr + 1               '最後はNgaus^3となる
                                ' JacobElem reads Shape, Ds, Dt and Du for this point, so
                                ' ShapeFunc is called first with the same local position. kgaus =
                                ' 1 also stores XG..TG at point kr.
                                Call ShapeFunc(1, wx1, wt1, wx2)                       '形状関数計算
                                Call JacobElem(ke, 1, kr, dj)          'ヤコビアン計算
                                '初期化
                                For kd1 = 1 To 9  'Ndim * Ndim
                                    tmd(kd1) = 0
                                Next
                                '
                                For kd2 = 1 To 20
                                    ' tmd holds the 3x3 velocity gradient row by row: tmd(1..3)
                                    ' are the x, y, z derivatives of U, tmd(4..6) those of V, and
                                    ' tmd(7..9) those of W. Each is summed over the 20 nodes using
                                    ' the global shape derivatives set by JacobElem.
                                    tmd(1) = tmd(1) + UE(kd2) * Dx(kd2)  'Dxは形状関数のX微分
                                    tmd(2) = tmd(2) + UE(kd2) * Dy(kd2)
                                    tmd(3) = tmd(3) + UE(kd2) * Dz(kd2)
                                    '
                                    tmd(4) = tmd(4) + VE(kd2) * Dx(kd2)
                                    tmd(5) = tmd(5) + VE(kd2) * Dy(kd2)
                                    tmd(6) = tmd(6) + VE(kd2) * Dz(kd2)
                                    '
                                    tmd(7) = tmd(7) + WE(kd2) * Dx(kd2)
                                    tmd(8) = tmd(8) + WE(kd2) * Dy(kd2)
                                    tmd(9) = tmd(9) + WE(kd2) * Dz(kd2)
                                Next
                                '
                                For kd1 = 1 To 9
                                    dx_g(kr, kd1) = tmd(kd1)
                                Next
                            Next
                        Next
                    Next
                    '
                    For kd2 = 1 To nd2m
                        For k = 1 To 9
                            dx_b(kd2, k) = 0
                        Next
                        For kd1 = 1 To nd1m  'ガウス点のループ（27点）
                            ' Each node value is the sum, over the 27 Gauss points, of Tr(node,
                            ' point) times the Gauss value.
                            wx = Tr(kd2, kd1)
                            For k = 1 To 9
                                dx_b(kd2, k) = dx_b(kd2, k) + wx * dx_g(kd1, k)
                            Next
                        Next
                    Next
                    For kd2 = 1 To nd2m
                        kc = NNelem(ke, kd2)   '節点番号取得
                        ' Each element adds its nodal gradients times its volume VolE, so larger
                        ' elements weigh more in the nodal average. Example: a node shared by
                        ' elements of volume 1 and 3, with values 2 and 6, ends at (2*1 + 6*3)/4 =
                        ' 5.
                        VolP(kc) = VolP(kc) + VolE(ke)
                        For k = 1 To 9
                            PDVel(kc, k) = PDVel(kc, k) + dx_b(kd2, k) * VolE(ke)
                        Next
                    Next
                    ' DoEvents is called once per 100 matching elements to keep the window
                    ' responsive during long loops.
                    If kv < 99 Then
                        kv = kv + 1
                    Else
                        System.Windows.Forms.Application.DoEvents()
                        kv = 0
                    End If
                End If
            Next
            For km = 1 To Npoint
                If NumTransF(km) = kfb Then
                    For k = 1 To 9
                        ' Completes the volume-weighted average for the nodes of this material.
                        PDVel(km, k) = PDVel(km, k) / VolP(km)
                    Next
                End If
            Next
            '
            If ik = 2 Then
                ' ik = 2 blends the new value with the previous one through RelaxCalFS. For ik of
                ' 3 and above, RelaxCalcB receives the new, previous and second-previous values,
                ' and k0 is stored back afterwards.
                For km = 1 To Npoint
                    If NumTransF(km) = kfb Then
                        For k = 1 To 9
                            k0 = PDVel(km, k)
                            k0x = PDVelX(km, k)
                            k0 = RelaxCalFS(k0, k0x)
                            PDVel(km, k) = k0
                        Next
                    End If
                Next
            Else
                For km = 1 To Npoint
                    If NumTransF(km) = kfb Then
                        For k = 1 To 9
                            k0 = PDVel(km, k)
                            k0x = PDVelX(km, k)
                            Dim k0xx As Double = PDVelXX(km, k)
                            Call RelaxCalcB(k0, k0x, k0xx)
                            PDVel(km, k) = k0
                        Next
                    End If
                Next
            End If
        End If
        '
    End Sub
End Module
