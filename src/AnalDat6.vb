Imports System.IO

''' <summary>
''' ファイル読み込み (InOut = 0) / ファイルへ保存 (InOut = 1) of the analysis data file Fm. Its callers
''' only Show it, so 設定 does the whole job: read or write, KdataChange, the recent-file list and
''' FlowTherm3D.tmp.
''' </summary>
Public Class AnalDat6
    Inherits System.Windows.Forms.Form

    Private Sub AnalDat6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If InOut = 0 Then
            Label1.Text = "ファイル読み込み"
        Else
            Label1.Text = "ファイルへ保存"
        End If
        TextBox1.Text = Fm
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim fxx As String = TextBox1.Text
        Dim head As String
        If fxx = "" Then
            MsgBox("ファイル名を入力してください！", MsgBoxStyle.OkOnly, "入力エラー")
            Return
        End If
        If InOut = 0 Then
            Try
                Dim objReader As New StreamReader(fxx)
                head = objReader.ReadLine()
                objReader.Close()
            Catch
                MsgBox(fxx & "が開けません！", MsgBoxStyle.OkOnly, "オープンエラー")
                Return
            End Try
            DfileInputU(fxx)
            ' DfileInputU refuses a file of another kind with its own message and keeps the loaded data.
            If Not (head & ",").StartsWith("プログラム名,FlowTherm3D,") Then Return
        Else
            ' オプション「バックアップファイル作成」: the old file stays beside the new one.
            If Koption(1) > 0 And File.Exists(fxx) Then File.Copy(fxx, fxx & ".bak", True)
            DfileOutU(fxx)
        End If
        Fm = fxx
        KdataChange = 0
        ' UFileAddA searches from slot 2, so a name already at the top is left as it is.
        If UFileA(1) <> Fm Then
            UFileA(0) = Fm
            UFileAddA()
            KnewUFileA = 1
        End If
        TmpFileOut()
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '---データファイルを指定する
        Dim dlg As FileDialog = SaveFileDialog1
        If InOut = 0 Then dlg = OpenFileDialog1
        KfileOK = 0
        dlg.Filter = "すべてのファイル(*.*)|*.*|解析データファイル(*.dat)|*.dat"
        dlg.FilterIndex = 2
        If TextBox1.Text <> "" Then dlg.FileName = TextBox1.Text
        dlg.ShowDialog()
        If KfileOK > 0 Then TextBox1.Text = dlg.FileName
    End Sub

    Private Sub FileDialog_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk, SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
