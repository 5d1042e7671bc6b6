' Builds the finite-element system of a three-dimensional flow calculation element by element,
' solves it, and offers text dumps of the matrices and two helper measurements. FlowAnalysis
' clears the banded matrix Tk and the right-hand side Tf, and then calls ElemMatrix for each
' element of the current flow volume before handing the result to Store(mbh). ElemMatrix zeroes
' the form-level work arrays (Ek, RM, Bkx…Hp, ForceB), runs the Gauss-point preparation and then
' CoefMatrix or CoefMatrixT, which fill those arrays and Ek. After fixed values go through
' RestCond, Solver1 and Solver2 solve the band system. DvelCalc measures the change between Tff
' and Tffx, and ElemLengthCalc fills HElem with a length per fluid element.
Partial Public Class FlowTh3DCal4
    Inherits System.Windows.Forms.Form

    '==========================================================
    '    要素係数マトリックスの計算 (Mstat <> 0)
    '==========================================================
    Private Sub CoefMatrixT(ByVal kfb As Integer, ByVal ie As Integer, ByVal kindvisc As Integer, ByVal mtg As Integer)
        'kfb      : 計算対象体積のポインタ
        'ie       : 要素の整理番号
        'kindvisc : 粘度計算の指定
        'mtg      : 連成解析の修正項
        Dim ia, ir1, ir2, ir3, ir4, ig, jb, ic1, ic2, ic3, ic4, jg, md, nd, kg, ip, mat, kk As Integer
        Dim c1, c2, c3, c4, c5, shx, dv, dvw, visc, adu, adv, adw, shrate, r1, r2, tgp, r3 As Double
        Dim gu(3) As Double
        Dim gv(3) As Double
        Dim gw(3) As Double
        ' dd(jb) holds, per Gauss point, a second-derivative combination of shape function jb that
        ' is built from Dss…Dus and RinvJT below.
        Dim dd(20) As Double

        ' Every material property below (Rmyu, Kvisc, Rou) is read through this element's material
        ' number.
        mat = NumMat(ie)
        kk = 0
        ' Triple Gauss loop over Ngaus^3 points. kk numbers them 1, 2, … with kg varying fastest,
        ' and that index is passed to JacobElem and used for TG(kk).
        For ig = 1 To Ngaus
            r1 = PosGaus(ig)
            For jg = 1 To Ngaus
                r2 = PosGaus(jg)
                For kg = 1 To Ngaus
                    r3 = PosGaus(kg)
                    kk = kk + 1
                    ' ShapeFunc must come before JacobElem, and ShapeFunc2 after it, because the
                    ' later steps read Shape, Dx/Dy/Dz, RinvJT and Dss…Dus as they are left at
                    ' this point.
                    Call ShapeFunc(1, r1, r2, r3)
                    Call JacobElem(ie, 1, kk, dv)
                    Call ShapeFunc2(r1, r2, r3)
                    ' dvw is the integration weight of the point, the volume factor dv times the
                    ' three one-dimensional weights. Every term below is multiplied by it.
                    dvw = dv * WeightG(ig) * WeightG(jg) * WeightG(kg)
                    visc = Rmyu(mat)
                    ' Viscosity is only re-evaluated when the caller passes kindvisc > 0 and the
                    ' material has Kvisc > 0. Otherwise the constant Rmyu(mat) is used.
                    If kindvisc > 0 And Kvisc(mat) > 0 Then
                        Call ShearRate(shx, dv, shrate)
                        tgp = TG(kk)
                        Call ViscEqua(mat, visc, shrate, tgp)
                    End If
                    For md = 1 To 3
                        gu(md) = 0.0
                        gv(md) = 0.0
                        gw(md) = 0.0
                    Next md
                    ' Interpolates nine nodal columns of PDE at the Gauss point with the shape
                    ' functions. gu takes columns 1, 4, 7, gv takes 2, 5, 8 and gw takes 3, 6, 9.
                    For ia = 1 To 20
                        gu(1) = gu(1) + Shape(ia) * PDE(ia, 1)
                        gu(2) = gu(2) + Shape(ia) * PDE(ia, 4)
                        gu(3) = gu(3) + Shape(ia) * PDE(ia, 7)
                        gv(1) = gv(1) + Shape(ia) * PDE(ia, 2)
                        gv(2) = gv(2) + Shape(ia) * PDE(ia, 5)
                        gv(3) = gv(3) + Shape(ia) * PDE(ia, 8)
                        gw(1) = gw(1) + Shape(ia) * PDE(ia, 3)
                        gw(2) = gw(2) + Shape(ia) * PDE(ia, 6)
                        gw(3) = gw(3) + Shape(ia) * PDE(ia, 9)
                    Next ia
                    For jb = 1 To 20
                        dd(jb) = 0.0
                    Next jb
                    ' For each node jb, c1 weights the three unmixed entries Dss, Dtt, Duu by the
                    ' squared length of RinvJT column 1, 2, 3. c3 below adds twice the mixed
                    ' entries Dst, Dtu, Dus weighted by the dot products of column pairs (1,2),
                    ' (2,3) and (3,1), so dd(jb) is Σ_ip (Σ_md RinvJT(ip,md)·∂_md)² applied to
                    ' that node.
                    For jb = 1 To 20
                        c1 = 0.0
                        For md = 1 To 3
                            Select Case md
                                Case 1
                                    c2 = Dss(jb)
                                Case 2
                                    c2 = Dtt(jb)
                                Case 3
                                    c2 = Duu(jb)
                            End Select
                            c1 = c1 + c2 * (RinvJT(1, md) ^ 2 + RinvJT(2, md) ^ 2 + RinvJT(3, md) ^ 2)
                        Next md
                        c3 = 0.0
                        For md = 1 To 3
                            Select Case md
                                Case 1
                                    nd = 2
                                    c2 = 2.0 * Dst(jb)
                                Case 2
                                    nd = 3
                                    c2 = 2.0 * Dtu(jb)
                                Case 3
                                    nd = 1
                                    c2 = 2.0 * Dus(jb)
                            End Select
                            c4 = 0.0
                            For ip = 1 To 3
                                c4 = c4 + RinvJT(ip, md) * RinvJT(ip, nd)
                            Next ip
                            c3 = c3 + c2 * c4
                        Next md
                        dd(jb) = c1 + c3
                    Next jb
                    For ia = 1 To 20
                        ' adu, adv and adw are the dot products of node ia's global derivatives
                        ' with the interpolated gu, gv and gw. They are only used in the mtg > 0
                        ' terms.
                        adu = Dx(ia) * gu(1) + Dy(ia) * gu(2) + Dz(ia) * gu(3)
                        adv = Dx(ia) * gv(1) + Dy(ia) * gv(2) + Dz(ia) * gv(3)
                        adw = Dx(ia) * gw(1) + Dy(ia) * gw(2) + Dz(ia) * gw(3)
                        For jb = 1 To 20
                            ' RM(ia) accumulates the row sum of the mass term ρ·Ni·Nj over all jb
                            ' and all Gauss points. It is later compared with the E blocks.
                            c1 = Rou(mat) * Shape(ia) * Shape(jb) * dvw
                            RM(ia) = RM(ia) + c1
                            ' The mass over Dtime goes on the diagonal velocity blocks, and the
                            ' same term times the element's previous velocities UEb/VEb/WEb goes
                            ' to the right-hand side.
                            c1 = Rou(mat) * Shape(ia) * Shape(jb) * dvw / Dtime
                            Bkx(ia, jb) = Bkx(ia, jb) + c1
                            Bky(ia, jb) = Bky(ia, jb) + c1
                            Bkz(ia, jb) = Bkz(ia, jb) + c1
                            ForceB(ia, 1) = ForceB(ia, 1) + c1 * UEb(jb)
                            ForceB(ia, 2) = ForceB(ia, 2) + c1 * VEb(jb)
                            ForceB(ia, 3) = ForceB(ia, 3) + c1 * WEb(jb)
                            ' The viscous term is split in half. 0.5·μ·∇Ni·∇Nj is added to the
                            ' matrix, and the same half times the old velocity is subtracted from
                            ' ForceB, so the viscous operator acts on the mean of the new and old
                            ' values.
                            c1 = Dx(ia) * Dx(jb) + Dy(ia) * Dy(jb) + Dz(ia) * Dz(jb)
                            c2 = 0.5 * visc * c1 * dvw
                            Bkx(ia, jb) = Bkx(ia, jb) + c2
                            Bky(ia, jb) = Bky(ia, jb) + c2
                            Bkz(ia, jb) = Bkz(ia, jb) + c2
                            ForceB(ia, 1) = ForceB(ia, 1) - c2 * UEb(jb)
                            ForceB(ia, 2) = ForceB(ia, 2) - c2 * VEb(jb)
                            ForceB(ia, 3) = ForceB(ia, 3) - c2 * WEb(jb)
                            ' Hx/Hy/Hz couple the pressure of node jb into the momentum rows of
                            ' node ia as Ni·∂Nj/∂x etc.
                            c3 = Shape(ia) * dvw
                            Hx(ia, jb) = Hx(ia, jb) + c3 * Dx(jb)
                            Hy(ia, jb) = Hy(ia, jb) + c3 * Dy(jb)
                            Hz(ia, jb) = Hz(ia, jb) + c3 * Dz(jb)
                            ' The pressure-row blocks Hsx/Hsy/Hsz collect several terms. The first
                            ' is TauPS times the mass-like term over Dtime, taken with ∂Ni, and
                            ' its old-velocity part goes into ForceB(ia,4).
                            c4 = TauPS * Shape(jb) * dvw / Dtime
                            Hsx(ia, jb) = Hsx(ia, jb) + c4 * Dx(ia)
                            Hsy(ia, jb) = Hsy(ia, jb) + c4 * Dy(ia)
                            Hsz(ia, jb) = Hsz(ia, jb) + c4 * Dz(ia)
                            c1 = c4 * (Dx(ia) * UEb(jb) + Dy(ia) * VEb(jb) + Dz(ia) * WEb(jb))
                            ForceB(ia, 4) = ForceB(ia, 4) + c1
                            ' The divergence term Ni·∂Nj is added with no right-hand-side
                            ' counterpart.
                            c4 = Shape(ia) * dvw
                            Hsx(ia, jb) = Hsx(ia, jb) + c4 * Dx(jb)
                            Hsy(ia, jb) = Hsy(ia, jb) + c4 * Dy(jb)
                            Hsz(ia, jb) = Hsz(ia, jb) + c4 * Dz(jb)
                            ' The viscous part of the pressure row uses dd(jb) and is halved in
                            ' the same way as the momentum viscous term. It is subtracted from the
                            ' matrix and added back with the old velocities in ForceB(ia,4).
                            c4 = 0.5 * TauPS * visc * dd(jb) * dvw / Rou(mat)
                            Hsx(ia, jb) = Hsx(ia, jb) - Dx(ia) * c4
                            Hsy(ia, jb) = Hsy(ia, jb) - Dy(ia) * c4
                            Hsz(ia, jb) = Hsz(ia, jb) - Dz(ia) * c4
                            c1 = c4 * (Dx(ia) * UEb(jb) + Dy(ia) * VEb(jb) + Dz(ia) * WEb(jb))
                            ForceB(ia, 4) = ForceB(ia, 4) + c1
                            ' Hp is the pressure-pressure block, TauPS/ρ·∇Ni·∇Nj, the only entry
                            ' in the fourth row and fourth column of each node pair.
                            c4 = TauPS * dvw / Rou(mat)
                            c5 = Dx(ia) * Dx(jb) + Dy(ia) * Dy(jb) + Dz(ia) * Dz(jb)
                            Hp(ia, jb) = Hp(ia, jb) + c4 * c5
                            ' The mtg > 0 terms fill the off-diagonal E blocks with 0.5·ρ·Ni·Nj
                            ' times the interpolated gradient values. The same products with the
                            ' old velocities are subtracted from ForceB, again splitting the term
                            ' half new and half old.
                            If mtg > 0 Then
                                c1 = 0.5 * Rou(mat) * Shape(ia) * Shape(jb) * dvw
                                Exx(ia, jb) = Exx(ia, jb) + c1 * gu(1)
                                Exy(ia, jb) = Exy(ia, jb) + c1 * gv(1)
                                Exz(ia, jb) = Exz(ia, jb) + c1 * gw(1)
                                c4 = c1 * (gu(1) * UEb(jb) + gv(1) * VEb(jb) + gw(1) * WEb(jb))
                                ForceB(ia, 1) = ForceB(ia, 1) - c4
                                Eyx(ia, jb) = Eyx(ia, jb) + c1 * gu(2)
                                Eyy(ia, jb) = Eyy(ia, jb) + c1 * gv(2)
                                Eyz(ia, jb) = Eyz(ia, jb) + c1 * gw(2)
                                c4 = c1 * (gu(2) * UEb(jb) + gv(2) * VEb(jb) + gw(2) * WEb(jb))
                                ForceB(ia, 2) = ForceB(ia, 2) - c4
                                Ezx(ia, jb) = Ezx(ia, jb) + c1 * gu(3)
                                Ezy(ia, jb) = Ezy(ia, jb) + c1 * gv(3)
                                Ezz(ia, jb) = Ezz(ia, jb) + c1 * gw(3)
                                c4 = c1 * (gu(3) * UEb(jb) + gv(3) * VEb(jb) + gw(3) * WEb(jb))
                                ForceB(ia, 3) = ForceB(ia, 3) - c4
                                ' The advective contribution to the pressure row is
                                ' 0.5·TauPS·Nj·(∇Ni·g). Its old-velocity part is subtracted from
                                ' ForceB(ia,4).
                                c5 = 0.5 * TauPS * Shape(jb) * dvw
                                c1 = c5 * adu
                                c2 = c5 * adv
                                c3 = c5 * adw
                                Hsx(ia, jb) = Hsx(ia, jb) + c1
                                Hsy(ia, jb) = Hsy(ia, jb) + c2
                                Hsz(ia, jb) = Hsz(ia, jb) + c3
                                ForceB(ia, 4) = ForceB(ia, 4) - c1 * UEb(jb) - c2 * VEb(jb) - c3 * WEb(jb)
                            End If
                        Next jb
                        ' Body force is added only for components with a nonzero Accel. ρ·a·Ni
                        ' goes to the momentum rows, and TauPS·a·∂Ni/∂x_md goes to the pressure
                        ' row, without ρ.
                        If KBodyForce > 0 Then
                            For md = 1 To 3
                                If Accel(md) <> 0 Then
                                    c1 = Rou(mat) * Accel(md) * dvw
                                    ForceB(ia, md) = ForceB(ia, md) + Shape(ia) * c1
                                    c3 = TauPS * Accel(md) * dvw
                                    Select Case md
                                        Case 1
                                            c4 = Dx(ia)
                                        Case 2
                                            c4 = Dy(ia)
                                        Case 3
                                            c4 = Dz(ia)
                                    End Select
                                    ForceB(ia, 4) = ForceB(ia, 4) + c4 * c3
                                End If
                            Next md
                        End If
                    Next ia
                Next kg
            Next jg
        Next ig

        '要素係数マトリックスの組み立て
        For ia = 1 To 20
            ' Unknowns are interleaved four per node as u, v, w, p. Node ia uses rows 4ia−3…4ia,
            ' so ia = 2 gives rows 5, 6, 7, 8 and ia = 20 gives rows 77…80.
            ir1 = 4 * ia - 3
            ir2 = ir1 + 1
            ir3 = ir1 + 2
            ir4 = ir1 + 3
            For jb = 1 To 20
                ic1 = 4 * jb - 3
                ic2 = ic1 + 1
                ic3 = ic1 + 2
                ic4 = ic1 + 3
                ' The momentum 3×3 block is the diagonal B matrices plus the E blocks. The E
                ' blocks stay zero when mtg = 0 because ElemMatrix clears them beforehand.
                Ek(ir1, ic1) = Bkx(ia, jb) + Exx(ia, jb)
                Ek(ir1, ic2) = Exy(ia, jb)
                Ek(ir1, ic3) = Exz(ia, jb)
                Ek(ir2, ic1) = Eyx(ia, jb)
                Ek(ir2, ic2) = Bky(ia, jb) + Eyy(ia, jb)
                Ek(ir2, ic3) = Eyz(ia, jb)
                Ek(ir3, ic1) = Ezx(ia, jb)
                Ek(ir3, ic2) = Ezy(ia, jb)
                Ek(ir3, ic3) = Bkz(ia, jb) + Ezz(ia, jb)
                ' Pressure column ic4 of the momentum rows takes H. The pressure row ir4 takes Hs
                ' for the velocity columns and Hp for the pressure column.
                Ek(ir1, ic4) = Hx(ia, jb)
                Ek(ir2, ic4) = Hy(ia, jb)
                Ek(ir3, ic4) = Hz(ia, jb)
                Ek(ir4, ic1) = Hsx(ia, jb)
                Ek(ir4, ic2) = Hsy(ia, jb)
                Ek(ir4, ic3) = Hsz(ia, jb)
                Ek(ir4, ic4) = Hp(ia, jb)
            Next jb
        Next ia

        '行列係数の最大係数比
        If mtg > 0 Then
            ' For each node and each momentum component, c1 becomes the largest |E| over that
            ' row's 20 columns. The ratio |RM(ia)|/c1 then lowers RateMAmax when smaller, skipping
            ' rows whose E entries are all zero.
            For ia = 1 To 20
                c1 = 0.0
                For jb = 1 To 20
                    c2 = Math.Abs(Exx(ia, jb))
                    If c2 > c1 Then
                        c1 = c2
                    End If
                    c2 = Math.Abs(Exy(ia, jb))
                    If c2 > c1 Then
                        c1 = c2
                    End If
                    c2 = Math.Abs(Exz(ia, jb))
                    If c2 > c1 Then
                        c1 = c2
                    End If
                Next jb
                If c1 <> 0.0 Then
                    c2 = Math.Abs(RM(ia) / c1)
                    If c2 < RateMAmax Then
                        ' RateMAmax is only lowered here, never reset, so it holds the smallest
                        ' ratio over every element processed since it was last set.
                        RateMAmax = c2
                    End If
                End If
                c1 = 0.0
                For jb = 1 To 20
                    c2 = Math.Abs(Eyx(ia, jb))
                    If c2 > c1 Then
                        c1 = c2
                    End If
                    c2 = Math.Abs(Eyy(ia, jb))
                    If c2 > c1 Then
                        c1 = c2
                    End If
                    c2 = Math.Abs(Eyz(ia, jb))
                    If c2 > c1 Then
                        c1 = c2
                    End If
                Next jb
                If c1 <> 0.0 Then
                    c2 = Math.Abs(RM(ia) / c1)
                    If c2 < RateMAmax Then
                        RateMAmax = c2
                    End If
                End If
                c1 = 0.0
                For jb = 1 To 20
                    c2 = Math.Abs(Ezx(ia, jb))
                    If c2 > c1 Then
                        c1 = c2
                    End If
                    c2 = Math.Abs(Ezy(ia, jb))
                    If c2 > c1 Then
                        c1 = c2
                    End If
                    c2 = Math.Abs(Ezz(ia, jb))
                    If c2 > c1 Then
                        c1 = c2
                    End If
                Next jb
                If c1 <> 0.0 Then
                    c2 = Math.Abs(RM(ia) / c1)
                    If c2 < RateMAmax Then
                        RateMAmax = c2
                    End If
                End If
            Next ia
        End If
    End Sub

    '==========================================================
    '    デバッグ用 要素係数マトリックスの出力
    '==========================================================
    Private Sub DebugEK(ByVal nb As Integer)
        Dim buff As String = ""
        ' The dump goes to a fixed file name in DirOpen. The StreamWriter constructor overwrites
        ' any existing file.
        Dim fname As String = DirOpen & "\FlowTh3DdebugEK.dat"
        Dim i, j As Integer
        Dim d1 As Single
        Dim sw As New System.IO.StreamWriter(fname)
        For i = 1 To nb
            buff = "行番号,  " & Str(i)
            sw.WriteLine(buff)
            ' Values are narrowed to Single before Str, so the file shows about seven significant
            ' digits. Str also puts a leading space before positive numbers.
            d1 = Ek(i, 1)
            buff = Str(d1)
            For j = 2 To nb
                d1 = Ek(i, j)
                buff = buff & ",  " & Str(d1)
            Next j
            sw.WriteLine(buff)
        Next i
        sw.Close()
        ' Stops in the debugger after the file is closed, so the dump is complete when inspected.
        Debugger.Break()
    End Sub

    '==========================================================
    '    デバッグ用 右辺ベクトルの出力
    '==========================================================
    Private Sub DebugTf(ByVal nx As Integer)
        Dim buff As String = ""
        Dim fname As String = DirOpen & "\FlowTh3DdebugTf.dat"
        Dim i As Integer
        Dim d1 As Single
        Dim sw As New System.IO.StreamWriter(fname)
        ' One header line, then one "index, value" line for each of Tf(1)…Tf(nx).
        buff = "変数番号、右辺値"
        sw.WriteLine(buff)
        For i = 1 To nx
            buff = Str(i)
            d1 = Tf(i)
            buff = buff & ",  " & Str(d1)
            sw.WriteLine(buff)
        Next i
        sw.Close()
        Debugger.Break()
    End Sub

    '==========================================================
    '    デバッグ用 帯行列と右辺値の出力
    '==========================================================
    Private Sub DebugTK(ByVal mh As Integer, ByVal nb As Integer)
        Dim buff As String = ""
        Dim fname As String = DirOpen & "\FlowTh3DdebugTK.dat"
        Dim i, n, j, k, nw, kmax As Integer
        Dim d1 As Single
        Dim sw As New System.IO.StreamWriter(fname)
        ' Tk is stored as a band. Row i keeps nw = 2·mh − 1 columns, and band column j stands for
        ' global column k = i + j − mh, so column mh is the diagonal.
        nw = 2 * mh - 1
        For i = 1 To nb
            buff = "行" & Str(i)
            sw.WriteLine(buff)
            ' kmax clips only at the matrix size nb, since k cannot exceed i + mh − 1 anyway. For
            ' mh = 3 and i = 1, j = 1…5 gives k = −1, 0, 1, 2, 3, and only j = 3, 4, 5 are
            ' written.
            kmax = i + mh - 1
            If kmax > nb Then
                kmax = nb
            End If
            n = 0
            For j = 1 To nw
                ' Only nonzero entries are printed, as "column, value" pairs.
                k = i + j - mh
                If k > 0 And k <= kmax Then
                    d1 = Tk(i, j)
                    If d1 <> 0 Then
                        If n = 0 Then
                            buff = Str(k) & ",  " & Str(d1)
                        Else
                            buff = buff & ",   " & Str(k) & ",  " & Str(d1)
                        End If
                        ' n counts the pairs in the current line. The fifth pair (n = 4) flushes
                        ' the line and resets n, so each line holds at most five pairs.
                        If n = 4 Then
                            sw.WriteLine(buff)
                            n = 0
                        Else
                            n = n + 1
                        End If
                    End If
                End If
            Next j
            ' Writes a last line of fewer than five pairs, if any, before the row's right-hand
            ' value.
            If n > 0 Then
                sw.WriteLine(buff)
            End If
            d1 = Tf(i)
            buff = "    右辺,  " & Str(d1)
            sw.WriteLine(buff)
        Next i
        sw.Close()
        Debugger.Break()
    End Sub

    '==========================================================
    '    要素でのマトリックス作成　 (K,M,S)*(T) = (F)
    '==========================================================
    Private Sub ElemMatrix(ByVal kfb As Integer,
                   ByVal ie As Integer, ByVal kindvisc As Integer, ByVal mtg As Integer,
                   ByVal mbh As Integer, ByVal nbase As Integer,
                   ByVal i1 As Integer, ByVal i2 As Integer, ByRef kset As Integer)
        'kfb      : 計算対象体積のポインタ
        'ie       : 要素の整理番号
        'kindvisc : -1 - 粘度計算する
        'mtg      : 連成解析の修正項
        'mbh      : 帯行列の係数  nbase : 行列の基底
        'i1,i2    : 行列の範囲
        'kset     ; 行列を計算するときに 1 , 計算が不必要な
        '           行番号の範囲のとき　　0を返す
        Dim kk As Integer
        Dim i, j, l, ncheck, n3, n4, k1, k2 As Integer

        n3 = 20
        ' Ek is cleared up to Nvf×Nvf, while the node-pair blocks below are cleared over the 20
        ' nodes that CoefMatrixT loops over. Clearing is required because the coefficient routines
        ' only add into these arrays.
        For i = 1 To Nvf
            For j = 1 To Nvf
                Ek(i, j) = 0.0
            Next j
        Next i
        For i = 1 To n3
            RM(i) = 0.0
            For j = 1 To n3
                Bkx(i, j) = 0.0 : Bky(i, j) = 0.0 : Bkz(i, j) = 0.0
                Exx(i, j) = 0.0 : Exy(i, j) = 0.0 : Exz(i, j) = 0.0
                Eyx(i, j) = 0.0 : Eyy(i, j) = 0.0 : Eyz(i, j) = 0.0
                Ezx(i, j) = 0.0 : Ezy(i, j) = 0.0 : Ezz(i, j) = 0.0
                Hsx(i, j) = 0.0 : Hsy(i, j) = 0.0 : Hsz(i, j) = 0.0
                Hx(i, j) = 0.0 : Hy(i, j) = 0.0 : Hz(i, j) = 0.0
                Hp(i, j) = 0.0
            Next j
            For l = 1 To 4
                ForceB(i, l) = 0.0
            Next l
        Next i

        '==========================================================
        'Gauss-point でのパラメータなどの計算
        '==========================================================
        If Mstat = 0 Then
            ' Mstat picks the preparation routine, and picks CoefMatrix or CoefMatrixT below in
            ' the same way. CalcParam always runs after it.
            Call CalcPrep(kfb, ie)
        Else
            Call CalcPrepT(kfb, ie)
        End If
        Call CalcParam(kfb, ie, kindvisc)
        '------------------------------------------
        '非定常計算
        '------------------------------------------
        If NDmatrix > 1 Then
            ' When the matrix is built in parts (NDmatrix > 1), kset reports whether this element
            ' touches the current row window. For nbase = 100, i1 = 1, i2 = 50 and mbh = 10 the
            ' window is rows 92…150.
            kset = 1
            ncheck = 0
            k1 = nbase + i1 - mbh + 1 '行の先頭番号
            If k1 < 1 Then
                k1 = 1
            End If
            k2 = nbase + i2           '行の最後番号
            ' The element is kept if any of its Nvf global equation numbers NPrefer(i) falls in
            ' the window.
            For i = 1 To Nvf
                kk = NPrefer(i)
                If k1 <= kk And kk <= k2 Then
                    ncheck = 1
                    Exit For
                End If
            Next i
            ' Outside the window the routine leaves with kset = 0 before any coefficients are
            ' computed, so Ek stays all zero. When NDmatrix ≤ 1, kset keeps the value passed in.
            If ncheck = 0 Then
                kset = 0
                Exit Sub
            End If
        End If

        'コーナー成分
        If Mstat = 0 Then
            Call CoefMatrix(kfb, ie, kindvisc, mtg)
        Else
            Call CoefMatrixT(kfb, ie, kindvisc, mtg)
        End If
    End Sub

    '===============================================================
    '        流れ場の解析
    '===============================================================
    Private Sub FlowAnalysis(ByVal kfb As Integer, ByRef ierror As Integer, ByVal ik As Integer)
        'kfb    : 計算対象体積のポインタ
        'ierror : 連続の式が満足されていないときは１
        'ik     : 1 : 次元スイープ ,   2 - 6 : 行列作成
        '  ik---2 ; 運動方程式の係数
        '     ---3 ; 運動方程式の変数： u*
        '     ---4 ; 連続の式の左辺項 Div(u*)
        '     ---5 ; 連続の式の右辺項
        '     ---6 ; ポアソン方程式
        Dim x, y As Double
        Dim buff As String = ""
        Dim tbuff As String = ""
        Dim i, j, k, l, m, n, kk, k1, kpoint, kndp, mbh, nbmax, nbase, nb2, mset, kv, kmvisc, mtg As Integer
        Dim g1 As System.Drawing.Graphics
        Dim f1 As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim brush1 As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

        ' The picture box shows the element being processed. The graphics object, font and brush
        ' are disposed at the end of the routine.
        g1 = PictureBox2.CreateGraphics
        mbh = MbandF(kfb)            '帯幅の計算
        ' nbase is the stored band width 2·mbh − 1, the same layout that DebugTK reads.
        nbase = 2 * mbh - 1
        ' Number of equations is NpointF(kfb) points times Ndim unknowns per point.
        nbmax = NpointF(kfb) * Ndim
        '右辺項・係数マトリックスのクリア
        For i = 1 To nbmax
            Tf(i) = 0.0
            For j = 1 To nbase
                Tk(i, j) = 0.0
            Next j
        Next i
        '-----------------------------------------
        '解析する要素の選択。
        '-----------------------------------------
        If ik = 1 Then                ': 速度-圧力の修正速度計算の場合だけ２次元スイープ
            ' ik = 1 turns off both the variable-viscosity evaluation and the mtg correction
            ' terms. Every other ik turns both on.
            kmvisc = 0
            mtg = 0
        Else
            kmvisc = 1
            mtg = 1
        End If
        m = 0
        For kpoint = 1 To Nelem
            ' Only elements whose material equals MatFlow(kfb) enter this volume's system.
            If NumMat(kpoint) = MatFlow(kfb) Then   '流れ場の要素は 現在の計算体積の流動方程式を持つ
                buff = "要素" & Str(kpoint) & "   "
                kv = 1
                Call TimCal(kv, tbuff)
                buff = buff + tbuff
                g1.Clear(Color.White)                            '描画をクリア
                g1.DrawString(buff, f1, brush1, 1, 1)
                mset = 0
                ' Called with nbase, i1 and i2 all 0, and the element matrix is then passed to
                ' Store with the same band size.
                Call ElemMatrix(kfb, kpoint, kmvisc, mtg, mbh, 0, 0, 0, mset)
                Call Store(mbh)
                ' m runs 0…99, so DoEvents is called once every 100 assembled elements to keep the
                ' form responsive.
                If m < 99 Then
                    m = m + 1
                Else
                    Call System.Windows.Forms.Application.DoEvents()
                    m = 0
                End If
            End If
        Next kpoint

        '-----------------------------------------------
        '境界条件の修正
        '-----------------------------------------------
        For kpoint = 1 To Npoint
            ' Fixed values apply only to points that NumTransF assigns to this volume. The point's
            ' local number kndp gives equation (kndp − 1)·Ndim + l, so with Ndim = 4, kndp = 3 and
            ' l = 2 the equation is 10.
            If NumTransF(kpoint) = kfb Then
                kndp = NumTransP(kpoint)
                k1 = (kndp - 1) * Ndim
                For l = 1 To Ndim
                    If JfixF(kpoint, l) > 0 Then
                        kk = k1 + l
                        x = VfixF(kpoint, l)
                        Call RestCond(kk, mbh, nbmax, x)
                    End If
                Next l
            End If
        Next kpoint

        '----------------------------------------------
        '従属変数の修正値を計算
        '----------------------------------------------
        Call System.Windows.Forms.Application.DoEvents()
        ' A negative ierror from Solver1 skips the rest of the solution. Otherwise the last
        ' unknown is divided by its diagonal (band column mbh) before Solver2 runs.
        Call Solver1(ierror, mbh, nbmax)
        If ierror < 0 Then
        Else
            Tf(nbmax) = Tf(nbmax) / Tk(nbmax, mbh)
            Call System.Windows.Forms.Application.DoEvents()
            Call Solver2(mbh, nbmax)
        End If
        g1.Dispose()
        f1.Dispose()
        brush1.Dispose()
    End Sub

    '===============================================================
    '           圧力の修正式( (CCDIV(i) = div(Uer(i))である。
    '===============================================================
    Private Sub DvelCalc(ByRef dvelx As Double)
        'dvelx  : dvelx  : Max( |Tff(k+1)_i - Tff(K)_i| ) (dvelx)
        '               = Max( |div(Uer(i))| ) (Ccdiv)
        Dim i, j, k, l, ncode, node As Integer
        Dim d1 As Double
        '-------------------------------------------------
        ' (1)rieterションループの打ち切りの制限値
        '-------------------------------------------------
        dvelx = 0.0
        For l = 1 To MFlow
            For k = 1 To NpointF(l)
                ' Only the first three of each point's Ndim entries are compared. With Ndim = 4,
                ' point 2 covers entries 5, 6 and 7 and leaves out entry 8.
                i = Ndim * (k - 1) + 1
                For j = 0 To 2
                    node = i + j
                    d1 = Math.Abs(Tff(l, node) - Tffx(l, node))
                    If d1 > dvelx Then
                        dvelx = d1
                    End If
                Next j
            Next k
        Next l
    End Sub

    '===============================================================
    '           要素の代表長さを計算 
    '===============================================================
    Private Sub ElemLengthCalc()
        Dim i, j, k, l, kk As Integer
        Dim dv, dc, c0, r1, r2, r3 As Double
        ' ReDim discards previous values, so elements that are not fluid end with HElem = 0.
        ReDim HElem(Nelem) 'ポインタ番号を１から始めるため
        For i = 1 To Nelem
            If KindMat(NumMat(i)) = 0 Then      '流体のときのみ HElem(i) = hx
                ' The preparation is run with the volume number MatRF of the element's material
                ' before its Jacobians are evaluated.
                kk = MatRF(NumMat(i))
                Call CalcPrep(kk, i)
                C0 = 0.0
                kk = 0
                For j = 1 To Ngaus
                    R2 = PosGaus(j)
                    For k = 1 To Ngaus
                        R3 = PosGaus(k)
                        For l = 1 To Ngaus
                            R1 = PosGaus(l)
                            kk = kk + 1
                            ' The Gauss positions are passed in the order j, k, l, the same order
                            ' as the weight product below. The summed volume does not depend on
                            ' the order.
                            Call ShapeFunc(1, R2, R3, R1)
                            Call JacobElem(i, 1, kk, dv)
                            '==========================================
                            dc = dv * WeightG(j) * WeightG(k) * WeightG(l)
                            ' C0 accumulates the element volume as the weighted sum of dv over the
                            ' Gauss points.
                            C0 = C0 + dc
                        Next l
                    Next k
                Next j
                ' Takes (6·C0/Pai) to the power 0.3333, an approximate cube root. For example,
                ' 8^0.3333 gives about 1.9999 instead of 2.
                HElem(i) = (6 * C0 / Pai) ^ 0.3333      '要素の「直径」
            End If
        Next i
    End Sub

End Class
