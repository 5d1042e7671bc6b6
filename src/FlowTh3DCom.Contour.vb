Option Strict Off
Option Explicit On

Imports System.Math

Partial Module FlowTh3DCom

    ''' <summary>
    ''' Colour of band k of NDisp: blue (1) through cyan, green and yellow to red (NDisp).
    ''' </summary>
    Public Function ContourColor(ByVal k As Integer) As Color
        Dim s As Single = If(NDisp > 1, 4.0! * (k - 1) / (NDisp - 1), 0)
        Select Case Int(s)
            Case 0 : Return Color.FromArgb(0, CInt(255 * s), 255)
            Case 1 : Return Color.FromArgb(0, 255, CInt(255 * (2 - s)))
            Case 2 : Return Color.FromArgb(CInt(255 * (s - 2)), 255, 0)
            Case Else : Return Color.FromArgb(255, CInt(255 * Max(0, 4 - s)), 0)
        End Select
    End Function

    ''' <summary>
    ''' Colours the face in KsurfPoint (its 8 nodes as SurfaceSet loops them) by the node values in
    ''' Tfp. The 8-node face functions (ShapeFunc's Shape(1..8) at u = 1, whose node order is that
    ''' loop) map a 4 x 4 grid of the face to the screen and give its values; each cell is cut into
    ''' two triangles, and each triangle is filled with PaintExe band by band (Kcolorfill 1) or gets
    ''' its contour lines in the level colours (Kcolorfill 0). The NDisp bands divide VdispMin to
    ''' VdispMax evenly; values below or above the range go to the first or last band.
    ''' </summary>
    Public Sub ContourFace(ByRef gr As Graphics)
        Const nsub As Integer = 4
        Dim xs(8), ys(8) As Single
        Dim gx(nsub, nsub), gy(nsub, nsub), gv(nsub, nsub) As Single
        Dim tx(3), ty(3), tv(3) As Single
        ' Cell corners 1 to 4 as offsets of the grid point (i, j); triangles 1-2-3 and 1-3-4.
        Dim di() As Integer = {0, -1, 0, 0, -1}, dj() As Integer = {0, -1, -1, 0, 0}
        Dim i, j, k, kc, kt As Integer

        For k = 1 To 8
            xs(k) = Xscreen(KsurfPoint(k)) : ys(k) = Yscreen(KsurfPoint(k))
            XYCalc(xs(k), ys(k))
        Next k
        For i = 0 To nsub
            For j = 0 To nsub
                ShapeFunc(0, 2.0 * i / nsub - 1.0, 2.0 * j / nsub - 1.0, 1.0)
                For k = 1 To 8
                    gx(i, j) += Shape(k) * xs(k)
                    gy(i, j) += Shape(k) * ys(k)
                    gv(i, j) += Shape(k) * Tfp(KsurfPoint(k))
                Next k
            Next j
        Next i
        For i = 1 To nsub
            For j = 1 To nsub
                For kt = 0 To 1
                    For k = 1 To 3
                        kc = If(k = 1, 1, k + kt)
                        tx(k) = gx(i + di(kc), j + dj(kc))
                        ty(k) = gy(i + di(kc), j + dj(kc))
                        tv(k) = gv(i + di(kc), j + dj(kc))
                    Next k
                    ContourTri(gr, tx, ty, tv)
                Next kt
            Next j
        Next i
    End Sub

    Private Sub ContourTri(ByRef gr As Graphics, ByVal tx() As Single, ByVal ty() As Single, ByVal tv() As Single)
        Dim px(8), py(8), pv(8), lev, r As Single
        Dim dv As Single = (VdispMax - VdispMin) / NDisp
        Dim k, k1, k2, n, j, j2 As Integer
        k1 = ContourBand(Min(tv(1), Min(tv(2), tv(3))))
        k2 = ContourBand(Max(tv(1), Max(tv(2), tv(3))))
        For k = k1 To k2
            Dim pn As New Pen(ContourColor(k))
            If Kcolorfill = 0 Then
                ' The level between bands k and k + 1 crosses two sides of the triangle.
                lev = VdispMin + k * dv : n = 0
                For j = 1 To 3
                    j2 = j Mod 3 + 1
                    If (tv(j) >= lev) <> (tv(j2) >= lev) Then
                        n += 1 : r = (lev - tv(j)) / (tv(j2) - tv(j))
                        px(n) = tx(j) + r * (tx(j2) - tx(j)) : py(n) = ty(j) + r * (ty(j2) - ty(j))
                    End If
                Next j
                If n = 2 Then gr.DrawLine(pn, px(1), py(1), px(2), py(2))
            Else
                For j = 1 To 3
                    px(j) = tx(j) : py(j) = ty(j) : pv(j) = tv(j)
                Next j
                n = 3
                If k > 1 Then ContourClip(n, px, py, pv, VdispMin + (k - 1) * dv, 1)
                If k < NDisp Then ContourClip(n, px, py, pv, VdispMin + k * dv, -1)
                For j = 1 To n
                    Xdraw(j) = px(j) : Ydraw(j) = py(j)
                Next j
                If n >= 3 Then PaintExe(gr, n, pn.Color, 0)
                ' Outlined in its colour on the same pixels, so that no background shows between pieces.
                For j = 1 To n
                    gr.DrawLine(pn, CInt(Xdraw(j) + 0.001), CInt(Ydraw(j) + 0.001), CInt(Xdraw(j Mod n + 1) + 0.001), CInt(Ydraw(j Mod n + 1) + 0.001))
                Next j
            End If
            pn.Dispose()
        Next k
    End Sub

    ''' <summary>Band 1 to NDisp of value v; band 1 also when the range is empty.</summary>
    Private Function ContourBand(ByVal v As Single) As Integer
        Dim x As Single = NDisp * (v - VdispMin) / (VdispMax - VdispMin)
        If x >= NDisp Then Return NDisp
        If Not x >= 1 Then Return 1
        Return Int(x) + 1
    End Function

    ''' <summary>Keeps the part of polygon 1..n where sg * (value - lev) is not negative.</summary>
    Private Sub ContourClip(ByRef n As Integer, ByVal px() As Single, ByVal py() As Single, ByVal pv() As Single, ByVal lev As Single, ByVal sg As Integer)
        Dim qx(8), qy(8), qv(8), a, b, r As Single
        Dim k, k2, m As Integer
        For k = 1 To n
            k2 = k Mod n + 1
            a = sg * (pv(k) - lev) : b = sg * (pv(k2) - lev)
            If a >= 0 Then m += 1 : qx(m) = px(k) : qy(m) = py(k) : qv(m) = pv(k)
            If (a >= 0) <> (b >= 0) Then
                m += 1 : r = a / (a - b)
                qx(m) = px(k) + r * (px(k2) - px(k)) : qy(m) = py(k) + r * (py(k2) - py(k)) : qv(m) = lev
            End If
        Next k
        n = m
        For k = 1 To m
            px(k) = qx(k) : py(k) = qy(k) : pv(k) = qv(k)
        Next k
    End Sub

End Module
