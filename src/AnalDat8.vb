''' <summary>
''' 構造モデルの移動: rotates the whole model about the X, Y and Z axes (TmatrixCalA: Z first, then
''' Y, then X, about the origin) and then translates it; AxisValueTreat rounds the new coordinates.
''' </summary>
Public Class AnalDat8
    Inherits System.Windows.Forms.Form

    Private Sub AnalDat8_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rlen As Single
        ReDim KdrawElem(Nelem)
        For n = 1 To Nelem
            KdrawElem(n) = 1
        Next n
        Call AxisCheck(1, Nelem, rlen)
        Label3.Text = "X：" & AxisMin(1) & " ～ " & AxisMax(1) & Cr & "Y：" & AxisMin(2) & " ～ " & AxisMax(2) & Cr & "Z：" & AxisMin(3) & " ～ " & AxisMax(3)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim tb() As TextBox = {Nothing, TextBox1, TextBox2, TextBox3, TextBox4, TextBox5, TextBox6}
        Dim v(6) As Single
        For i = 1 To 6
            If tb(i).Text.Trim() = "" Then Continue For
            If Not IsNumeric(tb(i).Text) Then
                MsgBox("移動量と回転角を数値で入力してください！", MsgBoxStyle.OkOnly, "入力エラー")
                Exit Sub
            End If
            v(i) = CSng(tb(i).Text)
        Next i
        Call TmatrixCalA(v(1), v(2), v(3), v(4), v(5), v(6))
        Call ModelTrans(Npoint, Xdata, Ydata, Zdata)
        Dim xb(Npoint), yb(Npoint), zb(Npoint) As Single
        Call AxisValueTreat(xb, yb, zb)
        Xdata = xb : Ydata = yb : Zdata = zb
        KdataChange = 1
        MsgBox("データ変更を終了しました。", MsgBoxStyle.OkOnly, "処理終了")
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
