''' <summary>
''' Chooser of the boundary kind for the data-setting mode of FL3DDraw. 設定 sets KmouseDset and
''' opens FlowTh3DDraw2 modally. With KDrawDatMod &lt;&gt; 0 (Ctrl+rectangle) it first builds the
''' selection from the converted Xmouse/Ymouse: nodes in KAppPoint, outer visible faces in KAppSide,
''' or elements in KdrawElem.
''' </summary>
Public Class FlowTh3DDraw1
    Inherits System.Windows.Forms.Form

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim nd, k1, k2 As Integer
        ' FlowTh3DDraw2's element store (kind 8) leaves KdrawElem as KdrawElemOld, which only the
        ' Ctrl+rectangle path saves, so the drawn set is put back after the dialog.
        Dim Kdraw() As Integer = KdrawElem.Clone()
        Dim Kind() As RadioButton = {RadioButton1, RadioButton2, RadioButton3, RadioButton4, RadioButton5, RadioButton6, RadioButton7, RadioButton8}
        KmouseDset = Array.FindIndex(Kind, Function(r) r.Checked) + 1
        If KDrawDatMod <> 0 Then
            Select Case KmouseDset
                Case 1, 3
                    Call PointSearch(nd)
                Case 8
                    ' Copies, so that KE1 and KE2 stay as drawn.
                    k1 = KE1 : k2 = KE2
                    Call ElemSearch(k1, k2)
                    nd = k1
                Case Else
                    Call ElemSearch3(nd)
                    If nd > 0 Then Call SurfPileCheck(nd)
            End Select
            If nd < 1 Then
                MsgBox("選択範囲に設定対象がありません！", MsgBoxStyle.OkOnly, "操作エラー")
                Exit Sub
            End If
        End If
        ' Modal, so FL3DDraw gets the focus back (and redraws) only after the store.
        Dim FL3DDraw2 As New FlowTh3DDraw2
        FL3DDraw2.ShowDialog()
        KdrawElem = Kdraw
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
