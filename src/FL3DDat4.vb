' Loads initial velocities and temperatures for the flow model from an analysis result file into
' the shared FlowTh3DCom arrays. The user picks the file through the dialog, or Load proposes one
' from the current data file's name. Button1 checks that the file opens, then runs
' FlowTh3DCom.CfileIn1U, FlowSet and CfileInput2U on it in that order. CfileInput2U fills Vinit
' and TempInit, and any exception restores the InitData flags.
Imports System.IO

Public Class FL3DDat4
    Inherits System.Windows.Forms.Form
    '--- Delamination  変位境界条件 ---------------
    Dim Fy2 As String
    Dim Npoint2 As Integer
    Dim Nelem2 As Integer
    Dim NboundP2 As Integer
    Dim NboundS2 As Integer
    Dim NBfix As Integer
    Dim JfixP2(,) As Integer
    Dim JfixS2(,) As Integer
    Dim Kapp() As Integer
    Dim KBfix() As Integer
    Dim NNelem2(,) As Integer
    Dim NrestP2() As Integer
    Dim KsurfRest2(,) As Integer
    Dim VfixP2(,) As Single
    Dim VfixS2(,) As Single


    ''' <summary>
    ''' Parsing is marker-driven, and counts come from FlowTh3DCom. When Mstat &gt; 0 it skips
    ''' Ntime+1 time headers (m runs 0..Ntime, so Ntime=2 skips three). Then for each of the MFlow
    ''' paths it finds the path marker, skips two lines (three when Mstat=0) and reads NpointF(j)
    ''' rows. In each row column 0 is the node index and columns 1-4 are its four values. Node index
    ''' values from the file address Velo directly.
    ''' </summary>
    Private Sub CfileInput2U(ByVal fxx As String)
        '----datファイルの入力 ver.2------- 初期温度・速度・圧力の変更 ---
        Dim s As String, data() As String
        Dim m As Integer, j As Integer, k As Integer, Mstat1 As Integer
        Dim n As Integer, i As Integer
        Dim Velo(FlowTh3DCom.Npoint, 4) As Single
        Dim Temp(FlowTh3DCom.Npoint) As Single

        Using objReader As System.IO.StreamReader = New System.IO.StreamReader(fxx)
        '      ----- 時刻\番目の初期値を持つ場合 -----
        If FlowTh3DCom.Mstat > 0 Then
            Mstat1 = FlowTh3DCom.Ntime
            For m = 0 To Mstat1
L302:           s = objReader.ReadLine()
                data = s.Split(",")
                If data(0) <> "＜時間メッシュ番号、時間＞" Then GoTo L302
            Next m
        End If

        For j = 1 To FlowTh3DCom.MFlow
L320:       s = objReader.ReadLine()
            data = s.Split(",")
            If data(0) <> "流路番号" Then GoTo L320
            s = objReader.ReadLine()
            s = objReader.ReadLine()
            If FlowTh3DCom.Mstat = 0 Then s = objReader.ReadLine()
            For m = 1 To FlowTh3DCom.NpointF(j)
                s = objReader.ReadLine()
                data = s.Split(",")
                k = CInt(data(0))
                For n = 1 To 4
                    Velo(k, n) = CSng(data(n))
                Next n
            Next m
        Next j
        ' At the end of the file s is Nothing, so the search stops and the Split below throws.
L323:   s = objReader.ReadLine()
        If s <> "＊＊ 温度の出力 ＊＊" And s IsNot Nothing Then GoTo L323

        s = objReader.ReadLine()
        ' Only the third comma field (index 2) of each of the Npoint rows is taken as the
        ' temperature.
        For i = 1 To FlowTh3DCom.Npoint
            s = objReader.ReadLine()
            data = s.Split(",")
            Temp(i) = CSng(data(2))
        Next i
        End Using


        ' Copying happens only after the whole file parsed, so an exception above leaves Vinit and
        ' TempInit untouched. Nodes never listed under any flow path are copied as zero velocity.
        For i = 1 To FlowTh3DCom.Npoint
            For j = 1 To 4
                FlowTh3DCom.Vinit(i, j) = Velo(i, j)
            Next j
            FlowTh3DCom.TempInit(i) = Temp(i)
        Next i

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim msg As String
        ' The flag values are saved so the Catch below can undo the changes made at 98 and 103.
        Dim InitV As Integer = FlowTh3DCom.InitDataV, InitT As Integer = FlowTh3DCom.InitDataT

        msg = ""
        Fy2 = TextBox2.Text
        Try
            Dim objReader As System.IO.StreamReader = New System.IO.StreamReader(Fy2)
            objReader.Close()
        Catch
            msg = msg & "結果データファイルが開けません！"
            MsgBox(msg, MsgBoxStyle.OkOnly, "オープンエラー")
            Return
        End Try

        ' Each array is allocated only when its flag is still 0. Arrays from an earlier load are
        ' reused, and their contents are overwritten at the end of CfileInput2U.
        If FlowTh3DCom.InitDataV = 0 Then
            FlowTh3DCom.InitDataV = 1
            ReDim FlowTh3DCom.Vinit(FlowTh3DCom.Npoint, 4)
        End If

        If FlowTh3DCom.InitDataT = 0 Then
            FlowTh3DCom.InitDataT = 1
            ReDim FlowTh3DCom.TempInit(FlowTh3DCom.Npoint)
        End If

        Label5.Visible = True

        Try
        Call FlowTh3DCom.CfileIn1U(Fy2)

        Dim MERR As Integer
        Call FlowTh3DCom.FlowSet(MERR)

        Call CfileInput2U(Fy2)
        Catch
            ' A file that is not this model's result keeps the initial values as they were.
            FlowTh3DCom.InitDataV = InitV : FlowTh3DCom.InitDataT = InitT
            Label5.Visible = False
            MsgBox("解析結果ファイルではありません！", MsgBoxStyle.OkOnly, "データエラー")
            Return
        End Try


        FlowTh3DCom.KdataChange = 1
        Label5.Visible = False

        msg = "新しい構造データをファイルへ出力しますか？"
        If MsgBox(msg, MsgBoxStyle.YesNo, "計算終了確認") = MsgBoxResult.Yes Then
            FlowTh3DCom.InOut = 1
            Dim F1 As New AnalDat6
            F1.Show()
        End If
        Me.Close()

        Exit Sub


    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' KfileOK is cleared before the dialog and set only by the FileOk handler, so a cancelled
    ''' dialog leaves TextBox2 as it was. FilterIndex 2 is 1-based, so it preselects the .rep
    ''' filter.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '---初期ファイル(結果ファイル)を指定する
        FlowTh3DCom.KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|計算結果ファイル(*.rep)|*.rep"
        OpenFileDialog1.FilterIndex = 2
        If TextBox2.Text <> "" Then OpenFileDialog1.FileName = TextBox2.Text
        OpenFileDialog1.ShowDialog()
        If FlowTh3DCom.KfileOK > 0 Then
            Fy2 = OpenFileDialog1.FileName
            TextBox2.Text = Fy2
        End If
    End Sub

    Private Sub FL3DDat4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label5.Visible = False
        Dim Fm, Fxx As String
        Fm = FlowTh3DCom.Fm
        Fxx = ""
        '---DATファイル名を流用------
        If Fm <> "" And Fy2 = "" Then
            FlowTh3DCom.FileName(Fm, Fxx)
            Fy2 = Fxx & ".rep"
        End If
        TextBox2.Text = Fy2
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        FlowTh3DCom.KfileOK = 1
    End Sub
End Class
