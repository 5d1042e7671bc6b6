Imports System.Drawing.Imaging

''' <summary>
''' 後処理: result files of the sample made by the program's own solver go through FL3DPost as the
''' menu opens it. Nodes of the sample: 19 inlet centre, 183 outlet centre, 179 outlet at y = 0.25,
''' 173 outlet corner on the wall.
''' </summary>
<Collection("program")>
Public Class FL3DPostTests
    Implements IDisposable

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            f.Close()
        Next
    End Sub

    ''' <summary>Opens FL3DPost for kind with fy in its box (Nothing: as prefilled) and presses 設定.</summary>
    Private Shared Function Post(kind As Integer, fy As String, Optional allSpeed As Boolean = False) As FL3DPost
        KindPost = kind
        Dim f As New FL3DPost
        f.Show()
        If fy IsNot Nothing Then f.TextBox2.Text = fy
        f.RadioButton2.Checked = allSpeed
        f.Button1.PerformClick()
        Dialogs.Pump()
        Return f
    End Function

    Private Shared Function Opened(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().LastOrDefault(Function(f) Not f.IsDisposed)
    End Function

    ''' <summary>Forgets the result header and the model, so that FL3DPost must set them.</summary>
    Private Shared Sub Forget()
        Mstat = -1 : Ntime = 0 : TimeMax = 0 : MFlow = 0 : Npoint = 0 : Fm = "" : Tfp = Nothing
    End Sub

    Private Shared Function Png(img As Drawing.Image) As Byte()
        Using ms As New MemoryStream
            img.Save(ms, ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub SteadyVectorsOpenPos6OnTheResultsModel()
        SampleResult(WorkDir(), 0)
        Forget()
        Post(0, Nothing)
        Dim p6 = Opened(Of FlowTh3DPos6)()
        Assert.Null(Opened(Of FL3DPost)())
        Assert.Equal("中止", p6.Button2.Text)
        Assert.Equal(0, Mstat)
        Assert.Equal({193, 1, 141}, {Npoint, MFlow, NpointF(1)})
        Assert.EndsWith("channel.dat", Fm)
        ' W of the outlet: largest in the middle, 0 on the wall.
        Assert.True(Tfp(3 * 183) > Tfp(3 * 179) AndAlso Tfp(3 * 179) > 0.5)
        Assert.Equal(0, Tfp(3 * 173))
        ' A frame dragged up and left runs from the press point to the pointer.
        StructureDrawTests.Raise(p6.PictureBox1, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 300, 300, 0))
        StructureDrawTests.Raise(p6.PictureBox1, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 250, 250, 0))
        StructureDrawTests.Raise(p6.PictureBox1, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 200, 200, 0))
        Assert.Equal(New Drawing.Rectangle(200, 200, 100, 100), GetType(FlowTh3DPos6).GetField("XYfocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(p6))
    End Sub

    <Fact>
    Public Sub UnsteadyVectorsGoThroughPos5ToTheChosenTimeMesh()
        Dim fy = SampleResult(WorkDir(), 1)
        Forget()
        Post(0, fy)
        Dim p5 = Opened(Of FlowTh3DPos5)()
        Assert.Equal({1, 10, 141}, {Mstat, Ntime, NpointF(1)})
        Assert.Equal(20.0F, TimeMax)
        p5.TextBox1.Text = "0"
        p5.Button1.PerformClick()
        Assert.Equal("戻る", Opened(Of FlowTh3DPos6)().Button2.Text)
        Assert.Equal({1.0F, 0F}, {Tfp(3 * 19), Tfp(3 * 183)})
        p5.TextBox1.Text = "1"
        p5.Button1.PerformClick()
        Assert.Contains("時間＝ 2", Opened(Of FlowTh3DPos6)().Label1.Text)
        Assert.True(Tfp(3 * 183) > Tfp(3 * 179) AndAlso Tfp(3 * 179) > 0.5)
    End Sub

    <Fact>
    Public Sub ContoursAndIsothermsOpenTheirSettingsWithTheResultsRanges()
        Dim dir = WorkDir()
        Dim steady = SampleResult(dir, 0)
        For Each fy In {steady, SampleResult(dir, 1)}
            Forget()
            Post(1, fy, allSpeed:=True)
            Assert.Equal(2, Kvalue)
            Assert.Contains("最大値 1", Opened(Of FlowTh3DPos2)().Label4.Text)
            For kind = 2 To 3
                Forget()
                Post(kind, fy)
                Assert.StartsWith("温度範囲は 20～", Opened(Of FlowTh3DPos1T)().Label3.Text)
            Next
            Assert.Equal(If(fy = steady, 0, 1), Mstat)
        Next
    End Sub

    <Fact>
    Public Sub AFileThatIsNotAResultIsRefused()
        Dim fm = LoadSample(WorkDir())
        Dialogs.Expect()
        Dim f = Post(0, fm)
        Post(0, fm & ".none")
        Assert.Equal({"データエラー|解析結果ファイルではありません！", "オープンエラー|結果データファイルが開けません！"}, Dialogs.Seen)
        Assert.Same(f, Application.OpenForms.OfType(Of FL3DPost)().First())
        Assert.Null(Opened(Of FlowTh3DPos6)())
        ' Result files that end early are refused by the form that reads them, which closes and
        ' lets the file go (it is written again for the next case).
        Dim dir = WorkDir()
        Dim steady = File.ReadAllLines(SampleResult(dir, 0)), unsteady = File.ReadAllLines(SampleResult(dir, 1))
        Dim cut = Path.Combine(dir, "cut.rep")
        Dim fiveSteps = unsteady.TakeWhile(Function(l) Not l.StartsWith("＜時間メッシュ番号、時間＞, 5,")).ToArray()
        Dim refused = Sub(kind As Integer, lines As IEnumerable(Of String))
                          File.WriteAllLines(cut, lines)
                          Dialogs.Expect()
                          Post(kind, cut)
                          If kind = 0 Then
                              Opened(Of FlowTh3DPos5)().TextBox1.Text = "10"
                              Opened(Of FlowTh3DPos5)().Button1.PerformClick()
                          End If
                          Assert.Equal({"データエラー|解析結果ファイルではありません！"}, Dialogs.Seen)
                      End Sub
        refused(2, steady.TakeWhile(Function(l) l <> "＜最低・最高温度データ＞"))
        refused(2, fiveSteps)
        Assert.Null(Opened(Of FlowTh3DPos1T)())
        refused(1, steady.Where(Function(l, i) i <> 3))    ' no 解析種類 line
        refused(1, fiveSteps)
        Assert.Null(Opened(Of FlowTh3DPos2)())
        refused(0, fiveSteps)                              ' FlowTh3DPos5, then the last time mesh
        Assert.Null(Opened(Of FlowTh3DPos6)())
        File.Open(cut, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
    End Sub

    <Fact>
    Public Sub StandardSettingThenRedrawGivesTheStandardVectorLength()
        Post(0, SampleResult(WorkDir(), 0))
        Dim p6 = Opened(Of FlowTh3DPos6)()
        Dim home = Png(p6.PictureBox1.Image)
        p6.TextBox5.Text = "2"
        p6.Button4.PerformClick()
        Assert.NotEqual(home, Png(p6.PictureBox1.Image))
        p6.Button5.PerformClick()
        p6.Button4.PerformClick()
        Assert.Equal(home, Png(p6.PictureBox1.Image))
    End Sub
End Class
