''' <summary>AnalDat6 opened as the menu opens it: InOut and Fm set, Show, file name typed, 設定.</summary>
<Collection("program")>
Public Class AnalDat6Tests
    ''' <summary>
    ''' Every test runs in the folder WorkDir gives; the constructor makes it the program's DirOpen.
    ''' </summary>
    Private ReadOnly Dir As String = WorkDir()

    Public Sub New()
        DirOpen = Dir
        ' The recent-file list is emptied so that each test's assertions on UFileA see only its
        ' own loads.
        Array.Clear(UFileA, 0, UFileA.Length)
    End Sub

    Private Function Sample(name As String) As String
        Dim fm = Path.Combine(Dir, name)
        ' Each test works on a fresh copy of the sample, overwritten if present, so saving over it
        ' never changes the shared data file.
        File.Copy(DataFile("channel_2x2x4.dat"), fm, True)
        Return fm
    End Function

    Private Function Run(inOut As Integer, fileName As String) As AnalDat6
        ' Tests pass 0 to load and 1 to save. Pump afterwards lets any message box raised by 設定 be
        ' recorded in Dialogs.Seen.
        FlowTh3DCom.InOut = inOut
        Dim f As New AnalDat6
        f.Show()
        f.TextBox1.Text = fileName
        f.Button1.PerformClick()
        Dialogs.Pump()
        Return f
    End Function

    <Fact>
    Public Sub LoadsTheSample()
        Dim fm = Sample("channel.dat")
        ' Set to 1 beforehand so that the later check for 0 shows that the load reset it.
        KdataChange = 1
        Dialogs.Expect()
        Dim f = Run(0, fm)
        Assert.True(f.IsDisposed)
        Assert.Empty(Dialogs.Seen)
        Assert.Equal({193, 24, 2, 21, 4, 4, 8}, {Npoint, Nelem, Nmat, NboundP, NboundS, NBtempS, Namb})
        Assert.Equal(42, NNelem(1, 1))
        Assert.Equal(1.0F, Rlamda(2))
        Assert.Equal(80.0F, TempAmb(8))
        Assert.Equal(0, KdataChange)
        Assert.Equal(fm, UFileA(1))
        ' After a load, the first line of FlowTherm3D.tmp in the work folder holds the file's
        ' path.
        Assert.Equal(fm, File.ReadAllLines(Path.Combine(Dir, "FlowTherm3D.tmp"))(0))
    End Sub

    <Fact>
    Public Sub SavesWithBackupAndLoadsBack()
        Dim fm = Sample("channel.dat")
        Run(0, fm)
        Dim x = Xdata.Clone(), nn = NNelem.Clone(), vf = VfixP.Clone(), ta = TempAmb.Clone()
        ' With Koption(1) set, the save is expected to leave the file's previous contents in a
        ' ".bak" file next to it.
        Koption(1) = 1
        Dialogs.Expect()
        Run(1, fm)
        Assert.Equal({"ファイル保存完了|データをファイルへ保存しました。"}, Dialogs.Seen)
        Assert.Equal(File.ReadAllText(DataFile("channel_2x2x4.dat")), File.ReadAllText(fm & ".bak"))
        ' The in-memory values are spoiled before reloading, so the equality checks prove the
        ' values come back from the saved file.
        Xdata(5) = 99 : NNelem(3, 4) = 0
        Run(0, fm)
        Assert.Equal(x, Xdata)
        Assert.Equal(nn, NNelem)
        Assert.Equal(vf, VfixP)
        Assert.Equal(ta, TempAmb)
    End Sub

    <Fact>
    Public Sub RefusesAWrongFileAndAnEmptyName()
        Dim fm = Sample("channel.dat")
        Run(0, fm)
        Dim bad = Path.Combine(Dir, "other.dat")
        File.WriteAllText(bad, "プログラム名,FlowTherm2D" & vbCrLf & "x" & vbCrLf)
        Dialogs.Expect()
        Dim f = Run(0, bad)
        ' After a refused file the form stays open. Then an empty name is tried on the same form.
        f.TextBox1.Text = ""
        f.Button1.PerformClick()
        Dialogs.Pump()
        Assert.Equal({"データエラー|データファイルが違います！", "入力エラー|ファイル名を入力してください！"}, Dialogs.Seen)
        Assert.False(f.IsDisposed)
        Assert.Equal(193, Npoint)
        ' The refused file changes neither the loaded model, Fm, nor the recent list.
        Assert.Equal(fm, FlowTh3DCom.Fm)
        Assert.Equal(fm, UFileA(1))
        Assert.Null(UFileA(2))
        f.Close()
    End Sub

    <Fact>
    Public Sub RecentFilesNewestFirstWithoutRepeats()
        Dim a = Sample("a.dat"), b = Sample("b.dat"), c = Sample("c.dat")
        For Each fm In {a, b, c, b, b}
            Run(0, fm)
        Next
        ' The latest load (b) comes first, and loading b three times still gives one entry.
        Assert.Equal({b, c, a, Nothing}, UFileA.Skip(1).Take(4).ToArray())
        Array.Clear(UFileA, 0, UFileA.Length)
        ' Reading the list back after clearing it shows the order was stored, not only held in
        ' memory.
        UseFileAIn()
        Assert.Equal({b, c, a, Nothing}, UFileA.Skip(1).Take(4).ToArray())
    End Sub
End Class
