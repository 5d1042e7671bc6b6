''' <summary>
''' A form that draws a perspective view of a 3D element mesh into the bitmap PicImage and lets the
''' user rotate, zoom, pan, pick faces and step back through earlier views. Most actions set a few
''' flag fields (InitFlag, KparamChange, KindRot, KmouseDrag, ZRotate) and then call InitDrawExe or
''' ReDrawExe. Both of these run DrawExecute, which reads the controls through ParamInp, recenters
''' and transforms the model when InitFlag is 0, and recomputes the projection and face order when
''' KparamChange is set. It then paints faces with SurfaceDraw2 and records the view settings in a
''' nine-slot history that Button6 walks back through. Wheel zoom and middle-button panning only
''' repaint the stored bitmap onto the control, scaled by DrawRatio and shifted by Xmove/Ymove, so
''' every mouse position must be mapped back through those values before it is used as a bitmap
''' coordinate.
''' </summary>
Public Class FL3DDraw

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Off-screen image that every full draw renders into. It is reallocated whenever PictureBox1
    ''' changes size, because InitDrawExe draws at the bitmap's own size.
    ''' </summary>
    Dim PicImage As Bitmap
    ''' <summary>
    ''' 0 makes DrawExecute recenter the model and apply ZRotate; 2 keeps the current transformed
    ''' model. InitDrawExe resets it to 2 after each draw. TextInputAll and ResizeEnd only act when
    ''' it is above 0.
    ''' </summary>
    Dim InitFlag As Integer
    ''' <summary>
    ''' Set to -1 only while Button6 restores a history slot, so that DrawExecute does not record
    ''' the restored view as a new entry.
    ''' </summary>
    Dim Kbackward As Integer
    Dim KdispBound As Integer
    ''' <summary>
    ''' Element number typed in TextBox3. When it is nonzero, DrawExecute draws that one element
    ''' alone; 0 draws the whole KE1..KE2 range.
    ''' </summary>
    Dim KdispElem As Integer
    ''' <summary>
    ''' Mirrors CheckBox5; when it is set, SurfaceDraw2 paints faces flagged in KsurfTB red and
    ''' circles nodes flagged in KpointTB.
    ''' </summary>
    Dim KdispTB As Integer
    Dim KeyCtrl As Integer
    ''' <summary>
    ''' KeyShift and KeyCtrl are set on KeyDown while the modifier is held and cleared on any KeyUp.
    ''' They switch a left drag between rotation (Shift), handing the selection to FlowTh3DDraw1
    ''' (Ctrl) and the zoom-area prompt (neither).
    ''' </summary>
    Dim KeyShift As Integer
    ''' <summary>
    ''' 1 marks a draw that only changes orientation or layout: it is not recorded in history, and
    ''' it uses OuterReset instead of InnerCheck2. DrawExecute clears it after every draw.
    ''' </summary>
    Dim KindRot As Integer
    ''' <summary>
    ''' 0 is idle. 1 means a left press started a frame, or that an area zoom is drawing, which
    ''' skips recentering. 2 means a dashed frame is on screen and must be drawn again to erase it.
    ''' </summary>
    Dim KmouseDrag As Integer
    ''' <summary>
    ''' 0 reuses the last projection. 1 recomputes it and resets the eye height from HFactor. 2
    ''' recomputes it but keeps the Eyeh set by a Shift-drag rotation.
    ''' </summary>
    Dim KparamChange As Integer
    ''' <summary>
    ''' 0 lets WallHide drop elements whose material kind is nonzero; 1 keeps them and paints them
    ''' white.
    ''' </summary>
    Dim KwallDisp As Integer
    ''' <summary>
    ''' Index of the newest history slot, from 0 to 8. Callers increment it before a draw that
    ''' should open a new slot; a draw without the increment overwrites the newest slot.
    ''' </summary>
    Dim Nstore As Integer
    ''' <summary>
    ''' Screen scale of PicImage, multiplied by 1.1 or 0.9 per wheel step and reset to 1 by every
    ''' full draw.
    ''' </summary>
    Dim DrawRatio As Single
    ''' <summary>
    ''' Xm0/Ym0 hold the middle-button press point and Xm1/Ym1 the latest pan point; Xmb/Ymb hold
    ''' the left-button press point, or the last point during a Shift drag.
    ''' </summary>
    Dim Xm0, Ym0, Xm1, Ym1, Xmb, Ymb As Single
    ''' <summary>
    ''' Pixel offset of the bitmap's top-left corner on the control. A control point maps to a
    ''' bitmap point as (e.X - Xmove) / DrawRatio.
    ''' </summary>
    Dim Xmove, Ymove As Single
    Dim XYfocus As System.Drawing.Rectangle
    ''' <summary>
    ''' The *Store arrays form the view history, indexed by slot 0..8, each slot saving one drawn
    ''' view's settings.
    ''' </summary>
    Dim KdispBStore(8) As Integer
    Dim KdispEStore(8) As Integer
    Dim KdispPStore(8) As Integer
    Dim KdispSStore(8) As Integer
    Dim KdispTBStore(8) As Integer
    ''' <summary>
    ''' History copy of KdrawElem indexed (slot, element), sized (8, Nelem) in Load.
    ''' </summary>
    Dim KdrawStore(,) As Integer
    Dim KE1Store(8) As Integer
    Dim KE2Store(8) As Integer
    Dim KElemStore(8) As Integer
    Dim KMDragStore(8) As Integer
    Dim KmouseEStore(8) As Integer
    Dim KmouseSStore(8) As Integer
    ''' <summary>
    ''' KpointBound and KpointTB are per-node 0/1 flags; KsurfBound and KsurfTB are per-(element,
    ''' face 1..6) flags. CondSet fills all four after DrawExecute reallocates them.
    ''' </summary>
    Dim KpointBound() As Integer
    Dim KpointTB() As Integer
    Dim KrearStore(8) As Integer
    Dim KsizeStore(8) As Integer
    Dim KsurfBound(,) As Integer
    Dim KsurfTB(,) As Integer
    Dim DistFStore(8) As Single
    Dim HFactStore(8) As Single

    ''' <summary>
    ''' Sends the page to the printer; PrintDocument1_PrintPage lays out the title, both factors and
    ''' the current image.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.PrintDocument1.Print()
        Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Returns to the full element range with a fresh 30-degree start view. InitFlag 0 forces
    ''' recentering, and the Nstore increment makes this view a new history entry.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim Ke As Integer
        KE1 = 1
        KE2 = Nelem
        For Ke = 1 To Nelem
            KdrawElem(Ke) = 1
        Next
        Nstore = Nstore + 1
        InitFlag = 0
        KmouseDrag = 0
        KindRot = 0
        KparamChange = 1
        ZRotate = 30.0
        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' Redraws in the current orientation as a new history entry. KparamChange is left as it is, so
    ''' the projection is only recomputed if ParamInp or TextInputAll detect a change.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        InitFlag = 2
        ZRotate = 0.0
        Nstore = Nstore + 1
        KmouseDrag = 0
        Call InitDrawExe()

    End Sub

    ''' <summary>
    ''' Restores the default factors (3 and 2), font size 8 and control states without drawing.
    ''' KparamChange has to be set here, because TextDispAll writes the new values into the boxes,
    ''' so TextInputAll will later see no difference.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim Param1New, Param2New As Single
        Param1New = DistFactor : DistFactor = 3.0
        If Param1New <> DistFactor Then KparamChange = 1
        Param2New = HFactor : HFactor = 2.0
        If Param2New <> HFactor Then KparamChange = 1
        KnumSize = 8
        CheckBox1.Checked = False
        CheckBox2.Checked = False
        CheckBox3.Checked = False
        CheckBox4.Checked = False
        CheckBox5.Checked = False
        RadioButton2.Checked = True
        Call TextDispAll()
    End Sub

    ''' <summary>
    ''' Steps back one view. Kmd comes from the slot being dropped: a value above 0 means that view
    ''' came from an area zoom, so the restored range is recentered with the 30-degree start. With
    ''' Nstore at 0 there is nothing to restore.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim Ke, Kmd As Integer
        If Nstore > 0 Then
            Kbackward = -1
            Kmd = KMDragStore(Nstore)
            Nstore = Nstore - 1
            KE1 = KE1Store(Nstore)
            KE2 = KE2Store(Nstore)
            KdispENum = KdispEStore(Nstore)
            KdispPNum = KdispPStore(Nstore)
            KdispSNum = KdispSStore(Nstore)
            KdispElem = KElemStore(Nstore)
            KrearTreat = KrearStore(Nstore)
            KmouseElem = KmouseEStore(Nstore)
            KmouseSurf = KmouseSStore(Nstore)
            KnumSize = KsizeStore(Nstore)
            DistFactor = DistFStore(Nstore)
            HFactor = HFactStore(Nstore)
            KdispBound = KdispBStore(Nstore)
            KdispTB = KdispTBStore(Nstore)
            ' Must run before InitDrawExe, because DrawExecute re-reads the controls through
            ' ParamInp and would otherwise overwrite the restored values with the old control
            ' contents.
            Call ParamDisp()
            ' Only KE1..KE2 are restored, matching the part DrawExecute wrote when the slot was
            ' recorded.
            For Ke = KE1 To KE2
                KdrawElem(Ke) = KdrawStore(Nstore, Ke)
            Next
            KmouseDrag = 0
            KindRot = 0
            If Kmd > 0 Then
                InitFlag = 0
                ZRotate = 30.0
            Else
                InitFlag = 2
                ZRotate = 0.0
            End If
            KparamChange = 1
            Call InitDrawExe()
            ' Re-enables recording for later draws.
            Kbackward = 0
        End If
    End Sub

    ''' <summary>
    ''' Toggles Kscreen between the full working area and a fixed 848 by 668 window with a 600 by
    ''' 450 picture. OptFileOut runs after the toggle, and the redraw is not recorded (KindRot 1).
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        If Kscreen = 0 Then
            Kscreen = 1
        Else
            Kscreen = 0
        End If
        Call OptFileOut()
        If Kscreen = 0 Then
            DesktopBounds = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
            ' The picture box leaves a margin of 232 by 176 client pixels for the controls, the
            ' same rule used in Load and ResizeEnd.
            PictureBox1.Size = New System.Drawing.Size(ClientSize.Width - 232, ClientSize.Height - 176)
        Else
            SetDesktopBounds(0, 0, 848, 668)
            PictureBox1.Size = New System.Drawing.Size(600, 450)
        End If
        InitFlag = 2
        KmouseDrag = 0
        KindRot = 1
        KparamChange = 1
        ZRotate = 0.0
        Call DrawAreaSet()
        ' DrawAreaSet and the new bitmap both follow the new picture size, so the drawing fills
        ' the resized box.
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' Recenters and reapplies the 30-degree start orientation without adding a history entry.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ZRotate = 30.0
        InitFlag = 0
        KmouseDrag = 0
        KindRot = 1
        KparamChange = 1
        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' Opens the plane-cut window modelessly; FL3DDraw_Activated redraws afterwards when KE3DCut(1)
    ''' has been set.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Dim FL3DPlane As New E3DPlaneCut
        FL3DPlane.Show()
    End Sub

    ''' <summary>
    ''' Returns the negated cross product of the edge (x1,y1)-&gt;(x2,y2) with the point (xb,yb),
    ''' which is twice the triangle's area. For example, edge (0,0)-&gt;(10,0) with point (5,5)
    ''' gives 0 - 50 - 0 = -50, and MouseElemSearch treats a negative value as outside.
    ''' </summary>
    Private Sub AreaCalc(ByRef area As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal xb As Single, ByVal yb As Single)
        area = (-x1 * y2 + y1 * x2) - (x2 * yb - y2 * xb) - (xb * y1 - yb * x1)
    End Sub
    ''' <summary>
    ''' Turns the restraint and load lists into flags. Only NboundS faces go into KsurfBound; the
    ''' temperature, flux, ambient and radiation face lists all share KsurfTB. Each Nqint entry
    ''' flags all six faces of its element.
    ''' </summary>
    Private Sub CondSet()
        Dim J, Kb, Kp, Ks1, Ks2 As Integer
        If NboundP > 0 Then
            For J = 1 To NboundP
                Kp = NrestP(J)
                KpointBound(Kp) = 1
            Next
        End If
        If NboundS > 0 Then
            For J = 1 To NboundS
                Ks1 = KsurfRest(J, 1)
                Ks2 = KsurfRest(J, 2)
                KsurfBound(Ks1, Ks2) = 1
            Next
        End If
        If NBtempP > 0 Then
            For J = 1 To NBtempP
                Kp = NTrestP(J)
                KpointTB(Kp) = 1
            Next
        End If
        If NBtempS > 0 Then
            For J = 1 To NBtempS
                Ks1 = KsurfTrest(J, 1)
                Ks2 = KsurfTrest(J, 2)
                KsurfTB(Ks1, Ks2) = 1
            Next
        End If
        If Nflux > 0 Then
            For J = 1 To Nflux
                Ks1 = KsurfFlux(J, 1)
                Ks2 = KsurfFlux(J, 2)
                KsurfTB(Ks1, Ks2) = 1
            Next
        End If
        If Namb > 0 Then
            For J = 1 To Namb
                Ks1 = KsurfAmb(J, 1)
                Ks2 = KsurfAmb(J, 2)
                KsurfTB(Ks1, Ks2) = 1
            Next
        End If
        If Nrad > 0 Then
            For J = 1 To Nrad
                Ks1 = KsurfRad(J, 1)
                Ks2 = KsurfRad(J, 2)
                KsurfTB(Ks1, Ks2) = 1
            Next
        End If
        If Nqint > 0 Then
            For J = 1 To Nqint
                Kb = Kelemq(J)
                For Kp = 1 To 6
                    KsurfTB(Kb, Kp) = 1
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Leaves a 40-pixel margin on every side; a 600 by 450 picture gives x from 40 to 560 and y
    ''' from 40 to 410.
    ''' </summary>
    Private Sub DrawAreaSet()
        Xlower = 40.0
        Xupper = PictureBox1.Width - 40
        Ylower = 40.0
        Yupper = PictureBox1.Height - 40
    End Sub
    ''' <summary>
    ''' Central drawing step shared by every redraw. The order matters: flags are rebuilt first,
    ''' then the controls are read, the model is transformed, the projection is computed, and
    ''' finally the faces are painted and the view recorded.
    ''' </summary>
    Private Sub DrawExecute(ByRef gr As System.Drawing.Graphics)
        Dim Line1 As String
        Dim Ke, Kp, Ks, Kkeep As Integer
        Dim Dpix, Dpiy, Radius, Rchk As Single
        Dim Xlen, Ylen As Single
        Dim myFont As New System.Drawing.Font("ＭＳ ゴシック", 10)
        Dim mybrush As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        ' ReDim clears old flags before CondSet refills them. Each array is only allocated when
        ' its count is above 0, and SurfaceDraw2 tests the same counts before indexing them.
        If KmouseDchange > 0 Then
            If NboundP > 0 Then
                ReDim KpointBound(Npoint)
            End If
            If NboundS > 0 Then
                ReDim KsurfBound(Nelem, 6)
            End If
            If NBtempP > 0 Then
                ReDim KpointTB(Npoint)
            End If
            If NBtempS > 0 Or Nflux > 0 Or Namb > 0 Or Nrad > 0 Or Nqint > 0 Then
                ReDim KsurfTB(Nelem, 6)
            End If
            Call CondSet()
            KmouseDchange = 0
        End If
        Dpix = gr.DpiX
        Dpiy = gr.DpiY
        Xlen = Xupper - Xlower
        Ylen = Yupper - Ylower
        ' Must come before the KparamChange test, because reading the controls can set
        ' KparamChange.
        Call ParamInp()
        If KnumSize < 1 Then KnumSize = 8
        ' Bold element numbers are about 1.2 times the node and face number size. For example, 8
        ' gives 10 (10.1 rounded into the Integer).
        KnumSb = KnumSize * 1.2 + 0.5
        ' A picked face forces numbering on, so its numbers are drawn even when every number check
        ' box is off.
        If KmouseElem > 0 Then
            KnumDisp = 1
        ElseIf KdispENum > 0 Or KdispPNum > 0 Or KdispSNum > 0 Then
            KnumDisp = 1
        Else
            KnumDisp = 0
        End If
        ' Single-element mode. For example, KdispElem 12 clears every draw flag, sets KE1 = KE2 =
        ' 12 and draws element 12 alone.
        If KdispElem > 0 Then
            For Ke = 1 To Nelem
                KdrawElem(Ke) = 0
            Next
            KE1 = KdispElem
            KE2 = KE1
            KdrawElem(KE1) = 1
        End If
        ' Recentering step. Each axis is shifted by the midpoint of AxisMin and AxisMax: an X
        ' range of 0 to 100 gives a center of 50, so a node at 80 becomes 30. An area zoom
        ' (KmouseDrag 1) skips this and keeps the current model coordinates.
        If InitFlag = 0 Then
            Call AxisCheck(KE1, KE2, Rchk)
            ' Rlenmax is filled from Rchk only while it is still 0, so later range changes keep
            ' the first scale.
            If Rlenmax = 0.0 Then Rlenmax = Rchk
            If KmouseDrag = 0 Then
                For Kp = 1 To 3
                    CenterPos(Kp) = 0.5 * (AxisMin(Kp) + AxisMax(Kp))
                Next
                For Kp = 1 To Npoint
                    Xmodel(Kp) = Xdata(Kp) - CenterPos(1)
                    Ymodel(Kp) = Ydata(Kp) - CenterPos(2)
                    Zmodel(Kp) = Zdata(Kp) - CenterPos(3)
                Next
                Eyeh = Rlenmax * HFactor
                Call TmatrixCalD(0.0, 0.0, ZRotate, TransMat)
                Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
            End If
        End If
        If KparamChange > 0 Then
            ' WallHide takes KE1/KE2 ByRef and narrows them to the first and last element still
            ' drawn.
            If KwallDisp = 0 Then Call WallHide(KE1, KE2)
            If KparamChange = 1 Then
                Eyeh = Rlenmax * HFactor
            End If
            Rlenmodel = Rlenmax * DistFactor
            Call CoordiChange(Rlenmodel)
            ' The radius passed to PerspecCalc is 0.8 of Rlenmax; the viewing distance is Rlenmax
            ' times DistFactor, for example 3 times.
            Radius = 0.8 * Rlenmax
            Call PerspecCalc(KE1, KE2, Radius, Xview, Yview, Zview, Xscreen, Yscreen)

            Call AxisCheck2(KE1, KE2, XaxisMin, XaxisMax, YaxisMin, YaxisMax)

            Call DrawScale(Dpix, Dpiy, Xlen, Ylen, XaxisMin, XaxisMax, YaxisMin, YaxisMax)
            ' A recorded view gets fresh KSelem flags and InnerCheck2; an orientation-only change
            ' calls OuterReset instead.
            If KindRot = 0 Then
                ReDim KSelem(Nelem, 6)
                Call InnerCheck2(KE1, KE2)
            Else
                Call OuterReset(KE1, KE2)
            End If
            ' SurfaceDraw2 and MouseElemSearch both walk KEorder/KSorder up to NSdraw, so the
            ' order of faces set here decides both paint order and which face a right click finds.
            If KrearTreat > 0 Then
                Call EyeCheck(KE1, KE2)
                Call SurfSort(KE1, KE2)
            End If
        End If
        ' Header line showing each axis's coordinate range, drawn at (10,10).
        Line1 = "X座標 " & Str(AxisMin(1)) & "～" & Str(AxisMax(1))
        Line1 = Line1 & "    Y座標 " & Str(AxisMin(2)) & "～" & Str(AxisMax(2))
        Line1 = Line1 & "    Z座標 " & Str(AxisMin(3)) & "～" & Str(AxisMax(3))
        gr.DrawString(Line1, myFont, mybrush, 10, 10)
        myFont.Dispose() : mybrush.Dispose()

        Call SurfaceDraw2(gr, KE1, KE2, 1)

        ' Only recorded views are stored: KindRot 0 and not undoing. When Nstore reaches 9, it is
        ' set to 8 and slots 1..8 move down to 0..7, so the new view goes into slot 8 and the
        ' oldest is dropped.
        If KindRot = 0 And Kbackward = 0 Then
            If Nstore > 8 Then
                Nstore = 8
                For Ks = 1 To Nstore
                    Kkeep = Ks - 1
                    For Ke = 1 To Nelem
                        KdrawStore(Kkeep, Ke) = KdrawStore(Ks, Ke)
                    Next
                    KE1Store(Kkeep) = KE1Store(Ks)
                    KE2Store(Kkeep) = KE2Store(Ks)
                    KdispEStore(Kkeep) = KdispEStore(Ks)
                    KdispPStore(Kkeep) = KdispPStore(Ks)
                    KdispSStore(Kkeep) = KdispSStore(Ks)
                    KElemStore(Kkeep) = KElemStore(Ks)
                    KMDragStore(Kkeep) = KMDragStore(Ks)
                    KrearStore(Kkeep) = KrearStore(Ks)
                    KmouseEStore(Kkeep) = KmouseEStore(Ks)
                    KmouseSStore(Kkeep) = KmouseSStore(Ks)
                    KsizeStore(Kkeep) = KsizeStore(Ks)
                    DistFStore(Kkeep) = DistFStore(Ks)
                    HFactStore(Kkeep) = HFactStore(Ks)
                    KdispBStore(Kkeep) = KdispBStore(Ks)
                    KdispTBStore(Kkeep) = KdispTBStore(Ks)
                Next
            End If
            For Ke = KE1 To KE2
                KdrawStore(Nstore, Ke) = KdrawElem(Ke)
            Next
            KE1Store(Nstore) = KE1
            KE2Store(Nstore) = KE2
            KdispEStore(Nstore) = KdispENum
            KdispPStore(Nstore) = KdispPNum
            KdispSStore(Nstore) = KdispSNum
            KElemStore(Nstore) = KdispElem
            KMDragStore(Nstore) = KmouseDrag
            KrearStore(Nstore) = KrearTreat
            KmouseEStore(Nstore) = KmouseElem
            KmouseSStore(Nstore) = KmouseSurf
            KsizeStore(Nstore) = KnumSize
            DistFStore(Nstore) = DistFactor
            HFactStore(Nstore) = HFactor
            KdispBStore(Nstore) = KdispBound
            KdispTBStore(Nstore) = KdispTB
        End If
        ' Cleared so a later ReDrawExe reuses this projection unless the controls change it again.
        KparamChange = 0
        KindRot = 0

        Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Converts the drag corners to screen coordinates because DrawReversibleFrame works in screen
    ''' space. It inverts the pixels, so drawing the same rectangle a second time erases it.
    ''' </summary>
    Private Sub DrawFocusRect2()

        Dim rc As System.Drawing.Rectangle
        Dim pt1, pt2 As System.Drawing.Point

        'マウスドラッグ枠スクリーン座標計算
        If Xmouse(1) <= Xmouse(2) Then
            pt1.X = Xmouse(1) : pt2.X = Xmouse(2)
        Else
            pt1.X = Xmouse(2) : pt2.X = Xmouse(1)
        End If
        If Ymouse(1) <= Ymouse(2) Then
            pt1.Y = Ymouse(1) : pt2.Y = Ymouse(2)
        Else
            pt1.Y = Ymouse(2) : pt2.Y = Ymouse(1)
        End If
        pt1 = PictureBox1.PointToScreen(pt1)
        pt2 = PictureBox1.PointToScreen(pt2)
        rc.X = pt1.X : rc.Y = pt1.Y
        rc.Width = pt2.X - pt1.X
        rc.Height = pt2.Y - pt1.Y

        '枠を描画
        System.Windows.Forms.ControlPaint.DrawReversibleFrame( _
            rc, _
            Color.DarkGray, _
            Windows.Forms.FrameStyle.Dashed)

    End Sub
    ''' <summary>
    ''' Full redraw into PicImage. It then resets zoom and pan so the new bitmap shows at scale 1
    ''' from the origin, and sets InitFlag to 2 so later draws keep the orientation.
    ''' </summary>
    Private Sub InitDrawExe()
        Dim gr As System.Drawing.Graphics
        PictureBox1.Image = PicImage
        gr = System.Drawing.Graphics.FromImage(PictureBox1.Image)
        gr.Clear(System.Drawing.Color.White)

        Call DrawExecute(gr)

        DrawRatio = 1.0
        InitFlag = 2
        Xmove = 0.0
        Ymove = 0.0
        gr.Dispose()
        Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Hit test for a right click, in bitmap pixels. Faces are scanned from the last drawn to the
    ''' first, so the topmost face wins. A face matches when no edge of its 8-point outline,
    ''' starting with the edge from the last point to the first, gives a negative AreaCalc. ke and
    ''' ks stay 0 when no face matches.
    ''' </summary>
    Private Sub MouseElemSearch(ByRef ke As Integer, ByRef ks As Integer, ByVal xb As Integer, ByVal yb As Integer)
        Dim ISinOut, IPinter As Integer
        Dim Kj, Kk, Kp, Kp1, Nsurf As Integer
        Dim area, x1, y1, x2, y2 As Single
        Nsurf = 8
        ke = 0 : ks = 0
        For Kj = NSdraw To 1 Step -1
            Kk = KEorder(Kj)
            IPinter = KSorder(Kj)
            Call SurfaceSet(Kk, IPinter, KsurfPoint)
            ISinOut = 0
            Kp = KsurfPoint(Nsurf)
            x2 = Xscreen(Kp) : y2 = Yscreen(Kp)
            Call XYCalc(x2, y2)
            For Kp1 = 1 To Nsurf
                x1 = x2 : y1 = y2
                Kp = KsurfPoint(Kp1)
                x2 = Xscreen(Kp) : y2 = Yscreen(Kp)
                Call XYCalc(x2, y2)
                Call AreaCalc(area, x1, y1, x2, y2, xb, yb)
                If area < 0.0 Then
                    ISinOut = -1
                    Exit For
                End If
            Next
            If ISinOut = 0 Then
                ke = Kk
                ks = IPinter
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reverse of ParamInp: writes the state values into the text boxes, check boxes and radio
    ''' buttons.
    ''' </summary>
    Private Sub ParamDisp()
        Call TextDispAll()
        If KdispENum = 0 Then
            CheckBox1.Checked = False
        Else
            CheckBox1.Checked = True
        End If
        If KdispPNum = 0 Then
            CheckBox2.Checked = False
        Else
            CheckBox2.Checked = True
        End If
        If KdispSNum = 0 Then
            CheckBox3.Checked = False
        Else
            CheckBox3.Checked = True
        End If
        If KwallDisp = 0 Then
            RadioButton1.Checked = True
        Else
            RadioButton2.Checked = True
        End If
        If KdispBound = 0 Then
            CheckBox4.Checked = False
        Else
            CheckBox4.Checked = True
        End If
        If KdispTB = 0 Then
            CheckBox5.Checked = False
        Else
            CheckBox5.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' While RadioButton1 is checked, each call sets KparamChange to 1, so WallHide runs again on
    ''' every draw.
    ''' </summary>
    Private Sub ParamInp()
        Call TextInputAll()
        If CheckBox1.Checked = True Then
            KdispENum = 1
        Else
            KdispENum = 0
        End If
        If CheckBox2.Checked = True Then
            KdispPNum = 1
        Else
            KdispPNum = 0
        End If
        If CheckBox3.Checked = True Then
            KdispSNum = 1
        Else
            KdispSNum = 0
        End If
        If RadioButton1.Checked = True Then
            KwallDisp = 0
            KparamChange = 1
        Else
            KwallDisp = 1
        End If
        If CheckBox4.Checked = True Then
            KdispBound = 1
        Else
            KdispBound = 0
        End If
        If CheckBox5.Checked = True Then
            KdispTB = 1
        Else
            KdispTB = 0
        End If
    End Sub

    ''' <summary>
    ''' Redraws the bitmap but keeps the current zoom and pan, then copies it straight onto the
    ''' control at DrawRatio and offset Xmove/Ymove.
    ''' </summary>
    Private Sub ReDrawExe()
        Dim gr1 As System.Drawing.Graphics
        gr1 = System.Drawing.Graphics.FromImage(PictureBox1.Image)
        gr1.Clear(System.Drawing.Color.White)
        Call DrawExecute(gr1)
        gr1.Dispose()
        Dim hh, ww As Integer
        Dim gr2 As System.Drawing.Graphics
        gr2 = PictureBox1.CreateGraphics()
        ww = DrawRatio * PicImage.Width : hh = DrawRatio * PicImage.Height
        gr2.Clear(System.Drawing.Color.White)
        gr2.DrawImage(PicImage, Xmove, Ymove, ww, hh)
        gr2.Dispose()
        Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Paints the faces in KEorder/KSorder order. When a face is picked, one extra pass (Nreg =
    ''' NSdraw + 1) draws it again on top without fill, but with its markers and every number type.
    ''' </summary>
    Private Sub SurfaceDraw2(ByRef gr As System.Drawing.Graphics, ByVal k1 As Integer, ByVal k2 As Integer, ByVal kind As Integer)

        Dim Line1 As String
        Dim KE, KS, Kp, Kp1, Kdpmt, Nsize, Nsurf, Nreg As Integer
        Dim Kepoint As Integer
        Dim Xsum, Ysum, xb, yb As Single
        Dim Knum(3), KE0, KS0 As Integer
        Dim Diameter, Radius As Single
        Dim myFont1 As New System.Drawing.Font("ＭＳ ゴシック", KnumSize)
        Dim myFont2 As New System.Drawing.Font("ＭＳ ゴシック", KnumSb, FontStyle.Bold)

        ReDim Knum(3)
        Nsurf = 8
        Nsize = 20
        If KdispENum > 0 Then Knum(1) = 1 Else Knum(1) = 0
        If KdispPNum > 0 Then Knum(2) = 1 Else Knum(2) = 0
        If KdispSNum > 0 Then Knum(3) = 1 Else Knum(3) = 0
        If KmouseElem > 0 Then
            Nreg = NSdraw + 1
        Else
            Nreg = NSdraw
        End If
        For Kdpmt = 1 To Nreg
            If Kdpmt <= NSdraw Then
                KE = KEorder(Kdpmt) : KS = KSorder(Kdpmt)
                If KE = KmouseElem And KS = KmouseSurf Then
                    KE0 = KE : KS0 = KS
                End If
            Else
                ' KE0 starts at 0 on each call, so if the picked face is not among the drawn
                ' faces, the extra pass stops.
                If KE0 = 0 Then Exit For
                KE = KE0 : KS = KS0
                Knum(1) = 1 : Knum(2) = 1 : Knum(3) = 1
            End If
            Call SurfaceSet(KE, KS, KsurfPoint)
            For Kp1 = 1 To Nsurf
                Kp = KsurfPoint(Kp1)
                xb = Xscreen(Kp) : yb = Yscreen(Kp)
                Call XYCalc(xb, yb)
                Xdraw(Kp1) = xb : Ydraw(Kp1) = yb
            Next
            If Kdpmt <= NSdraw Then
                ' Materials whose KindMat is 0 get a color from NumMat mod 6; material 7, for
                ' example, gives 1 and light blue. Other materials are painted white only when
                ' KwallDisp is set.
                If KindMat(NumMat(KE)) = 0 Then
                    Kp1 = NumMat(KE) Mod 6
                    Select Case Kp1
                        Case 0 : Call PaintExe(gr, Nsurf, Color.White, kind)
                        Case 1 : Call PaintExe(gr, Nsurf, Color.LightBlue, kind)
                        Case 2 : Call PaintExe(gr, Nsurf, Color.LightGreen, kind)
                        Case 3 : Call PaintExe(gr, Nsurf, Color.LightCyan, kind)
                        Case 4 : Call PaintExe(gr, Nsurf, Color.LightPink, kind)
                        Case 5 : Call PaintExe(gr, Nsurf, Color.LightYellow, kind)
                        Case 6 : Call PaintExe(gr, Nsurf, Color.LightGray, kind)
                    End Select
                ElseIf KwallDisp > 0 Then
                    Call PaintExe(gr, Nsurf, Color.White, kind)
                End If
            End If
            If KdispBound > 0 And NboundS > 0 Then
                If KsurfBound(KE, KS) > 0 Then Call PaintExe(gr, Nsurf, Color.Green, kind)
            End If
            If KdispTB > 0 And (NBtempS > 0 Or Nflux > 0 Or Namb > 0 Or Nrad > 0 Or Nqint > 0) Then
                If KsurfTB(KE, KS) > 0 Then Call PaintExe(gr, Nsurf, Color.Red, kind)
            End If
            ' Green circles have radius 4 and red circles radius 6, so both markers stay visible
            ' on the same node.
            If KdispBound > 0 And NboundP > 0 Then
                For Kp1 = 1 To Nsurf
                    Kp = KsurfPoint(Kp1)
                    If KpointBound(Kp) > 0 Then
                        xb = Xdraw(Kp1) : yb = Ydraw(Kp1)
                        Radius = 4.0 : Diameter = 2.0 * Radius
                        gr.DrawEllipse(System.Drawing.Pens.Green, xb - Radius, yb - Radius, Diameter, Diameter)
                    End If
                Next
            End If
            If KdispTB > 0 And NBtempP > 0 Then
                For Kp1 = 1 To Nsurf
                    Kp = KsurfPoint(Kp1)
                    If KpointTB(Kp) > 0 Then
                        xb = Xdraw(Kp1) : yb = Ydraw(Kp1)
                        Radius = 6.0 : Diameter = 2.0 * Radius
                        gr.DrawEllipse(System.Drawing.Pens.Red, xb - Radius, yb - Radius, Diameter, Diameter)
                    End If
                Next
            End If
            ' Node numbers go at the face's vertices and the face number, in parentheses, at the
            ' mean of its 8 projected points. The bold element number goes at the mean of the
            ' element's 20 nodes from NNelem.
            If KnumDisp > 0 Then
                Xsum = 0.0 : Ysum = 0.0
                For Kp1 = 1 To Nsurf
                    Xsum = Xsum + Xdraw(Kp1) : Ysum = Ysum + Ydraw(Kp1)
                    If Knum(2) > 0 Then
                        Kp = KsurfPoint(Kp1)
                        xb = Xdraw(Kp1) : yb = Ydraw(Kp1)
                        Line1 = LTrim(Str(Kp))
                        gr.DrawString(Line1, myFont1, Brushes.Black, xb, yb)
                    End If
                Next
                If Knum(3) > 0 Then
                    xb = Xsum / Nsurf : yb = Ysum / Nsurf
                    Line1 = "(" & LTrim(Str(KS)) & ")"
                    gr.DrawString(Line1, myFont1, Brushes.Black, xb, yb)
                End If
                If Knum(1) > 0 Then
                    Xsum = 0.0 : Ysum = 0.0
                    For Kp1 = 1 To Nsize
                        Kepoint = NNelem(KE, Kp1)
                        xb = Xscreen(Kepoint) : yb = Yscreen(Kepoint)
                        Call XYCalc(xb, yb)
                        Xsum = Xsum + xb : Ysum = Ysum + yb
                    Next
                    xb = Xsum / Nsize : yb = Ysum / Nsize
                    Line1 = LTrim(Str(KE))
                    gr.DrawString(Line1, myFont2, Brushes.Black, xb, yb)
                End If
            End If
        Next
        myFont1.Dispose() : myFont2.Dispose()
    End Sub

    ''' <summary>
    ''' Writes the numeric state into the text boxes; TextInputAll reads them back on the next draw.
    ''' </summary>
    Private Sub TextDispAll()
        TextBox1.Text = LTrim(Str(DistFactor))
        TextBox2.Text = LTrim(Str(HFactor))
        TextBox3.Text = LTrim(Str(KdispElem))
        TextBox5.Text = LTrim(Str(KnumSize))
    End Sub

    ''' <summary>
    ''' Val turns text that is not a number into 0. An element number above Nelem is reset to 0.
    ''' Once the first draw is done (InitFlag above 0), a changed element number, distance factor or
    ''' height factor sets KparamChange to 1; a changed font size does not.
    ''' </summary>
    Private Sub TextInputAll()
        Dim Ka, Ke As Integer
        Dim Param, Param0(2) As Single
        If InitFlag > 0 Then
            Ke = KdispElem
            Param0(1) = DistFactor
            Param0(2) = HFactor
        End If
        DistFactor = Val(TextBox1.Text)
        HFactor = Val(TextBox2.Text)
        KdispElem = Val(TextBox3.Text)
        KnumSize = Val(TextBox5.Text)
        If KdispElem > Nelem Then
            KdispElem = 0 : TextBox3.Text = LTrim(Str(0))
        End If
        If InitFlag > 0 Then
            If Ke <> KdispElem Then
                KparamChange = 1
            Else
                For Ka = 1 To 2
                    Select Case Ka
                        Case 1 : Param = DistFactor
                        Case 2 : Param = HFactor
                    End Select
                    If Param <> Param0(Ka) Then
                        KparamChange = 1
                        Exit Sub
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Clears the draw flag of every element whose material kind is nonzero, then narrows k1..k2 to
    ''' the first and last element still drawn. For example, range 1..10 with elements 1, 2 and 10
    ''' dropped gives 3..9; if every element is dropped, both become 0.
    ''' </summary>
    Private Sub WallHide(ByRef k1 As Integer, ByRef k2 As Integer)
        Dim Ke, Kdp, Nm, Ke1, Ke2 As Integer
        For Ke = k1 To k2
            Nm = NumMat(Ke)
            If KindMat(Nm) > 0 Then KdrawElem(Ke) = 0
        Next
        Kdp = 0
        For Ke = k1 To k2
            If KdrawElem(Ke) > 0 Then
                Select Case Kdp
                    Case 0 : Kdp = 1 : Ke1 = Ke : Ke2 = Ke
                    Case Else : If Ke > Ke2 Then Ke2 = Ke
                End Select
            End If
        Next
        k1 = Ke1 : k2 = Ke2
    End Sub

    ''' <summary>
    ''' A left press starts either a Shift rotation gesture, with both corners at the press point,
    ''' or an area frame with KmouseDrag 1. A middle press records the pan start. The tests are
    ''' strict, so presses on the border pixels are ignored.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        Dim Ke, Ksurf As Integer
        Dim Xb, Yb As Single

        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                If KeyShift > 0 Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y
                        Xmouse(1) = Xmb : Ymouse(1) = Ymb
                        Xmouse(2) = Xmb : Ymouse(2) = Ymb
                    End If
                Else
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y
                        Xmouse(1) = Xmb : Ymouse(1) = Ymb

                        KmouseDrag = 1
                    End If
                End If
            Case Windows.Forms.MouseButtons.Middle
                If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                    Xm0 = e.X : Ym0 = e.Y : Xm1 = Xm0 : Ym1 = Ym0
                End If
                Exit Sub
            Case Windows.Forms.MouseButtons.Right
                If KrearTreat > 0 Then
                    ' Maps the click into bitmap pixels. For example, Xmove 20, DrawRatio 2 and
                    ' e.X 220 give 100.
                    Xb = (e.X - Xmove) / DrawRatio
                    Yb = (e.Y - Ymove) / DrawRatio
                    Call MouseElemSearch(Ke, Ksurf, Xb, Yb)
                    If Ke Then
                        KmouseElem = Ke : KmouseSurf = Ksurf
                        ' Picking a face adds a history entry, which ReDrawExe fills; CheckBox6
                        ' also opens FlowTh3DDraw1 for the picked face.
                        Nstore = Nstore + 1
                        Call ReDrawExe()
                        If CheckBox6.Checked = True Then
                            Dim FL3DDraw1 As New FlowTh3DDraw1
                            FL3DDraw1.Show()
                        End If
                    End If
                End If
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Gives the picture box focus so wheel events reach it while the pointer is over it.
    ''' </summary>
    Private Sub PictureBox1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseEnter
        PictureBox1.Select()
    End Sub

    ''' <summary>
    ''' During a plain left drag, the old frame is erased (KmouseDrag 2) before the new one is
    ''' drawn. A middle drag previews the pan on the control only, with a 5-pixel dead zone measured
    ''' from both the press point and the last pan point. Xmove is committed in MouseUp.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        Dim k As Integer
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If KeyShift > 0 Then
                If e.X <> Xmb Or e.Y <> Ymb Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y
                        Xmouse(2) = Xmb : Ymouse(2) = Ymb
                    End If
                End If
            Else
                If e.X <> Xmb Or e.Y <> Ymb Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        If KmouseDrag > 1 Then
                            Call DrawFocusRect2()
                            KmouseDrag = 1
                        End If
                        ' Xmb, Ymb keep the press point, the fixed corner of the frame.
                        Xmouse(1) = Xmb : Ymouse(1) = Ymb
                        Xmouse(2) = e.X : Ymouse(2) = e.Y
                        If Xmouse(1) > Xmouse(2) Then
                            k = Xmouse(1) : Xmouse(1) = Xmouse(2) : Xmouse(2) = k
                        End If
                        If Ymouse(1) > Ymouse(2) Then
                            k = Ymouse(1) : Ymouse(1) = Ymouse(2) : Ymouse(2) = k
                        End If
                        XYfocus.X = Xmouse(1) : XYfocus.Y = Ymouse(1)
                        XYfocus.Width = Xmouse(2) - Xmouse(1)
                        XYfocus.Height = Ymouse(2) - Ymouse(1)
                        Call DrawFocusRect2()
                        KmouseDrag = 2
                    End If
                End If
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            Dim Kdif As Integer
            Kdif = 5
            If Math.Abs(e.X - Xm0) > Kdif Or Math.Abs(e.Y - Ym0) > Kdif Then
                If Math.Abs(e.X - Xm1) > Kdif Or Math.Abs(e.Y - Ym1) > Kdif Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xm1 = e.X : Ym1 = e.Y
                        Dim hh, ww As Integer
                        Dim xmvnew, ymvnew As Single
                        Dim gr1 As System.Drawing.Graphics
                        xmvnew = Xmove + Xm1 - Xm0
                        ymvnew = Ymove + Ym1 - Ym0
                        gr1 = PictureBox1.CreateGraphics()
                        ww = DrawRatio * PicImage.Width : hh = DrawRatio * PicImage.Height
                        gr1.Clear(System.Drawing.Color.White)
                        gr1.DrawImage(PicImage, xmvnew, ymvnew, ww, hh)
                        gr1.Dispose()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A Shift drag longer than 50 pixels on either axis rotates the model; a plain drag either
    ''' hands the selection to FlowTh3DDraw1 (Ctrl) or offers to zoom into the framed area. A middle
    ''' release commits the pan.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        Dim Kend, KS, k, k1, Kii As Integer
        Dim kangle As Integer
        Dim rotate, x2, x1, y2, y1 As Single
        Dim x01, Rdr As Single
        Dim TransMtx2(4, 4) As Single
        Dim gr1 As System.Drawing.Graphics
        gr1 = PictureBox1.CreateGraphics()

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If KeyShift > 0 Then
                KindRot = 1
                InitFlag = 2
                k = Xmouse(2) - Xmouse(1) : KS = Ymouse(2) - Ymouse(1)
                ' The top and bottom bands (outer 20%) are tested first: a horizontal drag there
                ' gives an angle of 3 per 50 pixels, so 100 pixels gives 6. The left and right
                ' bands then take the vertical drag instead.
                If Math.Abs(k) > 50 Or Math.Abs(KS) > 50 Then
                    x1 = 0.2 * PictureBox1.Width : x2 = 0.8 * PictureBox1.Width
                    y1 = 0.2 * PictureBox1.Height : y2 = 0.8 * PictureBox1.Height
                    If Ymouse(1) < y1 And Ymouse(2) < y1 Or Ymouse(1) > y2 And Ymouse(2) > y2 Then
                        rotate = 3.0 * k / 50.0
                        Call TmatrixCalD(0.0, 0.0, rotate, TransMat)
                        Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                    ElseIf Xmouse(1) < x1 And Xmouse(2) < x1 Or Xmouse(1) > x2 And Xmouse(2) > x2 Then
                        Call TmatrixCalD(3.0 * KS / 50.0, 0.0, 0.0, TransMat)
                        Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                    Else
                        ' Any other drag picks a quadrant from the drag's midpoint, with y growing
                        ' downward. For example, on 600 by 450 a drag from (100,100) to (200,200)
                        ' sums to 300 < 600 and 300 < 450, giving kangle 2.
                        x01 = Xmouse(1) + Xmouse(2)
                        If Ymouse(1) + Ymouse(2) < PictureBox1.Height Then
                            If x01 < PictureBox1.Width Then
                                kangle = 2
                            Else
                                kangle = 1
                            End If
                        Else
                            If x01 < PictureBox1.Width Then
                                kangle = 3
                            Else
                                kangle = 4
                            End If
                        End If
                        Call RotateCalc(kangle, Rdr)
                        If kangle > 0 Then
                            ' EyeAngle is the eye's elevation in degrees: Eyeh 2R with Rlenmodel
                            ' 3R gives about 33.7, so the tilt is 56.3. The Rdr turn is combined
                            ' between that tilt and its reverse.
                            EyeAngle = Math.Atan(Eyeh / Rlenmodel) * 180.0 / Pai
                            Call TmatrixCalE(90.0 - EyeAngle, 0.0, 0.0, TransMat)
                            Call TmatrixCalD(0.0, 0.0, Rdr, TransMtx2)
                            Call TmatMulti(TransMat, TransMtx2)
                            Call TmatrixCalE(EyeAngle - 90.0, 0.0, 0.0, TransMat)
                            Call TmatMulti(TransMtx2, TransMat)
                            Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                        End If
                    End If
                    ' Keeps the Eyeh from the gesture while the projection is recomputed. The end
                    ' point becomes the next start point.
                    KparamChange = 2
                    Call InitDrawExe()
                    Xmouse(1) = Xmouse(2) : Ymouse(1) = Ymouse(2)
                End If

            Else
                k1 = 0
                KindRot = 0
                Call DrawFocusRect(gr1)
                x1 = Xmouse(1) : y1 = Ymouse(1) : x2 = Xmouse(2) : y2 = Ymouse(2)
                ' Converts the frame corners from control pixels to bitmap pixels before MouseCalc
                ' uses them.
                Xmouse(1) = (x1 - Xmove) / DrawRatio
                Ymouse(1) = (y1 - Ymove) / DrawRatio
                Xmouse(2) = (x2 - Xmove) / DrawRatio
                Ymouse(2) = (y2 - Ymove) / DrawRatio

                Call MouseCalc()

                k = KE1 : Kend = KE2
                ' With Ctrl held, the current draw flags are saved in KdrawElemOld and KDrawDatMod
                ' is set, so Activated redraws once the child window returns focus.
                If KeyCtrl > 0 Then
                    For k1 = k To Kend
                        KdrawElemOld(k1) = KdrawElem(k1)
                    Next
                    KDrawDatMod = 1
                    Dim FL3DDraw1 As New FlowTh3DDraw1
                    FL3DDraw1.Show()
                    KeyCtrl = 0
                Else
                    Kii = MsgBox("選択領域を拡大しますか？", MsgBoxStyle.YesNo, "画像の拡大")
                    If Kii = MsgBoxResult.Yes Then
                        ' Saves the draw flags so a zoom that finds no element can restore both
                        ' the range and the flags.
                        Dim Karea() As Integer
                        ReDim Karea(Nelem)
                        For KS = k To Kend : Karea(KS) = KdrawElem(KS) : Next
                        Call ElemSearch(KE1, KE2)
                        If KE1 < 1 Then
                            MsgBox("拡大する要素がありません！", , "操作エラー")
                            KE1 = k : KE2 = Kend
                            For KS = k To Kend : KdrawElem(KS) = Karea(KS) : Next
                        Else
                            k1 = 1
                        End If
                    End If
                    ' k1 doubles as the success flag. A declined or empty zoom only redraws in
                    ' place; a successful zoom opens a history entry, keeps the model coordinates
                    ' (KmouseDrag 1) and rebuilds the bitmap.
                    If k1 = 0 Then
                        ReDrawExe()
                    Else
                        Nstore = Nstore + 1
                        KmouseDrag = 1
                        InitFlag = 0
                        KparamChange = 1
                        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                        Call InitDrawExe()
                    End If
                    KmouseDrag = 0
                End If
            End If

        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            KindRot = 0
            Xmove = Xmove + Xm1 - Xm0 : Ymove = Ymove + Ym1 - Ym0
        End If
        gr1.Dispose()
    End Sub


    ''' <summary>
    ''' Zooms about the cursor by keeping the bitmap point under it fixed. For example, Xmove 0, e.X
    ''' 100 and one step up give xe 100 and a new Xmove of -10, so the bitmap point under the cursor
    ''' before the step (bitmap x 100 at scale 1) is still drawn at x 100.
    ''' </summary>
    Private Sub PictureBox1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel
        Dim ww, hh, xe, ye As Integer
        Dim Ratio As Single
        If e.Delta = 0 Then Exit Sub
        xe = e.X - Xmove : ye = e.Y - Ymove
        Dim gr1 As System.Drawing.Graphics
        gr1 = PictureBox1.CreateGraphics()
        If e.Delta > 0 Then
            Ratio = 1.1
        Else
            Ratio = 0.9
        End If
        DrawRatio = Ratio * DrawRatio
        Xmove = e.X - Ratio * xe
        Ymove = e.Y - Ratio * ye
        ww = DrawRatio * PicImage.Width : hh = DrawRatio * PicImage.Height
        gr1.Clear(System.Drawing.Color.White)
        gr1.DrawImage(PicImage, Xmove, Ymove, ww, hh)
        gr1.Dispose()
    End Sub

    ''' <summary>
    ''' Prints the title, the distance and height factors and the current image scaled to 600 by 450
    ''' in page units at (20,80).
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Dim gr As System.Drawing.Graphics = e.Graphics
        Dim Line1 As String
        Dim myFont1 As New System.Drawing.Font("ＭＳ ゴシック", 12)
        Dim myFont2 As New System.Drawing.Font("ＭＳ ゴシック", 10)
        Dim mybrush As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        gr.DrawString(Title, myFont1, mybrush, 20, 20)
        Line1 = "    視点とモデルの距離倍率＝"
        Line1 = Line1 & Str(DistFactor)
        gr.DrawString(Line1, myFont2, mybrush, 20, 40)
        Line1 = "    視点の高さ倍率＝"
        Line1 = Line1 & Str(HFactor)
        gr.DrawString(Line1, myFont2, mybrush, 20, 60)
        gr.DrawImage(PictureBox1.Image, 20, 80, 600, 450)
        myFont1.Dispose() : myFont2.Dispose() : mybrush.Dispose()
    End Sub
    ''' <summary>
    ''' Both radio buttons update KwallDisp at once; ParamInp reads them again on the next draw.
    ''' </summary>
    Private Sub RadioButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.Click
        KwallDisp = 0
    End Sub
    Private Sub RadioButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.Click
        KwallDisp = 1
    End Sub
    ''' <summary>
    ''' Redraws when focus returns. A finished plane cut (KE3DCut(1)) recenters with the 30-degree
    ''' start; changed draw data keeps the orientation. Otherwise the method exits, so activation
    ''' alone adds no history entry.
    ''' </summary>
    Private Sub FL3DDraw_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        If KE3DCut(1) <> 0 Then
            InitFlag = 0 : ZRotate = 30 : KparamChange = 1 : KE3DCut(1) = 0
        ElseIf KmouseDchange <> 0 Or KDrawDatMod <> 0 Then
            InitFlag = 2 : ZRotate = 0.0
            KDrawDatMod = 0
        Else
            Exit Sub
        End If
        Nstore = Nstore + 1
        KmouseDrag = 0
        Call InitDrawExe()
    End Sub

    Private Sub FL3DDraw_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Modifiers is a bit set, so And tests whether Shift or Control is among the keys held.
        If e.Modifiers And Keys.Shift Then
            KeyShift = 1
        End If
        If e.Modifiers And Keys.Control Then
            KeyCtrl = 1
        End If
    End Sub
    Private Sub FL3DDraw_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Escape clears the picked face and redraws. Nstore is not incremented, so the newest
        ' history slot is overwritten.
        If e.KeyChar = Chr(Keys.Escape) And KmouseElem > 0 Then
            KmouseElem = 0
            Call ReDrawExe()
        End If
    End Sub
    Private Sub FL3DDraw_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        KeyShift = 0 : KeyCtrl = 0
    End Sub
    ''' <summary>
    ''' Allocates the per-node and per-element arrays for the current mesh and sizes the window. It
    ''' then sets defaults, with a DistFactor of 0 replaced by 3 and 2. KmouseDchange 1 makes the
    ''' first DrawExecute build the flags, and InitFlag 0 with ZRotate 30 gives the start view.
    ''' </summary>
    Private Sub FL3DDraw_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ReDim Xmouse(2) : ReDim Ymouse(2)
        ReDim KAppPoint(Npoint)
        ReDim KAppSide(Nelem, 6)
        ReDim KdrawElemOld(Nelem)
        Call OutSideCheck()
        If Kscreen = 0 Then
            DesktopBounds = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New System.Drawing.Size(ClientSize.Width - 232, ClientSize.Height - 176)
        Else
            SetDesktopBounds(0, 0, 848, 668)
            PictureBox1.Size = New System.Drawing.Size(600, 450)
        End If
        Label1.Text = Title
        KwallDisp = 1
        KrearTreat = 1
        If DistFactor = 0 Then
            DistFactor = 3.0 : HFactor = 2.0
        End If
        KdispElem = 0
        Call ParamDisp()
        ' Slots 0..8 match the nine entries of each history array.
        ReDim KdrawStore(8, Nelem)
        Nstore = 0
        KmouseDchange = 1
        KmouseElem = 0 : KmouseSurf = 0
        KmouseDrag = 0
        InitFlag = 0
        KparamChange = 1
        KindRot = 0
        ZRotate = 30.0
        Call DrawAreaSet()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' Skipped until the first draw has finished. Enforces a minimum size of 848 by 668, resizes
    ''' the picture with the usual margins, and redraws in the current orientation at scale 1.
    ''' </summary>
    Private Sub FL3DDraw_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Dim gr As System.Drawing.Graphics
        If InitFlag > 0 Then

            If Me.Width < 848 Then Me.Width = 848
            If Me.Height < 668 Then Me.Height = 668
            PictureBox1.Size = New System.Drawing.Size(ClientSize.Width - 232, ClientSize.Height - 176)
            InitFlag = 2
            KparamChange = 1
            PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
            PictureBox1.Image = PicImage
            gr = System.Drawing.Graphics.FromImage(PictureBox1.Image)

            Call DrawAreaSet()
            gr.Clear(System.Drawing.Color.White)

            Call DrawExecute(gr)

            DrawRatio = 1.0
            Xmove = 0.0
            Ymove = 0.0
            gr.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Boundary markers need KrearTreat, so the check is undone when KrearTreat is 0; CheckBox5
    ''' follows the same rule.
    ''' </summary>
    Private Sub CheckBox4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox4.Click
        If CheckBox4.Checked = True And KrearTreat = 0 Then CheckBox4.Checked = False
    End Sub

    Private Sub CheckBox5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox5.Click
        If CheckBox5.Checked = True And KrearTreat = 0 Then CheckBox5.Checked = False
    End Sub

    ''' <summary>
    ''' Opens the MouseShift window modelessly.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Dim FL3DMsex As New MouseShift
        FL3DMsex.Show()
    End Sub
End Class
