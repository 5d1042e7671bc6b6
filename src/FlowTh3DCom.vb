' Holds the state shared across the flow and thermal code as public module fields, plus helper
' routines that read and rewrite that state directly. Arrays are used from index 1; slot 0 is left
' unused. The duplicate checks compact the ambient, nodal and surface boundary tables in place and
' then update Namb, NboundP or NboundS, so callers must re-read those counts and arrays
' afterwards. The axis routines scan the 20 node slots of each element flagged in KdrawElem to
' build bounding boxes, and AxisValueTreat sets every flag before calling AxisCheck. The other
' routines derive matrix band widths from node numbering, read a settings file, test points
' against a polygon and map model coordinates to view coordinates.
Partial Module FlowTh3DCom
    Public Const Pai As Single = 3.141593F

    Public ArrText As New ArrayList
    Public UFileA(6) As String
    Public Title, CalcRes As String
    Public Fm, Fy, Cr As String
    Public Timst As Date
    Public DirOpen As String

    ' Data input key variables
    Public KfileOK As Integer
    Public InitDataT, InitDataV As Integer
    Public KrearTreat, KnewUFileA As Integer
    Public KBodyForce As Integer, Kvisc As Integer()
    Public Ntime As Integer
    Public TimeMax, TimeNew, Dtime, DtimeInit, EpsCalc, PressStd As Single
    Public Mstat, KStage, InOut, Ktime As Integer
    ''' <summary>
    ''' Namb is the number of rows in KsurfAmb, Alpha and TempAmb; AmbDatDupCheck sets both Namb and
    ''' Nambb to the count left after removing duplicates.
    ''' </summary>
    Public Namb, Nambb, Kconv As Integer
    Public Tfp As Single()
    ''' <summary>
    ''' Columns 1 and 2 of each row together identify one surface, and rows with an equal pair count
    ''' as duplicates; Alpha and TempAmb hold that row's values at the same index.
    ''' </summary>
    Public KsurfAmb As Integer(,)
    Public Alpha, TempAmb As Single()
    Public Nflux, Nfluxb As Integer, KsurfFlux As Integer(,)
    Public VecMaxb, DistFactor As Single
    Public KcomSide, KindBoundS, Nqint, Nqintb As Integer

    Public Nrad, Nradb As Integer, KsurfRad As Integer(,), TempRad As Single()
    Public BoundSVal As Single(,), Qint As Single()
    Public Nmat, KdataChange As Integer, MatFlow, MatRF As Integer()
    Public Rou As Single(), Avisc As Single(,), Rmyu As Single()
    Public DvelMax As Single, Rlamda, RadRate As Single(), HFactor As Single

    Public Cfix, Cratio As Single
    Public MFlow, Kcolorfill, KindFlow, KindWall, KindPost As Integer
    Public NumTransF, NumTransP As Integer(), NumTransRP As Integer(,)
    Public TempInit As Single(), Vinit As Single(,)
    Public Kscreen As Integer, KEInside As Integer(,), KsurfPoint(8) As Integer
    Public KsurfTrest As Integer(,), NBtempS, NBtempSb, NBtempP, NBtempPb As Integer
    Public Tff, Tffx As Double(,), Pnorm As Single()

    Public Ndim, Npoint, Nelem, Ngaus, NDmatrix As Integer
    Public NboundP, NboundS, NboundPb, NboundSb As Integer
    Public NDisp, NKmax As Integer, KindMat As Integer()
    Public Kelemq As Integer(), KdispMat As Integer, NumMat As Integer()
    ''' <summary>
    ''' NNelem(element, 1 to 20) holds an element's node numbers, and every axis and band width
    ''' routine reads all 20 slots.
    ''' </summary>
    Public JfixP As Integer(,), JfixS As Integer(,), NNelem As Integer(,)
    Public VfixP As Single(,), VfixS As Single(,)
    Public TempFixP As Single(), TempFixS As Single(), TempiF As Single()
    Public NPrefer As Integer(), Ctherm As Single()
    ''' <summary>
    ''' Each row's two columns identify a surface for a surface boundary entry, with JfixS and VfixS
    ''' holding its per-direction flags and values at the same row.
    ''' </summary>
    Public KsurfRest As Integer(,)
    ''' <summary>
    ''' NrestP(n) is the node of nodal boundary entry n, and rows n of JfixP and VfixP hold its
    ''' flags and values for directions 1 to Ndim.
    ''' </summary>
    Public NrestP As Integer(), NTrestP As Integer()
    Public Xdata As Single(), Ydata As Single(), Zdata As Single()

    ' Screen image
    Public Xscreen As Single(), Yscreen As Single()
    Public Xview As Single(), Yview As Single(), Zview As Single()
    ''' <summary>
    ''' A positive KdrawElem entry includes that element in AxisCheck, AxisCheck2 and AxisCheckM.
    ''' </summary>
    Public KdrawElem, KdrawElemOld, KEorder, KSorder, KinnerLine, KAppPoint As Integer()
    Public KSelem, KAppSide As Integer(,)
    Public NSdraw, KE1, KE2, KDrawDatMod, KcontourPoint, Kvalue As Integer
    Public KdispENum, KdispPNum, KdispSNum, KdispFlow, KnumDisp, KnumSb, KnumSize As Integer
    Public KmouseDchange, KmouseDset, KmouseElem, KmousePoint, KmouseSurf As Integer
    Public Xmouse(2), Ymouse(2) As Single
    Public EyeAngle, Eyeh, XYscale, XRotate, YRotate, ZRotate As Single
    Public Xlower, Xupper, Ylower, Yupper As Single
    Public XaxisMin, XaxisMax, YaxisMin, YaxisMax, VdispMin, VdispMax As Single
    ''' <summary>
    ''' Indices 1 to 3 of AxisMin and AxisMax hold the X, Y and Z bounds found by AxisCheck.
    ''' </summary>
    Public AxisMin(3), AxisMax(3), CenterPos(3), Accel(3) As Single

    ' Model limit values
    Public Rlenmodel, Rlenmax As Single
    Public Xmodel As Single(), Ymodel As Single(), Zmodel As Single()

    ' table variables
    Public NelemF As Integer(), NpointF As Integer()
    Public Ds(20) As Double, Dt(20) As Double, Du(20) As Double
    Public Dss(20) As Double, Dtt(20) As Double, Duu(20) As Double
    Public Dst(20) As Double, Dtu(20) As Double, Dus(20) As Double
    Public Dx(20) As Double, Dy(20) As Double, Dz(20) As Double
    Public PosGaus(3) As Single, WeightG(3) As Single
    Public TG(27) As Double, UG(27) As Double, VG(27) As Double, WG(27) As Double
    Public XG(27) As Double, YG(27) As Double, ZG(27) As Double
    Public RinvJ(3, 3) As Double, RinvJT(3, 3) As Double
    Public Shape(20) As Double, TE(20) As Double
    Public UE(20) As Double, VE(20) As Double, WE(20) As Double
    Public UEb(20) As Double, VEb(20) As Double, WEb(20) As Double
    Public PDVel(,) As Double, PDVelX(,) As Double, PDVelXX(,) As Double
    Public RJmat(3, 3) As Double, XE(20) As Single, YE(20) As Single
    Public ZE(20) As Single, VolE() As Single
    Public Xdraw(8) As Single, Ydraw(8) As Single

    Public VE3DCut(2) As Single, KE3DCut(2) As Integer
    Public Tr(20, 27) As Single, TransMat(4, 4) As Single

    Public Koption(3) As Integer

    Sub AmbDatDupCheck(ByRef nd As Integer)
        ' ambient convection boundary cheack         30.06.00
        Dim n, m, nb, k As Integer

        ' ib(m) = -1 marks row m for removal; rows still 0 survive and are the only ones used as
        ' comparison bases.
        Dim ib(Namb + 1) As Integer
        nd = 0
        For n = 1 To Namb - 1
            If (ib(n) = 0) Then
                For m = n + 1 To Namb
                    ' A match copies the later row's values into the earlier row. With three equal
                    ' rows, the last one's values win because the inner loop keeps running.
                    If (KsurfAmb(n, 1) = KsurfAmb(m, 1) AndAlso KsurfAmb(n, 2) = KsurfAmb(m, 2)) Then
                        nd += 1
                        ib(m) = -1
                        Alpha(n) = Alpha(m)
                        TempAmb(n) = TempAmb(m)
                    End If
                Next m
            End If
        Next n

        If (nd > 0) Then
            ' ReDim without Preserve clears the arrays, so the rows are saved here first and
            ' copied back afterwards.
            Dim ksurfamb0(Namb, 2) As Integer
            Dim alpha0(Namb), tempamb0(Namb) As Single
            For n = 1 To Namb
                For k = 1 To 2
                    ksurfamb0(n, k) = KsurfAmb(n, k)
                Next k
                alpha0(n) = Alpha(n)
                tempamb0(n) = TempAmb(n)
            Next n
            ' For example, Namb = 3 with rows 1 and 3 equal gives nd = 1 and new size 2, keeping
            ' rows 1 and 2. nb is then reused as the write position.
            nb = Namb - nd
            ReDim KsurfAmb(nb, 2), Alpha(nb), TempAmb(nb)
            nb = 0
            For n = 1 To Namb
                If (ib(n) = 0) Then
                    nb += 1
                    For k = 1 To 2
                        KsurfAmb(nb, k) = ksurfamb0(n, k)
                    Next k
                    Alpha(nb) = alpha0(n)
                    TempAmb(nb) = tempamb0(n)
                End If
            Next n
            Namb = nb
            Nambb = nb
        End If
    End Sub

    ''' <summary>
    ''' Returns twice the signed area of the triangle (x1,y1),(x2,y2),(xb,yb), which is positive
    ''' when the point lies left of the edge from point 1 to point 2. For example, edge (0,1) to
    ''' (0,0) with point (0.5,0.5) gives 0.5.
    ''' </summary>
    Sub AreaCalc(ByRef area As Single, x1 As Single, y1 As Single, x2 As Single, y2 As Single, xb As Single, yb As Single)

        area = x1 * y2 - y1 * x2 + x2 * yb - y2 * xb + xb * y1 - yb * x1

    End Sub

    ''' <summary>
    ''' Sets kh = 1 when any of the first nmax points in xbuf/ybuf lies left of every edge of the
    ''' polygon xbuf2/ybuf2 by at least epsA, which means strictly inside a counterclockwise
    ''' polygon. Otherwise kh stays 0.
    ''' </summary>
    Sub AreaCheck(ByRef kh As Integer, nmax As Integer, epsA As Single, ByRef xbuf() As Single, ByRef xbuf2() As Single, ByRef ybuf() As Single, ByRef ybuf2() As Single)

        kh = 0
        For i = 1 To nmax
            Dim k1 As Integer
            Dim area As Single
            Dim x1, x2 As Single
            Dim y1, y2 As Single
            Dim xb, yb As Single
            xb = xbuf(i) : yb = ybuf(i)
            ' The first edge runs from vertex nmax to vertex 1, and later edges join consecutive
            ' vertices up to nmax.
            x1 = xbuf2(nmax) : y1 = ybuf2(nmax)
            k1 = 0
            For j = 1 To nmax
                x2 = xbuf2(j) : y2 = ybuf2(j)
                AreaCalc(area, x1, y1, x2, y2, xb, yb)
                ' An area below epsA on any edge rules the point out. For the unit square with
                ' vertices listed counterclockwise and point (0.5,0.5), every edge gives 0.5, so
                ' kh = 1 whenever epsA is under 0.5.
                If (area < epsA) Then
                    k1 = 1
                    Exit For
                End If
                x1 = x2 : y1 = y2
            Next j

            If (k1 = 0) Then
                kh = 1
                Exit For
            End If

        Next i

    End Sub

    ''' <summary>
    ''' Finds the Xdata/Ydata/Zdata bounding box of the drawn elements k1 to k2 and returns its
    ''' largest side in lenMax. If no element in the range is drawn, AxisMin and AxisMax keep their
    ''' earlier values.
    ''' </summary>
    Sub AxisCheck(k1 As Integer, k2 As Integer, ByRef lenMax As Single)

        ' cheerk axis mix-max values                21.12.97

        Const Ing As Integer = 20

        Dim initD, nk, nk0 As Integer
        Dim dd As Single

        initD = 0
        For nk = k1 To k2
            If (KdrawElem(nk) > 0) Then
                For nk0 = 1 To Ing
                    Dim n As Integer = NNelem(nk, nk0)
                    ' The first node met seeds both the minimum and the maximum. After that, a
                    ' value below the minimum cannot also exceed the maximum, so ElseIf is enough.
                    If (initD = 0) Then
                        initD = 1
                        AxisMin(1) = Xdata(n) : AxisMin(2) = Ydata(n) : AxisMin(3) = Zdata(n)
                        For i = 1 To 3
                            AxisMax(i) = AxisMin(i)
                        Next
                    Else
                        For i = 1 To 3
                            Select Case i
                                Case 1 : dd = Xdata(n)
                                Case 2 : dd = Ydata(n)
                                Case 3 : dd = Zdata(n)
                            End Select
                            If (dd < AxisMin(i)) Then
                                AxisMin(i) = dd
                            ElseIf (dd > AxisMax(i)) Then
                                AxisMax(i) = dd
                            End If
                        Next i
                    End If
                Next nk0
            End If
        Next nk

        ' lenMax is the widest of the three extents. For example, extents 4, 10 and 2 give 10.
        lenMax = AxisMax(1) - AxisMin(1)
        For i = 2 To 3
            dd = AxisMax(i) - AxisMin(i)
            If (dd > lenMax) Then lenMax = dd
        Next i
    End Sub

    ''' <summary>
    ''' Builds the same kind of box from the Xscreen/Yscreen positions. The outputs are untouched
    ''' when no element in range is drawn.
    ''' </summary>
    Sub AxisCheck2(k1 As Integer, k2 As Integer, ByRef xmin As Single, ByRef xmax As Single, ByRef ymin As Single, ByRef ymax As Single)

        ' Screen coordinates size check
        Const Ing As Integer = 20

        Dim initD As Integer = 0
        For nk = k1 To k2
            If (KdrawElem(nk) > 0) Then
                For nk0 = 1 To Ing
                    Dim n As Integer = NNelem(nk, nk0)
                    If (initD = 0) Then
                        initD = 1
                        xmin = Xscreen(n) : xmax = xmin
                        ymin = Yscreen(n) : ymax = ymin
                    Else
                        If (Xscreen(n) < xmin) Then
                            xmin = Xscreen(n)
                        ElseIf (Xscreen(n) > xmax) Then
                            xmax = Xscreen(n)
                        End If
                        If (Yscreen(n) < ymin) Then
                            ymin = Yscreen(n)
                        ElseIf (Yscreen(n) > ymax) Then
                            ymax = Yscreen(n)
                        End If
                    End If
                Next nk0
            End If
        Next nk
    End Sub

    ''' <summary>
    ''' Same scan as AxisCheck but over Xmodel/Ymodel/Zmodel, writing into the caller's arrays at
    ''' indices 1 to 3 instead of AxisMin/AxisMax.
    ''' </summary>
    Sub AxisCheckM(k1 As Integer, k2 As Integer, ByRef lenMax As Single, ByRef axmax() As Single, ByRef axmin() As Single)

        ' check axis mix-max values                21.12.97

        Const Iin As Integer = 20

        Dim initD, nk, nk0 As Integer
        Dim dd As Single

        initD = 0
        For nk = k1 To k2
            If (KdrawElem(nk) > 0) Then
                For nk0 = 1 To Iin
                    Dim n As Integer = NNelem(nk, nk0)
                    If (initD = 0) Then
                        initD = 1
                        axmin(1) = Xmodel(n) : axmin(2) = Ymodel(n) : axmin(3) = Zmodel(n)
                        For i = 1 To 3
                            axmax(i) = axmin(i)
                        Next
                    Else
                        For i = 1 To 3
                            Select Case i
                                Case 1 : dd = Xmodel(n)
                                Case 2 : dd = Ymodel(n)
                                Case 3 : dd = Zmodel(n)
                            End Select
                            If (dd < axmin(i)) Then
                                axmin(i) = dd
                            ElseIf (dd > axmax(i)) Then
                                axmax(i) = dd
                            End If
                        Next i
                    End If

                Next nk0
            End If
        Next nk

        lenMax = axmax(1) - axmin(1)
        For i = 2 To 3
            dd = axmax(i) - axmin(i)
            If (dd > lenMax) Then lenMax = dd
        Next i
    End Sub

    ''' <summary>
    ''' Stores the minimum in index 1 and the maximum in index 2 of xrange and yrange over points 1
    ''' to np. When np is below 1, both ranges keep their earlier values.
    ''' </summary>
    Sub AxisCheckSet(np As Integer, ByRef xrange As Single(), ByRef yrange As Single(),
    ByRef xdb As Single(), ByRef ydb As Single())
        Dim m As Integer

        For m = 1 To np
            If (m = 1) Then
                xrange(1) = xdb(m)
                xrange(2) = xdb(m)
                yrange(1) = ydb(m)
                yrange(2) = ydb(m)
            Else
                If (xdb(m) < xrange(1)) Then
                    xrange(1) = xdb(m)
                ElseIf (xdb(m) > xrange(2)) Then
                    xrange(2) = xdb(m)
                End If
                If (ydb(m) < yrange(1)) Then
                    yrange(1) = ydb(m)
                ElseIf (ydb(m) > yrange(2)) Then
                    yrange(2) = ydb(m)
                End If
            End If
        Next m

    End Sub

    ''' <summary>
    ''' Copies every node's Xdata/Ydata/Zdata into the buffers, which must hold Npoint entries, and
    ''' passes each nonzero copy to RoundTreat with a digit count m3 and a mode ipx derived from the
    ''' model size.
    ''' </summary>
    Sub AxisValueTreat(ByRef xbuf() As Single, ByRef ybuf As Single(), ByRef zbuf() As Single)

        ' Overwrites any earlier draw selection so that AxisCheck measures the whole model.
        ReDim KdrawElem(Nelem)

        Dim n As Integer, dd, rlen As Single
        For n = 1 To Nelem
            KdrawElem(n) = 1
        Next n

        AxisCheck(1, Nelem, rlen)
        ' dd is 0.00002 of the largest model extent; the loops below count how many decimal shifts
        ' bring it to one digit.
        dd = rlen * 0.00002

        Dim nn As Integer, m3, ipx As Integer
        nn = Int(dd)
        m3 = 0
        ' Example: rlen = 1000 gives dd = 0.02, so ipx = 1, and two multiplications reach 2, so m3
        ' = 2. Example: rlen = 1e6 gives dd = 20, so ipx = 0, and one division reaches 2, so m3 =
        ' 1.
        If nn > 0 Then
            ipx = 0
            Do While (CInt(dd) >= 10)
                m3 += 1
                dd = dd * 0.1
            Loop
        Else
            ipx = 1
            ' CInt rounds to the nearest integer, with ties going to even, so dd = 0.5 still
            ' counts as 0 and gets multiplied again.
            Do While (CInt(dd) <= 0)
                m3 += 1
                dd = dd * 10
            Loop
        End If

        For n = 1 To Npoint
            xbuf(n) = Xdata(n)
            ybuf(n) = Ydata(n)
            zbuf(n) = Zdata(n)
        Next n

        For n = 1 To Npoint
            ' Zero coordinates skip RoundTreat and keep their copied value.
            If Xdata(n) <> 0 Then RoundTreat(ipx, m3, xbuf(n))
            If Ydata(n) <> 0 Then RoundTreat(ipx, m3, ybuf(n))
            If Zdata(n) <> 0 Then RoundTreat(ipx, m3, zbuf(n))
        Next n

    End Sub

    ''' <summary>
    ''' Takes the largest difference of kcbuf numbers between any two nodes of one element and
    ''' returns Ndim*(difference+1). For example, a spread of 12 with Ndim = 3 gives 39.
    ''' </summary>
    Sub BandWidth2(ByRef mb As Integer, kcbuf() As Integer)
        ' ----------------------------------
        ' check band width
        ' -----------------------------------
        Dim i, n, j, m, nk, kk As Integer
        Dim ing As Integer = 20
        kk = 0

        For i = 1 To Nelem
            For j = 1 To ing - 1
                n = NNelem(i, j)
                For m = j + 1 To ing
                    nk = NNelem(i, m)
                    kk = Math.Max(kk, Math.Abs(kcbuf(n) - kcbuf(nk)))
                Next m
            Next j
        Next i
        mb = Ndim * (kk + 1)

    End Sub

    ''' <summary>
    ''' Same band width rule as BandWidth2, but it uses the NumTransP numbering and skips elements
    ''' whose material differs from MatFlow(kfb).
    ''' </summary>
    Sub BandWidthF(kfb As Integer, ByRef mb As Integer)
        ' check band width  for flow analysis     07.01.01
        Dim i, n, j, m, nk, kk As Integer
        Dim ing As Integer = 20
        kk = 0

        For i = 1 To Nelem
            If (NumMat(i) = MatFlow(kfb)) Then
                For j = 1 To ing - 1
                    n = NNelem(i, j)
                    For m = j + 1 To ing
                        nk = NNelem(i, m)
                        kk = Math.Max(kk, Math.Abs(NumTransP(n) - NumTransP(nk)))
                    Next m
                Next j
            End If
        Next i
        mb = Ndim * (kk + 1)

    End Sub

    ''' <summary>
    ''' Uses the raw node numbers with one unknown per node, so there is no Ndim factor. For
    ''' example, nodes ranging from 5 to 17 give mb = 13.
    ''' </summary>
    Sub BandWidthT(ByRef mb As Integer)
        ' check band width for thermal anal         07.03.01
        Const Ing As Integer = 20
        Dim i, n, m, j, nk, k1 As Integer
        k1 = 0

        For i = 1 To Nelem
            For n = 1 To Ing - 1
                j = NNelem(i, n)
                For m = n + 1 To 20
                    nk = NNelem(i, m)
                    k1 = Math.Max(k1, Math.Abs(j - nk))
                Next m
            Next n
        Next i
        mb = k1 + 1

    End Sub

    ''' <summary>
    ''' Merges nodal boundary entries that name the same node and removes the later copies,
    ''' following the compaction scheme of AmbDatDupCheck.
    ''' </summary>
    Sub BDatDupCheck(ByRef nd As Integer)
        ' boundary nodal cheack         16.01.97
        Dim n, m, nb, k, n0 As Integer
        Dim ib(NboundP + 1) As Integer

        nd = 0
        For n = 1 To NboundP - 1
            If (ib(n) = 0) Then
                For m = n + 1 To NboundP
                    If (NrestP(n) = NrestP(m)) Then
                        nd += 1
                        ib(m) = -1
                        ' Only directions whose later flag is nonzero replace the earlier entry. A
                        ' zero flag in the later entry leaves the earlier flag and value in place.
                        For k = 1 To Ndim
                            If (JfixP(m, k) <> 0) Then
                                JfixP(n, k) = JfixP(m, k)
                                VfixP(n, k) = VfixP(m, k)
                            End If
                        Next
                    End If
                Next m
            End If
        Next n

        If (nd > 0) Then
            ' Snapshot taken before ReDim clears NrestP, JfixP and VfixP.
            Dim nrestp0(NboundP), jfixp0(NboundP, Ndim) As Integer
            Dim vfixp0(NboundP, Ndim) As Single
            For n = 1 To NboundP
                nrestp0(n) = NrestP(n)
                For n0 = 1 To Ndim
                    jfixp0(n, n0) = JfixP(n, n0)
                    vfixp0(n, n0) = VfixP(n, n0)
                Next
            Next n
            nb = NboundP - nd
            ReDim NrestP(nb), JfixP(nb, Ndim), VfixP(nb, Ndim)
            nb = 0
            For n = 1 To NboundP
                If (ib(n) = 0) Then
                    nb += 1
                    NrestP(nb) = nrestp0(n)
                    For n0 = 1 To Ndim
                        JfixP(nb, n0) = jfixp0(n, n0)
                        VfixP(nb, n0) = vfixp0(n, n0)
                    Next
                End If
            Next n
            NboundP = nb
            NboundPb = nb
        End If
    End Sub

    ''' <summary>
    ''' Merges surface boundary entries whose KsurfRest pairs match, with nonzero JfixS directions
    ''' of later rows overriding earlier ones, then compacts and updates NboundS and NboundSb.
    ''' </summary>
    Sub BSDatDupCheck(ByRef nd As Integer)
        ' boundary side cheack         16.01.97
        Dim n, m, nb, k, n0 As Integer

        Dim ib(NboundS + 1) As Integer
        nd = 0
        For n = 1 To NboundS - 1
            If (ib(n) = 0) Then
                For m = n + 1 To NboundS
                    If (KsurfRest(n, 1) = KsurfRest(m, 1) AndAlso KsurfRest(n, 2) = KsurfRest(m, 2)) Then
                        nd += 1
                        ib(m) = -1
                        For k = 1 To Ndim
                            If (JfixS(m, k) <> 0) Then
                                JfixS(n, k) = JfixS(m, k)
                                VfixS(n, k) = VfixS(m, k)
                            End If
                        Next
                    End If
                Next m
            End If
        Next n

        If (nd > 0) Then
            Dim ksurfrest0(NboundS, 2) As Integer
            Dim jfixs0(NboundS, Ndim) As Integer
            Dim vfixs0(NboundS, Ndim) As Single
            For n = 1 To NboundS
                ksurfrest0(n, 1) = KsurfRest(n, 1)
                ksurfrest0(n, 2) = KsurfRest(n, 2)
                For n0 = 1 To Ndim
                    jfixs0(n, n0) = JfixS(n, n0)
                    vfixs0(n, n0) = VfixS(n, n0)
                Next
            Next n
            nb = NboundS - nd
            ReDim KsurfRest(nb, 2), JfixS(nb, Ndim), VfixS(nb, Ndim)
            nb = 0
            For n = 1 To NboundS
                If (ib(n) = 0) Then
                    nb += 1
                    KsurfRest(nb, 1) = ksurfrest0(n, 1)
                    KsurfRest(nb, 2) = ksurfrest0(n, 2)
                    For n0 = 1 To Ndim
                        JfixS(nb, n0) = jfixs0(n, n0)
                        VfixS(nb, n0) = vfixs0(n, n0)
                    Next
                End If
            Next n
            NboundS = nb
            NboundSb = nb
        End If

    End Sub

    ''' <summary>
    ''' Reads the line after three header lines. When its first comma field equals the fixed label,
    ''' Mstat is taken from the second field. When the label differs, Mstat is forced to 0 and
    ''' TimeMax and Ntime stay as they were.
    ''' </summary>
    Sub CfileIn1U(fxx As String)
        ' calcdefault file read

        Using sr As New System.IO.StreamReader(fxx)
        Dim cna As String
        For i = 1 To 3
            cna = sr.ReadLine()
        Next i
        Dim sa() As String = sr.ReadLine.Split(","c)

        If sa(0) = "解析種類（0:定常、1:非定常）" Then
            ' The string fields are converted implicitly, so a non-numeric field raises a
            ' conversion error here.
            Mstat = sa(1)
            If Mstat > 0 Then
                sa = sr.ReadLine.Split(","c)
                ' Only when Mstat > 0 is the next line read: field 1 gives TimeMax and field 3
                ' gives Ntime.
                TimeMax = sa(1)
                Ntime = sa(3)
            End If
        Else
            Mstat = 0
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Puts model Z into view Y and model Y into view Z, shifting depth by rlenb. Xview, Yview and
    ''' Zview must already hold Npoint entries.
    ''' </summary>
    Sub CoordiChange(rlenb As Single)
        ' coordinate change  
        For n = 1 To Npoint
            Xview(n) = Xmodel(n)
            Yview(n) = Zmodel(n)
            Zview(n) = Ymodel(n) + rlenb
        Next n
    End Sub

End Module
