''' <summary>
''' 後処理: chooses the result file, loads its header and model, and opens the post-processing form
''' that KindPost selects (0 vectors, 1 flow contours, 2 isotherms, 3 isotherm slide show).
''' </summary>
Public Class FL3DPost
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fy takes the box's text before any check, so a rejected file name still stays in Fy. The
    ''' first three lines are read and then closed, so the file is opened again by CfileIn1U only
    ''' after the header passes.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim s(2) As String, fin As String, merr As Integer
        Fy = TextBox2.Text
        Try
            Dim objReader As New System.IO.StreamReader(Fy)
            For i = 0 To 2
                s(i) = objReader.ReadLine()
            Next i
            objReader.Close()
        Catch
            MsgBox("結果データファイルが開けません！", MsgBoxStyle.OkOnly, "オープンエラー")
            Return
        End Try
        ' ResFile1U writes the marker, the title and the input data file name.
        If s(0) <> "＜＜３次元流れ熱伝導解析の計算結果＞＞" Or InStr(s(2), ",") = 0 Then
            MsgBox("解析結果ファイルではありません！", MsgBoxStyle.OkOnly, "データエラー")
            Return
        End If
        ' The input file name is the text after the first comma, so "a,b.dat" gives "b.dat".
        fin = Mid(s(2), InStr(s(2), ",") + 1)
        ' The model is reloaded when the result names another input file or no nodes are loaded.
        ' KdataChange = 0 marks the freshly read model as unchanged.
        If fin <> Fm Or Npoint < 1 Then
            If Not System.IO.File.Exists(fin) Then
                MsgBox(fin & Cr & "入力データファイルが開けません！", MsgBoxStyle.OkOnly, "オープンエラー")
                Return
            End If
            DfileInputU(fin)
            Fm = fin : KdataChange = 0
        End If

        CfileIn1U(Fy)
        FlowSet(merr)
        TmpFileOut()
        ' Only the isotherm kinds (2 and 3) need the per-node array Tfp.
        If KindPost >= 2 Then ReDim Tfp(Npoint)
        ' For vectors, the form depends on Mstat: transient runs use FlowTh3DPos5, steady runs use
        ' Elem3DPrep and FlowTh3DPos6. Case Else serves kinds 2 and 3.
        Select Case KindPost
            Case 0
                If Mstat > 0 Then
                    Dim f5 As New FlowTh3DPos5
                    f5.Show()
                Else
                    Elem3DPrep()
                    Dim f6 As New FlowTh3DPos6
                    f6.Show()
                End If
            Case 1
                Kvalue = If(RadioButton1.Checked, 1, 2)
                Dim f2 As New FlowTh3DPos2
                f2.Show()
            Case Else
                Dim f1 As New FlowTh3DPos1T
                f1.Show()
        End Select
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '---解析結果ファイルを指定する
        KfileOK = 0
        OpenFileDialog1.Filter = "計算結果ファイル(*.rep)|*.rep"
        ' Only FileOk sets KfileOK, so a cancelled dialog leaves the box unchanged.
        If TextBox2.Text <> "" Then OpenFileDialog1.FileName = TextBox2.Text
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then TextBox2.Text = OpenFileDialog1.FileName
    End Sub

    Private Sub FL3DPost_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim fxx As String = ""
        ' KindPost 0 to 3 selects one of the four titles.
        Label1.Text = Choose(KindPost + 1, "速度ベクトル図の作画", "流れの等高線図の作画", "等温線図の作画", "等温線図スライドショー")
        GroupBox1.Visible = (KindPost = 1)
        RadioButton1.Checked = (Kvalue <> 2)
        RadioButton2.Checked = (Kvalue = 2)
        TextBox2.Text = Fy
        If Fy = "" And Fm <> "" Then
            FileName(Fm, fxx)
            TextBox2.Text = fxx & ".rep"
        ElseIf Fy = "" Then
            ' The last files used; this sets Fm too.
            TmpFileIn()
            TextBox2.Text = Fy
        End If
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
