Imports System.Drawing

''' <summary>Issue 6: ContourFace and the contour / isotherm forms as FlowTh3DPos2 and FlowTh3DPos1T open them.</summary>
<Collection("program")>
Public Class ContourTests
    Private Shared Unsteady As String

    <Fact>
    Public Sub ContourFacePutsThePiecesInTheirBands()
        ' Face nodes at (50 + 40 s, 50 + 40 t) in SurfaceSet's loop order, with the value 4 (1 - s²):
        ' 4 on the middle column (nodes 2, 6) and 0 on the sides, so only the face functions give the bands.
        Dim s() As Integer = {0, -1, 0, 1, 1, 1, 0, -1, -1}, t() As Integer = {0, -1, -1, -1, 0, 1, 1, 1, 0}
        ReDim Xscreen(8), Yscreen(8), Tfp(8)
        For k = 1 To 8
            KsurfPoint(k) = k : Xscreen(k) = 50 + 40 * s(k) : Yscreen(k) = 50 + 40 * t(k) : Tfp(k) = 4 * (1 - s(k) ^ 2)
        Next
        Cfix = 1 : XYscale = 1 : XaxisMin = 0 : YaxisMin = 0 : Xlower = 0 : Yupper = 100
        VdispMin = 0 : VdispMax = 4 : NDisp = 4 : Kcolorfill = 1
        Using bm As New Bitmap(100, 100), gr = Graphics.FromImage(bm)
            ContourFace(gr)
            ' Band k holds values k - 1 to k: s = -0.925, -0.75, -0.575 and 0 along the middle row.
            Assert.Equal({ContourColor(1), ContourColor(2), ContourColor(3), ContourColor(4)}.Select(Function(c) c.ToArgb()),
                         {13, 20, 27, 50}.Select(Function(x) bm.GetPixel(x, 50).ToArgb()))
        End Using
    End Sub

    <Fact>
    Public Sub FlowContourReadsTheChosenTimeMesh()
        Dim rows = Block(Opened(1, 1), 3, "＜節点番号、速度Ｕ")
        Dim p2 As New FlowTh3DPos2
        p2.Show() : Dialogs.Pump()
        p2.TextBox4.Text = "3"
        p2.TextBox3.Text = ""
        p2.Button1.PerformClick()
        Assert.Equal({"入力エラー|表示変数MIN・MAXと表示分割数を数値で入力してください！"}, Dialogs.Seen)
        p2.TextBox3.Text = "10"
        p2.Button1.PerformClick() : Dialogs.Pump()
        Assert.Equal(rows.Select(Function(r) CSng(r(4))), rows.Select(Function(r) Tfp(CInt(r(0)))))
        Kvalue = 2
        p2.Button1.PerformClick() : Dialogs.Pump()
        Assert.Equal(rows.Select(Function(r) CSng(Math.Sqrt(CSng(r(1)) ^ 2 + CSng(r(2)) ^ 2 + CSng(r(3)) ^ 2))),
                     rows.Select(Function(r) Tfp(CInt(r(0)))))
        Assert.Equal(2, Application.OpenForms.OfType(Of FlowTh3DPos3).Count())
        CloseAll()
    End Sub

    <Fact>
    Public Sub IsothermsReadTheChosenTimeMeshOfAllNodes()
        Dim rows = Block(Opened(2, 0), 3, "＜節点番号、流路番号、温度＞")
        Dim p1 As New FlowTh3DPos1T
        p1.Show() : Dialogs.Pump()
        p1.TextBox4.Text = "3"
        p1.Button1.PerformClick() : Dialogs.Pump()
        Assert.Equal(Npoint, rows.Count)
        Assert.Equal(rows.Select(Function(r) CSng(r(2))), rows.Select(Function(r) Tfp(CInt(r(0)))))
        Assert.Single(Application.OpenForms.OfType(Of FlowTh3DPos2T))
        CloseAll()
    End Sub

    <Fact>
    Public Sub SlideShowEndsOnTheLastTimeMesh()
        Dim rows = Block(Opened(3, 0), 10, "＜節点番号、流路番号、温度＞")
        Dim p1 As New FlowTh3DPos1T
        p1.Show() : Dialogs.Pump()
        p1.Button1.PerformClick() ' the show runs in Shown
        Dim f = Application.OpenForms.OfType(Of FlowTh3DPos3T).Single()
        Assert.Equal(rows.Select(Function(r) CSng(r(2))), rows.Select(Function(r) Tfp(CInt(r(0)))))
        Assert.Equal(100, f.ProgressBar1.Value)
        Assert.EndsWith("時間＝ 20", f.Label1.Text)
        CloseAll()
    End Sub

    ''' <summary>What FL3DPost's 設定 does with the sample's unsteady result before it opens FlowTh3DPos2 or FlowTh3DPos1T.</summary>
    Private Function Opened(kind As Integer, kv As Integer) As String
        If Unsteady Is Nothing Then Unsteady = SampleResult(WorkDir(), 1)
        LoadSample(WorkDir())
        Fy = Unsteady
        CfileIn1U(Fy)
        Dim nmax As Integer
        FlowSet(nmax)
        TmpFileOut()
        If kind > 1 Then ReDim Tfp(Npoint)
        KindPost = kind : Kvalue = kv
        Dialogs.Expect()
        Return Fy
    End Function

    ''' <summary>The rows under the header of time mesh ktime, split at the commas.</summary>
    Private Function Block(fy As String, ktime As Integer, header As String) As List(Of String())
        Dim lines = File.ReadAllLines(fy)
        Dim i = Array.FindIndex(lines, Function(l) l.StartsWith("＜時間メッシュ番号、時間＞, " & ktime & ","))
        i = Array.FindIndex(lines, i, Function(l) l.StartsWith(header)) + 1
        Return lines.Skip(i).TakeWhile(Function(l) l.StartsWith(" ")).Select(Function(l) l.Split(","c)).ToList()
    End Function

    Private Sub CloseAll()
        For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Name.StartsWith("FlowTh3DPos")).ToList()
            f.Close()
        Next
        Dialogs.Pump()
    End Sub
End Class
