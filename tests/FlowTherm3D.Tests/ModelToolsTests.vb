''' <summary>AnalDat8 and FL3DVol (issue 8) on the shipped sample.</summary>
<Collection("program")>
Public Class ModelToolsTests
    <Fact>
    Public Sub MoveByTranslationAndRotationAboutZ()
        LoadSample(WorkDir())
        Dim x0 = Xdata.Clone(), y0 = Ydata.Clone(), z0 = Zdata.Clone()
        Dim f As New AnalDat8
        f.Show()
        f.TextBox1.Text = "1" : f.TextBox2.Text = "2" : f.TextBox3.Text = "3" : f.TextBox6.Text = "90"
        Dialogs.Expect()
        f.Button1.PerformClick()
        ' Rotation by 90° about Z, then the shift: (x, y, z) -> (1 - y, 2 + x, 3 + z), exact after rounding.
        For n = 1 To Npoint
            Assert.Equal(CSng(1 - y0(n)), Xdata(n))
            Assert.Equal(CSng(2 + x0(n)), Ydata(n))
            Assert.Equal(CSng(3 + z0(n)), Zdata(n))
        Next
        Assert.Equal(1, KdataChange)
        Assert.Equal({"処理終了|データ変更を終了しました。"}, Dialogs.Seen.ToArray())
    End Sub

    <Fact>
    Public Sub VolumePerMaterialAndTotal()
        LoadSample(WorkDir())
        Dim f As New FL3DVol
        f.Show()
        Assert.Equal({"材料1（流路）：4", "材料2（壁）：1", "流路の体積：4", "壁の体積：1", "全体積：5"}, f.TextBox1.Lines)
        f.Close()
    End Sub

    <Fact>
    Public Sub EmptyModelRefused()
        LoadSample(WorkDir())
        Nelem = 0 : Npoint = 0
        Dialogs.Expect()
        Dim v As New FL3DVol
        v.Show()
        Dialogs.Pump()
        Assert.Equal({"データエラー|構造データが入力されていません！"}, Dialogs.Seen.ToArray())
        Assert.True(v.IsDisposed)
    End Sub
End Class
