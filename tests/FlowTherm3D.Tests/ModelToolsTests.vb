Imports System.Xml

''' <summary>AnalDat8, FL3DVol (issue 8), X3Dout and Flowth3DDat3 (issue 9) on the shipped sample.</summary>
<Collection("program")>
Public Class ModelToolsTests
    <Fact>
    Public Sub MoveByTranslationAndRotationAboutZ()
        LoadSample(WorkDir())
        ' The coordinates are copied before the form runs, so the expected values are computed
        ' from the original positions rather than the moved ones.
        Dim x0 = Xdata.Clone(), y0 = Ydata.Clone(), z0 = Zdata.Clone()
        Dim f As New AnalDat8
        f.Show()
        ' For example, a node at (0.5, 0.25, 2) should end at (0.75, 2.5, 5).
        f.TextBox1.Text = "1" : f.TextBox2.Text = "2" : f.TextBox3.Text = "3" : f.TextBox6.Text = "90"
        Dialogs.Expect()
        f.Button1.PerformClick()
        ' Rotation by 90° about Z, then the shift: (x, y, z) -> (1 - y, 2 + x, 3 + z), exact after rounding.
        For n = 1 To Npoint
            Assert.Equal(CSng(1 - y0(n)), Xdata(n))
            Assert.Equal(CSng(2 + x0(n)), Ydata(n))
            Assert.Equal(CSng(3 + z0(n)), Zdata(n))
        Next
        ' LoadSample sets KdataChange to 0, so reading 1 here shows that the move marked the model
        ' as changed.
        Assert.Equal(1, KdataChange)
        Assert.Equal({"処理終了|データ変更を終了しました。"}, Dialogs.Seen.ToArray())
    End Sub

    <Fact>
    Public Sub VolumePerMaterialAndTotal()
        LoadSample(WorkDir())
        Dim f As New FL3DVol
        f.Show()
        ' The lines give the sample's volume for each material, then the flow and wall volumes and
        ' their sum: 4 + 1 = 5.
        Assert.Equal({"材料1（流路）：4", "材料2（壁）：1", "流路の体積：4", "壁の体積：1", "全体積：5"}, f.TextBox1.Lines)
        f.Close()
    End Sub

    <Fact>
    Public Sub EmptyModelRefused()
        LoadSample(WorkDir())
        ' The counts are zeroed after loading, so both forms see an empty model, show one refusal
        ' each and close.
        Nelem = 0 : Npoint = 0
        Dialogs.Expect()
        Dim v As New FL3DVol
        v.Show()
        Dim x As New X3Dout
        x.Show()
        Dialogs.Pump()
        Assert.Equal({"データエラー|構造データが入力されていません！", "データエラー|構造データが入力されていません！"}, Dialogs.Seen.ToArray())
        Assert.True(v.IsDisposed And x.IsDisposed)
    End Sub

    <Fact>
    Public Sub X3DFileHoldsTheOuterFaces()
        Dim fm = LoadSample(WorkDir())
        Dim f As New X3Dout
        f.Show()
        ' The suggested file name is the model path Fm with its extension changed to .x3d.
        Assert.Equal(Path.ChangeExtension(fm, ".x3d"), f.TextBox1.Text)
        f.TextBox1.Text = ""
        Dialogs.Expect()
        f.Button1.PerformClick()
        Assert.Equal({"入力エラー|ファイル名を入力してください！"}, Dialogs.Seen.ToArray())
        f.TextBox1.Text = Path.ChangeExtension(fm, ".x3d")
        Dialogs.Expect()
        f.Button1.PerformClick()
        Assert.Equal({"ファイル保存完了|データをファイルへ保存しました。"}, Dialogs.Seen.ToArray())
        Dim doc As New XmlDocument
        doc.Load(Path.ChangeExtension(fm, ".x3d"))
        Dim pts = doc.SelectSingleNode("/X3D/Scene/Shape/IndexedFaceSet/Coordinate/@point").Value.Split(","c) _
            .Select(Function(p) p.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(c) Single.Parse(c, Globalization.CultureInfo.InvariantCulture)).ToArray()).ToArray()
        Assert.Equal(Npoint, pts.Length)
        ' X3D indices count from 0, so the last node, 193, is the point at index 192.
        Assert.Equal({Xdata(193), Ydata(193), Zdata(193)}, pts(192))
        Dim idx = doc.SelectSingleNode("/X3D/Scene/Shape/IndexedFaceSet/@coordIndex").Value.Split(" "c).Select(Function(s) CInt(s)).ToArray()
        ' The 2 x 3 x 4 block of elements has 2 * (2*3 + 2*4 + 3*4) = 52 outer faces of 8 nodes;
        ' each lies in one of the planes x = 0, 1, y = -0.25, 1, z = 0, 4.
        Assert.Equal(52 * 9, idx.Length)
        ' Entry a tests axis a \ 2. For example, a = 2 requires all 8 points of the face to have y
        ' = -0.25.
        Dim planes = {0, 1, -0.25, 1, 0, 4}
        For k = 0 To 51
            Dim face = idx.Skip(9 * k).Take(9).ToArray()
            ' In coordIndex, every face ends with -1 after its 8 node indices.
            Assert.Equal(-1, face(8))
            Assert.True(Enumerable.Range(0, 6).Any(Function(a) face.Take(8).All(Function(i) pts(i)(a \ 2) = planes(a))))
        Next
    End Sub

    <Fact>
    Public Sub BulkHeatTransferOnWallsOnceAndAgain()
        LoadSample(WorkDir())
        For run = 1 To 2
            ' The form runs twice on the same model, and each run must give the same 20 faces; a
            ' second run must not add faces again.
            ReDim BoundSVal(4, 2)
            Dim f As New Flowth3DDat3
            f.Show()
            f.RadioButton3.Checked = True
            f.TextBox1.Text = "5" : f.TextBox2.Text = "30"
            Dialogs.Expect()
            f.Button1.PerformClick()
            Assert.Equal({"処理終了|データ変更を終了しました。"}, Dialogs.Seen.ToArray())
            ' The slab (8 elements, 2 x 1 x 4) has 20 outer faces; its face y = 0 touches the
            ' channel. The sample's 8 records on y = -0.25 take the new values.
            Assert.Equal(20, Namb)
            ' Each face is keyed as element * 10 + face number, for example 32 for element 3, face
            ' 2. Twenty distinct keys mean that no face appears twice.
            Assert.Equal(20, Enumerable.Range(1, 20).Select(Function(i) KsurfAmb(i, 1) * 10 + KsurfAmb(i, 2)).Distinct().Count())
            For i = 1 To Namb
                Assert.Equal(1, KindMat(NumMat(KsurfAmb(i, 1))))
                Assert.Equal({5.0F, 30.0F}, {Alpha(i), TempAmb(i)})
            Next
        Next
        Assert.Equal(3, KindBoundS)
    End Sub

    <Fact>
    Public Sub EmptyValueBoxRefused()
        LoadSample(WorkDir())
        ReDim BoundSVal(4, 2)
        Dim f As New Flowth3DDat3
        f.Show()
        ' Only the first value box is filled, so the empty second box must be refused before any
        ' radiation surface is added.
        f.RadioButton4.Checked = True
        f.TextBox1.Text = "0.5"
        Dialogs.Expect()
        f.Button1.PerformClick()
        Assert.Equal({"入力エラー|設定値を数値で入力してください！"}, Dialogs.Seen.ToArray())
        Assert.Equal(0, Nrad)
        f.Close()
    End Sub
End Class
