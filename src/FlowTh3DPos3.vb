Imports System.IO
''' <summary>
''' 流れの等高線図 (KindPost 1): the view of FlowTh3DPos6 with each face coloured by ContourFace
''' instead of carrying arrows, a legend, and a node's place and value on a right-click when
''' KcontourPoint is 1. FlowTh3DPos2T and FlowTh3DPos3T draw the isotherms (KindPost 2, 3) with it.
''' </summary>
Public Class FlowTh3DPos3
    Inherits FlowTh3DPos6

    ''' <summary>Reads the values of time mesh kset (of the single block when Mstat is 0) into Tfp.</summary>
    Protected Overrides Sub CfileInput1U(ByVal kset As Integer, ByVal fxx As String)
        Dim fin As New StreamReader(fxx)
        Dim bufd() As String
        If Mstat > 0 Then
            Do
                bufd = fin.ReadLine.Split(",")
            Loop Until bufd(0) = "＜時間メッシュ番号、時間＞" AndAlso CInt(bufd(1)) = kset
        End If
        StepRead(fin)
        fin.Close()
    End Sub

    ''' <summary>
    ''' Reads the next result block of fin into Tfp by global node: for KindPost 1 the pressure
    ''' (Kvalue 1, column 4) or the speed of the rows under "＊＊ 速度・圧力の出力 ＊＊" of each flow
    ''' path, else the temperature (column 2) of the rows under "＜節点番号、流路番号、温度＞".
    ''' </summary>
    Protected Sub StepRead(ByVal fin As StreamReader)
        Dim kd, kp, n As Integer
        Dim bufd() As String
        For kd = 1 To If(KindPost = 1, MFlow, 1)
            Do
            Loop Until fin.ReadLine.StartsWith(If(KindPost = 1, "＊＊ 速度・圧力の出力 ＊＊", "＜節点番号、流路番号、温度＞"))
            If KindPost = 1 Then fin.ReadLine() ' ＜節点番号、速度Ｕ、速度Ｖ、速度Ｗ、圧力＞
            For kp = 1 To If(KindPost = 1, NpointF(kd), Npoint)
                bufd = fin.ReadLine.Split(",")
                n = CInt(bufd(0))
                If KindPost > 1 Then
                    Tfp(n) = CSng(bufd(2))
                ElseIf Kvalue = 1 Then
                    Tfp(n) = CSng(bufd(4))
                Else
                    Tfp(n) = CSng(Math.Sqrt(CSng(bufd(1)) ^ 2 + CSng(bufd(2)) ^ 2 + CSng(bufd(3)) ^ 2))
                End If
            Next kp
        Next kd
    End Sub

    Private Function VarName() As String
        If KindPost > 1 Then Return "温度"
        Return If(Kvalue = 1, "圧力", "全速")
    End Function

    Protected Overrides Sub DispDraw(ByVal gr As Graphics)
        ContourFace(gr)
    End Sub

    Protected Overrides Sub DrawAreaSet()
        MyBase.DrawAreaSet()
        Xupper = PictureBox1.Width - 140 ' the legend's room
    End Sub

    ''' <summary>
    ''' The faces, then the caption and, right of the model, the legend: the band colours from
    ''' VdispMin (bottom) to VdispMax with the level values, the variable and the time above.
    ''' </summary>
    Protected Overrides Sub SurfaceDraw2(ByRef gr As Graphics, ByVal k1 As Integer, ByVal k2 As Integer)
        Dim k, nl As Integer
        Dim xb As Single = PictureBox1.Width - 120, hb As Single = PictureBox1.Height - 80
        Dim f As New Font("ＭＳ ゴシック", 9)
        MyBase.SurfaceDraw2(gr, k1, k2)
        LabBuf = If(KindPost = 1, "流れの等高線図    ", "等温線図    ") + VarName() + " 表示範囲" + Str(VdispMin) + " ～" + Str(VdispMax)
        Label1.Text = Title + Cr + LabBuf + Space(7) + LabBuf2

        Dim br As New SolidBrush(Color.White)
        For k = 1 To NDisp
            br.Color = ContourColor(k)
            gr.FillRectangle(br, xb, 40 + hb * (NDisp - k) / NDisp, 20, hb / NDisp + 1)
        Next k
        br.Dispose()
        gr.DrawRectangle(Pens.Black, xb, 40, 20, hb)
        nl = If(NDisp > 20, 10, NDisp)
        For k = 0 To nl
            gr.DrawString((VdispMin + k * (VdispMax - VdispMin) / nl).ToString("G4"), f, Brushes.Black, xb + 24, 34 + hb * (nl - k) / nl)
        Next k
        gr.DrawString(VarName() + "  " + LabBuf2, f, Brushes.Black, xb - 10, 14)
    End Sub

    ''' <summary>The node KmousePoint marked, with its number, coordinates and value beside it.</summary>
    Protected Overrides Sub MousePointDisp(ByRef gr As Graphics)
        Dim mp As Integer = KmousePoint
        Dim x As Single = Xscreen(mp), y As Single = Yscreen(mp)
        XYCalc(x, y)
        gr.DrawEllipse(New Pen(Color.Purple, 3), x - 8, y - 8, 16, 16)
        If x > Xupper - 120 Then x -= 150
        If y > Yupper - 40 Then y -= 70
        DrawNodeVar(gr, 0, "節点" + Str(mp) + vbCrLf + "(" + LTrim(Str(Xdata(mp))) + "," + Str(Ydata(mp)) + "," + Str(Zdata(mp)) + ")" _
                    + vbCrLf + VarName() + Str(Tfp(mp)), x + 10, y + 10)
    End Sub

    Private Sub FlowTh3DPos3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = If(KindPost = 1, "流れの等高線図", If(KindPost = 2, "等温線図", "等温線図スライドショー"))
        KrearTreat = KcontourPoint
        ' The vector lengths and line width are the arrows' own.
        For Each c As Control In New Control() {Label8, Label9, TextBox5, Label11, Label15, TextBox6, Label14, Label17, TextBox3}
            c.Visible = False
        Next
        Label13.Text = "マウス右クリックで節点の" + vbCrLf + "値を表示できます" + vbCrLf + "（ESCキーで解除）"
        Label13.Visible = KcontourPoint > 0
        If KindPost > 1 Then Label10.Visible = False : TextBox4.Visible = False : Label18.Visible = False
    End Sub
End Class
