' Builds and post-processes the finite-element systems of a coupled flow and heat solver whose
' elements have 20 nodes and whose faces have 8. Initialisation routines fill fixed-value flags
' and starting fields for velocity, pressure and temperature in shared arrays such as JfixF,
' VfixF, Tff, Tft, Told and Toldx, which later solves read. Face routines integrate heat flux and
' convection into the right-hand side Tf and the banded matrix Tk, either for all rows or only for
' the row range of one matrix partition. MemorySet must run before any assembly, since it sizes Tk
' and sets NDmatrix and NxF, which the calc routines use to choose the whole-matrix or partitioned
' solver. The calc routines then copy Tf into the stored solution, clamp pressures and damp
' iterations whose change grows.
Partial Public Class FlowTh3DCal4
	Inherits Form

	'-------------------------------------------------------------------------------------------------
	' 表面流入境界の熱流束の設定
	'-------------------------------------------------------------------------------------------------
	Private Sub HeatFluxSetD(ni1 As Integer, ni2 As Integer)
		Dim Id2 As Integer
		Dim NumE As Integer
		Dim ksurf As Integer
		Dim Ks(8) As Integer
		Dim Ns(3) As Double
		Dim ix As Integer
		Dim iy As Integer
		Dim i As Integer
		Dim ixx As Integer
		Dim iyy As Integer
		Dim id1 As Integer
		Dim Ngpoint As Integer
		Dim ns1 As Integer
		Dim n As Integer
		Dim nn As Integer
		Dim ib As Integer
		Dim ii As Integer
		Dim coef As Double
		Dim gg, heatflux, hx As Double
		Const nb As Integer = 20
		Const NsurfE As Integer = 8
		' Each flux entry names an element and one of its faces. The flux is integrated over that
		' face with Ngaus by Ngaus Gauss points and subtracted from Tf, but only at global nodes
		' inside ni1..ni2, the row range of the partition being assembled.
		For ns1 = 1 To Nflux
			NumE = KsurfFlux(ns1, 1)
			ksurf = KsurfFlux(ns1, 2)
			' SurfaceCond returns the face orientation in Id2 and the face's 8 local node numbers
			' in Ks. Ns is then filled point by point below.
			SurfaceCond(ksurf, Id2, Ks, Ns)
			' All 20 node coordinates of the element are staged in the shared XE, YE and ZE arrays
			' before the Jacobian is evaluated.
			For n = 1 To nb
				nn = NNelem(NumE, n)
				XE(n) = Xdata(nn)
				YE(n) = Ydata(nn)
				ZE(n) = Zdata(nn)
			Next
			heatflux = Pnorm(ns1)
			' ix and iy are the two natural coordinates that vary across the face, and id1 is the
			' one held fixed. For example, Id2 = 2 spans coordinates 1 and 3 and takes the scale
			' factor from column 2 of RinvJ.
			Select Case Id2
				Case 1
					ix = 1
					iy = 2
					id1 = 3
				Case 2
					ix = 1
					iy = 3
					id1 = 2
				Case 3
					ix = 2
					iy = 3
					id1 = 1
			End Select
			' Ngpoint numbers the points row by row from 1 to Ngaus squared and is passed to
			' JacobElem2.
			Ngpoint = 0
			For ixx = 1 To Ngaus
				Ns(ix) = PosGaus(ixx)
				For iyy = 1 To Ngaus
					Ns(iy) = PosGaus(iyy)
					Ngpoint = Ngpoint + 1
					ShapeFunc(1, Ns(1), Ns(2), Ns(3))
					JacobElem2(NumE, Ngpoint, hx, Ks)
					' coef is the Euclidean length of column id1 of RinvJ times both Gauss
					' weights, giving the area factor of this point. A column (0.5, 0, 0) with
					' weights 1 and 1 gives 0.5.
					coef = 0.0#
					For i = 1 To 3
						gg = RinvJ(i, id1)
						coef = coef + gg * gg
					Next
					coef = Math.Sqrt(coef) * WeightG(ixx) * WeightG(iyy)
					For ib = 1 To NsurfE
						ii = Ks(ib)
						n = NNelem(NumE, ii)
						' Nodes outside ni1..ni2 are skipped, so a call for one partition adds
						' only to that partition's rows.
						If ni1 <= n And n <= ni2 Then
							Tf(n) -= heatflux * Shape(ii) * coef
						End If
					Next
				Next
			Next
		Next
	End Sub
	Private Sub HeatTrans(mh As Integer)
		Dim i As Integer
		Dim j As Integer
		Dim NumE As Integer
		Dim ksurf As Integer
		Dim Ks(8) As Integer
		Dim Ns(3) As Double
		Dim ix As Integer
		Dim iy As Integer
		Dim in1 As Integer
		Dim in2 As Integer
		Dim id1 As Integer
		Dim id2 As Integer
		Dim md As Integer
		Dim Ngpoint As Integer
		Dim ns1 As Integer
		Dim n As Integer
		Dim nn As Integer
		Dim ib As Integer
		Dim ii As Integer
		Dim n1 As Integer
		Dim im As Integer
		Dim jj As Integer
		Dim n2 As Integer
		Dim alp As Double
		Dim alp2 As Double
		Dim beta As Double
		Dim aa As Double
		Dim bb As Double
		Dim htrans As Double
		Dim hb As Double
		Dim hx As Double
		Const nb As Integer = 20
		Const NsurfE As Integer = 8
		' Convection on ambient faces adds alp*hb*N_i*area to Tf and alp*N_i*N_j*area to Tk for
		' every face node, using the same face integration as HeatFluxSetD. No row range is
		' applied here.
		For ns1 = 1 To Namb
			NumE = KsurfAmb(ns1, 1)
			ksurf = KsurfAmb(ns1, 2)
			SurfaceCond(ksurf, id2, Ks, Ns)
			For n = 1 To nb
				nn = NNelem(NumE, n)
				XE(n) = Xdata(nn)
				YE(n) = Ydata(nn)
				ZE(n) = Zdata(nn)
			Next
			' alp and hb are the coefficient and ambient temperature of this face entry.
			alp = Alpha(ns1)
			hb = TempAmb(ns1)
			Select Case id2
				Case 1
					ix = 1
					iy = 2
					id1 = 3
				Case 2
					ix = 1
					iy = 3
					id1 = 2
				Case 3
					ix = 2
					iy = 3
					id1 = 1
			End Select
			Ngpoint = 0
			For in1 = 1 To Ngaus
				Ns(ix) = PosGaus(in1)
				For in2 = 1 To Ngaus
					Ns(iy) = PosGaus(in2)
					Ngpoint = Ngpoint + 1
					ShapeFunc(1, Ns(1), Ns(2), Ns(3))
					JacobElem2(NumE, Ngpoint, htrans, Ks)
					bb = 0.0#
					For i = 1 To 3
						aa = RinvJ(i, id1)
						bb = bb + aa * aa
					Next
					bb = Math.Sqrt(bb) * WeightG(in1) * WeightG(in2)
					' alp2 is the coefficient times the area factor. beta multiplies it by the
					' ambient temperature for the load term.
					alp2 = alp * bb
					beta = alp2 * hb
					For ib = 1 To NsurfE
						ii = Ks(ib)
						n = NNelem(NumE, ii)
						Tf(n) += beta * Shape(ii)
					Next

					For ib = 1 To NsurfE
						ii = Ks(ib)
						n1 = NNelem(NumE, ii)
						For im = 1 To NsurfE
							jj = Ks(im)
							n2 = NNelem(NumE, jj)
							hx = alp2 * Shape(ii) * Shape(jj)
							' Tk is stored as a band with column md = n2 - n1 + mh, so the
							' diagonal sits in column mh. With mh = 50, n1 = 10 and n2 = 12, the
							' term lands in Tk(10, 52).
							md = n2 + mh - n1
							Tk(n1, md) += hx
						Next
					Next
				Next
			Next
		Next
	End Sub

	'-------------------------------------------------------------------------------------------------
	' 対流熱伝達とその逆ベクトルの設定
	'-------------------------------------------------------------------------------------------------
	Private Sub HeatTransD(mh As Integer, nbase As Integer, ni1 As Integer, ni2 As Integer)
		Dim i As Integer
		Dim j As Integer
		Dim NumE As Integer
		Dim ksurf As Integer
		Dim Ks(8) As Integer
		Dim Ns(3) As Double
		Dim ix As Integer
		Dim iy As Integer
		Dim in1 As Integer
		Dim in2 As Integer
		Dim id1 As Integer
		Dim id2 As Integer
		Dim md As Integer
		Dim Ngpoint As Integer
		Dim ns1 As Integer
		Dim n As Integer
		Dim nn As Integer
		Dim ib As Integer
		Dim ii As Integer
		Dim n1 As Integer
		Dim I1 As Integer
		Dim im As Integer
		Dim jj As Integer
		Dim n2 As Integer
		Dim htrans As Double
		Dim alp, alp2, beta, aa, bb, hx, hb As Double
		Const nb As Integer = 20
		Const NsurfE As Integer = 8
		' Same face integration as HeatTrans, but load and matrix terms are kept only for rows
		' ni1..ni2 of one partition.
		For ns1 = 1 To Namb
			NumE = KsurfAmb(ns1, 1)
			ksurf = KsurfAmb(ns1, 2)
			SurfaceCond(ksurf, id2, Ks, Ns)
			For n = 1 To nb
				nn = NNelem(NumE, n)
				XE(n) = Xdata(nn)
				YE(n) = Ydata(nn)
				ZE(n) = Zdata(nn)
			Next
			alp = Alpha(ns1)
			hb = TempAmb(ns1)
			Select Case id2
				Case 1
					ix = 1
					iy = 2
					id1 = 3
				Case 2
					ix = 1
					iy = 3
					id1 = 2
				Case 3
					ix = 2
					iy = 3
					id1 = 1
			End Select
			Ngpoint = 0
			For in1 = 1 To Ngaus
				Ns(ix) = PosGaus(in1)
				For in2 = 1 To Ngaus
					Ns(iy) = PosGaus(in2)
					Ngpoint = Ngpoint + 1
					ShapeFunc(1, Ns(1), Ns(2), Ns(3))
					JacobElem2(NumE, Ngpoint, htrans, Ks)
					bb = 0.0#
					For i = 1 To 3
						aa = RinvJ(i, id1)
						bb = bb + aa * aa
					Next
					bb = Math.Sqrt(bb) * WeightG(in1) * WeightG(in2)
					alp2 = alp * bb
					beta = alp2 * hb
					For ib = 1 To NsurfE
						ii = Ks(ib)
						n = NNelem(NumE, ii)
						If ni1 <= n And n <= ni2 Then
							Tf(n) += beta * Shape(ii)
						End If
					Next

					For ib = 1 To NsurfE
						ii = Ks(ib)
						n1 = NNelem(NumE, ii)
						If ni1 <= n1 And n1 <= ni2 Then
							' Rows are made partition-local: with nbase = 1000, node 1005 goes to
							' row 5 of Tk. The band column md still uses global node numbers, so
							' only the row shifts.
							I1 = n1 - nbase
							For im = 1 To NsurfE
								jj = Ks(im)
								n2 = NNelem(NumE, jj)
								hx = alp2 * Shape(ii) * Shape(jj)
								md = n2 + mh - n1
								Tk(I1, md) += hx
							Next
						End If
					Next
				Next
			Next
		Next
	End Sub

	'-------------------------------------------------------------------------------------------------
	' 初期設定
	'-------------------------------------------------------------------------------------------------
	Private Sub InitDataSet()
		Dim ni As Integer
		Dim nf As Integer
		Dim nfx As Integer
		Dim nn As Integer
		Dim nanb As Integer
		Dim ig As Integer
		Dim np As Integer
		Dim Kds(8) As Integer
		Dim nbase As Integer
		Dim TempX As Single
		Dim j As Integer
		Dim n As Integer
		Dim i As Integer
		Dim ns1 As Integer
		Dim NumE As Integer
		Dim KSs As Integer
		Dim im As Integer
		Const nb As Integer = 20
		Const NsurfE As Integer = 8
		' Start velocities are copied only for points that belong to a flow region (NumTransF >
		' 0). NumTransP gives the point's local number in that region, and its four values begin
		' at Ndim*(nn-1)+1 in Tffx.
		If InitDataV > 0 Then
			For ni = 1 To Npoint
				nf = NumTransF(ni)
				If nf > 0 Then
					nn = NumTransP(ni)
					nanb = Ndim * (nn - 1)
					For j = 1 To 4
						np = nanb + j
						Tffx(nf, np) = Vinit(ni, j)
					Next
				End If
			Next
		End If
		' Fixed values are applied after the start values, so a prescribed component overrides the
		' initial field.
		For ni = 1 To Npoint
			nf = NumTransF(ni)
			If nf > 0 Then
				nn = NumTransP(ni)
				nanb = Ndim * (nn - 1)
				For j = 1 To 4
					If JfixF(ni, j) > 0 Then
						np = nanb + j
						Tffx(nf, np) = VfixF(ni, j)
					End If
				Next
			End If
		Next
		' Tff and Vold both start from the same field of Ndim*NpointF values per region.
		For nf = 1 To MFlow
			nfx = Ndim * NpointF(nf)
			For j = 1 To nfx
				Tff(nf, j) = Tffx(nf, j)
				Vold(nf, j) = Tffx(nf, j)
			Next
		Next

		If InitDataT > 0 Then
			For ni = 1 To Npoint
				Tftx(ni) = TempInit(ni)
			Next
		Else
			' Without a per-point field, each element's nodes get its material's start
			' temperature. A node shared by elements of different materials keeps the value of the
			' highest-numbered element, because later elements overwrite earlier ones.
			For n = 1 To Nelem
				TempX = TempiF(NumMat(n))
				For i = 1 To nb
					ni = NNelem(n, i)
					Tftx(ni) = TempX
				Next
			Next
		End If
		' Fixed point temperatures, then fixed face temperatures, overwrite the start field. A
		' node that has both takes the face value, because faces are applied last.
		If NBtempP > 0 Then
			For ig = 1 To NBtempP
				nn = NTrestP(ig)
				Tftx(nn) = TempFixP(ig)
			Next
		End If
		If NBtempS > 0 Then
			For ns1 = 1 To NBtempS
				NumE = KsurfTrest(ns1, 1)
				KSs = KsurfTrest(ns1, 2)
				SurfaceSet(NumE, KSs, Kds)
				For im = 1 To NsurfE
					n = Kds(im)
					Tftx(n) = TempFixS(ns1)
				Next
			Next
		End If

		' Current, previous and pre-previous temperatures all begin equal, so the first
		' comparisons against Told and Toldx start from the initial field.
		For ni = 1 To Npoint
			Tft(ni) = Tftx(ni)
			Told(ni) = Tftx(ni)
			Toldx(ni) = Tftx(ni)
		Next
	End Sub

	'-------------------------------------------------------------------------------------------------
	' 各種変数の初期設定、速度境界条件の設定
	'-------------------------------------------------------------------------------------------------
	Private Sub InitialSet1(kfb As Integer)
		Dim i As Integer
		Dim j As Integer
		Dim min As Integer
		Dim n As Integer
		Dim ni1 As Integer
		Dim ns1 As Integer
		Dim KsN As Integer
		Dim jfix As Integer
		Dim nfb As Integer
		Dim kurf As Integer
		Dim NumE As Integer
		Dim Kds(8) As Integer
		Dim ni As Integer
		Dim k As Integer
		Dim m As Integer
		Dim mg As Integer
		Dim nn As Integer
		Dim nbase As Integer
		Const NsurfE As Integer = 8
		Const nv1 As Integer = 6
		Const nv2 As Integer = 8
		' nfb is the material number of flow region kfb and is used below to pick that region's
		' elements.
		nfb = MatFlow(kfb)
		If NboundP > 0 Then
			' Point conditions are copied only for points in region kfb, for all Ndim components.
			For n = 1 To NboundP
				ni = NrestP(n)
				If NumTransF(ni) = kfb Then
					For j = 1 To Ndim
						JfixF(ni, j) = JfixP(n, j)
						VfixF(ni, j) = VfixP(n, j)
					Next
				End If
			Next
		End If
		' Face conditions override point conditions only for components with a nonzero JfixS. A
		' zero entry leaves any earlier point condition in place.
		If NboundS > 0 Then
			For ns1 = 1 To NboundS
				NumE = KsurfRest(ns1, 1)
				KsN = KsurfRest(ns1, 2)
				SurfaceSet(NumE, KsN, Kds)
				For ni1 = 1 To nv2
					n = Kds(ni1)
					If NumTransF(n) = kfb Then
						For j = 1 To Ndim
							jfix = JfixS(ns1, j)
							If jfix <> 0 Then
								JfixF(n, j) = jfix
								VfixF(n, j) = VfixS(ns1, j)
							End If
						Next
					End If
				Next
			Next
		End If

		If KindWall = 0 Then
			'固体上面の壁での自動滑りなし固定条件(不完全）
			ReDim KdrawElem(Nelem)
			ReDim KSelem(Nelem, 6)
			' Every element of the region is marked before InnerCheck2 is called. Faces whose
			' KSelem is still 0 afterwards are tested as candidate walls.
			For k = 1 To Nelem
				If NumMat(k) <> nfb Then Continue For
				KdrawElem(k) = 1
			Next
			InnerCheck2(1, Nelem)
			For k = 1 To Nelem
				If NumMat(k) <> nfb Then Continue For
				For j = 1 To nv1
					If KSelem(k, j) <> 0 Then Continue For
					SurfaceSet(k, j, Kds)
					min = 0
					n = 0
					' A face is rejected (min = 1) if any node has a positive fix with a nonzero
					' value. n follows a run of nodes with a negative fix; a gap drops it to -1
					' for good. So n reaches 8 only when all 8 nodes carry a negative fix, which
					' also rejects the face.
					For i = 1 To nv2
						ni = Kds(i)
						For m = 1 To 3
							jfix = JfixF(ni, m)
							If jfix < 0 Then
								If i = n Or i = n + 1 Then
									n = i
								Else
									n = -1
								End If
							Else
								If jfix > 0 Then
									If VfixF(ni, m) <> 0.0# Then
										min = 1
										Exit For
									End If
								End If
							End If
						Next
						If min > 0 Then Exit For
					Next
					If n = nv2 Then min = 1
					If min = 0 Then
						' A face whose 8 nodes all have component 4 fixed is also rejected. The
						' faces that remain are marked -1.
						mg = 0
						For i = 1 To nv2
							ni = Kds(i)
							If JfixF(ni, 4) = 0 Then
								mg = 1
								Exit For
							End If
						Next
						If mg = 0 Then min = 1
					End If
					If min = 0 Then KSelem(k, j) = -1
				Next
			Next

			' Marked faces are fixed in a second pass, so fixes written for one face cannot change
			' the negative-fix test of neighbouring faces during the first pass.
			For k = 1 To Nelem
				If NumMat(k) <> nfb Then Continue For
				For j = 1 To nv1
					If KSelem(k, j) >= 0 Then Continue For
					SurfaceSet(k, j, Kds)
					For i = 1 To nv2
						ni = Kds(i)
						For m = 1 To 3
							JfixF(ni, m) = 1
							VfixF(ni, m) = 0.0#
						Next
					Next
				Next
			Next
		End If

		For j = 1 To Nvf
			NPrefer(j) = 0
		Next
		For j = 1 To 20
			NPrefT(j) = 0
		Next

		' Every unknown of the region starts with KRelax = 1, and then each component with a
		' positive fix is set to 0.
		For j = 1 To NpointF(kfb) * Ndim
			KRelax(kfb, j) = 1
		Next
		For ni = 1 To Npoint
			If NumTransF(ni) <> kfb Then Continue For
			nn = NumTransP(ni)
			nbase = Ndim * (nn - 1)
			For j = 1 To 4
				jfix = JfixF(ni, j)
				If jfix > 0 Then KRelax(kfb, nbase + j) = 0
			Next
		Next
	End Sub

	'-------------------------------------------------------------------------------------------------
	' 質量保存、温度境界条件によるプレフィックス変数の設定
	'-------------------------------------------------------------------------------------------------
	Private Sub InitialSet1T()
		Dim i As Integer
		Dim k As Integer
		Dim n As Integer
		Dim KsN As Integer
		Dim NumE As Integer
		Dim Kds(8) As Integer
		Dim KSfix() As Integer

		' ReDim gives fresh zeroed arrays indexed by point number, so flags from an earlier call
		' do not carry over.
		ReDim NTrest(Npoint)
		ReDim TempFix(Npoint)
		ReDim KSfix(Npoint)

		' Point temperatures are flagged first, and face temperatures fill only nodes not yet
		' flagged. So here a point value wins at a shared node, unlike InitDataSet, where face
		' values are written last.
		If NBtempP > 0 Then
			For k = 1 To NBtempP
				n = NTrestP(k)
				NTrest(n) = 1
				TempFix(n) = TempFixP(k)
			Next
		End If
		If NBtempS > 0 Then
			For k = 1 To NBtempS
				NumE = KsurfTrest(k, 1)
				KsN = KsurfTrest(k, 2)
				SurfaceSet(NumE, KsN, Kds)
				For i = 1 To 8
					n = Kds(i)
					If NTrest(n) = 0 Then
						NTrest(n) = 1
						TempFix(n) = TempFixS(k)
					End If
				Next
			Next
		End If
	End Sub

	'-------------------------------------------------------------------------------------------------
	' マトリックスに従属係数の計算（順解析）
	'-------------------------------------------------------------------------------------------------
	Private Sub MatrixCalc(kfb As Integer, ByRef iconv As Integer, ByRef ierror As Integer, ik As Integer, ByRef bb As Double)
		Dim n As Integer
		Dim nb As Integer

		Dim cc As Double

		nb = NpointF(kfb) * Ndim
		iconv = 0

		' The whole-matrix solver is used when Tk was not split, or when the region's Ndim*NpointF
		' unknowns fit within one partition of NxF rows.
		If (NDmatrix = 1) Or (nb <= NxF) Then
			FlowAnalysis(kfb, ierror, ik)
		Else
			FlowAnalysisD(kfb, ierror, ik)
		End If

		' On a solver error, Tff is left unchanged and iconv stays 0.
		If ierror < 0 Then Exit Sub

		'---- 上下流速０の場合に発生することがある不適切な解 -------
		PressCheck(nb)

		For n = 1 To nb
			Tff(kfb, n) = Tf(n)
		Next n

		' From the second iteration on, bb and cc from FluctCheckV drive convergence. From the
		' fourth iteration, cc >= bb sets iconv. From the third, a bb larger than the previous
		' iteration's value in DvelFmax triggers relaxation of velocity and pressure.
		cc = 0.0#
		If ik > 1 Then
			FluctCheckV(kfb, bb, cc)
			If ik > 3 And cc >= bb Then
				iconv = 1
			End If

			If ik > 2 Then
				If bb > DvelFmax(kfb) Then
					RelaxVel2D(kfb)
					RelaxPress2(kfb)
				End If
			End If
		End If
		' The check is repeated after any relaxation, so DvelFmax and the final test at ik = NKmax
		' use the relaxed field. On the first iteration, this call only records a starting value.
		FluctCheckV(kfb, bb, cc)
		If ik = NKmax And cc >= bb Then iconv = 1

		DvelFmax(kfb) = bb
	End Sub

	'-------------------------------------------------------------------------------------------------
	' マトリックスに従属係数の計算（順解析）
	'-------------------------------------------------------------------------------------------------
	Private Sub MatrixCalcT(kfb As Integer, ByRef ierror As Integer)
		Dim n As Integer
		Dim nb As Integer

		nb = NpointF(kfb) * Ndim

		' Same solver choice as MatrixCalc. This path has no convergence test and relaxes through
		' RelaxTreat only when Kinit > 0.
		If (NDmatrix = 1) Or (nb <= NxF) Then
			FlowAnalysisT(kfb, ierror)
		Else
			FlowAnalysisDT(kfb, ierror)
		End If

		If ierror < 0 Then Exit Sub

		'---- 上下流速０の場合に発生することがある不適切な解 -------
		PressCheck(nb)

		For n = 1 To nb
			Tff(kfb, n) = Tf(n)
		Next

		If Kinit > 0 Then RelaxTreat(kfb)
	End Sub

	Private Sub MatrixTempCalc(ik As Integer, mbht As Integer)
		' DoEvents lets the form process pending messages between long solves.
		System.Windows.Forms.Application.DoEvents()
		Dim ni As Integer
		Dim n As Integer
		Dim Tx As Double
		Dim ierror As Integer
		Dim x As Double
		Dim zc As Double

		' Temperature has one unknown per node, so Npoint is compared with the partition size NxF.
		If NDmatrix < 2 Or Npoint <= NxF Then
			TempAnalysis(ierror, ik, mbht)
		Else
			TempAnalysisD(ierror, ik, mbht)
		End If

		For n = 1 To Npoint
			Tft(n) = Tf(n)
		Next
		Tx = 0.0#
		zc = 0.0#
		If ik > 1 Then
			FluctCheckT(Tx, zc)
			' From the third iteration on, if the change zc grows past the previous iteration's
			' Stempold, only nodes in flow regions are relaxed against Told and Toldx. zc is then
			' recomputed, so the next comparison uses the damped change.
			If ik > 2 And zc > Stempold Then
				For ni = 1 To Npoint
					If NumTransF(ni) > 0 Then
						x = Tf(ni)
						RelaxCalcD(x, Told(ni), Toldx(ni))
						Tf(ni) = x
						Tft(ni) = x
					End If
				Next
				FluctCheckT(Tx, zc)
			End If
			Stempold = zc
		End If
	End Sub

	Private Sub MatrixTempCalcT(mbht As Integer)
		System.Windows.Forms.Application.DoEvents()
		Dim ni As Integer
		Dim n As Integer
		Dim Tx As Double
		Dim ierror As Integer
		Dim x As Double
		Dim zc As Double

		If NDmatrix < 2 Or Npoint <= NxF Then
			TempAnalysisT(ierror, mbht)
		Else
			TempAnalysisDT(ierror, mbht)
		End If

		For n = 1 To Npoint
			Tft(n) = Tf(n)
		Next

		Tx = 0.0#
		zc = 0.0#
		FluctCheckT(Tx, zc)

		' The time loop sets Stempold to 0 before each step's single solve, so that solve keeps its
		' whole change; damping would need an earlier change within the same step.
		If Stempold > 0 And zc > Stempold Then
			' Unlike MatrixTempCalc, every node is relaxed here, and RelaxCalc is used instead of
			' RelaxCalcD.
			For ni = 1 To Npoint
				x = Tf(ni)
				RelaxCalc(x, Told(ni), Toldx(ni))
				Tf(ni) = x
				Tft(ni) = x
			Next
			FluctCheckT(Tx, zc)
		End If

		Stempold = zc
	End Sub

	'-------------------------------------------------------------------------------------------------
	' メモリーの設定と分割数の設定
	'-------------------------------------------------------------------------------------------------
	Private Sub MemorySet()
		Dim Msg As String
		Dim nx As Integer
		Dim ierror As Integer
		Dim nbxMax As Single
		Dim Memory As Single
		Dim Memoryx As Single
		Dim nbx As Single
		Dim Memoryt As Single

		' Memory is the free-memory figure scaled by 1000. Memoryx is the byte size of an unsplit
		' band matrix of doubles, NxMax rows by MbfMax columns, plus 5%.
		Memory = 1000.0F * FreeMemoryGet()
		Memoryx = CSng(8.0# * NxMax * MbfMax * 1.05)

		If Memoryx < Memory Then
			NDmatrix = 1
		Else
			' If even the smallest split block does not fit, the needed size is shown in tenths
			' via Int(nbx) + 1 and the program ends. For example, 2.34e9 bytes gives nbx = 23.4,
			' shown as 2.4.
			Memoryx = CSng(8.0# * (MbfMax + 10) * (MbfMax + 100))
			If Memoryx > Memory Then
				nbx = CSng(Memoryx / 100000000.0#)
				Memoryt = (Int(nbx) + 1) / 10.0F
				Msg = "バンド幅が大き過ぎるため、配列変数のメモリーが足りません！"
				Msg = Msg & vbCrLf & "バンドマトリックス法で必要な空きメモリー容量は約"
				Msg = Msg & Str(Memoryt) & "ＧＢです。"
				MsgBox(Msg, MsgBoxStyle.OkOnly, "メモリー不足")
				End
			End If
			' nbxMax is the number of rows whose band fits in memory after reserving MbfMax rows.
			' NxMax = 100000 with nbxMax = 30000 gives CInt(4.33) = 4 partitions.
			nbxMax = Memory / 8.0F / (MbfMax + 10) - MbfMax
			NDmatrix = CInt(NxMax / nbxMax + 1.0F)
		End If

		' The earlier Tk is no longer referenced while the new one is allocated.
		Tk = Nothing
		If NDmatrix = 1 Then
			Try
				ReDim Tk(NxMax, MbfMax)
			Catch ex As Exception
				Msg = "分割なしのTk配列を設定できません！"
				Msg = Msg & vbCrLf & "NxMax、MbfMaxは"
				Msg = Msg & Str(NxMax) & "、"
				Msg = Msg & Str(MbfMax) & "です。"
				MsgBox(Msg, MsgBoxStyle.OkOnly, "Tk配列の設定不可")
				End
			End Try
		Else
			ierror = 0
			' NxF is NxMax / NDmatrix rounded up, and the last partition must still hold at least
			' MbfMax rows. NxMax = 10 with NDmatrix = 4 gives NxF = 3 and a last partition of 1
			' row.
			NxF = Int(NxMax / NDmatrix)
			If NxMax Mod NDmatrix > 0 Then NxF = NxF + 1
			If (NxMax - NxF * (NDmatrix - 1)) < MbfMax Then ierror = 1
			If ierror = 0 Then
				Try
					ReDim Tk(NxF + MbfMax - 1, MbfMax)
				Catch ex2 As Exception
					Msg = "ＦＥＭ行列の分割メモリーがオーバーしました！"
					Msg = Msg & vbCrLf & "自動分割の分割数" & LTrim(Str(NDmatrix)) & "では不足です。"
					MsgBox(Msg, MsgBoxStyle.OkOnly, "メモリーエラー")
					' An allocation failure here closes the form, whereas the unsplit case ends
					' the program.
					Close()
				End Try
			Else
				nx = Int(NxMax / (MbfMax + 1))
				Msg = "ＦＥＭ行列分割数が大きすぎます！"
				Msg = Msg & vbCrLf & "自動分割の分割数" & LTrim(Str(NDmatrix)) & "を"
				Msg = Msg & Str(nx) & "以下にできません。"
				MsgBox(Msg, MsgBoxStyle.OkOnly, "計算条件エラー")
				Close()
			End If
		End If
	End Sub

	'-------------------------------------------------------------------------------------------------
	' 圧力項目に負の数がある場合０を設定
	'-------------------------------------------------------------------------------------------------
	Private Sub PressCheck(nb As Integer)
		Dim j As Integer
		Dim n As Integer
		j = 0
		' j counts positions 1 to 4 and resets after the fourth, so entries 4, 8, 12 and so on are
		' clamped. With nb = 10, only entries 4 and 8 are checked.
		For n = 1 To nb
			j = j + 1
			If j <> 4 Then Continue For
			If Tf(n) < 0.0# Then Tf(n) = 0.0#
			j = 0
		Next n
	End Sub
End Class
