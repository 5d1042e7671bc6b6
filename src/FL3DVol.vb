''' <summary>
''' 体積計算: element volumes by GausSetStd and VolumeCalc (as the solver does), summed per material
''' and for the fluid (KindMat 0), the walls and the whole model.
''' </summary>
Public Class FL3DVol
    Inherits System.Windows.Forms.Form

    Private Sub FL3DVol_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Nelem < 1 Or Npoint < 1 Then
            MsgBox("構造データが入力されていません！", MsgBoxStyle.OkOnly, "データエラー")
            Me.Close()
            Exit Sub
        End If
        Call GausSetStd()
        Call VolumeCalc()
        Dim vmat(Nmat), vsum(1) As Double
        For k = 1 To Nelem
            vmat(NumMat(k)) += VolE(k)
        Next k
        Dim s As String = ""
        For m = 1 To Nmat
            s &= "材料" & m & "（" & If(KindMat(m) = 0, "流路", "壁") & "）：" & CSng(vmat(m)).ToString("G6") & vbCrLf
            vsum(If(KindMat(m) = 0, 0, 1)) += vmat(m)
        Next m
        s &= "流路の体積：" & CSng(vsum(0)).ToString("G6") & vbCrLf & "壁の体積：" & CSng(vsum(1)).ToString("G6") & vbCrLf
        TextBox1.Text = s & "全体積：" & CSng(vsum(0) + vsum(1)).ToString("G6")
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
