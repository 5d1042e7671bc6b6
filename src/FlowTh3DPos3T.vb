Imports System.IO
''' <summary>
''' 等温線図スライドショー (KindPost 3): the isotherms of time meshes 0 to Ntime one after another in
''' the view of FlowTh3DPos3, each frame with its time, ProgressBar1 for the share shown and 停止
''' (Button11) to stop; a steady result gives one frame.
''' </summary>
Public Class FlowTh3DPos3T
    Inherits FlowTh3DPos3
    Dim Kstop As Integer

    Private Sub FlowTh3DPos3T_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim k, t0 As Integer
        Dim kend As Integer = If(Mstat = 0, 0, Ntime)
        Dim fin As New StreamReader(Fy)
        For k = 0 To kend
            StepRead(fin)
            If Mstat > 0 Then LabBuf2 = "時間＝" + Str(TimeMax * k / Ntime)
            ReDrawExe()
            ProgressBar1.Value = 100 * (k + 1) / (kend + 1)
            ' About half a second a frame; 停止 or closing the form ends the show.
            t0 = Environment.TickCount
            Do
                Application.DoEvents()
                If Kstop > 0 Or IsDisposed Then Exit For
                Threading.Thread.Sleep(20)
            Loop While Environment.TickCount - t0 < 500
        Next k
        fin.Close()
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        Kstop = 1
    End Sub
End Class
