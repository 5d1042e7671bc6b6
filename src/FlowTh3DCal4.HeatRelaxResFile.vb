' Assembles heat-source and radiation terms into the solver's right-hand vector Tf and band matrix
' Tk by Gauss quadrature over 20-node elements, relaxes the solved velocity and pressure values of
' one flow path before storing them in Tff, shows an estimated remaining time in PictureBox1, and
' writes the result text file. Each element's node coordinates are copied into the shared
' FlowTh3DCom.XE/YE/ZE buffers ahead of the per-point ShapeFunc and Jacobian calls for that
' element. The "D" variants add only rows whose global node number lies in ni1..ni2. ResFile1U
' creates the shared writer SwK, so it has to run before ResFile2U, ResFile3TU or ResFile3U write
' to it.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Math

Partial Public Class FlowTh3DCal4
	Inherits System.Windows.Forms.Form
	'  ( 計算用 4 )


	Private Sub QHeat()
		'-----------------------------
		Dim KKint, K1, Kn, j As Integer
		Dim K, i, NE As Integer
		Dim jj, kk As Integer
		Dim Nfld As Integer
		Dim Dvol, Qint, Shape2 As Double
		Dim Trans As Double
		Dim xi, eta, zeta As Double

		' For each heat-source entry KKint, element Kn gets Qq(j) = sum over the Ngaus^3 Gauss
		' points of Qint*Shape(j)*Dvol*w_i*w_jj*w_kk, and Qq is then scattered to Tf. With Ngaus =
		' 2 that is 8 points. Nfld is the 20 nodes per element that NNelem is indexed by.
		Nfld = 20
		For KKint = 1 To FlowTh3DCom.Nqint
			Kn = FlowTh3DCom.Kelemq(KKint)
			Qint = FlowTh3DCom.Qint(KKint)
			For K1 = 1 To Nfld
				NE = FlowTh3DCom.NNelem(Kn, K1)
				FlowTh3DCom.XE(K1) = FlowTh3DCom.Xdata(NE)
				FlowTh3DCom.YE(K1) = FlowTh3DCom.Ydata(NE)
				FlowTh3DCom.ZE(K1) = FlowTh3DCom.Zdata(NE)
			Next K1
			' Qq is scratch shared by all source elements, so it is zeroed for each one; otherwise
			' the previous element's sums would be added again.
			For j = 1 To Nfld
				Qq(j) = 0.0#
			Next j

			'       ＊＊＊＊ 積分点のループ ＊＊＊＊
			K = 0
			For i = 1 To FlowTh3DCom.Ngaus
				xi = FlowTh3DCom.PosGaus(i)
				For jj = 1 To FlowTh3DCom.Ngaus
					eta = FlowTh3DCom.PosGaus(jj)
					For kk = 1 To FlowTh3DCom.Ngaus
						zeta = FlowTh3DCom.PosGaus(kk)
						' K numbers the Gauss points in i, jj, kk nesting order and is handed to
						' JacobElem, so reordering the three loops changes which point K refers
						' to.
						K = K + 1
						FlowTh3DCom.ShapeFunc(1, xi, eta, zeta)
						FlowTh3DCom.JacobElem(Kn, 0, K, Dvol)
						Trans = Dvol * FlowTh3DCom.WeightG(i) * FlowTh3DCom.WeightG(jj) * FlowTh3DCom.WeightG(kk)
						For j = 1 To Nfld
							Shape2 = Qint * FlowTh3DCom.Shape(j) * Trans
							Qq(j) = Qq(j) + Shape2
						Next j
					Next kk
				Next jj
			Next i

			'       ＊＊＊＊＊ 加算 ＊＊＊＊＊
			For j = 1 To Nfld
				' Nodes shared by several source elements receive a contribution from each one,
				' because Tf is accumulated rather than overwritten.
				NE = FlowTh3DCom.NNelem(Kn, j)
				Tf(NE) = Tf(NE) + Qq(j)
			Next j
		Next KKint
	End Sub

	''' <summary>
	''' Runs the same quadrature as QHeat for every source element, but adds to Tf only where the
	''' global node NE lies in ni1..ni2 inclusive. Tf stays indexed by the global number here,
	''' unlike the shifted Tk rows in RadiationD.
	''' </summary>
	Private Sub QHeatD(ni1 As Integer, ni2 As Integer)
		'-----------------------------
		Dim KKint, K1, Kn, j As Integer
		Dim K, i, NE As Integer
		Dim jj, kk As Integer
		Dim Nfld As Integer
		Dim Dvol, Qint, Shape2 As Double
		Dim Trans As Double
		Dim xi, eta, zeta As Double

		Nfld = 20
		For KKint = 1 To FlowTh3DCom.Nqint
			Kn = FlowTh3DCom.Kelemq(KKint)
			Qint = FlowTh3DCom.Qint(KKint)
			For K1 = 1 To Nfld
				NE = FlowTh3DCom.NNelem(Kn, K1)
				FlowTh3DCom.XE(K1) = FlowTh3DCom.Xdata(NE)
				FlowTh3DCom.YE(K1) = FlowTh3DCom.Ydata(NE)
				FlowTh3DCom.ZE(K1) = FlowTh3DCom.Zdata(NE)
			Next K1
			For j = 1 To Nfld
				Qq(j) = 0.0#
			Next j

			'       ＊＊＊＊ 積分点のループ ＊＊＊＊
			K = 0
			For i = 1 To FlowTh3DCom.Ngaus
				xi = FlowTh3DCom.PosGaus(i)
				For jj = 1 To FlowTh3DCom.Ngaus
					eta = FlowTh3DCom.PosGaus(jj)
					For kk = 1 To FlowTh3DCom.Ngaus
						zeta = FlowTh3DCom.PosGaus(kk)
						K = K + 1
						FlowTh3DCom.ShapeFunc(1, xi, eta, zeta)
						FlowTh3DCom.JacobElem(Kn, 0, K, Dvol)
						Trans = Dvol * FlowTh3DCom.WeightG(i) * FlowTh3DCom.WeightG(jj) * FlowTh3DCom.WeightG(kk)
						For j = 1 To 20
							Shape2 = Qint * FlowTh3DCom.Shape(j) * Trans
							Qq(j) = Qq(j) + Shape2
						Next j
					Next kk
				Next jj
			Next i

			'       ＊＊＊＊＊ 加算 ＊＊＊＊＊
			For j = 1 To Nfld
				NE = FlowTh3DCom.NNelem(Kn, j)
				If ni1 <= NE And NE <= ni2 Then
					Tf(NE) = Tf(NE) + Qq(j)
				End If
			Next j
		Next KKint
	End Sub

	''' <summary>
	''' For each radiation entry, SurfaceCond supplies the face orientation IVr, the eight face node
	''' positions Ksurf and XR for element ic. A 2-D Gauss loop then adds Rad1*N_q*N_t to Tk and
	''' Rad1*TempRad*N_q to Tf. Tk is band-stored: column Kb = Nt + mh - Nq, so the diagonal sits in
	''' column mh. For example, mh=50, Nq=10, Nt=12 gives Kb=52.
	''' </summary>
	Private Sub Radiation(mh As Integer)
		'-------------------------------------------
		Dim KRad, ic, K, j, K1, K2, Ie, Je, Ke, NE, MK, MQ, MT As Integer
		Dim Nq, Nt, Kb As Integer
		Dim Rad1, Rad2, Dsurf, Shape2 As Double
		Dim TempRad, Rcal, Rrate As Double
		Dim Ksurf(8), IVr As Integer
		Dim XR(3) As Double

		'       *** Loop of Radiation ***
		For KRad = 1 To FlowTh3DCom.Nrad
			ic = FlowTh3DCom.KsurfRad(KRad, 1)
			Call FlowTh3DCom.SurfaceCond(FlowTh3DCom.KsurfRad(KRad, 2), IVr, Ksurf, XR)

			For K1 = 1 To 20
				K2 = FlowTh3DCom.NNelem(ic, K1)
				FlowTh3DCom.XE(K1) = FlowTh3DCom.Xdata(K2)
				FlowTh3DCom.YE(K1) = FlowTh3DCom.Ydata(K2)
				FlowTh3DCom.ZE(K1) = FlowTh3DCom.Zdata(K2)
			Next K1

			Rrate = FlowTh3DCom.RadRate(KRad)
			TempRad = FlowTh3DCom.TempRad(KRad)

			'           *** Decision of direction and coefficient ***
			Select Case IVr
				Case 1
					Ie = 1 : Je = 2 : Ke = 3
				Case 2
					Ie = 1 : Je = 3 : Ke = 2
				Case 3
					Ie = 2 : Je = 3 : Ke = 1
			End Select
			K = 0

			For K1 = 1 To FlowTh3DCom.Ngaus
				XR(Ie) = FlowTh3DCom.PosGaus(K1)
				For K2 = 1 To FlowTh3DCom.Ngaus
					XR(Je) = FlowTh3DCom.PosGaus(K2)
					' K counts face points 1..Ngaus^2 for JacobElem2.
					K = K + 1

					Call FlowTh3DCom.ShapeFunc(1, XR(1), XR(2), XR(3))
					Call FlowTh3DCom.JacobElem2(ic, K, Dsurf, Ksurf)

					' Rcal is the Euclidean length of column Ke of RinvJ times both weights. For
					' example, column (0.6, 0.8, 0) with unit weights gives 1.0.
					Rcal = 0.0#
					For j = 1 To 3
						Rad1 = FlowTh3DCom.RinvJ(j, Ke)
						Rcal = Rcal + Rad1 * Rad1
					Next j
					Rcal = Sqrt(Rcal) * FlowTh3DCom.WeightG(K1) * FlowTh3DCom.WeightG(K2)
					Rad1 = Rrate * Rcal
					Rad2 = Rad1 * TempRad

					'               **** calculation of Tf *****
					For MK = 1 To 8
						' Ksurf maps the eight face positions to element node slots, and NNelem
						' turns each slot into a global node number.
						MQ = Ksurf(MK)
						NE = FlowTh3DCom.NNelem(ic, MQ)
						Tf(NE) = Tf(NE) + Rad2 * FlowTh3DCom.Shape(MQ)
					Next MK

					'               **** calculation of Tk *****
					For MK = 1 To 8
						MQ = Ksurf(MK)
						Nq = FlowTh3DCom.NNelem(ic, MQ)
						For j = 1 To 8
							MT = Ksurf(j)
							Nt = FlowTh3DCom.NNelem(ic, MT)

							Shape2 = Rad1 * FlowTh3DCom.Shape(MQ) * FlowTh3DCom.Shape(MT)
							' The column is relative to the row node, so Nt - Nq must lie within
							' the half-band around mh.
							Kb = Nt + mh - Nq
							Tk(Nq, Kb) = Tk(Nq, Kb) + Shape2
						Next j
					Next MK
				Next K2
			Next K1
		Next KRad
	End Sub

	''' <summary>
	''' Same face integration as Radiation, restricted to rows ni1..ni2. Tf uses the global node
	''' number, while the Tk row is shifted to Nq - nbase. The band column Kb still comes from
	''' global numbers. For example, nbase=100 and Nq=105 give Tk row 5.
	''' </summary>
	Private Sub RadiationD(mh As Integer, nbase As Integer, ni1 As Integer, ni2 As Integer)
		'-------------------------------------------
		Dim KRad, ic, K, j, K1, K2, Ie, Je, Ke, NE, MK, MQ, MT As Integer
		Dim Nq, Nt, Kb As Integer
		Dim Rad1, Rad2, Dsurf, Shape2 As Double
		Dim TempRad, Rcal, Rrate As Double
		Dim Ksurf(8), IVr As Integer
		Dim XR(3) As Double

		'       *** Loop of Radiation ***
		For KRad = 1 To FlowTh3DCom.Nrad
			ic = FlowTh3DCom.KsurfRad(KRad, 1)
			Call FlowTh3DCom.SurfaceCond(FlowTh3DCom.KsurfRad(KRad, 2), IVr, Ksurf, XR)

			For K1 = 1 To 20
				K2 = FlowTh3DCom.NNelem(ic, K1)
				FlowTh3DCom.XE(K1) = FlowTh3DCom.Xdata(K2)
				FlowTh3DCom.YE(K1) = FlowTh3DCom.Ydata(K2)
				FlowTh3DCom.ZE(K1) = FlowTh3DCom.Zdata(K2)
			Next K1

			Rrate = FlowTh3DCom.RadRate(KRad)
			TempRad = FlowTh3DCom.TempRad(KRad)

			'           *** Decision of direction and coefficient ***
			Select Case IVr
				Case 1
					Ie = 1 : Je = 2 : Ke = 3
				Case 2
					Ie = 1 : Je = 3 : Ke = 2
				Case 3
					Ie = 2 : Je = 3 : Ke = 1
			End Select
			K = 0

			For K1 = 1 To FlowTh3DCom.Ngaus
				XR(Ie) = FlowTh3DCom.PosGaus(K1)
				For K2 = 1 To FlowTh3DCom.Ngaus
					XR(Je) = FlowTh3DCom.PosGaus(K2)
					K = K + 1

					Call FlowTh3DCom.ShapeFunc(1, XR(1), XR(2), XR(3))
					Call FlowTh3DCom.JacobElem2(ic, K, Dsurf, Ksurf)

					Rcal = 0.0#
					For j = 1 To 3
						Rad1 = FlowTh3DCom.RinvJ(j, Ke)
						Rcal = Rcal + Rad1 * Rad1
					Next j
					Rcal = Sqrt(Rcal) * FlowTh3DCom.WeightG(K1) * FlowTh3DCom.WeightG(K2)
					Rad1 = Rrate * Rcal
					Rad2 = Rad1 * TempRad

					'               **** calculation of Tf *****
					For MK = 1 To 8
						MQ = Ksurf(MK)
						NE = FlowTh3DCom.NNelem(ic, MQ)
						If ni1 <= NE And NE <= ni2 Then
							Tf(NE) = Tf(NE) + Rad2 * FlowTh3DCom.Shape(MQ)
						End If
					Next MK

					'               **** calculation of Tk *****
					For MK = 1 To 8
						MQ = Ksurf(MK)
						Nq = FlowTh3DCom.NNelem(ic, MQ)
						' Only the row node is range-checked; column nodes Nt outside ni1..ni2
						' still contribute through Kb.
						If ni1 <= Nq And Nq <= ni2 Then
							NE = Nq - nbase
							For j = 1 To 8
								MT = Ksurf(j)
								Nt = FlowTh3DCom.NNelem(ic, MT)

								Shape2 = Rad1 * FlowTh3DCom.Shape(MQ) * FlowTh3DCom.Shape(MT)
								Kb = Nt + mh - Nq
								Tk(NE, Kb) = Tk(NE, Kb) + Shape2
							Next j
						End If
					Next MK
				Next K2
			Next K1
		Next KRad
	End Sub

	''' <summary>
	''' For each global point belonging to flow path kfb, the pressure slot j = Ndim*(local
	''' point-1)+4 is relaxed with RelaxCalF1 from the new Tf and the stored Vold, and the result
	''' goes to both Tf and Tff. For example, Ndim=4 and local point 3 give j=12. The KRelax flag
	''' gates each slot.
	''' </summary>
	Private Sub RelaxPress2(ByVal kfb As Integer)
		'------------------------------------------
		Dim K, j As Integer
		Dim Tfn, Tfo, RFn As Double

		For K = 1 To FlowTh3DCom.Npoint
			If FlowTh3DCom.NumTransF(K) = kfb Then
				j = FlowTh3DCom.Ndim * (FlowTh3DCom.NumTransP(K) - 1) + 4
				If j > 0 And KRelax(kfb, j) > 0 Then
					Tfn = Tf(j)
					Tfo = Vold(kfb, j)
					RFn = FlowTh3DCom.RelaxCalF1(Tfn, Tfo)
					Tf(j) = RFn
					FlowTh3DCom.Tff(kfb, j) = RFn
				End If
			End If
		Next K
	End Sub

	''' <summary>
	''' Limits each flagged slot's move away from Tffx to at most RF = Tfd2*|Tffx - Tff0|, keeping
	''' the sign of the new value's direction. Example: Tffx=10, Tff0=8, Tfd2=0.5 give RF=1; Tfn=13
	''' gives RF2=3, clipped to 1, so Tf=11. When RF is 0 no clipping happens and Tf ends equal to
	''' Tfn.
	''' </summary>
	Private Sub RelaxTreat(kfb As Integer)
		Dim i, m, j, L As Integer
		Dim Tfn, Tfd2, RF, dtime2 As Double

		' Tfd2 is Dtime divided by the time since TimeStd; a non-positive elapsed time falls back
		' to 1.5.
		dtime2 = FlowTh3DCom.TimeNew - TimeStd
		If dtime2 > 0.0# Then
			Tfd2 = FlowTh3DCom.Dtime / dtime2
		Else
			Tfd2 = 1.5# ' Dummy Value
		End If
		For i = 1 To FlowTh3DCom.NpointF(kfb)
			' Walks local points 1..NpointF(kfb) directly rather than through NumTransF, with j =
			' 0..3 covering the four slots of each point.
			m = FlowTh3DCom.Ndim * (i - 1) + 1

			For j = 0 To 3
				L = m + j
				If KRelax(kfb, L) > 0 Then
					Tfn = Tf(L)
					RF = Tfd2 * Abs(FlowTh3DCom.Tffx(kfb, L) - Tff0(kfb, L))
					Dim RF2 As Double = Abs(Tfn - FlowTh3DCom.Tffx(kfb, L))
					If RF > 0.0# And RF2 > RF Then
						RF2 = RF
					End If
					If Tfn < FlowTh3DCom.Tffx(kfb, L) Then
						RF2 = -RF2
					End If
					Tf(L) = FlowTh3DCom.Tffx(kfb, L) + RF2
					FlowTh3DCom.Tff(kfb, L) = Tf(L)
				End If
			Next j
		Next i
	End Sub

	''' <summary>
	''' Relaxes the three velocity slots of every point in flow path kfb with RelaxCalFS against
	''' Vold. There is no KRelax check here, unlike RelaxPress2.
	''' </summary>
	Private Sub RelaxVel1(kfb As Integer)
		'-----------------------------------
		Dim K, i, j, L As Integer
		Dim Tfn, Tfo, RFn As Double

		For K = 1 To FlowTh3DCom.Npoint
			If FlowTh3DCom.NumTransF(K) = kfb Then
				i = FlowTh3DCom.Ndim * (FlowTh3DCom.NumTransP(K) - 1) + 1
				For j = 0 To 2
					L = i + j
					Tfn = Tf(L)
					Tfo = Vold(kfb, L)
					RFn = FlowTh3DCom.RelaxCalFS(Tfn, Tfo)
					Tf(L) = RFn
					FlowTh3DCom.Tff(kfb, L) = RFn
				Next j
			End If
		Next K
	End Sub

	''' <summary>
	''' Each velocity slot is passed to RelaxCalc with its Vold and Voldx values, and Tf and Tff
	''' take whatever Tfn holds once the call returns.
	''' </summary>
	Private Sub RelaxVel2(kfb As Integer)
		'------------------------------------
		Dim K, i, j, L As Integer
		Dim Tfn, Tfo, Tfox As Double

		For K = 1 To FlowTh3DCom.Npoint
			If FlowTh3DCom.NumTransF(K) = kfb Then
				i = FlowTh3DCom.Ndim * (FlowTh3DCom.NumTransP(K) - 1) + 1
				For j = 0 To 2
					L = i + j
					Tfn = Tf(L)
					Tfo = Vold(kfb, L)
					Tfox = Voldx(kfb, L)
					Call FlowTh3DCom.RelaxCalc(Tfn, Tfo, Tfox)
					Tf(L) = Tfn
					FlowTh3DCom.Tff(kfb, L) = Tfn
				Next j
			End If
		Next K
	End Sub

	''' <summary>
	''' Identical to RelaxVel2 except that RelaxCalcD is called.
	''' </summary>
	Private Sub RelaxVel2D(kfb As Integer)
		'-------------------------------------
		Dim K, i, j, L As Integer
		Dim Tfn, Tfo, Tfox As Double

		For K = 1 To FlowTh3DCom.Npoint
			If FlowTh3DCom.NumTransF(K) = kfb Then
				i = FlowTh3DCom.Ndim * (FlowTh3DCom.NumTransP(K) - 1) + 1
				For j = 0 To 2
					L = i + j
					Tfn = Tf(L)
					Tfo = Vold(kfb, L)
					Tfox = Voldx(kfb, L)
					Call FlowTh3DCom.RelaxCalcD(Tfn, Tfo, Tfox)
					Tf(L) = Tfn
					FlowTh3DCom.Tff(kfb, L) = Tfn
				Next j
			End If
		Next K
	End Sub

	''' <summary>
	''' A negative b1 is lifted by one day in seconds, for example -100 becomes 86300. The estimate
	''' b2*rmesh/crate is formatted by TimConv, prefixed with "残り" (remaining), and drawn over a
	''' white-cleared PictureBox1. The font and graphics objects are disposed after drawing.
	''' </summary>
	Private Sub ReqTime(crate As Single, rmesh As Single, b1 As Single)
		'---------------------------------------------------------------
		Dim ggs1 As Graphics
		Dim timestr As String
		Dim b2, timevalu As Single

		ggs1 = PictureBox1.CreateGraphics()
		timestr = ""
		b2 = b1
		If b2 < 0.0# Then b2 = b2 + 86400.0F ' 24 * 60 * 60
		timevalu = b2 * rmesh / crate
		Call TimConv(timestr, timevalu)

		'       ******* Time Display *******
		timestr = "残り " + timestr
		ggs1.Clear(Color.White)
		Dim fnt As New System.Drawing.Font("ＭＳ ゴシック", 9)
		ggs1.DrawString(timestr, fnt, Brushes.Black, 1, 1)
		fnt.Dispose()
		ggs1.Dispose()
	End Sub

	''' <summary>
	''' Scales TimeMax by the unfinished share (rmeshsum-rmesh)/rmeshsum, then by b2/b1. Example:
	''' TimeMax=100, rmeshsum=10 and rmesh=4 give 60; with b2=30 and b1=20 the value passed to
	''' TimeConv is 90.
	''' </summary>
	Private Sub ReqTimeT(rmesh As Single, rmeshsum As Single, b1 As Double, b2 As Single)
		'-------------------------------------------------------------------------------------
		Dim ggs1 As Graphics
		Dim timestr As String
		Dim rmesh2, timevalu As Single

		ggs1 = PictureBox1.CreateGraphics()
		timestr = ""
		If b2 < 0.0# Then b2 = b2 + 86400.0F ' 24 * 60 * 60
		rmesh2 = rmeshsum - rmesh
		rmesh2 = FlowTh3DCom.TimeMax * rmesh2 / rmeshsum
		timevalu = CSng(b2 * rmesh2 / b1)
		Call TimConv(timestr, timevalu)

		'       ******* Time Display *******
		timestr = "残り " + timestr
		ggs1.Clear(Color.White)
		Dim fnt As New System.Drawing.Font("ＭＳ ゴシック", 9)
		ggs1.DrawString(timestr, fnt, Brushes.Black, 1, 1)
		fnt.Dispose()
		ggs1.Dispose()
	End Sub

	''' <summary>
	''' Opens SwK on path Fy and writes the input-settings header. Transient parameters appear only
	''' when Mstat &gt; 0. The iteration limits appear only for a steady run that is non-Newtonian
	''' or has convection. SwK is left open for the later writers.
	''' </summary>
	Private Sub ResFile1U()
		'----------------------------------------
		Dim strcc, b As String
		Dim j As Integer
		SwK = New StreamWriter(FlowTh3DCom.Fy)

		' ******  Input Data ***************
		b = "＜＜３次元流れ熱伝導解析の計算結果＞＞"
		SwK.WriteLine(b)
		SwK.WriteLine(FlowTh3DCom.Title)
		strcc = "［入力データファイル］," + FlowTh3DCom.Fm
		SwK.WriteLine(strcc)
		strcc = "解析種類（0:定常、1:非定常）," + Str(FlowTh3DCom.Mstat)
		SwK.WriteLine(strcc)
		If FlowTh3DCom.Mstat > 0 Then
			strcc = "計算打切り時間," + Str(FlowTh3DCom.TimeMax) + ",出力時間メッシュ数," + Str(FlowTh3DCom.Ntime)
			SwK.WriteLine(strcc)
			strcc = "計算時間間隔の初期値," + Str(FlowTh3DCom.DtimeInit)
			SwK.WriteLine(strcc)
			strcc = "計算1回の速度変化許容値," + Str(FlowTh3DCom.DvelMax)
			SwK.WriteLine(strcc)
		End If
		If FlowTh3DCom.KindFlow = 0 Then
			strcc = "ニュートン流"
			SwK.WriteLine(strcc)
		Else
			strcc = "非ニュートン流"
			SwK.WriteLine(strcc)
		End If
		If FlowTh3DCom.InitDataT = 0 Then
			strcc = "材料の一括初期温度"
			SwK.WriteLine(strcc)
			For j = 1 To FlowTh3DCom.Nmat
				strcc = "材料" + Str(j)
				' A material initial temperature of -1 is written as "なし" (none).
				If FlowTh3DCom.TempiF(j) = -1 Then
					strcc = strcc + ",  なし"
				Else
					strcc = strcc + ",  " + Str(FlowTh3DCom.TempiF(j))
				End If
				SwK.WriteLine(strcc)
			Next j
		End If
		If FlowTh3DCom.KindWall = 0 Then
			strcc = "壁面の自動設定有"
			SwK.WriteLine(strcc)
		Else
			strcc = "壁面の自動設定なし"
			SwK.WriteLine(strcc)
		End If
		If FlowTh3DCom.Kconv = 0 Then
			strcc = "対流項なし"
			SwK.WriteLine(strcc)
		Else
			strcc = "対流項有り"
			SwK.WriteLine(strcc)
		End If

		If FlowTh3DCom.Mstat = 0 AndAlso (FlowTh3DCom.KindFlow > 0 Or FlowTh3DCom.Kconv > 0) Then
			strcc = "最大繰り返し計算回数," + Str(FlowTh3DCom.NKmax)
			SwK.WriteLine(strcc)
			strcc = "収束基準誤差率," + Str(FlowTh3DCom.EpsCalc)
			SwK.WriteLine(strcc)
		End If
		strcc = "安定化τpの追加係数," + Str(FlowTh3DCom.Cratio)
		SwK.WriteLine(strcc)

		SwK.WriteLine("-----------------------------------------------")
	End Sub

	''' <summary>
	''' Writes the matrix split count and the band-solver sizes. The storage count is
	''' (NxF+MbfMax)*(2*MbfMax-1); for example, NxF=1000 and MbfMax=50 give 1050*99 = 103950.
	''' </summary>
	Private Sub ResFile2U()
		'----------------------------------------
		Dim strcc As String
		Dim mbfNx As Integer

		strcc = "ＦＥＭ行列分割数," + Str(FlowTh3DCom.NDmatrix)
		SwK.WriteLine(strcc)
		SwK.WriteLine("-----------------------------------------------")
		SwK.WriteLine("＊＊＊ 計算結果（バンドマトリックス法） ＊＊＊")
		strcc = "計算マトリックスの変数個数Max、バンド幅max、保存インデックス数Max"
		SwK.WriteLine(strcc)
		mbfNx = (NxF + MbfMax) * (2 * MbfMax - 1)
		strcc = "   " + Str(NxMax) + ",   " + Str(MbfMax) + ",   " + Str(mbfNx)
		SwK.WriteLine(strcc)
	End Sub

	''' <summary>
	''' Writes one time step. For each flow path it writes each local point's original node number
	''' and its four Tff values, and updates the absolute-value maxima in VarMax, KVarMax and
	''' TimeVMax. Those maxima are never reset here, so they carry over all steps. It then writes
	''' one temperature per global node.
	''' </summary>
	Private Sub ResFile3TU(itime As Integer)
		'--------------------------------------
		Dim strcc As String
		Dim Ts1, Tsw As Integer
		Dim IK, IK1, IK2, MF, Nw As Integer
		Dim T1 As Double
		Dim Ts2 As Single
		Dim VarT(4) As Single

		SwK.WriteLine("-----------------------------------------------")
		strcc = "＜時間メッシュ番号、時間＞," + Str(itime) + "," + Str(FlowTh3DCom.TimeNew)
		SwK.WriteLine(strcc)

		For MF = 1 To FlowTh3DCom.MFlow
			SwK.WriteLine("-----------------------------------------------")
			strcc = "流路番号,  " + Str(MF)
			SwK.WriteLine(strcc)

			SwK.WriteLine("＊＊ 速度・圧力の出力 ＊＊")
			strcc = "＜節点番号、速度Ｕ、速度Ｖ、速度Ｗ、圧力＞"
			SwK.WriteLine(strcc)
			For IK = 1 To FlowTh3DCom.NpointF(MF)
				strcc = Str(FlowTh3DCom.NumTransRP(MF, IK))
				Nw = FlowTh3DCom.Ndim * (IK - 1)
				For IK1 = 1 To 4
					VarT(IK1) = CSng(FlowTh3DCom.Tff(MF, Nw + IK1))
					strcc = strcc + ",  " + Str(VarT(IK1))
				Next IK1
				SwK.WriteLine(strcc)

				' ***** Max. Velocity and Press. *****
				For IK2 = 1 To 4
					If Abs(VarT(IK2)) > Abs(VarMax(MF, IK2)) Then
						VarMax(MF, IK2) = VarT(IK2)
						KVarMax(MF, IK2) = FlowTh3DCom.NumTransRP(MF, IK)
						TimeVMax(MF, IK2) = FlowTh3DCom.TimeNew
					End If
				Next IK2
			Next IK
		Next MF

		SwK.WriteLine("-----------------------------------------------")
		SwK.WriteLine("＊＊ 温度の出力 ＊＊")
		strcc = "＜節点番号、流路番号、温度＞"
		SwK.WriteLine(strcc)
		For IK = 1 To FlowTh3DCom.Npoint
			Ts1 = FlowTh3DCom.NumTransF(IK)
			T1 = Tft(IK)
			Tsw = CInt(Int(T1))
			' The whole part comes from Int, which floors, and the fraction is rounded to
			' hundredths by CInt. For example, 12.346 becomes 12.35, and -1.25 is split as -2 +
			' 0.75 and written back as -1.25.
			Ts2 = CSng((CInt((T1 - Tsw) * 100.0#) / 100.0#) + Tsw)
			strcc = Str(IK) + ",  " + Str(Ts1) + ",  " + Str(Ts2)
			SwK.WriteLine(strcc)

			'     ******* Max. and Min. Temp. *****
			If IK = 1 And itime = 0 Then
				KTempRange(1) = 1
				KTempRange(2) = 1
				TempRange(1) = Ts2
				TempRange(2) = Ts2
				TTempRange(1) = 0.0#
				TTempRange(2) = 0.0#
			Else
				If Ts2 < TempRange(1) Then
					KTempRange(1) = IK
					TempRange(1) = Ts2
					TTempRange(1) = FlowTh3DCom.TimeNew
				ElseIf Ts2 > TempRange(2) Then
					KTempRange(2) = IK
					TempRange(2) = Ts2
					TTempRange(2) = FlowTh3DCom.TimeNew
				End If
			End If
		Next IK
	End Sub

	''' <summary>
	''' Writes one steady-iteration result: the iteration count, then per flow path the velocity
	''' error, the node values and a table of absolute maxima. Unlike ResFile3TU, the temperature
	''' range is reseeded at node 1 on every call, but VarMax is still not reset.
	''' </summary>
	Private Sub ResFile3U(ikb As Integer)
		'------------------------------------
		Dim strcc As String
		Dim VarName(4) As String
		Dim Ts1, Tsw As Integer
		Dim IK, IK1, IK2, MF, Nw As Integer
		Dim T1 As Single
		Dim Ts2 As Single
		Dim VarT(4) As Single

		strcc = "計算繰り返し回数," + Str(ikb)
		SwK.WriteLine(strcc)

		For MF = 1 To FlowTh3DCom.MFlow
			SwK.WriteLine("-----------------------------------------------")
			strcc = "流路番号,  " + Str(MF)
			SwK.WriteLine(strcc)
			strcc = "最大速度誤差,  " + Str(DvelFmax(MF))
			SwK.WriteLine(strcc)

			SwK.WriteLine("＊＊ 速度・圧力の出力 ＊＊")
			strcc = "＜節点番号、速度Ｕ、速度Ｖ、速度Ｗ、圧力＞"
			SwK.WriteLine(strcc)
			For IK = 1 To FlowTh3DCom.NpointF(MF)
				strcc = Str(FlowTh3DCom.NumTransRP(MF, IK))
				Nw = FlowTh3DCom.Ndim * (IK - 1)
				For IK1 = 1 To 4
					VarT(IK1) = CSng(FlowTh3DCom.Tff(MF, Nw + IK1))
					strcc = strcc + ",  " + Str(VarT(IK1))
				Next IK1
				SwK.WriteLine(strcc)

				' ***** Max. Velocity and Press. *****
				For IK2 = 1 To 4
					If Abs(VarT(IK2)) > Abs(VarMax(MF, IK2)) Then
						VarMax(MF, IK2) = VarT(IK2)
						KVarMax(MF, IK2) = FlowTh3DCom.NumTransRP(MF, IK)
					End If
				Next IK2
			Next IK

			'     *** Write end of Max. Data
			SwK.WriteLine("＜最大値データ＞")
			strcc = "注）絶対値の最大。"
			SwK.WriteLine(strcc)
			strcc = "変数項目、   最大値、         節点番号"
			SwK.WriteLine(strcc)
			VarName(1) = "速度Ｕ" : VarName(2) = "速度Ｖ" : VarName(3) = "速度Ｗ" : VarName(4) = "圧力"
			For IK2 = 1 To 4
				strcc = VarName(IK2) + ",  "
				' Space pads the label to column 10 and the value to column 30, so the table lines
				' up in fixed-width text.
				strcc = strcc + Space(10 - Len(strcc)) + Str(VarMax(MF, IK2)) + ",  "
				strcc = strcc + Space(30 - Len(strcc)) + Str(KVarMax(MF, IK2))
				SwK.WriteLine(strcc)
			Next IK2
		Next MF

		SwK.WriteLine("-----------------------------------------------")
		SwK.WriteLine("＊＊ 温度の出力 ＊＊")
		strcc = "＜節点番号、流路番号、温度＞"
		SwK.WriteLine(strcc)
		For IK = 1 To FlowTh3DCom.Npoint
			Ts1 = FlowTh3DCom.NumTransF(IK)
			T1 = CSng(Tft(IK))
			Tsw = CInt(Int(T1))
			' T1 is Single here, so the two-decimal truncation works on a value already narrowed
			' from Tft.
			Ts2 = CSng((CInt((T1 - Tsw) * 100.0F) / 100.0#) + Tsw)
			strcc = Str(IK) + ",  " + Str(Ts1) + ",  " + Str(Ts2)
			SwK.WriteLine(strcc)

			'   ******* Max. and Min. Temp. *****
			If IK = 1 Then
				KTempRange(1) = 1 : KTempRange(2) = 1
				TempRange(1) = Ts2 : TempRange(2) = Ts2
			Else
				If Ts2 < TempRange(1) Then
					KTempRange(1) = IK
					TempRange(1) = Ts2
				ElseIf Ts2 > TempRange(2) Then
					KTempRange(2) = IK
					TempRange(2) = Ts2
				End If
			End If
		Next IK

		'   *** Write end of Max. Data ***
		SwK.WriteLine("＜最低・最高温度データ＞")
		strcc = "変数項目、  値、              節点番号"
		SwK.WriteLine(strcc)
		For IK2 = 1 To 2
			Select Case IK2
				Case 1
					strcc = "TempMin"
				Case 2
					strcc = "TempMax"
			End Select
			strcc = strcc + ",  "
			' The pad widths 12 and 32 are two columns wider than the velocity table because the
			' labels TempMin and TempMax are longer.
			strcc = strcc + Space(12 - Len(strcc)) + Str(TempRange(IK2)) + ",  "
			strcc = strcc + Space(32 - Len(strcc)) + Str(KTempRange(IK2))
			SwK.WriteLine(strcc)
		Next IK2

	End Sub

End Class
