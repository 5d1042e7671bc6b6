Imports System.Reflection

''' <summary>構造の作画 (FL3DDraw) with its data-setting chooser FlowTh3DDraw1 and 面切断設定.</summary>
<Collection("program")>
Public Class StructureDrawTests
    ''' <summary>Raises a protected On... event method of a control, as the window system would.</summary>
    Friend Shared Sub Raise(c As Control, name As String, a As EventArgs)
        c.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.FlattenHierarchy).Invoke(c, {a})
    End Sub

    ''' <summary>As the menu opens it: Elem3DPrep, then FL3DDraw.</summary>
    Private Shared Function OpenDrawing() As FL3DDraw
        LoadSample(WorkDir())
        Ndim = 4
        Elem3DPrep()
        KDrawDatMod = 0    ' FL3DDraw's Activated clears it, but nothing activates windows here
        Dim f As New FL3DDraw
        f.Show()
        Dialogs.Pump()
        Return f
    End Function

    ''' <summary>Ctrl+drag from (1, 1) to (x, y) in the picture; returns the chooser it opens.</summary>
    Private Shared Function CtrlDrag(f As FL3DDraw, x As Integer, y As Integer) As FlowTh3DDraw1
        Raise(f, "OnKeyDown", New KeyEventArgs(Keys.ControlKey Or Keys.Control))
        Raise(f.PictureBox1, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
        Raise(f.PictureBox1, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, x, y, 0))
        Raise(f.PictureBox1, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        Return Application.OpenForms.OfType(Of FlowTh3DDraw1).Single()
    End Function

    <Fact>
    Public Sub CtrlRectangleSetsHeatTransferOnTheVisibleOuterFaces()
        Dim f = OpenDrawing()
        Dim chooser = CtrlDrag(f, f.PictureBox1.Width - 1, f.PictureBox1.Height - 1)
        chooser.RadioButton6.Checked = True        ' 熱伝達境界
        ' FlowTh3DDraw2 is modal: a timer on this thread fills its one row and presses 設定.
        Dim label = ""
        Dim fill As New Timer With {.Interval = 50}
        AddHandler fill.Tick, Sub()
                                  Dim d2 = Application.OpenForms.OfType(Of FlowTh3DDraw2).FirstOrDefault()
                                  If d2 Is Nothing OrElse label <> "" Then Exit Sub
                                  label = d2.Label1.Text
                                  CType(d2.DataGrid1.DataSource, DataTable).Rows(0).ItemArray = {"2.5", "30"}
                                  d2.Button1.PerformClick()
                              End Sub
        fill.Start()
        Dialogs.Expect()
        chooser.Button1.PerformClick()
        fill.Stop()
        Assert.Equal("熱伝達境界の入力", label)
        ' Seen from the home view: z = 4 (2x2 fluid + 2 slab), y = -0.25 (2x4 slab, the sample's 8
        ' records, merged), x = 0 (3x4).
        Assert.Equal(26, Namb)
        Dim pts(8) As Integer
        For i = 1 To Namb
            Assert.Equal({2.5F, 30.0F}, {Alpha(i), TempAmb(i)})
            Assert.Equal(0, KEInside(KsurfAmb(i, 1), KsurfAmb(i, 2)))
            SurfaceSet(KsurfAmb(i, 1), KsurfAmb(i, 2), pts)
            Assert.True(pts.Skip(1).All(Function(p) Zdata(p) = 4) Or pts.Skip(1).All(Function(p) Ydata(p) = -0.25F) Or pts.Skip(1).All(Function(p) Xdata(p) = 0))
        Next
        Dim saved = Path.Combine(DirOpen, "saved.dat")
        DfileOutU(saved)
        Assert.Contains("熱伝達境界の面の数, 26", File.ReadAllText(saved))
        f.Close()
        ' SurfPileCheck's overlap test (AreaCheck) on the unit square: (0.5, 2) is outside only across
        ' the edge from vertex 3 to vertex 4, (0.5, 0.5) is inside.
        Dim kh As Integer, sx = New Single() {0, 0, 1, 1, 0}, sy = New Single() {0, 0, 0, 1, 1}
        AreaCheck(kh, 4, 0.0001F, New Single() {0, 0.5F, 0.5F, 0.5F, 0.5F}, sx, New Single() {0, 2, 2, 2, 2}, sy)
        Assert.Equal(0, kh)
        AreaCheck(kh, 4, 0.0001F, New Single() {0, 0.5F, 0.5F, 0.5F, 0.5F}, sx, New Single() {0, 0.5F, 0.5F, 0.5F, 0.5F}, sy)
        Assert.Equal(1, kh)
    End Sub

    <Fact>
    Public Sub EmptyRectangleGivesAMessageAndNoDialog()
        Dim f = OpenDrawing()
        Dim chooser = CtrlDrag(f, 5, 5)
        Dialogs.Expect()
        chooser.Button1.PerformClick()
        Assert.Equal({"操作エラー|選択範囲に設定対象がありません！"}, Dialogs.Seen)
        Assert.Empty(Application.OpenForms.OfType(Of FlowTh3DDraw2))
        chooser.Close()
        f.Close()
    End Sub

    <Fact>
    Public Sub InternalHeatDialogLeavesTheDrawnElements()
        Dim f = OpenDrawing()
        f.CheckBox6.Checked = True
        Dim pts(8) As Integer, x, y As Single
        SurfaceSet(KEorder(NSdraw), KSorder(NSdraw), pts)    ' the face drawn last (on top)
        For i = 1 To 8
            Dim xb = Xscreen(pts(i)), yb = Yscreen(pts(i))
            XYCalc(xb, yb)
            x += xb / 8 : y += yb / 8
        Next
        Raise(f.PictureBox1, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, CInt(x), CInt(y), 0))
        Dim chooser = Application.OpenForms.OfType(Of FlowTh3DDraw1).Single()
        chooser.RadioButton8.Checked = True        ' 内部発熱: 一括削除 resets KdrawElem from KdrawElemOld
        Dim del As New Timer With {.Interval = 50}
        AddHandler del.Tick, Sub() Application.OpenForms.OfType(Of FlowTh3DDraw2).FirstOrDefault()?.Button3.PerformClick()
        del.Start()
        Dialogs.Expect()
        chooser.Button1.PerformClick()
        del.Stop()
        Assert.Equal({"処理終了|データ変更を終了しました。"}, Dialogs.Seen)
        Assert.Equal(24, KdrawElem.Sum())
        f.Close()
    End Sub

    <Fact>
    Public Sub DragFrameAndPanStartAtThePress()
        Dim f = OpenDrawing()
        Dim field = Function(name As String) GetType(FL3DDraw).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
        ' A frame dragged up and left runs from the press point to the pointer.
        Raise(f.PictureBox1, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 300, 300, 0))
        Raise(f.PictureBox1, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 250, 250, 0))
        Raise(f.PictureBox1, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 200, 200, 0))
        Assert.Equal(New Drawing.Rectangle(200, 200, 100, 100), field("XYfocus"))
        Dialogs.Expect(DialogResult.No)
        Raise(f.PictureBox1, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 200, 200, 0))
        ' A middle click without a move, after a pan, leaves the pan as it is.
        Raise(f.PictureBox1, "OnMouseDown", New MouseEventArgs(MouseButtons.Middle, 1, 100, 100, 0))
        Raise(f.PictureBox1, "OnMouseMove", New MouseEventArgs(MouseButtons.Middle, 0, 150, 120, 0))
        Raise(f.PictureBox1, "OnMouseUp", New MouseEventArgs(MouseButtons.Middle, 1, 150, 120, 0))
        Assert.Equal({50.0F, 20.0F}, {field("Xmove"), field("Ymove")})
        Raise(f.PictureBox1, "OnMouseDown", New MouseEventArgs(MouseButtons.Middle, 1, 200, 200, 0))
        Raise(f.PictureBox1, "OnMouseUp", New MouseEventArgs(MouseButtons.Middle, 1, 200, 200, 0))
        Assert.Equal({50.0F, 20.0F}, {field("Xmove"), field("Ymove")})
        f.Close()
    End Sub

    <Fact>
    Public Sub PlaneCutKeepsTheElementsBelowCutPlusMarginThroughTheRedraw()
        Dim f = OpenDrawing()
        f.Button9.PerformClick()
        Dim cut = Application.OpenForms.OfType(Of E3DPlaneCut).Single()
        cut.RadioButton3.Checked = True    ' Z
        cut.RadioButton5.Checked = True    ' 下側を残す
        cut.TextBox1.Text = "2.5"
        cut.TextBox2.Text = "0.5"
        cut.Button1.PerformClick()
        Raise(f, "OnActivated", EventArgs.Empty)    ' the drawing gets the focus back and redraws
        Dialogs.Pump()
        Assert.Equal(0, KE3DCut(1))
        For ke = 1 To Nelem
            Dim top = Enumerable.Range(1, 20).Max(Function(j) Zdata(NNelem(ke, j)))
            Assert.Equal(If(top <= 3, 1, 0), KdrawElem(ke))
        Next
        Assert.Equal(18, KdrawElem.Sum())
        f.Close()
    End Sub
End Class
