' Assembles and solves the finite-element heat equation on 20-node elements: TempAnalysisD solves
' for a steady state, while TempAnalysisDT and TempAnalysisT each advance one time step. The
' helper routines set initial temperatures and report run time. Each solver fills the shared band
' matrix Tk and the right-hand side Tf. Tk has 2*mbht-1 columns with the diagonal in column mbht,
' and it is filled from the boundary-condition routines and from Gauss-point integrals over each
' element; the solver then applies fixed temperatures and calls the elimination routines. The D
' variants work on blocks of NxF rows and sweep the decomposed segments from last to first, so Tk
' only needs rows for one block plus its overlap. TempAnalysisT assembles all Npoint rows at once.
' TempInitSet fills the starting field Tft, and TimConv and TimeLap turn clock readings into
' elapsed time.
Imports VB = Microsoft.VisualBasic
Partial Public Class FlowTh3DCal4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Steady-state solve in blocks. A pass mfrt covers rows 1..ibe, split into mfrt blocks of NxF
    ''' rows. Each block is assembled into local Tk rows, gets its fixed temperatures and coupling
    ''' terms, and is passed to Solver1D. After the blocks, Solver2D runs on rows
    ''' NxF*(mfrt-1)+1..ibe. Passes run from NDmatrix down to 1, so each pass handles rows in front
    ''' of those finished by the previous pass.
    ''' </summary>
    Private Sub TempAnalysisD(ByRef ierror As Integer, ByRef ik As Integer, ByVal mbht As Integer)
        ' Temperature Analysis for a few nodes (iik > 0)
        Dim RTau(Npoint) As Double
        Dim mbH, mfrt As Integer
        Dim i, j, k, iz, je, jb, itj, icelm, icnt As Integer
        Dim ncb, nce, ncb1, ncb2, ncb3, nelmx As Integer
        Dim id1, ibe, [is], ik1, ik2 As Integer
        Dim rhoCt, cte, crhv, rhv As Double
        Dim sts, DTout, ansvt As Double, m, n As Integer
        Dim i1, linz, ip, iq, ir, imtrl, mytyp As Integer
        Dim wei, det, eh As Double
        Dim np, mptr As Integer
        Dim aig, ajg, akg As Double
        Dim shdx As Double
        Dim Tft2 As Double
        ' mbH is the full band width: mbht = 3 gives mbH = 5 columns, with the diagonal in column
        ' 3 and two columns on each side.
        mbH = mbht + mbht - 1

        For i = 1 To Npoint
            Tf(i) = 0.0#
        Next i
        ' Repeat analysis for each Decomposed matrix for time trasien problems
        For mfrt = NDmatrix To 1 Step -1
            ' The last pass covers every node; otherwise pass mfrt stops at NxF*mfrt, e.g. NxF =
            ' 100 and mfrt = 2 give ibe = 200. Only Tf(1..ibe) is cleared, so entries past ibe
            ' keep the values left by the previous pass and are used as known values in the
            ' coupling step further down.
            If mfrt = NDmatrix Then
                ibe = Npoint
            Else
                ibe = NxF * mfrt
            End If
            For i = 1 To ibe
                Tf(i) = 0.0#
            Next i
            ' Example with NxF = 100 and mbht = 3 (mbH = 5). Block 1 uses local rows 1..104 and
            ' RHS rows 1..102. Block 2 has nelmx = 100, carries local rows 1..4 over from rows
            ' 101..104, clears local rows 5..104 (global 105..204) and owns RHS rows 103..202. The
            ' last block of a pass stops at ibe.
            For je = 1 To mfrt
                nelmx = NxF * (je - 1)
                If je = 1 Then
                    jb = 1 : ncb = 1
                Else
                    jb = mbH : ncb = mbht
                End If
                If je < mfrt Then
                    nce = NxF + mbH - 1 : id1 = NxF + mbht - 1
                Else
                    nce = ibe - nelmx : id1 = nce
                End If
                ' Transfer the coefficient matrix (Exceed upper bound)
                If je > 1 Then
                    For i = 1 To mbH - 1
                        [is] = NxF + i
                        For j = 1 To mbH
                            Tk(i, j) = Tk([is], j)
                        Next j
                    Next i
                End If
                ' Rows jb..nce are new to this block and start empty; in block 1, jb = 1, so every
                ' row is cleared.
                For i = jb To nce
                    For j = 1 To mbH
                        Tk(i, j) = 0.0#
                    Next j
                Next i
                ' itj is the number of rows this block solves for: NxF, or in the last block the
                ' remainder up to ibe.
                If je < mfrt Then
                    itj = NxF
                Else
                    itj = nce
                End If
                ' ncb1..ncb2 is the global row range whose RHS entries this block accumulates.
                ' Consecutive blocks' ranges meet without overlap, so element loads reach each row
                ' in one block only. ncb3 reaches mbht-1 rows further, capped at ibe, for the
                ' fixed-temperature step.
                ncb1 = nelmx + ncb
                ncb2 = nelmx + id1
                ncb3 = ncb2 + mbht - 1
                If ncb3 > ibe Then ncb3 = ibe
                If Nflux > 0 Then
                    '  Heat Flux Setting
                    HeatFluxSetD(ncb1, ncb2)
                End If
                If Namb > 0 Then
                    '  Heat Transfer Condition (Convection & Boudary-Layer Analysis)
                    HeatTransD(mbht, nelmx, ncb1, ncb2)
                End If
                ' A radiation condition stops the program here: a message box is shown and End
                ' terminates the application, so no case with Nrad > 0 runs through this steady
                ' routine.
                If Nrad > 0 Then
                    '  Radiation Heat Transfer Condition between Surface Elements
                    MsgBox("放射境界は定常解析で適用できません！", MsgBoxStyle.OkOnly, "解析エラー")
                    End
                End If
                If Nqint > 0 Then
                    ' Heat Generated inside the body
                    QHeatD(ncb1, ncb2)
                End If
                ' DoEvents lets the form process messages during the long assembly; below it is
                ' also called once per 100 elements.
                System.Windows.Forms.Application.DoEvents()
                ' Calculation of Coefficient Matrix for  each element
                icnt = 0
                For icelm = 1 To Nelem
                    imtrl = NumMat(icelm)
                    mytyp = MatRF(imtrl)
                    ' rhoCt is the material's Rou*Ctherm product, which scales the advection term;
                    ' cte (Rlamda) scales the conduction term.
                    rhoCt = Rou(imtrl) * Ctherm(imtrl)
                    cte = Rlamda(imtrl)
                    ' Make Coefficient matrix be 0
                    For i1 = 1 To 20
                        For j = 1 To 20
                            Ek(i1, j) = 0.0#
                        Next j
                    Next i1
                    ' CalcPrep runs for every element, including those the range test then skips.
                    CalcPrep(mytyp, icelm)
                    ' Test if corresponding element exists for a three-diag. matrix
                    ip = 0
                    iz = nelmx + jb - mbht + 1
                    If iz < 1 Then iz = 1
                    ir = nelmx + nce
                    For iq = 1 To 20
                        np = NPrefT(iq)
                        If np >= iz And np <= ir Then
                            ip = 1 : Exit For
                        End If
                    Next iq
                    ' In case that corresp. element exist
                    If ip > 0 Then
                        linz = 0
                        ' Loops for Gaussian quadrature
                        For i1 = 1 To Ngaus  ' loop over gauss pt dir1
                            aig = PosGaus(i1)
                            For j = 1 To Ngaus ' loop over gauss pt dir2
                                ajg = PosGaus(j)
                                For k = 1 To Ngaus  ' loop over gauss pt dir3
                                    akg = PosGaus(k)
                                    linz = linz + 1
                                    ShapeFunc(1, aig, ajg, akg)
                                    'Jacobian and Weigth of Gaussian Quadrature
                                    JacobElem(icelm, 1, linz, det)
                                    ' wei is the Jacobian determinant times the three
                                    ' one-dimensional weights, i.e. the volume weight of this
                                    ' point.
                                    wei = det * WeightG(i1) * WeightG(j) * WeightG(k)
                                    ' A positive MatRF marks a flowing material. The matrix then
                                    ' gets the advection term rhoCt*N_m*(velocity·grad N_n) beside
                                    ' conduction, and viscous heating rhv*eh is added to the RHS.
                                    ' With Kvisc > 0, ViscEqua may change rhv using the point
                                    ' temperature TG(linz).
                                    If mytyp > 0 Then
                                        ' Calculate viscosity and shear rate
                                        ShearRate(eh, det, crhv)
                                        rhv = Rmyu(imtrl)
                                        If Kvisc(imtrl) > 0 Then
                                            Tft2 = TG(linz)
                                            ViscEqua(imtrl, rhv, crhv, Tft2)
                                        End If
                                        sts = rhv * eh
                                        For m = 1 To 20
                                            For n = 1 To 20
                                                ' DTout is grad N_m · grad N_n, so cte*DTout*wei is
                                                ' the conduction stiffness term.
                                                DTout = Dx(m) * Dx(n) + Dy(m) * Dy(n) + Dz(m) * Dz(n)
                                                ansvt = UG(linz) * Dx(n) + VG(linz) * Dy(n) + WG(linz) * Dz(n)
                                                shdx = Shape(m) * ansvt
                                                Ek(m, n) = Ek(m, n) + (cte * DTout + rhoCt * shdx) * wei
                                            Next n
                                            np = NPrefT(m)
                                            ' Only rows owned by this block take RHS terms, so a
                                            ' load is not counted in two blocks.
                                            If np >= ncb1 And np <= ncb2 Then
                                                Tf(np) = Tf(np) + Shape(m) * sts * wei
                                            End If
                                        Next m
                                    Else
                                        ' Laminar
                                        For m = 1 To 20
                                            For n = 1 To 20
                                                DTout = Dx(m) * Dx(n) + Dy(m) * Dy(n) + Dz(m) * Dz(n)
                                                Ek(m, n) = Ek(m, n) + cte * DTout * wei
                                            Next n
                                        Next m
                                    End If
                                Next k ' gaus pt dir3
                            Next j ' gaus pt dir2
                        Next i1 ' gaus pt dir1

                        ' Store2D receives the block offset and the local row range, so Ek lands
                        ' in this block's part of Tk.
                        Call Store2D(mbht, nelmx, jb, nce) ' Rearrange the coefficieht matrix
                    End If
                    ' icnt counts 0..99, so DoEvents runs once for every 100 elements.
                    If icnt < 99 Then
                        icnt = icnt + 1
                    Else
                        System.Windows.Forms.Application.DoEvents()
                        icnt = 0
                    End If
                Next icelm
                ' Treatment of the nodes with restricted temperature
                For k = 1 To Npoint
                    mptr = NTrest(k)
                    If mptr > 0 Then
                        If ncb1 <= k And k <= ncb2 Then
                            Tft2 = TempFix(k)
                            For i1 = nelmx + 1 To ncb3
                                [is] = i1 - nelmx
                                If i1 = k Then
                                    For j = 1 To mbH
                                        If j = mbht Then
                                            Tk([is], j) = 1.0#
                                        Else
                                            Tk([is], j) = 0.0#
                                        End If
                                    Next j
                                    Tf(i1) = Tft2
                                Else
                                    j = k + mbht - i1
                                    If j > 0 And j <= mbH Then
                                        Tf(i1) = Tf(i1) - Tk([is], j) * Tft2
                                        Tk([is], j) = 0.0#
                                    End If
                                End If
                            Next i1
                        End If
                    End If
                Next k
                ' In the last block of a pass that does not reach Npoint, the upper-band entries
                ' of the final rows point at nodes past ibe. Their products with the Tf values
                ' left there by the previous pass move to the RHS, and the entries are cleared.
                ' With mbht = 3 and itj = 100, row 99 links to node ibe+1, and row 100 links to
                ' ibe+1 and ibe+2.
                If mfrt < NDmatrix And je = mfrt Then
                    For i1 = itj - mbht + 2 To itj
                        For j = itj - i1 + 2 To mbht
                            [is] = nelmx + i1
                            k = [is] + j - 1
                            iz = j + mbht - 1
                            Tf([is]) = Tf([is]) - Tk(i1, iz) * Tf(k)
                            Tk(i1, iz) = 0.0#
                        Next j
                    Next i1
                End If
                ' Solve the matrix
                ik1 = nelmx + 1
                ik2 = nelmx + itj
                If je < mfrt Then
                    ncb3 = itj + mbht - 1
                Else
                    ncb3 = itj
                End If
                Call Solver1D(ierror, mbht, ik1, ik2, ncb3)
                System.Windows.Forms.Application.DoEvents()
            Next je
            ' Solving for complete segment of the decomposed matrix
            nelmx = NxF * (mfrt - 1)
            ik1 = nelmx + 1 : ik2 = ibe
            Call Solver2D(mbht, ik1, ik2)
            System.Windows.Forms.Application.DoEvents()
        Next mfrt

    End Sub
    ''' <summary>
    ''' Transient counterpart of TempAnalysisD with the same block scheme. It uses CalcPrepT,
    ''' accepts radiation through RadiationD, and adds a time term to each element. The matrix gets
    ''' M/Dtime + K/2 and the RHS gets (M/Dtime − K/2)·TEb, a Crank–Nicolson step of length Dtime.
    ''' Dtime must be nonzero.
    ''' </summary>
    Private Sub TempAnalysisDT(ByRef ierror As Integer, ByVal mbht As Integer)
        ' Temperature Analysis for a few nodes()
        Dim RTau(Npoint) As Double
        Dim mbH, mfrt As Integer
        Dim i, j, k, iz, je, jb, itj, icelm, icnt As Integer
        Dim ncb, nce, ncb1, ncb2, ncb3, nelmx As Integer
        Dim id1, ibe, [is], ik1, ik2 As Integer
        Dim rhoCt, cte, crhv, rhv As Double
        Dim sts, DTout, ansvt, DTrate As Double, m, n As Integer
        Dim i1, linz, ip, iq, ir, imtrl, mytyp As Integer
        Dim wei, det, eh As Double
        Dim np, mptr As Integer
        Dim aig, ajg, akg As Double
        Dim shdx As Double
        Dim Tft2 As Double
        mbH = mbht + mbht - 1

        ' Unlike the steady routine, all of Tk is cleared first, so rows a block never writes hold
        ' zeros.
        For i = 1 To Npoint
            Tf(i) = 0.0#
            For j = 1 To mbH
                Tk(i, j) = 0.0#
            Next j
        Next i
        ' Repeat analysis for each Decomposed matrix for time trasien problems
        For mfrt = NDmatrix To 1 Step -1
            If mfrt = NDmatrix Then
                ibe = Npoint
            Else
                ibe = NxF * mfrt
            End If
            For i = 1 To ibe
                Tf(i) = 0.0#
            Next i
            For je = 1 To mfrt
                nelmx = NxF * (je - 1)
                If je = 1 Then
                    jb = 1 : ncb = 1
                Else
                    jb = mbH : ncb = mbht
                End If
                If je < mfrt Then
                    nce = NxF + mbH - 1 : id1 = NxF + mbht - 1
                Else
                    nce = ibe - nelmx : id1 = nce
                End If
                ' Transfer the coefficient matrix (Exceed upper bound)
                If je > 1 Then
                    For i = 1 To mbH - 1
                        [is] = NxF + i
                        For j = 1 To mbH
                            Tk(i, j) = Tk([is], j)
                        Next j
                    Next i
                End If
                For i = jb To nce
                    For j = 1 To mbH
                        Tk(i, j) = 0.0#
                    Next j
                Next i
                If je < mfrt Then
                    itj = NxF
                Else
                    itj = nce
                End If
                ncb1 = nelmx + ncb
                ncb2 = nelmx + id1
                ncb3 = ncb2 + mbht - 1
                If ncb3 > ibe Then ncb3 = ibe
                If Nflux > 0 Then
                    '  Heat Flux Setting
                    HeatFluxSetD(ncb1, ncb2)
                End If
                If Namb > 0 Then
                    '  Heat Transfer Condition (Convection & Boudary-Layer Analysis)
                    HeatTransD(mbht, nelmx, ncb1, ncb2)
                End If
                ' Radiation is accepted here and is given the same block bounds as the other
                ' boundary routines.
                If Nrad > 0 Then
                    '  Radiation Heat Transfer Condition between Surface Elements
                    RadiationD(mbht, nelmx, ncb1, ncb2)
                End If
                If Nqint > 0 Then
                    ' Heat Generated inside the body
                    QHeatD(ncb1, ncb2)
                End If
                System.Windows.Forms.Application.DoEvents()
                ' Calculation of Coefficient Matrix for  each element
                icnt = 0
                For icelm = 1 To Nelem
                    imtrl = NumMat(icelm)
                    mytyp = MatRF(imtrl)
                    rhoCt = Rou(imtrl) * Ctherm(imtrl)
                    cte = Rlamda(imtrl)
                    ' Make Coefficient matrix be 0
                    For i1 = 1 To 20
                        For j = 1 To 20
                            Ek(i1, j) = 0.0#
                        Next j
                    Next i1
                    CalcPrepT(mytyp, icelm)
                    ' Test if corresponding element exists for a three-diag. matrix
                    ip = 0
                    iz = nelmx + jb - mbht + 1
                    If iz < 1 Then iz = 1
                    ir = nelmx + nce
                    For iq = 1 To 20
                        np = NPrefT(iq)
                        If np >= iz And np <= ir Then
                            ip = 1 : Exit For
                        End If
                    Next iq
                    ' In case that corresp. element exist
                    If ip > 0 Then
                        linz = 0


                        ' Loops for Gaussian quadrature
                        For i1 = 1 To Ngaus  ' loop over gauss pt dir1
                            aig = PosGaus(i1)
                            For j = 1 To Ngaus ' loop over gauss pt dir2
                                ajg = PosGaus(j)
                                For k = 1 To Ngaus  ' loop over gauss pt dir3
                                    akg = PosGaus(k)
                                    linz = linz + 1
                                    ShapeFunc(1, aig, ajg, akg)
                                    'Jacobian and Weigth of Gaussian Quadrature
                                    JacobElem(icelm, 1, linz, det)
                                    wei = det * WeightG(i1) * WeightG(j) * WeightG(k)
                                    If mytyp > 0 Then
                                        ' Calculate viscosity and shear rate
                                        ShearRate(eh, det, crhv)
                                        rhv = Rmyu(imtrl)
                                        If Kvisc(imtrl) > 0 Then
                                            Tft2 = TG(linz)
                                            ViscEqua(imtrl, rhv, crhv, Tft2)
                                        End If
                                        sts = rhv * eh
                                        For m = 1 To 20
                                            np = NPrefT(m)
                                            For n = 1 To 20
                                                DTout = Dx(m) * Dx(n) + Dy(m) * Dy(n) + Dz(m) * Dz(n)
                                                ansvt = UG(linz) * Dx(n) + VG(linz) * Dy(n) + WG(linz) * Dz(n)
                                                shdx = Shape(m) * ansvt
                                                ' As TempAnalysisT: M/Dtime plus half of conduction and convection.
                                                DTrate = rhoCt * Shape(m) * Shape(n) * wei / Dtime
                                                Ek(m, n) = Ek(m, n) + DTrate + 0.5 * (cte * DTout + rhoCt * shdx) * wei
                                                ' The RHS row gets the mass term minus the half
                                                ' stiffness, times TEb(n). As in the steady routine,
                                                ' only rows in ncb1..ncb2 receive it; np is looked
                                                ' up once per m above.
                                                If np >= ncb1 And np <= ncb2 Then Tf(np) = Tf(np) + (DTrate - 0.5 * (cte * DTout + rhoCt * shdx) * wei) * TEb(n)
                                            Next n
                                            If np >= ncb1 And np <= ncb2 Then
                                                Tf(np) = Tf(np) + Shape(m) * sts * wei
                                            End If
                                        Next m
                                    Else
                                        ' Laminar
                                        For m = 1 To 20
                                            np = NPrefT(m)
                                            For n = 1 To 20
                                                DTout = Dx(m) * Dx(n) + Dy(m) * Dy(n) + Dz(m) * Dz(n)
                                                DTrate = rhoCt * Shape(m) * Shape(n) * wei / Dtime
                                                Ek(m, n) = Ek(m, n) + DTrate + 0.5 * cte * DTout * wei
                                                If np >= ncb1 And np <= ncb2 Then Tf(np) = Tf(np) + (DTrate - 0.5 * cte * DTout * wei) * TEb(n)
                                            Next n
                                        Next m
                                    End If
                                Next k ' gaus pt dir3
                            Next j ' gaus pt dir2
                        Next i1 ' gaus pt dir1

                        Call Store2D(mbht, nelmx, jb, nce) ' Rearrange the coefficieht matrix
                    End If
                    If icnt < 99 Then
                        icnt = icnt + 1
                    Else
                        System.Windows.Forms.Application.DoEvents()
                        icnt = 0
                    End If
                Next icelm
                ' Treatment of the nodes with restricted temperature
                For k = 1 To Npoint
                    mptr = NTrest(k)
                    If mptr > 0 Then
                        If ncb1 <= k And k <= ncb2 Then
                            Tft2 = TempFix(k)
                            For i1 = nelmx + 1 To ncb3
                                [is] = i1 - nelmx
                                If i1 = k Then
                                    For j = 1 To mbH
                                        If j = mbht Then
                                            Tk([is], j) = 1.0#
                                        Else
                                            Tk([is], j) = 0.0#
                                        End If
                                    Next j
                                    Tf(i1) = Tft2
                                Else
                                    j = k + mbht - i1
                                    If j > 0 And j <= mbH Then
                                        Tf(i1) = Tf(i1) - Tk([is], j) * Tft2
                                        Tk([is], j) = 0.0#
                                    End If
                                End If
                            Next i1
                        End If
                    End If
                Next k
                ' Same coupling to the nodes past ibe as in TempAnalysisD.
                If mfrt < NDmatrix And je = mfrt Then
                    For i1 = itj - mbht + 2 To itj
                        For j = itj - i1 + 2 To mbht
                            [is] = nelmx + i1
                            k = [is] + j - 1
                            iz = j + mbht - 1
                            Tf([is]) = Tf([is]) - Tk(i1, iz) * Tf(k)
                            Tk(i1, iz) = 0.0#
                        Next j
                    Next i1
                End If
                ' Solve the matrix
                ik1 = nelmx + 1 : ik2 = nelmx + itj
                If je < mfrt Then
                    ncb3 = itj + mbht - 1
                Else
                    ncb3 = itj
                End If
                Call Solver1D(ierror, mbht, ik1, ik2, ncb3)
                System.Windows.Forms.Application.DoEvents()
            Next je
            ' Solving for complete segment of the decomposed matrix
            nelmx = NxF * (mfrt - 1)
            ik1 = nelmx + 1 : ik2 = ibe
            Call Solver2D(mbht, ik1, ik2)
            System.Windows.Forms.Application.DoEvents()
        Next mfrt
    End Sub
    ''' <summary>
    ''' Transient step over the whole mesh without blocks. The boundary routines are called once
    ''' without row bounds, and every element is integrated with the same M/Dtime + K/2 scheme and
    ''' added by Store2. Fixed temperatures go through RestCond, and the solve ends with Solver1, a
    ''' division of the last row and Solver2.
    ''' </summary>
    Private Sub TempAnalysisT(ByRef ierror As Integer, ByVal mbht As Integer)

        ' Temperature Analysis for a few nodes()
        Dim i, j, k, icelm, icnt As Integer
        Dim mbH As Integer
        Dim rhoCt, cte, crhv, rhv As Double
        Dim sts, DTout, ansvt, DTrate As Double
        Dim i1, linz, imtrl, mytyp, m, n As Integer
        Dim wei, det, eh As Double
        Dim np, mptr As Integer
        Dim aig, ajg, akg As Double
        Dim Tft2 As Double
        ' ndmax is the 20 nodes of each element; it bounds Ek and the node loops.
        Dim ndmax As Integer = 20

        ' Initialization of the coefficient matrix and the RHS vector
        mbH = mbht + mbht - 1
        For i = 1 To Npoint

            Tf(i) = 0.0#
            For j = 1 To mbH
                Tk(i, j) = 0.0#
            Next j
        Next i

        If Nflux > 0 Then
            '  Heat Flux Setting
            Call HeatFluxSet()
        End If
        If Namb > 0 Then
            '  Heat Transfer Condition (Convection & Boudary-Layer Analysis)
            Call HeatTrans(mbht)

        End If
        If Nrad > 0 Then
            '  Radiation Heat Transfer Condition between Surface Elements
            Call Radiation(mbht)
        End If
        If Nqint > 0 Then
            ' Heat Generated inside the body
            Call QHeat()
        End If
        ' Calculation of Coefficient Matrix for  each element
        icnt = 0
        For icelm = 1 To Nelem
            imtrl = NumMat(icelm)
            mytyp = MatRF(imtrl)
            rhoCt = Rou(imtrl) * Ctherm(imtrl)
            cte = Rlamda(imtrl)

            ' Make Coefficient matrix be 0
            For i1 = 1 To ndmax
                For j = 1 To ndmax
                    Ek(i1, j) = 0.0#
                Next j
            Next i1
            CalcPrepT(mytyp, icelm)

            linz = 0


            ' Loops for Gaussian quadrature
            For i1 = 1 To Ngaus  ' loop over gauss pt dir1
                aig = PosGaus(i1)
                For j = 1 To Ngaus ' loop over gauss pt dir2
                    ajg = PosGaus(j)
                    For k = 1 To Ngaus  ' loop over gauss pt dir3
                        akg = PosGaus(k)
                        linz = linz + 1
                        ShapeFunc(1, aig, ajg, akg)
                        'Jacobian and Weigth of Gaussian Quadrature
                        JacobElem(icelm, 1, linz, det)
                        wei = det * WeightG(i1) * WeightG(j) * WeightG(k)
                        If mytyp > 0 Then
                            ' Calculate viscosity and shear rate
                            ShearRate(eh, det, crhv)
                            rhv = Rmyu(imtrl)
                            If Kvisc(imtrl) > 0 Then
                                Tft2 = TG(linz)
                                ViscEqua(imtrl, rhv, crhv, Tft2)
                            End If
                            sts = rhv * eh
                            For m = 1 To ndmax
                                np = NPrefT(m)
                                For n = 1 To ndmax
                                    DTrate = rhoCt * Shape(m) * Shape(n) * wei / Dtime
                                    DTout = Dx(m) * Dx(n) + Dy(m) * Dy(n) + Dz(m) * Dz(n)
                                    ' DTout and ansvt are reused to hold the already weighted half
                                    ' conduction and half advection terms. Ek gets their sum, and
                                    ' the RHS gets the mass term minus both, times TEb(n).
                                    DTout = 0.5 * cte * DTout * wei
                                    ansvt = UG(linz) * Dx(n) + VG(linz) * Dy(n) + _
                                            WG(linz) * Dz(n)
                                    ansvt = 0.5 * rhoCt * Shape(m) * ansvt * wei
                                    Ek(m, n) = Ek(m, n) + DTrate + DTout + ansvt
                                    ' No row-range test is needed here, since all Npoint rows are
                                    ' present.
                                    Tf(np) = Tf(np) + (DTrate - DTout - ansvt) * TEb(n)
                                Next n
                                Tf(np) = Tf(np) + Shape(m) * sts * wei
                            Next m
                        Else
                            ' Laminar
                            For m = 1 To ndmax
                                np = NPrefT(m)
                                For n = 1 To ndmax
                                    DTrate = rhoCt * Shape(m) * Shape(n) * wei / Dtime
                                    DTout = Dx(m) * Dx(n) + Dy(m) * Dy(n) + Dz(m) * Dz(n)
                                    DTout = 0.5 * cte * DTout * wei
                                    Ek(m, n) = Ek(m, n) + DTrate + DTout
                                    Tf(np) = Tf(np) + (DTrate - DTout) * TEb(n)
                                Next n
                            Next m
                        End If
                    Next k ' gaus pt dir3
                Next j ' gaus pt dir2
            Next i1 ' gaus pt dir1

            ' Unlike the block versions, every element is assembled, with no node-range test.
            Call Store2(mbht) ' Rearrange the coefficieht matrix
            If icnt < 99 Then
                icnt = icnt + 1
            Else
                System.Windows.Forms.Application.DoEvents()
                icnt = 0
            End If
        Next icelm

        ' Treatment of the nodes with restricted temperature
        For k = 1 To Npoint
            mptr = NTrest(k)
            If mptr > 0 Then
                Tft2 = TempFix(k)
                ' RestCond runs for each restricted node only after all elements are assembled, so
                ' later element contributions do not alter the fixed rows.
                Call RestCond(k, mbht, Npoint, Tft2)
            End If
        Next k
        System.Windows.Forms.Application.DoEvents()
        Call Solver1(ierror, mbht, Npoint)
        ' When Solver1 sets ierror negative, the division and Solver2 are skipped. Otherwise the
        ' last unknown is divided by its diagonal entry Tk(Npoint, mbht) before Solver2 is called.
        If ierror >= 0 Then
            Tf(Npoint) = Tf(Npoint) / Tk(Npoint, mbht)
            System.Windows.Forms.Application.DoEvents()
            Call Solver2(mbht, Npoint)
        End If

    End Sub
    ''' <summary>
    ''' Sets the starting nodal temperatures Tft. With InitDataT &gt; 0, each node takes TempInit.
    ''' Otherwise each element writes its material's TempiF to all 20 of its nodes, so a node shared
    ''' by elements of different materials keeps the value of the highest-numbered element.
    ''' Fixed-temperature nodes are then overwritten with TempFix.
    ''' </summary>
    Private Sub TempInitSet()
        ' Initial Setting of Temperature
        Dim kt, it As Integer
        Dim tti As Single
        If InitDataT > 0 Then
            ' Node wise
            For kt = 1 To Npoint
                Tft(kt) = TempInit(kt)
            Next kt
        Else
            ' Element wise
            For kt = 1 To Nelem
                tti = TempiF(NumMat(kt))
                For it = 1 To 20
                    Tft(NNelem(kt, it)) = tti
                Next it
            Next kt
        End If
        For kt = 1 To Npoint
            If NTrest(kt) > 0 Then Tft(kt) = TempFix(kt)
        Next kt

    End Sub
    ''' <summary>
    ''' Splits rsec seconds into whole hours, minutes and seconds and writes them to tima; rsec is
    ''' ByVal, so the subtractions do not reach the caller.
    ''' </summary>
    Private Sub TimConv(ByRef tima As String, ByVal rsec As Single)

        Dim th, tm, ts As Single
        th = VB.Int(rsec / 3600)
        rsec = rsec - th * 3600
        tm = VB.Int(rsec / 60)
        ' The seconds are cut to whole ones, so they stay below 60. Example: 3725.4 s gives 1 h,
        ' 2 min and Int(5.4) = 5 s. VB.Str puts a leading space before non-negative numbers, so
        ' tima reads " 1h 2min 5s".
        ts = VB.Int(rsec - tm * 60)
        tima = VB.Str(th) & "h" & VB.Str(tm) & "min" & VB.Str(ts) & "s"
    End Sub
    ''' <summary>
    ''' Returns the seconds from date1 to date2, using time of day with millisecond resolution. When
    ''' the calendar dates differ, exactly one day (86400 s) is added to date2's time, however many
    ''' days lie between. Example: 23:59:50.000 to 00:00:10.500 the next day gives 86410.5 − 86390 =
    ''' 20.5 s.
    ''' </summary>
    Private Function TimeLap(ByVal date1 As Date, ByVal date2 As Date) As Single

        ' This function calculates the time lap by time1 to time2
        Dim it1, it2 As Single
        Dim tday As Single = 0.0#
        If date1.Date <> date2.Date Then tday = 86400.0
        it1 = 3600 * date1.Hour + 60 * date1.Minute + date1.Second
        it1 = it1 + 0.001 * date1.Millisecond
        it2 = tday + 3600 * date2.Hour + 60 * date2.Minute + date2.Second
        it2 = it2 + 0.001 * date2.Millisecond
        TimeLap = it2 - it1

    End Function
End Class
