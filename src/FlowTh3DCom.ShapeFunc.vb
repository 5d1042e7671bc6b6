' Helpers for 20-node hexahedral elements, their display and their input lists, all sharing
' module-level arrays. ShapeFunc fills Shape and, when asked, Ds, Dt and Du at a natural point (s,
' t, u); ShapeFunc2 fills second derivatives. PDiffVelCalcT calls ShapeFunc(1, ...) and then
' JacobElem at each Gauss point, reads Dx, Dy and Dz, and turns element velocities into
' volume-averaged nodal velocity gradients. PlaneCutElem clears KdrawElem for cut elements, so
' PerspecCalc, which skips those elements, should run after it. The rest blend iterates, pick
' nodes in a mouse rectangle, drop duplicate KsurfRad and Kelemq entries, and round values;
' RoundPrep prepares kind and nb for RoundTreat.
Partial Module FlowTh3DCom


    ''' <summary>
    ''' Builds the nine velocity-gradient components in PDVel for the nodes of flow kfb. It
    ''' evaluates the gradient at each Gauss point of every matching element and maps those values
    ''' to the element's 20 nodes through Tr. Each node then gets the average of its elements'
    ''' values, weighted by element volume VolE.
    ''' </summary>
    Public Sub PDiffVelCalcT(ByVal kfb As Integer)
        Dim i, jb, kb, ie, i2, i3, jfb, k, l, nd, ngb As Integer
        Dim wd, sData, ns As Double
        Dim vol() As Single
        Dim ud(), vdtemp(,), vdtempx(,) As Double

        ' vol is a local array, zero on ReDim, that sums VolE of every element touching each node.
        ' It becomes the divisor at the end.
        ReDim vol(Npoint)
        ReDim ud(9), vdtemp(27, 9)
        ReDim vdtempx(20, 9)
        jb = 27 ' jb = Number of Gauss points in an element.
        jfb = 20 ' jfb = Number of points in an element.

        '-Initialize the velocity gradients-
        For i = 1 To Npoint
            ' Only nodes of flow kfb are reset here and divided at the end. PDVel rows of other
            ' flows are left as they were.
            If (NumTransF(i) = kfb) Then
                For k = 1 To 9
                    PDVel(i, k) = 0.0
                Next
            End If
        Next
        l = 0
        '-----Element DO-loop for the velocity field-----
        For nd = 1 To Nelem
            ' Only elements whose material NumMat equals MatFlow(kfb) contribute. Skipped elements
            ' do not advance the DoEvents counter.
            If (MatFlow(kfb) <> NumMat(nd)) Then Continue For
            For i = 1 To jfb
                i2 = NNelem(nd, i)
                ' i2 holds the global node number just long enough to read NumTransP and the
                ' coordinates. The loop below reuses i2 as the component counter, so these reads
                ' must come first.
                kb = NumTransP(i2)
                XE(i) = Xdata(i2)
                YE(i) = Ydata(i2)
                ZE(i) = Zdata(i2)
                ' Each node's velocity components sit in blocks of Ndim. For example, Ndim = 4 and
                ' kb = 2 give k = 5, 6 and 7 for the three components.
                i3 = Ndim * (kb - 1)
                For i2 = 1 To 3
                    k = i2 + i3
                    ' Gradients use the midpoint of the Tff and Tffx values. UEb, VEb and WEb keep
                    ' the plain Tffx value for other code.
                    wd = 0.5 * (Tff(kfb, k) + Tffx(kfb, k))
                    Select Case i2
                        Case 1
                            UE(i) = wd
                            UEb(i) = Tffx(kfb, k)
                        Case 2
                            VE(i) = wd
                            VEb(i) = Tffx(kfb, k)
                        Case 3
                            WE(i) = wd
                            WEb(i) = Tffx(kfb, k)
                    End Select
                Next
            Next

            '-Velocity gradient at Gauss quadrature points-
            ngb = 0
            ' The s, t and u loops nest with u fastest, so ngb numbers the Gauss points 1 to
            ' Ngaus^3 in that order. The columns of Tr must follow the same order.
            For ie = 1 To Ngaus
                sData = PosGaus(ie)
                For i2 = 1 To Ngaus
                    wd = PosGaus(i2)
                    For i3 = 1 To Ngaus
                        ns = PosGaus(i3)
                        ngb = ngb + 1
                        ' ShapeFunc with kind 1 fills the natural derivatives before JacobElem is
                        ' called. The loop below then reads Dx, Dy and Dz as they stand after that
                        ' call.
                        ShapeFunc(1, sData, wd, ns)
                        Dim wdDum As Double
                        JacobElem(nd, 1, ngb, wdDum)
                        For i = 1 To 9
                            ud(i) = 0.0
                        Next
                        '-Calculate the velocity gradients at (r, s, t)-
                        For i = 1 To 20
                            ' ud is laid out row by row: 1 to 3 are du/dx, du/dy and du/dz, 4 to 6
                            ' the same for v, and 7 to 9 the same for w.
                            ud(1) = ud(1) + UE(i) * Dx(i)
                            ud(2) = ud(2) + UE(i) * Dy(i)
                            ud(3) = ud(3) + UE(i) * Dz(i)
                            ud(4) = ud(4) + VE(i) * Dx(i)
                            ud(5) = ud(5) + VE(i) * Dy(i)
                            ud(6) = ud(6) + VE(i) * Dz(i)
                            ud(7) = ud(7) + WE(i) * Dx(i)
                            ud(8) = ud(8) + WE(i) * Dy(i)
                            ud(9) = ud(9) + WE(i) * Dz(i)
                        Next
                        For i = 1 To 9
                            vdtemp(ngb, i) = ud(i)
                        Next
                    Next
                Next
            Next

            '-Velocity gradient at the node-
            For i = 1 To jfb
                For kb = 1 To 9
                    vdtempx(i, kb) = 0.0
                Next
                ' The sum always runs over jb = 27 Gauss points, and vdtemp has 27 rows. The fill
                ' above is therefore expected to use Ngaus = 3.
                For k = 1 To jb
                    wd = Tr(i, k)
                    For kb = 1 To 9
                        vdtempx(i, kb) = vdtempx(i, kb) + wd * vdtemp(k, kb)
                    Next
                Next
            Next

            '-Superposition of velocity gradient-
            For ie = 1 To jfb
                i = NNelem(nd, ie)
                ' A node shared by two elements of volume 2 and 6 with nodal values 1 and 3 ends
                ' up with (2*1 + 6*3) / 8 = 2.5 after the final division.
                vol(i) = vol(i) + VolE(nd)
                For kb = 1 To 9
                    PDVel(i, kb) = PDVel(i, kb) + vdtempx(ie, kb) * VolE(nd)
                Next
            Next
            ' l counts matched elements from 0 to 99, so DoEvents runs on the 100th, 200th and
            ' every later hundredth element, keeping the window responsive.
            If (l < 99) Then
                l = l + 1
            Else
                System.Windows.Forms.Application.DoEvents()
                l = 0
            End If
        Next
        ' Each flow-kfb node is divided by its summed volume. A node with no matching element has
        ' vol 0 here.
        For i = 1 To Npoint
            If (NumTransF(i) = kfb) Then
                For kb = 1 To 9
                    PDVel(i, kb) = PDVel(i, kb) / vol(i)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Projects the nodes of elements k1 to k2 onto the screen by perspective. Only elements with
    ''' KdrawElem above zero are used, and each node is projected once per call even when elements
    ''' share it.
    ''' </summary>
    Public Sub PerspecCalc(ByVal k1 As Integer, ByVal k2 As Integer, _
                           ByVal rlenscreen As Single, _
                           ByRef xvbuf() As Single, ByRef yvbuf() As Single, ByRef zvbuf() As Single, _
                           ByRef xsbuf() As Single, ByRef ysbuf() As Single)
        '-Calculate screen position of display element-
        Dim i, iD, jb, l() As Integer
        Dim kpnt As Integer = 20
        Dim scp As Single
        ReDim l(Npoint)

        For i = k1 To k2
            If (KdrawElem(i) <= 0) Then Continue For
            For jb = 1 To kpnt
                iD = NNelem(i, jb)
                ' l marks nodes already projected during this call. It is local, so the marks
                ' start at zero on every call.
                If (l(iD) <> 0) Then Continue For

                '-Screen coordinate-
                scp = rlenscreen / zvbuf(iD)
                xsbuf(iD) = scp * xvbuf(iD)
                ysbuf(iD) = scp * (yvbuf(iD) - Eyeh)
                l(iD) = 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' Hides, by setting KdrawElem to 0, every element that has a node on the cut side of an
    ''' axis-aligned plane. It only hides elements; it never sets KdrawElem back to a positive
    ''' value.
    ''' </summary>
    Public Sub PlaneCutElem()
        Dim i, iD, jb As Integer
        Dim cut, w As Single
        Dim kpnt As Integer = 20

        ' The sign of KE3DCut(2) picks the kept side and moves the plane. For example, VE3DCut(1)
        ' = 10 and VE3DCut(2) = 2 give cut 8 when KE3DCut(2) > 0 and 12 otherwise.
        If (KE3DCut(2) > 0) Then
            cut = VE3DCut(1) - VE3DCut(2)
        Else
            cut = VE3DCut(1) + VE3DCut(2)
        End If

        For i = 1 To Nelem
            If (KdrawElem(i) <= 0) Then Continue For
            jb = 0
            For iD = 1 To kpnt
                ' KE3DCut(1) chooses the axis: 1 for X, 2 for Y, 3 for Z.
                Select Case KE3DCut(1)
                    Case 1
                        w = Xdata(NNelem(i, iD))  'X-coordinate
                    Case 2
                        w = Ydata(NNelem(i, iD))  'Y-coordinate
                    Case 3
                        w = Zdata(NNelem(i, iD))  'Z-coordinate
                End Select

                If (KE3DCut(2) > 0) Then
                    '-X, Y, or Z > cutSpec-
                    If (w < cut) Then
                        jb = 1
                    End If
                Else
                    '-X, Y, or Z < cutSpec-
                    If (w > cut) Then
                        jb = 1
                    End If
                End If

                ' A single node past the plane hides the whole element. With cut 8 on X and
                ' KE3DCut(2) > 0, an element with one node at x = 7.5 is hidden, so kept elements
                ' lie wholly at x >= 8.
                If (0 < jb) Then
                    KdrawElem(i) = 0
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Marks in KAppPoint, and counts in nd, the distinct surface nodes of the NSdraw drawn faces
    ''' whose screen position lies inside the mouse rectangle.
    ''' </summary>
    Public Sub PointSearch(ByRef nd As Integer)
        Dim l, i1, i, iDelem, ne As Integer
        Dim w As Single
        Dim kpnt As Integer = 8
        ' ReDim without Preserve leaves KinnerLine empty, with 12 entries per element, and all
        ' zero.
        ReDim KinnerLine(12 * Nelem)

        '-Initialize the surface points-
        For i = 1 To Npoint
            KAppPoint(i) = 0
        Next
        nd = 0
        For l = 1 To NSdraw
            iDelem = KEorder(l)
            ne = KSorder(l)

            ' Each drawn entry pairs an element KEorder(l) with a face KSorder(l). Only the first
            ' eight entries of KsurfPoint, as left by SurfaceSet, are tested.
            SurfaceSet(iDelem, ne, KsurfPoint)

            '-Point search-
            For i = 1 To kpnt
                i1 = KsurfPoint(i)
                '-Already appear?-
                If (KAppPoint(i1) = 0) Then
                    ' A node is inside when Xmouse(1) <= Xscreen <= Xmouse(2) and Ymouse(2) <=
                    ' Yscreen <= Ymouse(1). The rectangle corners are expected in that order.
                    w = Xscreen(i1) - Xmouse(1)
                    If (0 <= w) Then
                        w = Xscreen(i1) - Xmouse(2)
                        If (w <= 0) Then
                            w = Yscreen(i1) - Ymouse(2)
                            If (0 <= w) Then
                                w = Yscreen(i1) - Ymouse(1)
                                If (w <= 0) Then
                                    KAppPoint(i1) = 1
                                    nd = nd + 1
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Removes later entries whose KsurfRad pair matches an earlier one and returns in nd how many
    ''' were removed. Nrad and Nradb become the new count.
    ''' </summary>
    Public Sub RDatDupCheck(ByRef nd As Integer)
        Dim i, j, k, jDup(), jb As Integer
        ReDim jDup(Nrad)
        nd = 0
        For i = 1 To Nrad - 1
            If (jDup(i) = 0) Then
                For j = i + 1 To Nrad
                    ' The first entry of a group is kept, and matches are scanned upward. If
                    ' entries 2, 5 and 7 share a pair, entry 2 ends with the RadRate and TempRad
                    ' of entry 7, and nd grows by 2.
                    If (KsurfRad(i, 1) = KsurfRad(j, 1) AndAlso _
                    KsurfRad(i, 2) = KsurfRad(j, 2)) Then
                        nd = nd + 1
                        jDup(j) = -1
                        RadRate(i) = RadRate(j)
                        TempRad(i) = TempRad(j)
                    End If
                Next
            End If
        Next
        ' With no duplicates the arrays and Nrad are left untouched.
        If (nd <= 0) Then Exit Sub
        Dim KsurfRadB(,) As Integer, RadRateB(), TempRadB() As Single
        ReDim KsurfRadB(Nrad, 2), RadRateB(Nrad), TempRadB(Nrad)
        For i = 1 To Nrad
            For k = 1 To 2
                KsurfRadB(i, k) = KsurfRad(i, k)
            Next
            RadRateB(i) = RadRate(i)
            TempRadB(i) = TempRad(i)
        Next
        jb = Nrad - nd
        ' ReDim without Preserve clears the arrays, which is why every entry was copied to the B
        ' arrays first.
        ReDim KsurfRad(jb, 2)
        ReDim RadRate(jb)
        ReDim TempRad(jb)
        jb = 0
        ' Survivors are packed in their original order, so the entry at index 1 stays first.
        For i = 1 To Nrad
            If (Not jDup(i) = 0) Then Continue For
            jb = jb + 1
            For k = 1 To 2
                KsurfRad(jb, k) = KsurfRadB(i, k)
            Next
            RadRate(jb) = RadRateB(i)
            TempRad(jb) = TempRadB(i)
        Next
        Nrad = jb
        Nradb = jb
    End Sub

    ''' <summary>
    ''' Same scheme as RDatDupCheck for Kelemq: the first entry of each repeated value is kept with
    ''' the Qint of its last duplicate. Nqint and Nqintb are set to the survivor count, and nd
    ''' returns how many were removed.
    ''' </summary>
    Public Sub QDatDupCheck(ByRef nd As Integer)
        Dim i, j, jDup(), jb As Integer
        ReDim jDup(Nqint)
        nd = 0
        For i = 1 To Nqint - 1
            If (jDup(i) = 0) Then
                For j = i + 1 To Nqint
                    If (Kelemq(i) = Kelemq(j)) Then
                        nd = nd + 1
                        jDup(j) = -1
                        Qint(i) = Qint(j)
                    End If
                Next
            End If
        Next
        ' The jump to label 300 leaves the arrays unchanged when nothing is duplicated.
        If (nd <= 0) Then GoTo 300
        Dim KelemqB() As Integer, QintB() As Single
        ReDim KelemqB(Nqint), QintB(Nqint)
        For i = 1 To Nqint
            KelemqB(i) = Kelemq(i)
            QintB(i) = Qint(i)
        Next
        jb = Nqint - nd
        ReDim Kelemq(jb), Qint(jb)
        jb = 0
        For i = 1 To Nqint
            If (Not jDup(i) = 0) Then Continue For
            jb = jb + 1
            Kelemq(jb) = KelemqB(i)
            Qint(jb) = QintB(i)
        Next
        Nqintb = jb
        Nqint = jb
300:
    End Sub

    ''' <summary>
    ''' Sets kh to 1 when two boxes overlap by less than epsL in x or in y. kh is 0 only when the
    ''' overlap is at least epsL on both axes.
    ''' </summary>
    Public Sub RangeCheck(ByRef kh As Integer, ByVal epsL As Single, _
                          ByRef xrange() As Single, ByRef xrange2() As Single, _
                          ByRef yrange() As Single, ByRef yrange2() As Single)
        kh = 0
        ' With xrange (0, 5), xrange2 (4.9, 8) and epsL 0.2, 5 < 5.1 gives kh = 1, so an overlap
        ' of 0.1 counts as apart.
        If (xrange(2) < xrange2(1) + epsL Or xrange2(2) < xrange(1) + epsL) Then
            kh = 1
            Exit Sub
        End If
        If (yrange(2) < yrange2(1) + epsL Or yrange2(2) < yrange(1) + epsL) Then kh = 1
    End Sub

    ''' <summary>
    ''' Limits and smooths the new value tfb using the two previous values tfx and tfxx. The step
    ''' from tfx may not exceed the previous step, and the result is then blended with both previous
    ''' values.
    ''' </summary>
    Public Sub RelaxCalc(ByRef tfb As Double, ByVal tfx As Double, ByVal tfxx As Double)
        Dim dt As Double, tfc As Double
        Dim t As Double
        dt = tfb - tfx
        t = Math.Abs(dt)
        tfc = Math.Abs(tfx - tfxx)
        ' For tfb 10, tfx 4 and tfxx 2, the step 6 exceeds the previous step 2, so tfb becomes 4 +
        ' 6 * 2 / 6 = 6. The blend then gives (6 + 12 + 2) / 5 = 4. When the previous step is 0,
        ' the step is cut to a fifth of its size.
        If (t > tfc) Then
            If (tfc = 0.0) Then tfc = 0.2 * t
            tfb = tfx + dt * tfc / t
        End If
        ' The weights 1/5, 3/5 and 1/5 sum to 1, so three equal inputs return unchanged.
        tfb = (tfb + 3.0 * tfx + tfxx) / 5.0
    End Sub

    Public Sub RelaxCalcD(ByRef tfb As Double, ByVal tfx As Double, ByVal tfxx As Double)
        ' Applies only the 1/5, 3/5, 1/5 blend of RelaxCalc, with no step limit.
        tfb = (tfb + 3.0 * tfx + tfxx) / 5.0
    End Sub

    ''' <summary>
    ''' Scales the step from tfx by a factor d that depends on u, the ratio of this step to the
    ''' previous one, and then applies the same 1/5, 3/5, 1/5 blend. A zero step leaves tfb = tfx
    ''' before blending.
    ''' </summary>
    Public Sub RelaxCalcB(ByRef tfb As Double, ByVal tfx As Double, ByVal tfxx As Double)
        Dim dt, dt2, tfc, d, u As Double
        dt = tfb - tfx
        dt2 = Math.Abs(dt)
        tfc = Math.Abs(tfx - tfxx)

        If (dt2 > 0) Then
            If (tfc = 0.0) Then tfc = 0.2 * dt2
            If (tfc > 0.0) Then
                u = dt2 / tfc
                ' d is 0.5 below ratio 1 and falls as 0.5 - (u - 1)^2 up to 1.703, where it is
                ' about 0.0058. It is then 0.005 up to 3 and 1e-6 beyond. For tfb 7, tfx 4 and
                ' tfxx 2, u = 1.5, d = 0.25, tfb = 4.75, and the blend gives 3.75.
                If (u < 1.0) Then
                    d = 0.5
                ElseIf (u < 1.703) Then
                    dt2 = u - 1.0
                    d = 0.5 - dt2 * dt2
                ElseIf (u < 3.0) Then
                    d = 0.005
                Else
                    d = 0.000001
                End If
                tfb = tfx + dt * d

            End If
        End If
        tfb = (tfb + 3.0 * tfx + tfxx) / 5.0
    End Sub

    Public Function RelaxCalF1(ByVal tfb As Double, ByVal tfx As Double) As Double
        '-Obtain first approximation of value of flow+temp function-
        Return (tfb + tfx) / 2.0
    End Function

    ''' <summary>
    ''' Moves the surface value only a millionth of the way from tfx toward tfb. The two weights sum
    ''' to 1.
    ''' </summary>
    Public Function RelaxCalFS(ByVal tfb As Double, ByVal tfx As Double) As Double
        '-Surface temperature relaxation calculation-
        '-Next surface temperature calculation-
        Dim a1, a2 As Single
        a1 = 0.000001
        a2 = 1.0 - a1
        Return a1 * tfb + a2 * tfx
    End Function

    ''' <summary>
    ''' Turns a mouse drag from Xmouse(1), Ymouse(1) to Xmouse(2), Ymouse(2) into a signed angle
    ''' theta. The size of theta is proportional to the drag length, and its sign depends on kind
    ''' and on the drag's quadrant.
    ''' </summary>
    Public Sub RotateCalc(ByVal kind As Integer, ByRef theta As Single)
        'Input data: kind, xmouse[] and ymouse[]
        'added variable: theta
        Dim xm, ym, jb As Integer
        Dim sumd As Single
        xm = Xmouse(2) - Xmouse(1)
        ym = Ymouse(2) - Ymouse(1)

        ' For each kind 1 to 4, two of the four quadrants give sign +1 or -1. In the other two,
        ' and for any other kind, jb stays 0 and theta is 0. Quadrants are split by xm > 0 and ym
        ' >= 0.
        Select Case kind
            Case 1
                If (0 < xm) Then
                    If (0 <= ym) Then
                        jb = -1
                    Else
                        kind = 0
                    End If
                Else
                    If (0 <= ym) Then
                        kind = 0
                    Else
                        jb = 1
                    End If
                End If
            Case 2
                If (0 < xm) Then
                    If (0 <= ym) Then
                        kind = 0
                    Else
                        jb = -1
                    End If
                Else
                    If (0 <= ym) Then
                        jb = 1
                    Else
                        kind = 0
                    End If
                End If
            Case 3
                If (0 < xm) Then
                    If (0 <= ym) Then
                        jb = 1
                    Else
                        kind = 0
                    End If
                Else
                    If (0 <= ym) Then
                        kind = 0
                    Else
                        jb = -1
                    End If
                End If
            Case 4
                If (0 < xm) Then
                    If (0 <= ym) Then
                        kind = 0
                    Else
                        jb = 1
                    End If
                Else
                    If (0 <= ym) Then
                        jb = -1
                    Else
                        kind = 0
                    End If
                End If
        End Select
        ' theta is jb * 0.06 * drag length. For kind 1 with a drag of (30, 40), jb = -1 and the
        ' length is 50, so theta = -3.
        sumd = CSng(Math.Sqrt(xm * xm + ym * ym))
        theta = jb * 3.0 * sumd / 50.0
    End Sub

    ''' <summary>
    ''' Rounds temp to kfnum decimal places: upward when kind &gt; 0, downward otherwise. A value
    ''' already exact at that scale is kept as it is.
    ''' </summary>
    Public Sub Rounding(ByVal kind As Integer, ByVal kfnum As Integer, ByRef temp As Single)
        '-Rounding-off of number-
        'kind=1 : If there remains a figure less than rounding figure then adding "1".
        Dim a, b, c As Single
        a = CSng(10.0 ^ kfnum)
        b = temp * a
        c = Int(b)
        If (b - c = 0) Then
            temp = CInt(b) / a
            Exit Sub
        End If
        ' Int floors toward minus infinity. With kfnum 2, 3.14159 gives 3.15 for kind 1 and 3.14
        ' for kind 0, and -1.234 gives -1.23 for kind 1 and -1.24 for kind 0.
        If (0 < kind) Then
            temp = Int(b + 1) / a 'case b>0.0
        Else
            temp = Int(b) / a
        End If
    End Sub

    ''' <summary>
    ''' Finds the scale of zb for RoundTreat. For zb of 1 or more, kind is 0 and nb is the number of
    ''' digits before the point minus 1 (345 gives 2). Below 1, kind is 1 and nb counts the places
    ''' to the first significant digit (0.034 gives 2). A negative zb takes the scale of its size,
    ''' and zero gives kind 1 and nb 0.
    ''' </summary>
    Public Sub RoundPrep(ByRef kind As Integer, ByRef nb As Integer, ByVal zb As Single)
        Dim a As Single
        a = Math.Abs(zb)
        nb = 0
        ' CInt raises an OverflowException when the size of zb is beyond the Integer range.
        If CInt(Int(a)) > 0 Then
            kind = 0
            ' CInt rounds to the nearest integer, so the loops stop on the first scaled value that
            ' rounds to a single digit. 96 passes 9.6, which rounds to 10, and ends with nb 2.
            ' 0.06 stops at 0.6, which rounds to 1, with nb 1.
            While (CInt(a)) >= 10
                nb = nb + 1
                a = CSng(a * 0.1)
            End While
        Else
            kind = 1
            While CInt(a) <= 0 And a > 0
                nb = nb + 1
                a = a * 10.0
            End While
        End If
    End Sub

    ''' <summary>
    ''' Rounds zb to the scale found by RoundPrep. kind 0 rounds to a multiple of 10^nb, and kind 1
    ''' rounds to nb decimal places.
    ''' </summary>
    Public Sub RoundTreat(ByVal kind As Integer, ByVal nb As Integer, ByRef zb As Single)
        Dim iData As Integer
        If (kind = 0) Then
            ' With kind 0 and nb 2, 345 becomes CInt(3.45) = 3, which gives 300. With kind 1 and
            ' nb 2, 0.034 becomes 3, which gives 0.03.
            iData = CInt(CSng(zb * 10.0 ^ (-nb)))
            zb = iData * 10.0 ^ nb
        Else
            iData = CInt(CSng(zb * 10.0 ^ (nb)))
            zb = iData * 10.0 ^ (-nb)
        End If
    End Sub

    ''' <summary>
    ''' Fills Shape(1) to Shape(20), the quadratic 20-node hexahedron functions at natural point (s,
    ''' t, u) in [-1, 1]. When kind &gt; 0 it also fills their first derivatives Ds, Dt and Du; for
    ''' example, Ds(1) is the s-derivative of Shape(1).
    ''' </summary>
    Public Sub ShapeFunc(ByVal kind As Integer, ByVal s As Double, ByVal t As Double, ByVal u As Double)
        Dim ssp, ssm, s2 As Double
        Dim tsp, tsm, t2 As Double
        Dim usp, usm, u2 As Double
        ssp = 1.0 + s
        ssm = 1.0 - s
        s2 = 1.0 - s * s
        tsp = 1.0 + t
        tsm = 1.0 - t
        t2 = 1.0 - t * t
        usp = 1.0 + u
        usm = 1.0 - u
        u2 = 1.0 - u * u
        ' Nodes 1 to 8 go around the face u = +1, corner then mid-side, starting at (-1, -1, 1).
        ' Nodes 9 to 12 are the u = 0 mid-edges, and 13 to 20 repeat 1 to 8 at u = -1. At (-1, -1,
        ' 1), Shape(1) is 2 * 2 * 2 * 1 / 8 = 1.
        Shape(1) = ssm * tsm * usp * (-s - t + u - 2.0) / 8.0
        Shape(2) = s2 * tsm * usp / 4.0
        Shape(3) = ssp * tsm * usp * (s - t + u - 2.0) / 8.0
        Shape(4) = ssp * t2 * usp / 4.0
        Shape(5) = ssp * tsp * usp * (s + t + u - 2.0) / 8.0
        Shape(6) = s2 * tsp * usp / 4.0
        Shape(7) = ssm * tsp * usp * (-s + t + u - 2.0) / 8.0
        Shape(8) = ssm * t2 * usp / 4.0
        Shape(9) = ssm * tsm * u2 / 4.0
        Shape(10) = ssp * tsm * u2 / 4.0
        Shape(11) = ssp * tsp * u2 / 4.0
        Shape(12) = ssm * tsp * u2 / 4.0
        Shape(13) = ssm * tsm * usm * (-s - t - u - 2.0) / 8.0
        Shape(14) = s2 * tsm * usm / 4.0
        Shape(15) = ssp * tsm * usm * (s - t - u - 2.0) / 8.0
        Shape(16) = ssp * t2 * usm / 4.0
        Shape(17) = ssp * tsp * usm * (s + t - u - 2.0) / 8.0
        Shape(18) = s2 * tsp * usm / 4.0
        Shape(19) = ssm * tsp * usm * (-s + t - u - 2.0) / 8.0
        Shape(20) = ssm * t2 * usm / 4.0
        ' Callers that need only values pass kind <= 0 and leave Ds, Dt and Du as they were.
        If (kind <= 0) Then Exit Sub
        Ds(1) = tsm * usp * (s + t - u + 1.0 + s) / 8.0
        Ds(2) = -tsm * usp * s / 2.0
        Ds(3) = tsm * usp * (s - t + u - 1.0 + s) / 8.0
        Ds(4) = t2 * usp / 4.0
        Ds(5) = tsp * usp * (s + t + u - 1.0 + s) / 8.0
        Ds(6) = -tsp * usp * s / 2.0
        Ds(7) = tsp * usp * (s - t - u + 1.0 + s) / 8.0
        Ds(8) = -t2 * usp / 4.0
        Ds(9) = -tsm * u2 / 4.0
        Ds(10) = tsm * u2 / 4.0
        Ds(11) = tsp * u2 / 4.0
        Ds(12) = -tsp * u2 / 4.0
        Ds(13) = tsm * usm * (s + t + u + 1.0 + s) / 8.0
        Ds(14) = -tsm * usm * s / 2.0
        Ds(15) = tsm * usm * (s - t - u - 1.0 + s) / 8.0
        Ds(16) = t2 * usm / 4.0
        Ds(17) = tsp * usm * (s + t - u - 1.0 + s) / 8.0
        Ds(18) = -tsp * usm * s / 2.0
        Ds(19) = tsp * usm * (s - t + u + 1.0 + s) / 8.0
        Ds(20) = -t2 * usm / 4.0
        Dt(1) = ssm * usp * (s + t - u + 1.0 + t) / 8.0
        Dt(2) = -s2 * usp / 4.0
        Dt(3) = ssp * usp * (-s + t - u + 1.0 + t) / 8.0
        Dt(4) = -ssp * usp * t / 2.0
        Dt(5) = ssp * usp * (s + t + u - 1.0 + t) / 8.0
        Dt(6) = s2 * usp / 4.0
        Dt(7) = ssm * usp * (-s + t + u - 1.0 + t) / 8.0
        Dt(8) = -ssm * usp * t / 2.0
        Dt(9) = -ssm * u2 / 4.0
        Dt(10) = -ssp * u2 / 4.0
        Dt(11) = ssp * u2 / 4.0
        Dt(12) = ssm * u2 / 4.0
        Dt(13) = ssm * usm * (s + t + u + 1.0 + t) / 8.0
        Dt(14) = -s2 * usm / 4.0
        Dt(15) = ssp * usm * (-s + t + u + 1.0 + t) / 8.0
        Dt(16) = -ssp * usm * t / 2.0
        Dt(17) = ssp * usm * (s + t - u - 1.0 + t) / 8.0
        Dt(18) = s2 * usm / 4.0
        Dt(19) = ssm * usm * (-s + t - u - 1.0 + t) / 8.0
        Dt(20) = -ssm * usm * t / 2.0
        Du(1) = ssm * tsm * (-s - t + u - 1.0 + u) / 8.0
        Du(2) = s2 * tsm / 4.0
        Du(3) = ssp * tsm * (s - t + u - 1.0 + u) / 8.0
        Du(4) = ssp * t2 / 4.0
        Du(5) = ssp * tsp * (s + t + u - 1.0 + u) / 8.0
        Du(6) = s2 * tsp / 4.0
        Du(7) = ssm * tsp * (-s + t + u - 1.0 + u) / 8.0
        Du(8) = ssm * t2 / 4.0
        Du(9) = -ssm * tsm * u / 2.0
        Du(10) = -ssp * tsm * u / 2.0
        Du(11) = -ssp * tsp * u / 2.0
        Du(12) = -ssm * tsp * u / 2.0
        Du(13) = ssm * tsm * (s + t + u + 1.0 + u) / 8.0
        Du(14) = -s2 * tsm / 4.0
        Du(15) = ssp * tsm * (-s + t + u + 1.0 + u) / 8.0
        Du(16) = -ssp * t2 / 4.0
        Du(17) = ssp * tsp * (-s - t + u + 1.0 + u) / 8.0
        Du(18) = -s2 * tsp / 4.0
        Du(19) = ssm * tsp * (s - t + u + 1.0 + u) / 8.0
        Du(20) = -ssm * t2 / 4.0
    End Sub

    ''' <summary>
    ''' Fills the second derivatives of the ShapeFunc functions in the same node order. Dss, Dtt and
    ''' Duu are the pure second derivatives, and Dst, Dtu and Dus the mixed ones. For example,
    ''' Dss(1) = tsm * usp / 4 is the s-derivative of Ds(1).
    ''' </summary>
    Public Sub ShapeFunc2(ByVal s As Double, ByVal t As Double, ByVal u As Double)
        Dim ssp, ssm, s2 As Double
        Dim tsp, tsm, t2 As Double
        Dim usp, usm, u2 As Double
        ssp = 1.0 + s
        ssm = 1.0 - s
        s2 = 1.0 - s * s
        tsp = 1.0 + t
        tsm = 1.0 - t
        t2 = 1.0 - t * t
        usp = 1.0 + u
        usm = 1.0 - u
        u2 = 1.0 - u * u
        Dss(1) = tsm * usp / 4.0
        Dtt(1) = ssm * usp / 4.0
        Duu(1) = ssm * tsm / 4.0
        Dst(1) = -usp * (s + t - u + 1.0 + s) / 8.0 + tsm * usp / 8.0
        Dtu(1) = ssm * (s + t - u + 1.0 + t) / 8.0 - ssm * usp / 8.0
        Dus(1) = tsm * (s + t - u + 1.0 + s) / 8.0 - tsm * usp / 8.0
        Dss(2) = -tsm * usp / 2.0
        Dtt(2) = 0.0
        Duu(2) = 0.0
        Dst(2) = usp * s / 2.0
        Dtu(2) = -s2 / 4.0
        Dus(2) = -tsm * s / 2.0
        Dss(3) = tsm * usp / 4.0
        Dtt(3) = ssp * usp / 4.0
        Duu(3) = ssp * tsm / 4.0
        Dst(3) = -usp * (s - t + u - 1.0 + s) / 8.0 - tsm * usp / 8.0
        Dtu(3) = ssp * (-s + t - u + 1.0 + t) / 8.0 - ssp * usp / 8.0
        Dus(3) = tsm * (s - t + u - 1.0 + s) / 8.0 + tsm * usp / 8.0
        Dss(4) = 0.0
        Dtt(4) = -ssp * usp / 2.0
        Duu(4) = 0.0
        Dst(4) = -t * usp / 2.0
        Dtu(4) = -ssp * t / 2.0
        Dus(4) = t2 / 4.0
        Dss(5) = tsp * usp / 4.0
        Dtt(5) = ssp * usp / 4.0
        Duu(5) = ssp * tsp / 4.0
        Dst(5) = usp * (s + t + u - 1.0 + s) / 8.0 + tsp * usp / 8.0
        Dtu(5) = ssp * (s + t + u - 1.0 + t) / 8.0 + ssp * usp / 8.0
        Dus(5) = tsp * (s + t + u - 1.0 + s) / 8.0 + tsp * usp / 8.0
        Dss(6) = -tsp * usp / 2.0
        Dtt(6) = 0.0
        Duu(6) = 0.0
        Dst(6) = -usp * s / 2.0
        Dtu(6) = s2 / 4.0
        Dus(6) = -tsp * s / 2.0
        Dss(7) = tsp * usp / 4.0
        Dtt(7) = ssm * usp / 4.0
        Duu(7) = ssm * tsp / 4.0
        Dst(7) = usp * (s - t - u + 1.0 + s) / 8.0 - tsp * usp / 8.0
        Dtu(7) = ssm * (-s + t + u - 1.0 + t) / 8.0 + ssm * usp / 8.0
        Dus(7) = tsp * (s - t - u + 1.0 + s) / 8.0 - tsp * usp / 8.0
        Dss(8) = 0.0
        Dtt(8) = -ssm * usp / 2.0
        Duu(8) = 0.0
        Dst(8) = t * usp / 2.0
        Dtu(8) = -ssm * t / 2.0
        Dus(8) = -t2 / 4.0
        Dss(9) = 0.0
        Dtt(9) = 0.0
        Duu(9) = -ssm * tsm / 2.0
        Dst(9) = u2 / 4.0
        Dtu(9) = ssm * u / 2.0
        Dus(9) = tsm * u / 2.0
        Dss(10) = 0.0
        Dtt(10) = 0.0
        Duu(10) = -ssp * tsm / 2.0
        Dst(10) = -u2 / 4.0
        Dtu(10) = ssp * u / 2.0
        Dus(10) = -tsm * u / 2.0
        Dss(11) = 0.0
        Dtt(11) = 0.0
        Duu(11) = -ssp * tsp / 2.0
        Dst(11) = u2 / 4.0
        Dtu(11) = -ssp * u / 2.0
        Dus(11) = -tsp * u / 2.0
        Dss(12) = 0.0
        Dtt(12) = 0.0
        Duu(12) = -ssm * tsp / 2.0
        Dst(12) = -u2 / 4.0
        Dtu(12) = -ssm * u / 2.0
        Dus(12) = tsp * u / 2.0
        Dss(13) = tsm * usm / 4.0
        Dtt(13) = ssm * usm / 4.0
        Duu(13) = ssm * tsm / 4.0
        Dst(13) = -usm * (s + t + u + 1.0 + s) / 8.0 + tsm * usm / 8.0
        Dtu(13) = -ssm * (s + t + u + 1.0 + t) / 8.0 + ssm * usm / 8.0
        Dus(13) = -tsm * (s + t + u + 1.0 + s) / 8.0 + tsm * usm / 8.0
        Dss(14) = -tsm * usm / 2.0
        Dtt(14) = 0.0
        Duu(14) = 0.0
        Dst(14) = usm * s / 2.0
        Dtu(14) = s2 / 4.0
        Dus(14) = tsm * s / 2.0
        Dss(15) = tsm * usm / 4.0
        Dtt(15) = ssp * usm / 4.0
        Duu(15) = ssp * tsm / 4.0
        Dst(15) = -usm * (s - t - u - 1.0 + s) / 8.0 - tsm * usm / 8.0
        Dtu(15) = -ssp * (-s + t + u + 1.0 + t) / 8.0 + ssp * usm / 8.0
        Dus(15) = -tsm * (s - t - u - 1.0 + s) / 8.0 - tsm * usm / 8.0
        Dss(16) = 0.0
        Dtt(16) = -ssp * usm / 2.0
        Duu(16) = 0.0
        Dst(16) = -t * usm / 2.0
        Dtu(16) = ssp * t / 2.0
        Dus(16) = -t2 / 4.0
        Dss(17) = tsp * usm / 4.0
        Dtt(17) = ssp * usm / 4.0
        Duu(17) = ssp * tsp / 4.0
        Dst(17) = usm * (s + t - u - 1.0 + s) / 8.0 + tsp * usm / 8.0
        Dtu(17) = -ssp * (s + t - u - 1.0 + t) / 8.0 - ssp * usm / 8.0
        Dus(17) = -tsp * (s + t - u - 1.0 + s) / 8.0 - tsp * usm / 8.0
        Dss(18) = -tsp * usm / 2.0
        Dtt(18) = 0.0
        Duu(18) = 0.0
        Dst(18) = -usm * s / 2.0
        Dtu(18) = -s2 / 4.0
        Dus(18) = tsp * s / 2.0
        Dss(19) = tsp * usm / 4.0
        Dtt(19) = ssm * usm / 4.0
        Duu(19) = ssm * tsp / 4.0
        Dst(19) = usm * (s - t + u + 1.0 + s) / 8.0 - tsp * usm / 8.0
        Dtu(19) = -ssm * (-s + t - u - 1.0 + t) / 8.0 - ssm * usm / 8.0
        Dus(19) = -tsp * (s - t + u + 1.0 + s) / 8.0 + tsp * usm / 8.0
        Dss(20) = 0.0
        Dtt(20) = -ssm * usm / 2.0
        Duu(20) = 0.0
        Dst(20) = t * usm / 2.0
        Dtu(20) = ssm * t / 2.0
        Dus(20) = t2 / 4.0
    End Sub

    ''' <summary>
    ''' For element face kb from 1 to 6, returns in kind which natural coordinate is fixed and sets
    ''' that entry of gpos to +1 or -1. kbuf gets the face's eight node numbers in walking order.
    ''' </summary>
    Public Sub SurfaceCond(ByVal kb As Integer, ByRef kind As Integer, ByRef kbuf() As Integer, ByRef gpos() As Double)
        Dim i As Integer
        ' kind 1 fixes u, written to gpos(3); kind 2 fixes t, written to gpos(2); kind 3 fixes s,
        ' written to gpos(1). The other gpos entries are not touched. A kb outside 1 to 6 changes
        ' nothing.
        Select Case kb
            Case 1
                kind = 1
                gpos(3) = 1.0
                For i = 1 To 8
                    kbuf(i) = i
                Next
            Case 2
                kind = 1
                gpos(3) = -1.0
                kbuf(1) = 13
                kbuf(2) = 20
                kbuf(3) = 19
                kbuf(4) = 18
                kbuf(5) = 17
                kbuf(6) = 16
                kbuf(7) = 15
                kbuf(8) = 14
            Case 3
                ' Each list alternates corner and mid-side nodes around the face. Face 3 walks
                ' corner 1, mid 9, corner 13, and so on. Face 2 walks the u = -1 nodes in the
                ' reverse order of face 1.
                kind = 2
                gpos(2) = -1.0
                kbuf(1) = 1
                kbuf(2) = 9
                kbuf(3) = 13
                kbuf(4) = 14
                kbuf(5) = 15
                kbuf(6) = 10
                kbuf(7) = 3
                kbuf(8) = 2
            Case 4
                kind = 2
                gpos(2) = 1.0
                kbuf(1) = 5
                kbuf(2) = 11
                kbuf(3) = 17
                kbuf(4) = 18
                kbuf(5) = 19
                kbuf(6) = 12
                kbuf(7) = 7
                kbuf(8) = 6
            Case 5
                kind = 3
                gpos(1) = 1.0
                kbuf(1) = 3
                kbuf(2) = 10
                kbuf(3) = 15
                kbuf(4) = 16
                kbuf(5) = 17
                kbuf(6) = 11
                kbuf(7) = 5
                kbuf(8) = 4
            Case 6
                kind = 3
                gpos(1) = -1.0
                kbuf(1) = 7
                kbuf(2) = 12
                kbuf(3) = 19
                kbuf(4) = 20
                kbuf(5) = 13
                kbuf(6) = 9
                kbuf(7) = 1
                kbuf(8) = 8
        End Select
    End Sub

End Module
