Imports System.Diagnostics

''' <summary>
''' Issue 4: the conditions form FL3DCalc as 定常解析 / 非定常解析 open it, the solve FlowTh3DCal4 it
''' starts, and the mends of the solver.
''' </summary>
<Collection("program")>
Public Class FL3DCalcTests

    ''' <summary>Opens FL3DCalc as the menu items do: Mstat, New FL3DCalc, Show.</summary>
    Private Function OpenCalc(mstat As Integer) As FL3DCalc
        Cr = vbCrLf ' as FlowTh3DMenu_Load
        FlowTh3DCom.Mstat = mstat
        Dim f As New FL3DCalc
        f.Show()
        Dialogs.Pump()
        Return f
    End Function

    ''' <summary>The number rows that follow the last line starting with head.</summary>
    Private Function LastTable(lines() As String, head As String) As List(Of Double())
        Dim i = Array.FindLastIndex(lines, Function(l) l.StartsWith(head)) + 1
        Dim t As New List(Of Double())
        Do While i < lines.Length AndAlso IsNumeric(lines(i).Split(","c)(0))
            t.Add(lines(i).Split(","c).Select(Function(s) Val(s)).ToArray())
            i += 1
        Loop
        Return t
    End Function

    ''' <summary>Outflow over inflow of the last output, and its mean outlet temperature.</summary>
    Private Function Outlet(lines() As String) As Double()
        Dim inflow = LastTable(lines, "［流入側合計］")(0), outflow = LastTable(lines, "［流出側合計］")(0)
        Return {-outflow(1) / inflow(1), outflow(3)}
    End Function

    ''' <summary>Result rows (node, U, V, W, P) on the channel's centre line x = y = 0.5, by z.</summary>
    Private Function CentreLine(lines() As String) As List(Of Double())
        Return LastTable(lines, "＜節点番号、速度Ｕ").Where(Function(r) Xdata(r(0)) = 0.5 And Ydata(r(0)) = 0.5).OrderBy(Function(r) Zdata(r(0))).ToList()
    End Function

    <Fact>
    Public Sub SteadyRunFromTheMenu()
        Dim d = WorkDir()
        Dim fm = LoadSample(d)
        Dim f = OpenCalc(0)
        Assert.Equal("解析種類：定常解析", f.Label2.Text)
        Assert.False(f.GroupBox2.Enabled)
        Dim fy = f.TextBox1.Text
        Assert.Equal(Path.Combine(d, "channel.rep"), fy)
        f.TextBox2.Text = "30" : f.TextBox3.Text = "0.001" : f.TextBox8.Text = "0.1"
        f.RadioButton1.Checked = True : f.CheckBox1.Checked = True : f.CheckBox2.Checked = True
        f.DataGridView1.Rows(0).Cells(1).Value = "20" : f.DataGridView1.Rows(1).Cells(1).Value = "20"
        Dialogs.Expect()
        f.Button1.PerformClick()
        Dialogs.Pump()

        Assert.True(f.IsDisposed)
        Assert.StartsWith("計算確認|計算が終了しました。" & vbCrLf & "繰り返し計算回数", Dialogs.Seen.Single())
        Assert.Equal({fm, fy}, File.ReadAllLines(Path.Combine(d, "FlowTherm3D.tmp")))
        Dim lines = File.ReadAllLines(fy)
        Assert.Contains("最大繰り返し計算回数, 30", lines)
        Assert.InRange(Outlet(lines)(0), 0.9, 1.1)
        ' In every cross-section the fastest node is the centre one; the pressure falls to 0 along it.
        Dim vel = LastTable(lines, "＜節点番号、速度Ｕ")
        For Each r In CentreLine(lines)
            Assert.Equal(r(3), vel.Where(Function(v) Zdata(v(0)) = Zdata(r(0))).Max(Function(v) v(3)))
        Next
        Dim p = CentreLine(lines).Select(Function(r) r(4)).ToList()
        Assert.True(Enumerable.Range(1, p.Count - 1).All(Function(i) p(i) < p(i - 1)))
        Assert.Equal(0, p.Last())
        ' Mend 2 (CalcPrep read PDVel by the flow-local node): the centre line had cross-flow up to 7e-9.
        Assert.All(CentreLine(lines), Sub(r) Assert.True(Math.Abs(r(1)) < 0.000000000001 And Math.Abs(r(2)) < 0.000000000001))
        Assert.All(LastTable(lines, "＜節点番号、流路番号、温度＞"), Sub(r) Assert.InRange(r(2), 20, 80))
    End Sub

    ''' <summary>Mend 4: the temperatures kept about 4 % of each step's change (outlet 25.6 at t = 20).</summary>
    <Fact>
    Public Sub UnsteadyRunFromTheMenuApproachesTheSteadyResult()
        Dim steady = Outlet(File.ReadAllLines(SampleResult(WorkDir(), 0)))(1)
        Dim d = WorkDir()
        LoadSample(d)
        Dim f = OpenCalc(1)
        Assert.Equal("解析種類：非定常解析", f.Label2.Text)
        Assert.False(f.GroupBox1.Enabled)
        Dim fy = f.TextBox1.Text
        f.TextBox4.Text = "20" : f.TextBox5.Text = "2" : f.TextBox6.Text = "0.01" : f.TextBox7.Text = "0.05" : f.TextBox8.Text = "0.1"
        f.RadioButton1.Checked = True : f.CheckBox1.Checked = True : f.CheckBox2.Checked = True
        f.DataGridView1.Rows(0).Cells(1).Value = "20" : f.DataGridView1.Rows(1).Cells(1).Value = "20"
        Dialogs.Expect()
        f.Button1.PerformClick()
        Dialogs.Pump()

        Assert.StartsWith("計算確認|計算が終了しました。" & vbCrLf & "最終前の計算時間間隔", Dialogs.Seen.Single())
        Dim lines = File.ReadAllLines(fy)
        Assert.Contains("計算打切り時間, 20,出力時間メッシュ数, 2", lines)
        Assert.InRange(Outlet(lines)(0), 0.9, 1.1)
        Assert.All(LastTable(lines, "＜節点番号、流路番号、温度＞"), Sub(r) Assert.InRange(r(2), 20, 80))
        ' The outlet mean temperature at t = 20 is within 1 of the steady one and nearer than at t = 10.
        Dim half = Outlet(lines.Take(Array.IndexOf(lines, "＜時間メッシュ番号、時間＞, 2, 20")).ToArray())(1)
        Assert.InRange(Outlet(lines)(1), steady - 1, steady + 1)
        Assert.True(Math.Abs(half - steady) > Math.Abs(Outlet(lines)(1) - steady))
    End Sub

    <Fact>
    Public Sub EmptyModelIsRefused()
        Nelem = 0 : Npoint = 0
        Dialogs.Expect()
        Dim f = OpenCalc(0)
        Assert.Equal({"データエラー|構造データが入力されていません！"}, Dialogs.Seen)
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub EmptyOrOutOfRangeConditionIsRefused()
        Dim d = WorkDir()
        LoadSample(d)
        Dim f = OpenCalc(1)
        f.TextBox5.Text = ""
        Dialogs.Expect()
        f.Button1.PerformClick()
        f.TextBox5.Text = "2" : f.TextBox6.Text = "0"
        f.Button1.PerformClick()
        Assert.Equal({"入力エラー|出力時間メッシュ数を1以上の数値で入力してください！",
                      "入力エラー|計算時間間隔の初期値を0より大きい数値で入力してください！"}, Dialogs.Seen)
        Assert.False(f.IsDisposed)
        Assert.False(File.Exists(Path.Combine(d, "channel.rep")))
        f.Close()
    End Sub

    ''' <summary>Mend 1: the Memory counter is absent under Mono and gave 0 ("メモリー不足", End).</summary>
    <Fact>
    Public Sub FreeMemoryIsTheAvailablePhysicalMemory()
        Dim kb = New Devices.ComputerInfo().AvailablePhysicalMemory / 1024
        Assert.InRange(FreeMemoryGet(), 0.5 * kb, 2 * kb)
    End Sub

    ''' <summary>
    ''' Mend 3: ResFile3TU reset the range at every output, so the final table showed the last time
    ''' mesh's highest temperature (70.2 at t = 1) instead of the slab's starting 100.
    ''' </summary>
    <Fact>
    Public Sub TemperatureRangeCoversEveryOutputTime()
        Dim d = WorkDir()
        LoadSample(d)
        SetConditions(1)
        TempiF(2) = 100
        TimeMax = 1 : Ntime = 1
        Dim fy = Path.Combine(d, "hot.rep")
        RunSolver(fy)
        Dim row = File.ReadAllLines(fy).Last(Function(l) l.StartsWith("TempMax,")).Split(","c)
        Assert.Equal({100.0, 0.0}, {Val(row(1)), Val(row(3))})
    End Sub

    ''' <summary>
    ''' The sample made nz layers long with its x &gt; 0.5 half solid, so that the nodes outnumber
    ''' half the flow unknowns and the temperatures are split as well. Layers repeat every 6
    ''' elements and 41 nodes; layer 1 (elements 1-6, nodes 30-70) is copied with shifted numbers.
    ''' </summary>
    Private Sub LoadHalfSolidChannel(dir As String, nz As Integer)
        Dim s = File.ReadAllLines(DataFile("channel_2x2x4.dat"))
        Dim o = s.Take(19).ToList()
        o(2) = "節点数, " & (29 + 41 * nz) : o(3) = "要素数, " & (6 * nz) : o(10) = "熱伝達境界の面の数, " & (2 * nz)
        Dim shift = Function(l As String, k As Integer) String.Join(",", l.Split(","c).Select(Function(v) CStr(CInt(v) + k)))
        For k = 0 To nz - 1
            For e = 0 To 5
                Dim a = s(19 + 2 * e).Split(","c)
                o.Add((CInt(a(0)) + 6 * k) & "," & If(e = 3 Or e = 5, "2", a(1)) & "," & shift(String.Join(",", a.Skip(2)), 41 * k))
                o.Add(shift(s(20 + 2 * e), 41 * k))
            Next
        Next
        o.AddRange(s.Skip(67).Take(30))
        For k = 0 To nz - 1
            For n = 30 To 70
                Dim a = s(67 + n).Split(","c)
                o.Add((n + 41 * k) & "," & a(1) & "," & a(2) & "," & Str(Val(a(3)) + k))
            Next
        Next
        o.AddRange(s.Skip(261).Take(28))
        For i = 289 To 292
            Dim a = s(i).Split(","c)
            a(1) = CStr(CInt(a(1)) + 6 * (nz - 4))
            o.Add(String.Join(",", a))
        Next
        o.AddRange(s.Skip(293).Take(6))
        For k = 0 To nz - 1
            o.Add((2 * k + 1) & ", " & (1 + 6 * k) & ", 3, 1, 80")
            o.Add((2 * k + 2) & ", " & (2 + 6 * k) & ", 3, 1, 80")
        Next
        Dim fm = Path.Combine(dir, "long.dat")
        File.WriteAllLines(fm, o)
        DirOpen = dir : KdataChange = 0 : InitDataT = 0 : InitDataV = 0
        DfileInputU(fm)
        FlowTh3DCom.Fm = fm
    End Sub

    ''' <summary>
    ''' Mend 5: MemorySet splits the matrix when FreeMemoryGet's "Memory" counter is too small for
    ''' one band. Split in 2, the solve threw in Solver2SD; then StoreD dropped the transient load and
    ''' TempAnalysisDT lacked the transient terms (differences 16 in velocity, 134 in temperature).
    ''' </summary>
    <Fact>
    Public Sub TwoBlockUnsteadySolveGivesTheOneBlockResult()
        Dim d = WorkDir()
        Dim rep As New List(Of String())
        For Each kb In {0, 1400}
            ' 812 unknowns, band 215: 1 400 KB holds less than one band (1 466 KB) and gives 2 blocks.
            If Not PerformanceCounterCategory.Exists("Memory") Then
                Dim c As New CounterCreationDataCollection From {New CounterCreationData("Available KBytes", "", PerformanceCounterType.NumberOfItems64)}
                PerformanceCounterCategory.Create("Memory", "", PerformanceCounterCategoryType.SingleInstance, c)
            End If
            Dim counter As New PerformanceCounter("Memory", "Available KBytes", False)
            counter.RawValue = kb
            LoadHalfSolidChannel(d, 10)
            SetConditions(1)
            TimeMax = 0.1 : Ntime = 1
            Dim fy = Path.Combine(d, kb & ".rep")
            Try
                RunSolver(fy)
            Finally
                counter.RawValue = 0
            End Try
            rep.Add(File.ReadAllLines(fy))
        Next
        Assert.Contains("ＦＥＭ行列分割数, 1", rep(0))
        Assert.Contains("ＦＥＭ行列分割数, 2", rep(1))
        For Each head In {"＜節点番号、速度Ｕ", "＜節点番号、流路番号、温度＞"}
            Dim one = LastTable(rep(0), head), two = LastTable(rep(1), head)
            Assert.Equal(one.Count, two.Count)
            For i = 0 To one.Count - 1
                For j = 0 To one(i).Length - 1
                    Assert.Equal(one(i)(j), two(i)(j), 6)
                Next
            Next
        Next
    End Sub
End Class
