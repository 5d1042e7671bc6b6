Imports System.Reflection

''' <summary>データ入力・修正, データチェック, 解析結果を初期値に設定, オプション and 終了 as the menu runs them.</summary>
<Collection("program")>
Public Class DataInputTests
    Private ReadOnly Dir As String = WorkDir()
    ''' <summary>
    ''' InputBox runs its own modal message loop. Timer ticks still arrive during it, so this 50 ms
    ''' timer can answer boxes opened inside a PerformClick.
    ''' </summary>
    Private Shared WithEvents Box As New Timer With {.Interval = 50}
    Private Shared ReadOnly Inputs As New Queue(Of String)

    ''' <summary>Answers InputBox (a plain Form with a TextBox) with the next queued text.</summary>
    Private Shared Sub Box_Tick(sender As Object, e As EventArgs) Handles Box.Tick
        ' An InputBox window is recognised by its exact type Form rather than a subclass, and only
        ' while replies are queued. Each box takes the next reply and is confirmed through its
        ' AcceptButton.
        For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType() Is GetType(Form) AndAlso Inputs.Count > 0).ToList()
            f.Controls.OfType(Of TextBox).First().Text = Inputs.Dequeue()
            f.AcceptButton.PerformClick()
        Next
    End Sub

    Public Sub New()
        DirOpen = Dir
        ' The shared timer is started for each test; starting one that is already running has no
        ' effect.
        Box.Start()
    End Sub

    ''' <summary>Types rows of space-separated values into the grid from column 1 of row r0, then a key as after typing.</summary>
    Private Shared Sub Type(g As DataGridView, r0 As Integer, ParamArray rows() As String)
        For r = 0 To rows.Length - 1
            Dim v = rows(r).Split(" "c)
            For c = 0 To v.Length - 1
                ' Values go from column 1 onward and column 0 is left untouched; the tests read
                ' column 0 back as the record number.
                g(c + 1, r0 + r).Value = v(c)
            Next
        Next
        ' OnKeyDown is protected, so it is invoked by reflection. A ShiftKey press makes the
        ' grid's key handling run as it would after the user typed.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {New KeyEventArgs(Keys.ShiftKey)})
    End Sub

    Private Shared Function Opened(Of T As Form)() As T
        Dialogs.Pump()
        ' The newest open instance is returned, since earlier forms of the same type may still be
        ' open.
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    ''' <summary>FlowTh3DDat2 of the loaded sample, opened as FlowTh3DDat1a opens it.</summary>
    Private Function SampleStages(showElements As Integer) As FlowTh3DDat2
        LoadSample(Dir)
        ' showElements goes to Koption(2). With 0, the walk below starts at the fixed velocity and
        ' pressure nodes rather than at elements and nodes.
        Koption(2) = showElements : Koption(3) = 0
        Dim f As New FlowTh3DDat2
        f.Show()
        Dialogs.Pump()
        Return f
    End Function

    <Fact>
    Public Sub HandModelThroughAllStagesSavedBySubeteKakutei()
        ' All counts are zeroed so that FlowTh3DDat1 starts a model from nothing.
        Title = "" : Npoint = 0 : Nelem = 0 : Nmat = 0 : NboundP = 0 : NboundS = 0 : NBtempP = 0 : NBtempS = 0
        Nflux = 0 : Namb = 0 : Nrad = 0 : Nqint = 0 : KBodyForce = 0 : InitDataV = 0 : InitDataT = 0
        Ndim = 4 : Koption(2) = 1 : Koption(3) = 1
        Dim d1 As New FlowTh3DDat1
        d1.Show()
        ' Every boundary and load count is set to 1, so each stage gets exactly one record, as the
        ' read-back check of counts expects.
        For Each t In {d1.TextBox6, d1.TextBox7, d1.TextBox5, d1.TextBox12, d1.TextBox8, d1.TextBox14, d1.TextBox15, d1.TextBox9, d1.TextBox10, d1.TextBox11}
            t.Text = "1"
        Next
        ' The assertions read these back as Npoint 32, Nelem 2, Nmat 5 and NboundP 2.
        d1.TextBox1.Text = "two hexahedra" : d1.TextBox2.Text = "32" : d1.TextBox3.Text = "2" : d1.TextBox13.Text = "5" : d1.TextBox4.Text = "2"
        d1.Button1.PerformClick()
        Dim m = Opened(Of FlowTh3DDat1a)()
        ' Five material rows are typed, one per material.
        Type(m.DataGrid1, 0, "0 1 1 0.1 0.1 2 1 2 3 4 5 6", "1 2 1 1 0 0 0 0 0 0 0 0", "0 1 1 0.1 0.1 1 0.1 -0.01 0.9 0 0 0",
             "0 1 1 0.1 0.1 3 1 2 3 4 5 6", "0 1 1 0.1 0.1 4 0.1 0.2 0.3 0 0 0")
        m.Button1.PerformClick()
        Dim f = Opened(Of FlowTh3DDat2)()
        Dim stages As New List(Of String)
        ' el(mat, top) gives the material followed by 20 nodes: top..top+7, then top−4..top−1,
        ' then top−12..top−5. For top 13 this is 13..20, 9..12, 1..8, so node 20 of element 1 is
        ' 8, as asserted.
        Dim el = Function(mat As Integer, top As Integer) mat & " " & String.Join(" ", Enumerable.Range(top, 8).Concat(Enumerable.Range(top - 4, 4)).Concat(Enumerable.Range(top - 12, 8)))
        Dim nodes As New List(Of String)
        For z = 0 To 4
            ' Even layers hold 8 nodes around the square and odd layers its 4 corners, giving
            ' 8+4+8+4+8 = 32 nodes over z = 0..4.
            For Each p In If(z Mod 2 = 0, "0 0,1 0,2 0,2 1,2 2,1 2,0 2,0 1", "0 0,2 0,2 2,0 2").Split(","c)
                nodes.Add(p & " " & z)
            Next
        Next
        ' Each string is one stage's rows, separated by "|", in the order of the stage labels
        ' asserted below.
        For Each r In {el(1, 13) & "|" & el(2, 25), String.Join("|", nodes), "1 1 0 1 0 1 1 0 0|3 1 0 1 0 1 1 0 0", "1 2 1 0 1 0 1 1 0 0",
                       "1 20", "1 2 20", "2 3 5", "2 1 1 80", "2 4 0.5 100", "2 10", "0 0 -9.8"}
            stages.Add(f.Label1.Text)
            Type(f.DataGrid1, 0, r.Split("|"c))
            ' At KStage 1, Button3 is answered with 0.5. The read-back coordinates come out at
            ' half the typed values, for example node 32 typed at z 4 reads back as 2.
            If KStage = 1 Then Inputs.Enqueue("0.5") : f.Button3.PerformClick()
            f.Button1.PerformClick()
        Next
        stages.Add(f.Label1.Text)
        ' Row index 4 is record 5, so this sets Vinit(5, 3) to 0.5.
        Type(f.DataGrid1, 4, "0 0 0.5 0")
        f.Button1.PerformClick()
        stages.Add(f.Label1.Text)
        ' Button3 at the initial temperature stage takes two replies. The read-back gives
        ' TempInit(32) = 30.
        Inputs.Enqueue("2") : Inputs.Enqueue("30")
        f.Button3.PerformClick()
        f.Button1.PerformClick()
        Assert.Equal({"要素データの入力", "節点データの入力", "速度・圧力固定の節点の入力", "速度・圧力固定の面の入力", "温度固定の節点の入力", "温度固定の面の入力",
                      "熱流束境界の入力", "熱伝達境界の入力", "熱放射境界の入力", "内部発熱データの入力", "物体力の加速度の入力",
                      "速度・圧力の初期値データの入力", "温度の初期値データの入力"}, stages)
        ' Yes answers the question whether to save, which leads to AnalDat6.
        Dialogs.Expect(DialogResult.Yes)
        Opened(Of FlowTh3DDat1)().Button3.PerformClick()
        Dim save = Opened(Of AnalDat6)()
        Dim fm = Path.Combine(Dir, "hand.dat")
        save.TextBox1.Text = fm
        save.Button1.PerformClick()
        Assert.Equal({"ファイル保存|ファイルへ保存しますか？", "ファイル保存完了|データをファイルへ保存しました。"}, Dialogs.Seen)
        Assert.Equal(0, KdataChange)
        ' Values are spoiled before DfileInputU, so the asserts prove they were written to and
        ' read from the file.
        Npoint = 0 : NNelem(2, 1) = 0 : TempInit(32) = 0
        DfileInputU(fm)
        Assert.Equal({32, 2, 5, 2, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1}, {Npoint, Nelem, Nmat, NboundP, NboundS, NBtempP, NBtempS, Nflux, Namb, Nrad, Nqint, KBodyForce, InitDataV, InitDataT})
        Assert.Equal({2, 25, 8}, {NumMat(2), NNelem(2, 1), NNelem(1, 20)})
        Assert.Equal({1.0F, 0.5F, 2.0F}, {Xdata(3), Ydata(4), Zdata(32)})
        Assert.Equal({0, 2, 0, 1, 3, 4}, Kvisc)
        Assert.Equal({6.0F, -0.01F, 0.3F}, {Avisc(1, 5), Avisc(3, 1), Avisc(5, 2)})
        Assert.Equal({3.0F, 1.0F, 2.0F, 20.0F, 20.0F, 5.0F, 80.0F, 0.5F, 10.0F, -9.8F}, {NrestP(2), VfixP(2, 3), KsurfRest(1, 2), TempFixP(1), TempFixS(1), Pnorm(1), TempAmb(1), RadRate(1), Qint(1), Accel(3)})
        Assert.Equal({0.5F, 1.0F, 30.0F, 20.0F, 0.0F}, {Vinit(5, 3), Vinit(1, 3), TempInit(32), TempInit(1), TempInit(10)})
    End Sub

    <Fact>
    Public Sub LoadedModelEditedWithoutElementAndNodeStages()
        Dim f = SampleStages(0)
        Dim stages As New List(Of String)
        Dim w7 = VfixP(7, 3)
        ' The replies copy record 7 to records 2 and 5, and −1 ends the copying, as the 0.75
        ' values in VfixP(2, 3) and VfixP(5, 3) show.
        Inputs.Enqueue("7") : Inputs.Enqueue("2") : Inputs.Enqueue("5") : Inputs.Enqueue("-1")
        f.Button3.PerformClick()
        ' Cancelled (an empty reply) after a copy: the copy is shown and kept.
        Inputs.Enqueue("7") : Inputs.Enqueue("13") : Inputs.Enqueue("13") : Inputs.Enqueue("")
        f.Button3.PerformClick()
        ' Each pass selects the last row, notes the stage label with that row's record number, and
        ' stores. The loop ends when the form closes after its last stage.
        Do Until f.IsDisposed
            f.DataGrid1.CurrentCell = f.DataGrid1(1, f.DataGrid1.RowCount - 1)
            stages.Add(f.Label1.Text & Val(f.DataGrid1.CurrentRow.Cells(0).Value))
            f.Button1.PerformClick()
        Loop
        Assert.Equal({"速度・圧力固定の節点の入力21", "速度・圧力固定の面の入力4", "温度固定の面の入力4", "熱伝達境界の入力8"}, stages)
        Assert.Equal({0.75F, 0.75F, 0.75F, 0.0F}, {VfixP(2, 3), VfixP(5, 3), w7, VfixP(6, 3)})
        ' The copy to record 13 made before the empty reply is still stored.
        Assert.Equal(0.75F, VfixP(13, 3))
        Opened(Of FlowTh3DDat1)().Close()
    End Sub

    <Fact>
    Public Sub ElementRowCopiedPastedAndUndone()
        Dim f = SampleStages(1)
        Dim before = NNelem.Clone()
        ' All 22 cells of grid row 2 (element 3) are selected. Button5 copies them, Button6 pastes
        ' them onto row 0, and Button7 undoes the paste.
        f.DataGrid1.ClearSelection()
        For c = 0 To 21
            f.DataGrid1(c, 2).Selected = True
        Next
        f.Button5.PerformClick()
        f.DataGrid1.CurrentCell = f.DataGrid1(0, 0)
        f.Button6.PerformClick()
        ' Element 1 has taken element 3's row, with material 1 and nodes from 50 to 14.
        Assert.Equal({1, 50, 14}, {NumMat(1), NNelem(1, 1), NNelem(1, 20)})
        Assert.Equal({" 1", " 50"}, {f.DataGrid1(1, 0).Value, f.DataGrid1(2, 0).Value})
        f.Button7.PerformClick()
        Assert.Equal(2, NumMat(1))
        Assert.Equal(before, NNelem)
        f.Close()
    End Sub

    <Fact>
    Public Sub PasteAfterARowMarkedForDeletion()
        Dim f = SampleStages(0)
        Do While KStage < 7
            f.Button1.PerformClick()
        Loop
        Type(f.DataGrid1, 7, "-1")
        ' Two rows, each an element and a face separated by a tab.
        Clipboard.SetText("24" & vbTab & "4" & vbCrLf & "25" & vbTab & "4" & vbCrLf)
        f.DataGrid1.CurrentCell = f.DataGrid1(1, 6)
        f.Button6.PerformClick()
        ' The paste starts at record 7 while record 8 is marked −1. After the store Namb has gone
        ' from 8 to 7, and record 7 holds the first pasted row.
        Assert.Equal(7, Namb)
        Assert.Equal({14, 24, 4}, {KsurfAmb(6, 1), KsurfAmb(7, 1), KsurfAmb(7, 2)})
        ' The current row itself marked: it is gone after the store, and the paste adds no row.
        Type(f.DataGrid1, 6, "-1")
        f.DataGrid1.CurrentCell = f.DataGrid1(1, 6)
        f.Button6.PerformClick()
        Assert.Equal(6, Namb)
        f.Close()
    End Sub

    <Fact>
    Public Sub MaterialGridSortedPastedUndoneClearedAndSet()
        LoadSample(Dir)
        Dim m As New FlowTh3DDat1a
        m.Show()
        Dialogs.Pump()
        Dim g = m.DataGrid1
        ' Sorting column 2 descending puts record 2 on the first displayed row. The paste onto
        ' that row then lands in Rou(2), not Rou(1).
        g.Sort(g.Columns(2), ComponentModel.ListSortDirection.Descending)
        Clipboard.SetText("9" & vbCrLf)
        g.CurrentCell = g(2, 0)
        m.Button4.PerformClick()
        Assert.Equal({1.0F, 9.0F}, {Rou(1), Rou(2)})
        m.Button5.PerformClick()
        Assert.Equal({1.0F, 2.0F}, {Rou(1), Rou(2)})
        ' A cleared cell holds the style's DataSourceNullValue, as .NET's grid stores an empty entry.
        g(3, 0).Value = g(3, 0).InheritedStyle.DataSourceNullValue
        ' The selected row is cleared with the Delete key, as a user would do.
        g.Rows(1).Selected = True
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {New KeyEventArgs(Keys.Delete)})
        ' Storing the materials opens FlowTh3DDat2, which is closed right after.
        m.Button1.PerformClick()
        Assert.Equal({0.0F, 1.0F}, {Ctherm(1), Ctherm(2)})
        Opened(Of FlowTh3DDat2)().Close()
    End Sub

    <Fact>
    Public Sub DataCheckFlagsABadModelAndPassesAGoodOne()
        Dim num As Integer
        LoadSample(Dir)
        Dialogs.Expect()
        DataCheck(1, num)
        Assert.Equal({"データＯＫ|データのエラーチェックが終了しました！"}, Dialogs.Seen)
        ' Node 194 is added with no element using it. Record 1 of the heat transfer data is
        ' pointed at element 3, and the expected message shows that face is internal.
        Npoint += 1
        ReDim Preserve Xdata(Npoint), Ydata(Npoint), Zdata(Npoint)
        Zdata(Npoint) = 9
        KsurfAmb(1, 1) = 3
        Dialogs.Expect()
        DataCheck(1, num)
        Assert.Equal(2, num)
        Assert.Equal({"データエラー|Error1  節点番号 194が使われていません！" & vbCrLf & "Error2  熱伝達データの番号 1で 内部面が指定されています！" & vbCrLf}, Dialogs.Seen)
        ' Element number 25 (> Nelem) with a valid face, in each face kind that looks up KSelem.
        KsurfAmb(2, 1) = 25
        ' Element 25 lies beyond Nelem 24 for the sample.
        Nflux = 1 : ReDim KsurfFlux(1, 2) : KsurfFlux(1, 1) = 25 : KsurfFlux(1, 2) = 3
        Nrad = 1 : ReDim KsurfRad(1, 2) : KsurfRad(1, 1) = 25 : KsurfRad(1, 2) = 3
        Dialogs.Expect()
        DataCheck(1, num)
        Assert.Equal({"データエラー|Error1  節点番号 194が使われていません！" & vbCrLf & "Error2  熱流束境界の番号 1で 要素番号が 25になっています！" & vbCrLf & "Error3  熱伝達データの番号 1で 内部面が指定されています！" & vbCrLf & "Error4  熱伝達データの番号 2で 要素番号が 25になっています！" & vbCrLf & "Error5  熱放射データの番号 1で 要素番号が 25になっています！" & vbCrLf}, Dialogs.Seen)
    End Sub

    <Fact>
    Public Sub ResultBecomesInitialValuesSavedAndUsed()
        Dim fy = SampleResult(Dir, 0)
        ' A result that ends before its temperatures is refused and closed; no initial values are set.
        Dim cut = Path.Combine(Dir, "cut.rep")
        ' The cut copy ends just before the temperature output header.
        File.WriteAllLines(cut, File.ReadAllLines(fy).TakeWhile(Function(l) l <> "＊＊ 温度の出力 ＊＊"))
        Dialogs.Expect()
        Dim f0 As New FL3DDat4
        f0.Show()
        f0.TextBox2.Text = cut
        f0.Button1.PerformClick()
        Assert.Equal({"データエラー|解析結果ファイルではありません！"}, Dialogs.Seen)
        Assert.Equal({0, 0}, {InitDataV, InitDataT})
        ' Opening with FileShare.None fails while any handle on the file is still open, so this
        ' shows the refused read let the file go.
        File.Open(cut, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
        f0.Close()
        Dialogs.Expect(DialogResult.Yes)
        Dim f As New FL3DDat4
        f.Show()
        f.TextBox2.Text = fy
        f.Button1.PerformClick()
        Dim save = Opened(Of AnalDat6)()
        Dim fm = Path.Combine(Dir, "init.dat")
        save.TextBox1.Text = fm
        save.Button1.PerformClick()
        ' Cleared so that the value asserted below must come from the saved file.
        Vinit(100, 3) = 0
        DfileInputU(fm)
        Assert.Equal({1, 1}, {InitDataV, InitDataT})
        Assert.Equal({0.7061831F, 2.346297F, 52.25F, 3.512637F}, {Vinit(100, 3), Vinit(100, 4), TempInit(100), Vinit(50, 4)})
        SetConditions(1)
        TimeMax = 2 : Ntime = 1
        ' A single time step from the stored initial values.
        RunSolver(Path.Combine(Dir, "again.rep"))
        Dim rep = File.ReadAllLines(Path.Combine(Dir, "again.rep"))
        ' Node 100's rows within time mesh 0: the first from the velocity and pressure block, the
        ' second from the temperature block.
        Dim rows = rep.SkipWhile(Function(l) Not l.StartsWith("＜時間メッシュ番号、時間＞, 0")).TakeWhile(Function(l) Not l.StartsWith("＜時間メッシュ番号、時間＞, 1")).Where(Function(l) l.StartsWith(" 100,")).Select(Function(l) l.Split(","c).Select(Function(v) CDbl(v)).ToArray()).ToArray()
        Assert.All(rows(0).Zip({100, 0.001408128, 0, 0.7061831, 2.346297}, Function(a, b) a - b), Sub(d) Assert.InRange(d, -0.000001, 0.000001))
        Assert.Equal({100, 1, 52.25}, rows(1))
    End Sub

    <Fact>
    Public Sub Draw2ShowsEveryInternalHeatRecordOfTheClickedElement()
        LoadSample(Dir)
        ' Three internal heat records, two of them on element 1.
        Nqint = 3
        ReDim Kelemq(3), Qint(3)
        Kelemq(1) = 1 : Kelemq(2) = 2 : Kelemq(3) = 1
        Qint(1) = 5 : Qint(2) = 6 : Qint(3) = 7
        KDrawDatMod = 0 : KmouseDset = 8 : KmouseElem = 1
        Dim f As New FlowTh3DDraw2
        f.Show()
        ' Only records 1 and 3, the ones on element 1 that was clicked, are listed.
        Assert.Equal({" 1", " 3"}, {f.DataGrid1(0, 0).Value, f.DataGrid1(0, 1).Value})
        ' Grid row 1 is record 3, so its value becomes 70 while record 2 on element 2 keeps 6.
        Type(f.DataGrid1, 1, "1 70")
        Dialogs.Expect()
        f.Button1.PerformClick()
        Assert.Equal({5.0F, 6.0F, 70.0F}, Qint.Skip(1))
    End Sub

    <Fact>
    Public Sub MenuStartGivesAHandModelThreeGaussPoints()
        ' Zeroed so the assertion shows the menu's start sets 3.
        Ngaus = 0
        Dim menu As New FlowTh3DMenu
        menu.Show()
        Assert.Equal(3, Ngaus)
        menu.Close()
    End Sub

    <Fact>
    Public Sub OptionsAreKeptForTheNextStart()
        Dim menu As New FlowTh3DMenu
        menu.Show()
        Koption(1) = 1 : Koption(2) = 1 : Koption(3) = 1
        menu.MenuOpt1.Checked = True : menu.MenuOpt2.Checked = True : menu.MenuOpt3.Checked = True
        ' Clicking toggles options 1 and 3 off while option 2 stays on.
        menu.MenuOpt1.PerformClick()
        menu.MenuOpt3.PerformClick()
        menu.Close()
        Dim again As New FlowTh3DMenu
        again.Show()
        ' The stored options file is removed so the values set here do not carry into later
        ' starts.
        File.Delete(DirOpen & "/FlowTh3DMenu.tmp")
        Assert.Equal({0, 1, 0}, Koption.Skip(1).ToArray())
        Assert.Equal({False, True, False}, {again.MenuOpt1.Checked, again.MenuOpt2.Checked, again.MenuOpt3.Checked})
        again.Close()
    End Sub

    <Fact>
    Public Sub EndAsksFirstWhenTheDataIsChanged()
        Dim menu As New FlowTh3DMenu
        menu.Show()
        FlowTh3DCom.Fm = "x.dat"
        KdataChange = 1
        ' No keeps the program running, so KdataChange stays 1.
        Dialogs.Expect(DialogResult.No)
        menu.menuEnd.PerformClick()
        Assert.Equal({"データ変更の警告|x.datファイルが変更されていますが、保存なしでよいですか？"}, Dialogs.Seen)
        Assert.Equal(1, KdataChange)
        menu.Close()
    End Sub
End Class
