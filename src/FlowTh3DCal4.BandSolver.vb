' Assembles, constrains and solves banded linear systems for a finite element flow and heat model,
' and writes extreme values to a report. Element matrices in Ek are added into the band array Tk,
' where column mh is the diagonal and column c of row r stands for global column r + c - mh. Tf
' holds the right-hand side and, after solving, the unknowns. Fixed values are imposed with
' RestCond. A forward sweep (Solver1 or a block form) normalizes rows by their pivots and
' eliminates below them, then a backward sweep (Solver2 or a block form) substitutes upward.
' TempAnalysis chains these steps for a steady temperature field, with viscous heating from
' ShearRate.
Option Strict Off
Option Explicit On

Partial Public Class FlowTh3DCal4
	Inherits System.Windows.Forms.Form


	''' <summary>
	''' Writes to SwK one table per flow channel giving the largest absolute U, V, W velocity and
	''' pressure, each with its node number and time, then the lowest and highest temperature;
	''' columns are padded to fixed character offsets, so the text before each offset must be
	''' shorter than it, since Space rejects a negative count.
	''' </summary>
	Private Sub ResFile4TU()
		Dim Kstr As String, buf As String
		Dim TT(4) As String

		TT(1) = "速度Ｕ"
		TT(2) = "速度Ｖ"
		TT(3) = "速度Ｗ"
		TT(4) = "圧力"

		buf = "-------------------------------------------------------"

		SwK.WriteLine(buf)
		SwK.WriteLine("＜最大値データ＞")

		Kstr = "注）絶対値の最大。"
		SwK.WriteLine(Kstr)

		SwK.WriteLine(buf)

		Dim k As Integer, n As Integer
		For k = 1 To MFlow

			Kstr = "流路番号,  " & Str(k)
			SwK.WriteLine(Kstr)

			Kstr = "変数項目、   最大値、         節点番号、   時間"
			SwK.WriteLine(Kstr)

			For n = 1 To 4
				Kstr = TT(n) & ",  "
				' Example: the label plus ",  " is 6 characters, so Space(4) starts the value at
				' character 10; Str puts a leading space before non-negative numbers.
				Kstr = Kstr & Space(10 - Len(Kstr)) & Str(VarMax(k, n)) & ",  "
				Kstr = Kstr & Space(30 - Len(Kstr)) & Str(KVarMax(k, n)) & ",  "
				Kstr = Kstr & Space(42 - Len(Kstr)) & Str(TimeVMax(k, n))
				SwK.WriteLine(Kstr)
			Next n

		Next k
		SwK.WriteLine("-----------------------------------------------")

		SwK.WriteLine("＜最低・最高温度データ＞")

		Kstr = "変数項目、   値、         節点番号、   時間"
		SwK.WriteLine(Kstr)

		Dim KK As Integer
		For KK = 1 To 2

			' Index 1 of TempRange, KTempRange and TTempRange is the minimum, index 2 the maximum.
			Select Case KK
				Case 1
					Kstr = "TempMin"
				Case 2
					Kstr = "TempMax"
			End Select

			Kstr = Kstr & ",  "
			Kstr = Kstr & Space(12 - Len(Kstr)) & Str(TempRange(KK)) & ",  "
			' With Mstat = 0 the line ends at the node number; otherwise the time from TTempRange
			' follows at offset 44.
			If Mstat = 0 Then
				Kstr = Kstr & Space(32 - Len(Kstr)) & Str(KTempRange(KK))
			Else
				Kstr = Kstr & Space(32 - Len(Kstr)) & Str(KTempRange(KK)) & ",  "
				Kstr = Kstr & Space(44 - Len(Kstr)) & Str(TTempRange(KK))
			End If
			SwK.WriteLine(Kstr)
		Next KK

	End Sub

	''' <summary>
	''' Imposes the fixed value ub on unknown k: each coupling to column k in other rows is moved to
	''' their right side as Tk*ub and cleared, row k is cleared except for a unit diagonal, and
	''' Tf(k) becomes ub; only rows within mh-1 of k, clipped to 1..nx, can hold such couplings.
	''' </summary>
	Private Sub RestCond(ByVal k As Integer, ByVal mh As Integer, ByVal nx As Integer, ByVal ub As Double)
		Dim i As Integer, j As Integer, n As Integer, na As Integer, nt As Integer, k1 As Integer

		If k > 1 Then
			' In row i above k, column k sits at band index k-i+mh, and in row k, column i sits at
			' mh-k+i; e.g. mh=3, k=5, i=3 gives indices 5 and 1.
			k1 = k - mh + 1
			If k1 < 1 Then
				k1 = 1
			End If

			For i = k1 To k - 1
				j = k - i + mh
				n = mh - k + i
				If ub <> 0 Then
					Tf(i) = Tf(i) - Tk(i, j) * ub
				End If

				Tk(i, j) = 0
				Tk(k, n) = 0
			Next i
		End If

		' For row i = k+j-1 below k, column k sits at mh-j+1 and row k's column i at mh+j-1; k1
		' stops the loop at row nx.
		If k < nx Then
			k1 = mh
			If k + mh - 1 > nx Then
				k1 = nx - k + 1
			End If

			For j = 2 To k1
				i = k + j - 1
				n = mh + j - 1
				na = mh - j + 1
				If ub <> 0 Then
					Tf(i) = Tf(i) - Tk(i, na) * ub
				End If

				Tk(k, n) = 0
				Tk(i, na) = 0
			Next j
		End If
		Tk(k, mh) = 1
		Tf(k) = ub

	End Sub

	''' <summary>
	''' Forms the velocity gradient at the current integration point; bf returns
	''' 2(du/dx²+dv/dy²+dw/dz²) plus the squared shear sums, and gd the square root of the shear
	''' part alone, which TempAnalysis uses as heat source factor and shear rate.
	''' </summary>
	Private Sub ShearRate(ByRef bf As Double, ByVal dj As Double, ByRef gd As Double)
		Dim dudx(3) As Double, dvdy(3) As Double, dwdz(3) As Double, sh As Double
		Dim wu(3) As Double, wv(3) As Double, ww(3) As Double, wi As Integer
		Dim sx As Double, sy As Double, sz As Double, nj As Integer, hd As Double
		Dim i As Integer, j As Integer, k As Integer, ks As Integer, n As Integer
		Dim UV(3, 3) As Double, m As Integer, MU As Integer
		Dim f0 As Double, sx0 As Double, sy0 As Double, sz0 As Double

		' For each of the 20 nodes, nodal UE, VE, WE values are weighted by Ds, Dt, Du and summed
		' into UV, row = velocity component, column = weight direction.
		MU = 20
		For j = 1 To MU

			k = 4 * j - 3
			For i = 0 To 2

				n = NPrefer(k + i)
				Select Case i
					Case 0 : hd = UE(j)
					Case 1 : hd = VE(j)
					Case 2 : hd = WE(j)
				End Select

				sx = Ds(j) * hd
				sy = Dt(j) * hd
				sz = Du(j) * hd
				Select Case i
					Case 0
						UV(0, 0) = UV(0, 0) + sx
						UV(0, 1) = UV(0, 1) + sy
						UV(0, 2) = UV(0, 2) + sz
					Case 1
						UV(1, 0) = UV(1, 0) + sx
						UV(1, 1) = UV(1, 1) + sy
						UV(1, 2) = UV(1, 2) + sz
					Case 2
						UV(2, 0) = UV(2, 0) + sx
						UV(2, 1) = UV(2, 1) + sy
						UV(2, 2) = UV(2, 2) + sz
				End Select
			Next i

		Next j

		' Each row of UV is mapped through RinvJ and divided by dj, so dudx, dvdy and dwdz each
		' hold the whole gradient of u, v and w, indices 0, 1, 2 for x, y, z.
		For j = 0 To 2
			sx0 = 0
			sy0 = 0
			sz0 = 0
			For i = 0 To 2
				sx0 = sx0 + UV(0, i) * RinvJ(j + 1, i + 1)
				sy0 = sy0 + UV(1, i) * RinvJ(j + 1, i + 1)
				sz0 = sz0 + UV(2, i) * RinvJ(j + 1, i + 1)
			Next i
			dudx(j) = sx0 / dj
			dvdy(j) = sy0 / dj
			dwdz(j) = sz0 / dj
		Next j

		' Shear sums are du/dy+dv/dx, dv/dz+dw/dy, dw/dx+du/dz; example: u = 3y alone gives sx0 =
		' 3, f0 = 9, gd = 3, sh = 0, bf = 9.
		sx0 = dudx(1) + dvdy(0)
		sy0 = dvdy(2) + dwdz(1)
		sz0 = dwdz(0) + dudx(2)
		f0 = sx0 * sx0 + sy0 * sy0 + sz0 * sz0
		gd = Math.Sqrt(f0)
		sh = 2 * (dudx(0) ^ 2 + dvdy(1) ^ 2 + dwdz(2) ^ 2)
		bf = f0 + sh

	End Sub

	''' <summary>
	''' Forward elimination without row exchange over rows 1..nx-1: each row's upper entries and Tf
	''' are divided by its diagonal, then subtracted from the rows below that reach its column; the
	''' diagonal keeps its value and row nx is not normalized, so the caller divides Tf(nx) by
	''' Tk(nx, mh) before Solver2.
	''' </summary>
	Private Sub Solver1(ByRef ierror As Integer, ByVal mh As Integer, ByVal nx As Integer)
		Dim df As Double, m As Integer, kk As Integer
		Dim i As Integer, j As Integer, dc As Double
		Dim k As Integer, n As Integer, n1 As Integer
		Dim Km As Integer = 0
		Dim X() As Double
		ReDim X(mh)
		Dim wrkd As Double = 0

		Dim g As Graphics = PictureBox2.CreateGraphics
		Dim f As New Font("ＭＳ ゴシック", 9)
		Dim b As Brush = New SolidBrush(Color.Black)
		Dim Str0 As String = ""
		Dim Msg As String = "ｿﾙﾊﾞｰ1 計算中   "
		If Mstat > 0 Then
			Msg = "時間" & Str(TimeNew) & "   " & Msg
		End If
		Call TimCal(1, Str0)
		Msg = Msg & Str0
		g.Clear(Color.White)
		g.DrawString(Msg, f, b, 1, 1)

		ierror = 0
		m = 0
		' A pivot below 1E-32 in magnitude stops with ierror = -1 after the drawing objects are
		' released.
		wrkd = 1.0E-32
		For k = 1 To nx - 1

			' n1 counts band columns from the diagonal that stay within nx; e.g. nx=10, mh=4, k=8
			' gives n1=3.
			n1 = mh
			If k + mh - 1 > nx Then
				n1 = nx - k + 1
			End If
			dc = Tk(k, mh)
			If Math.Abs(dc) < wrkd Then
				Msg = "ｿﾙﾊﾞｰ1でﾋﾟﾎﾞｯﾄが0になりました！"
				MsgBox(Msg, MsgBoxStyle.OkOnly, "計算エラー")
				ierror = -1
				g.Dispose()
				f.Dispose()
				b.Dispose()
				Return
			End If

			For j = 2 To n1
				i = mh + j - 1
				X(j) = Tk(k, i) / dc
				Tk(k, i) = X(j)
			Next j
			Tf(k) = Tf(k) / dc

			' Row kk = k+m-1 holds column k at band index mh-m+1, and its column k+j-1 at j-m+mh,
			' where dc*X(j) is subtracted.
			For m = 2 To n1
				kk = m + k - 1
				n = mh - m + 1
				dc = Tk(kk, n)
				If dc <> 0 Then
					For j = 2 To n1
						If X(j) <> 0 Then
							i = j - m + mh
							Tk(kk, i) = Tk(kk, i) - dc * X(j)
						End If
					Next j
					Tf(kk) = Tf(kk) - dc * Tf(k)
				End If
			Next m
			' Every 1000 rows the status line is redrawn with the row number and DoEvents lets the
			' form respond.
			If Km < 999 Then
				Km = Km + 1
			Else
				Msg = "ｿﾙﾊﾞｰ1 計算中  k=" & Str(k) & "  "
				If Mstat > 0 Then
					Msg = "時間" & Str(TimeNew) & "   " & Msg
				End If
				Call TimCal(1, Str0)
				Msg = Msg & Str0
				g.Clear(Color.White)
				g.DrawString(Msg, f, b, 1, 1)
				Application.DoEvents()
				Km = 0
			End If
		Next k
		g.Dispose()
		f.Dispose()
		b.Dispose()

	End Sub

	''' <summary>
	''' Forward elimination for global rows k1..k2 held in local Tk rows 1..k2-k1+1, with Tf indexed
	''' globally as mx+k1-1; the whole stored band from the diagonal to i1 is divided by the pivot,
	''' so the diagonal becomes 1 and, with n = mh, each following row's entry in the pivot column
	''' is cleared by the same update.
	''' </summary>
	Private Sub Solver1D(ByRef ierror As Integer, ByVal mh As Integer, ByVal k1 As Integer, ByVal k2 As Integer, ByVal nn As Integer)
		Dim df As Double
		Dim m As Integer, kk As Integer
		Dim i As Integer, j As Integer, dc As Double
		Dim k As Integer, n As Integer, mx As Integer
		Dim i1 As Integer, i2 As Integer, nk As Integer, xx() As Double
		Dim Str0 As String, g As Graphics = PictureBox2.CreateGraphics
		Dim f As New Font("ＭＳ ゴシック", 9)
		Dim b As Brush = New SolidBrush(Color.Black)
		Str0 = ""
		Dim Msg As String = "温度ｿﾙﾊﾞｰ1 計算中   "
		Call TimCal(1, Str0)
		Msg = Msg & Str0
		g.Clear(Color.White)
		g.DrawString(Msg, f, b, 1, 1)

		ierror = 0
		' nk = 2mh-1 is the full band width; i1 cuts it where the row would pass Npoint, and kk,
		' the last local row reached, is clipped to nn.
		nk = 2 * mh - 1
		ReDim xx(nk)
		k = 0
		For mx = 1 To k2 - k1 + 1

			kk = mx + mh - 1
			If kk > nn Then
				kk = nn
			End If
			i1 = nk
			If mx - mh + nk > Npoint Then
				i1 = Npoint - mx + mh
			End If

			dc = Tk(mx, mh)
			' Only an exact zero pivot is rejected here, reported with local row mx.
			If dc = 0.0# Then
				Str0 = "計算実行エラー"
				MsgBox("温度解析の変数番号" & LTrim(Str(mx)) & "で" & _
					   "ピボット変数が０になりました。", MsgBoxStyle.OkOnly, Str0)
				ierror = -1
				g.Dispose()
				f.Dispose()
				b.Dispose()
				Return
			End If
			For i2 = mh To i1
				xx(i2) = Tk(mx, i2) / dc
				Tk(mx, i2) = xx(i2)
			Next i2
			Tf(mx + k1 - 1) = Tf(mx + k1 - 1) / dc

			For i2 = mx + 1 To kk
				i = i2 - mx
				dc = Tk(i2, mh - i)
				If dc <> 0# Then
					For n = mh To i1
						If xx(n) <> 0# Then
							Tk(i2, n - i) = Tk(i2, n - i) - dc * xx(n)
						End If
					Next n
					Tf(i2 + k1 - 1) = Tf(i2 + k1 - 1) - dc * Tf(mx + k1 - 1)
				End If
			Next i2
			If k < 999 Then
				k = k + 1
			Else
				Msg = "温度ｿﾙﾊﾞｰ1 計算中  k=" & Str(mx) & "  "
				Call TimCal(1, Str0)
				Msg = Msg & Str0
				g.Clear(Color.White)
				g.DrawString(Msg, f, b, 1, 1)
				Application.DoEvents()
				k = 0
			End If
		Next mx
		g.Dispose()
		f.Dispose()
		b.Dispose()

	End Sub

	''' <summary>
	''' Same block elimination as Solver1D for the flow system, except that the band end is clipped
	''' by nn, a pivot below 1E-32 in magnitude is rejected, and the status text shows the time when
	''' Mstat &gt; 0.
	''' </summary>
	Private Sub Solver1SD(ByRef ierror As Integer, ByVal mh As Integer, ByVal k1 As Integer, _
								   ByVal k2 As Integer, ByVal nn As Integer)
		Dim df As Double
		Dim m As Integer, kk As Integer
		Dim i As Integer, j As Integer, dc As Double
		Dim k As Integer, n As Integer, mx As Integer
		Dim i1 As Integer, i2 As Integer, nk As Integer, xx() As Double
		Dim wrkd As Double = 0.0#

		Dim g As Graphics = PictureBox2.CreateGraphics
		Dim f As New Font("ＭＳ ゴシック", 9)
		Dim b As Brush = New SolidBrush(Color.Black)
		Dim Str0 As String = ""
		Dim Msg As String = "流れｿﾙﾊﾞｰ1 計算中   "
		If Mstat > 0 Then
			Msg = "時間" & Str(TimeNew) & "   " & Msg
		End If
		Call TimCal(1, Str0)
		Msg = Msg & Str0
		g.Clear(Color.White)
		g.DrawString(Msg, f, b, 1, 1)

		ierror = 0
		k = 0
		nk = 2 * mh - 1
		ReDim xx(nk)
		wrkd = 1.0E-32
		For mx = 1 To k2 - k1 + 1
			kk = mx + mh - 1
			If kk > nn Then
				kk = nn
			End If
			i1 = nk
			If mx - mh + nk > nn Then
				i1 = nn - mx + mh
			End If
			dc = Tk(mx, mh)
			If Math.Abs(dc) < wrkd Then
				Msg = "ｿﾙﾊﾞｰ1でﾋﾟﾎﾞｯﾄが0になりました！"
				MsgBox(Msg, MsgBoxStyle.OkOnly, "計算エラー")
				ierror = -1
				g.Dispose()
				f.Dispose()
				b.Dispose()
				Return
			End If
			For i2 = mh To i1
				xx(i2) = Tk(mx, i2) / dc
				Tk(mx, i2) = xx(i2)
			Next i2
			Tf(mx + k1 - 1) = Tf(mx + k1 - 1) / dc

			For i2 = mx + 1 To kk
				i = i2 - mx
				dc = Tk(i2, mh - i)
				If dc <> 0# Then
					For n = mh To i1
						If xx(n) <> 0# Then
							Tk(i2, n - i) = Tk(i2, n - i) - dc * xx(n)
						End If
					Next n
					Tf(i2 + k1 - 1) = Tf(i2 + k1 - 1) - dc * Tf(mx + k1 - 1)
				End If
			Next i2
			If k < 999 Then
				k = k + 1
			Else
				Msg = "ｿﾙﾊﾞｰ1 計算中  k=" & Str(mx) & "  "
				If Mstat > 0 Then
					Msg = "時間" & Str(TimeNew) & "   " & Msg
				End If
				Call TimCal(1, Str0)
				Msg = Msg & Str0
				g.Clear(Color.White)
				g.DrawString(Msg, f, b, 1, 1)
				Application.DoEvents()
				k = 0
			End If
		Next mx
		g.Dispose()
		f.Dispose()
		b.Dispose()

	End Sub

	''' <summary>
	''' Back substitution upward from nx-1: each Tf(kk) loses its normalized upper entries times the
	''' values already solved to its right; no division is needed because Solver1 already divided
	''' each row by its pivot, and Tf then holds the solution.
	''' </summary>
	Private Sub Solver2(ByVal mh As Integer, ByVal nx As Integer)
		Dim ss As Double
		Dim m As Integer, kk As Integer
		Dim i As Integer, j As Integer
		Dim k As Integer, n As Integer, n1 As Integer

		Dim g As Graphics = PictureBox2.CreateGraphics
		Dim f As New Font("ＭＳ ゴシック", 9)
		Dim b As Brush = New SolidBrush(Color.Black)
		Dim Str0 As String = ""
		Dim Msg As String = "ｿﾙﾊﾞｰ2 計算中   "
		If Mstat > 0 Then
			Msg = "時間" & Str(TimeNew) & "   " & Msg
		End If
		Call TimCal(1, Str0)
		Msg = Msg & Str0
		g.Clear(Color.White)
		g.DrawString(Msg, f, b, 1, 1)

		For kk = nx - 1 To 1 Step -1
			ss = 0
			n1 = mh
			If kk + mh - 1 > nx Then
				n1 = nx - kk + 1
			End If

			For k = 2 To n1
				m = k + kk - 1
				n = mh + k - 1
				ss = ss + Tk(kk, n) * Tf(m)
			Next k
			Tf(kk) = Tf(kk) - ss
		Next kk
		g.Dispose()
		f.Dispose()
		b.Dispose()

	End Sub

	''' <summary>
	''' Back substitution for global rows k2 down to k1, reading local Tk row mx-k1+1 whose diagonal
	''' Solver1D set to 1; Tf values after mx within the band, including rows past k2, must already
	''' be final.
	''' </summary>
	Private Sub Solver2D(ByVal mh As Integer, ByVal k1 As Integer, ByVal k2 As Integer)
		Dim ss As Double
		Dim m As Integer, kk As Integer
		Dim j As Integer, n1 As Integer
		Dim i As Integer, n As Integer, mx As Integer

		Dim g As Graphics = PictureBox2.CreateGraphics
		Dim f As New Font("ＭＳ ゴシック", 9)
		Dim b As Brush = New SolidBrush(Color.Black)
		Dim Str0 As String = ""
		Dim Msg As String = "温度ｿﾙﾊﾞｰ2 計算中   "
		Call TimCal(1, Str0)
		Msg = Msg & Str0
		g.Clear(Color.White)
		g.DrawString(Msg, f, b, 1, 1)

		For mx = k2 To k1 Step -1
			ss = 0
			n1 = mh
			If mx + mh - 1 > Npoint Then
				n1 = Npoint - mx + 1
			End If

			For j = 2 To n1
				kk = j + mx - 1
				n = mh + j - 1
				ss = ss + Tk(mx - k1 + 1, n) * Tf(kk)
			Next j
			Tf(mx) = Tf(mx) - ss
		Next mx
		g.Dispose()
		f.Dispose()
		b.Dispose()

	End Sub

	''' <summary>
	''' The band is clipped at the end of Tf only; the band entries past the last unknown are 0.
	''' </summary>
	Private Sub Solver2SD(ByVal mh As Integer, ByVal k1 As Integer, ByVal k2 As Integer)
		Dim ss As Double
		Dim kk As Integer
		Dim j As Integer, m As Integer
		Dim i As Integer, n As Integer, mx As Integer
		Dim g As Graphics = PictureBox2.CreateGraphics
		Dim f As New Font("ＭＳ ゴシック", 9)
		Dim b As Brush = New SolidBrush(Color.Black)
		Dim Str0 As String = ""
		Dim Msg As String = "流れｿﾙﾊﾞｰ2 計算中   "
		If Mstat > 0 Then
			Msg = "時間" & Str(TimeNew) & "   " & Msg
		End If
		Call TimCal(1, Str0)
		Msg = Msg & Str0
		g.Clear(Color.White)
		g.DrawString(Msg, f, b, 1, 1)

		For mx = k2 To k1 Step -1
			ss = 0
			' Example: UBound(Tf) = 100, mx = 98, mh = 5 runs kk = 2..3, reading Tf(99) and
			' Tf(100).
			For kk = 2 To Math.Min(mh, UBound(Tf) - mx + 1)
				m = kk + mx - 1
				n = mh + kk - 1
				ss = ss + Tk(mx - k1 + 1, n) * Tf(m)
			Next kk
			Tf(mx) = Tf(mx) - ss
		Next mx
		g.Dispose()
		f.Dispose()
		b.Dispose()

	End Sub

	''' <summary>
	''' Adds Ek into Tk: entry (m, j) goes to row NPrefer(m), band column NPrefer(j)+mh-NPrefer(m),
	''' skipping entries whose equation number is not positive; e.g. mh=50, row 120, column 125
	''' lands in band column 55.
	''' </summary>
	Private Sub Store(ByVal mh As Integer)
		Dim m As Integer, n As Integer, i As Integer, j As Integer
		Dim k As Integer, n1 As Integer, i1 As Integer, i2 As Integer
		Dim na As Integer = 20

		For m = 1 To Nvf
			n = NPrefer(m)
			If n > 0 Then
				For j = 1 To Nvf
					k = NPrefer(j)
					If k > 0 Then
						k = k + mh - n
						Tk(n, k) = Tk(n, k) + Ek(m, j)
					End If
				Next j
			End If
		Next m

		' Node m's four entries are at NPrefer positions 4m-3..4m, and ForceB(m, n) is added only
		' when KBodyForce > 0 or Mstat > 0.
		If KBodyForce > 0 Or Mstat > 0 Then
			For m = 1 To na
				i = 4 * m - 3
				For n = 1 To 4
					k = i + n - 1
					n1 = NPrefer(k)
					If n1 > 0 Then
						Tf(n1) = Tf(n1) + ForceB(m, n)
					End If
				Next n

			Next m
		End If

	End Sub

	''' <summary>
	''' Temperature assembly of the 20 by 20 Ek through NPrefT with the band rule of Store; node
	''' numbers are used without a sign check and Tf is left to the caller.
	''' </summary>
	Private Sub Store2(ByVal mh As Integer)
		Dim k As Integer, m As Integer, n As Integer
		Dim k1 As Integer, n1 As Integer, i As Integer, j As Integer
		Dim na As Integer = 20

		For k = 1 To na
			k1 = NPrefT(k)
			For m = 1 To na
				i = NPrefT(m) + mh - k1
				Tk(k1, i) = Tk(k1, i) + Ek(k, m)
			Next m
		Next k

	End Sub

	''' <summary>
	''' Like Store2 but only for global rows nbase+i1..nbase+i2, kept in local row k1-nbase; the
	''' band column still uses the global row, so local rows keep their band layout.
	''' </summary>
	Private Sub Store2D(ByVal mh As Integer, ByVal nbase As Integer, ByVal i1 As Integer, ByVal i2 As Integer)
		Dim k As Integer, m As Integer, n As Integer
		Dim k1 As Integer, n1 As Integer, i As Integer, j As Integer
		Dim Npr As Integer, nrow1 As Integer, nrow2 As Integer
		Dim na As Integer = 20

		nrow1 = nbase + i1
		nrow2 = nbase + i2

		For k = 1 To na
			k1 = NPrefT(k)
			If nrow1 <= k1 And k1 <= nrow2 Then
				n1 = k1 - nbase
				For m = 1 To na
					i = NPrefT(m) + mh - k1
					Tk(n1, i) = Tk(n1, i) + Ek(k, m)
				Next m
			End If
		Next k

	End Sub

	''' <summary>
	''' This is Store restricted to one block of rows: Tk takes the local row n - nbase, Tf the global
	''' row, as the partitioned solvers read it.
	''' </summary>
	Private Sub StoreD(ByVal mh As Integer, ByVal nbase As Integer, ByVal i1 As Integer, ByVal i2 As Integer)
		Dim m As Integer, n As Integer, i As Integer, j As Integer
		Dim k As Integer, n1 As Integer
		Dim k1 As Integer, nr As Integer
		Dim Npr As Integer, nrow1 As Integer, nrow2 As Integer
		Dim na As Integer = 20

		nrow1 = nbase + i1
		nrow2 = nbase + i2

		For m = 1 To Nvf
			n = NPrefer(m)
			' Only the row is range-checked, since a band column depends only on the distance
			' between the two equation numbers.
			If nrow1 <= n And n <= nrow2 Then
				n1 = n - nbase
				For j = 1 To Nvf
					k = NPrefer(j)
					If k > 0 Then
						k = k + mh - n
						Tk(n1, k) = Tk(n1, k) + Ek(m, j)
					End If
				Next j
			End If
		Next m

		If KBodyForce > 0 Or Mstat > 0 Then
			For m = 1 To na
				i = 4 * m - 3
				For n = 1 To 4
					k = i + n - 1
					n1 = NPrefer(k)
					If nrow1 <= n1 And n1 <= nrow2 Then
						Tf(n1) = Tf(n1) + ForceB(m, n)
					End If
				Next n
			Next m
		End If

	End Sub

	''' <summary>
	''' Solves the steady temperature field: clears Tk and Tf, applies flux, heat transfer and
	''' internal heat, integrates each element over Ngaus³ Gauss points, assembles with Store2,
	''' fixes temperatures with RestCond, and solves with Solver1 and Solver2, leaving nodal
	''' temperatures in Tf unless ierror &lt; 0.
	''' </summary>
	Private Sub TempAnalysis(ByRef ierror As Integer, ByRef ik As Integer, ByVal mbht As Integer)
		Dim j As Integer, m As Integer, n As Integer
		Dim i As Integer, k As Integer, n1 As Integer, mh As Integer
		Dim ii As Integer, ij As Integer, ddd As Double, RFlow As Integer
		Dim hd As Double, hd1 As Double, ngas As Integer = 0
		Dim rho As Double, rmy As Double, rlam As Double
		Dim rk1 As Double, s0 As Double, h0 As Double
		Dim dw As Double, dgb As Double, dgu As Double, dgv As Double, dgw As Double
		Dim mb As Integer = 20, sk As Double, hk As Double, gx As Double, gy As Double, gz As Double
		Dim dgx As Double, dgy As Double, dgz As Double, dgd As Double, tgt As Double
		Dim hk1 As Double, gx2 As Double
		Dim i1 As Integer

		' mh = 2mbht-1 is the full band width used only for clearing; every band routine below
		' takes mbht, the diagonal column.
		mh = mbht + mbht - 1

		For i = 1 To Npoint
			Tf(i) = 0
			For j = 1 To mh
				Tk(i, j) = 0
			Next j
		Next i

		If Nflux > 0 Then
			Call HeatFluxSet()
		End If

		If Namb > 0 Then
			Call HeatTrans(mbht)
		End If

		' End terminates the whole application after the message.
		If Nrad > 0 Then
			MsgBox("放射境界は定常解析で適用できません！", MsgBoxStyle.OkOnly, "解析エラー")
			End
		End If

		If Nqint > 0 Then
			Call QHeat()
		End If

		m = 0
		For n = 1 To Nelem

			k = NumMat(n)
			RFlow = MatRF(k)
			rho = Rou(k)
			hk = rho * Ctherm(k)
			rlam = Rlamda(k)

			For i = 1 To mb
				For j = 1 To mb
					Ek(i, j) = 0
				Next j
			Next i

			Call CalcPrep(RFlow, n)

			ngas = 0
			For ii = 1 To Ngaus
				gz = PosGaus(ii)
				For i = 1 To Ngaus
					gy = PosGaus(i)
					For ij = 1 To Ngaus
						gx = PosGaus(ij)
						ngas = ngas + 1
						Call ShapeFunc(1, gz, gy, gx)
						Call JacobElem(n, 1, ngas, dgd)
						' ddd is dgd times the three Gauss weights; ShearRate takes the same dgd
						' as its divisor, so it runs after ShapeFunc and JacobElem for that point.
						ddd = dgd * WeightG(ii) * WeightG(i) * WeightG(ij)
						If RFlow > 0 Then
							Call ShearRate(s0, dgd, h0)
							rmy = Rmyu(k)
							If Kvisc(k) > 0 Then
								tgt = TG(ngas)
								Call ViscEqua(k, rmy, h0, tgt)
							End If
							' Viscosity times the dissipation s0 becomes the source
							' Shape(i1)*rk1*ddd added to Tf.
							rk1 = rmy * s0
							For i1 = 1 To mb
								For j = 1 To mb
									sk = Dx(i1) * Dx(j) + Dy(i1) * Dy(j) + Dz(i1) * Dz(j)
									gx2 = UG(ngas) * Dx(j) + VG(ngas) * Dy(j) + WG(ngas) * Dz(j)
									dw = Shape(i1) * gx2
									' Conduction rlam times the gradient product plus rho*c times
									' Shape(i1) times the point velocity dotted with shape j's
									' gradient; the advection part makes Ek unsymmetric.
									Ek(i1, j) = Ek(i1, j) + (rlam * sk + hk * dw) * ddd
								Next j
								n1 = NPrefT(i1)
								Tf(n1) = Tf(n1) + Shape(i1) * rk1 * ddd
							Next i1
						Else
							For i1 = 1 To mb
								For j = 1 To mb
									sk = Dx(i1) * Dx(j) + Dy(i1) * Dy(j) + Dz(i1) * Dz(j)
									Ek(i1, j) = Ek(i1, j) + rlam * sk * ddd
								Next j
							Next i1
						End If
					Next ij
				Next i
			Next ii

			Call Store2(mbht)

			' DoEvents runs once every 100 elements.
			If m < 99 Then
				m = m + 1
			Else
				Application.DoEvents()
				m = 0
			End If
		Next n

		' Fixed temperatures are applied after assembly, since RestCond moves the assembled
		' couplings into Tf.
		For n = 1 To Npoint
			If NTrest(n) > 0 Then
				ddd = TempFix(n)
				Call RestCond(n, mbht, Npoint, ddd)
			End If
		Next n

		Application.DoEvents()

		Call Solver1(ierror, mbht, Npoint)
		If ierror < 0 Then
			Return
		End If

		' Solver1 stops at row Npoint-1, so the last row is divided here before back substitution.
		Tf(Npoint) = Tf(Npoint) / Tk(Npoint, mbht)

		Application.DoEvents()

		Call Solver2(mbht, Npoint)

	End Sub

End Class
