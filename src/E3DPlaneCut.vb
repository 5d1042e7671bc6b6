''' <summary>
''' 面切断設定: sets the cut plane (KE3DCut, VE3DCut) of the drawing forms and hides the elements on
''' the cut-away side with PlaneCutElem. The drawing form's Activated then re-centres and redraws.
''' </summary>
Public Class E3DPlaneCut
    Inherits System.Windows.Forms.Form

    Private Sub E3DPlaneCut_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rchk As Single
        Call AxisCheck(1, Nelem, rchk)
        Label3.Text = "X：" & AxisMin(1) & " ～ " & AxisMax(1) & Cr & "Y：" & AxisMin(2) & " ～ " & AxisMax(2) & Cr & "Z：" & AxisMin(3) & " ～ " & AxisMax(3)
        RadioButton2.Checked = (KE3DCut(1) = 2)
        RadioButton3.Checked = (KE3DCut(1) = 3)
        RadioButton1.Checked = Not (RadioButton2.Checked Or RadioButton3.Checked)
        RadioButton5.Checked = (KE3DCut(2) < 0)
        RadioButton4.Checked = Not RadioButton5.Checked
        TextBox1.Text = VE3DCut(1)
        TextBox2.Text = VE3DCut(2)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Not IsNumeric(TextBox1.Text) Or Not IsNumeric(TextBox2.Text) Then
            MsgBox("切断位置と余裕を数値で入力してください！", MsgBoxStyle.OkOnly, "入力エラー")
            Exit Sub
        End If
        VE3DCut(1) = CSng(TextBox1.Text)
        VE3DCut(2) = CSng(TextBox2.Text)
        KE3DCut(2) = If(RadioButton4.Checked, 1, -1)
        KE3DCut(1) = If(RadioButton1.Checked, 1, If(RadioButton2.Checked, 2, 3))
        Call PlaneCutElem()
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
