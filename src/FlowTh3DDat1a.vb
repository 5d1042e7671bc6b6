' Shows the per-material property arrays (kind, density, specific heat, conductivity, reference
' viscosity, viscosity formula number and six coefficients) in an editable grid and copies edits
' back. MDatDisp rebuilds a string table from the arrays and binds it to the grid. MDatStore
' parses that table back into the arrays with Val, so the arrays hold the lasting state and the
' table is rebuilt after each paste or undo. A paste first stores typed edits, snapshots the table
' into DataBuf, writes clipboard cells straight into the arrays and redisplays; cancel restores
' the snapshot. The forward button stores edits before it opens the next form.
Option Strict Off
Option Explicit On


Public Class FlowTh3DDat1a

    ''' <summary>
    ''' Snapshot of the table taken before each paste, indexed (column, row): 13 columns by Nmat
    ''' rows, column 0 being the material number. Stays Nothing until the first paste.
    ''' </summary>
    Dim DataBuf(,) As String
    ''' <summary>
    ''' Inum and Jnum are the row and column that MDatDisp scrolls to and that receive the current
    ''' cell after a rebuild; both start at 0, the top-left cell.
    ''' </summary>
    Dim Inum, Jnum, Kchange As Integer
    Dim KSmat, KSmatP As Integer

    ''' <summary>
    ''' Table bound to the grid and replaced on every MDatDisp, so grid edits stay in it until
    ''' MDatStore copies them into the arrays.
    ''' </summary>
    Dim Dtx As New DataTable

    Private Sub CancelTreat()
        Dim Itt, Jcom, Jdat As Integer

        ' With no paste yet there is no snapshot, so cancel does nothing.
        If DataBuf Is Nothing Then Exit Sub

        ' Only one level is kept, since each paste overwrites DataBuf; rebuilding the table also
        ' drops any grid edits made after that paste.
        For Itt = 1 To Nmat
            Jdat = Itt - 1
            KindMat(Itt) = Val(DataBuf(1, Jdat))
            Rou(Itt) = Val(DataBuf(2, Jdat))
            Ctherm(Itt) = Val(DataBuf(3, Jdat))
            Rlamda(Itt) = Val(DataBuf(4, Jdat))
            Rmyu(Itt) = Val(DataBuf(5, Jdat))
            Kvisc(Itt) = Val(DataBuf(6, Jdat))
            For Jcom = 0 To 5
                Avisc(Itt, Jcom) = Val(DataBuf(Jcom + 7, Jdat))
            Next Jcom
        Next Itt

        Call MDatDisp()
        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)
    End Sub

    Private Sub MDatDisp()
        Dim Itt, Jcom As Integer

        Dim dt As DataTable
        dt = New DataTable
        dt.MinimumCapacity = Nmat
        dt.Columns.Add("材料番号", GetType(String))
        dt.Columns.Add("区分番号", GetType(String))
        dt.Columns.Add("密度", GetType(String))
        dt.Columns.Add("比熱", GetType(String))
        dt.Columns.Add("熱伝導率", GetType(String))
        dt.Columns.Add("基準粘度", GetType(String))
        dt.Columns.Add("粘度式番号", GetType(String))
        dt.Columns.Add("係数A0", GetType(String))
        dt.Columns.Add("係数A1", GetType(String))
        dt.Columns.Add("係数A2", GetType(String))
        dt.Columns.Add("係数A3", GetType(String))
        dt.Columns.Add("係数A4", GetType(String))
        dt.Columns.Add("係数A5", GetType(String))

        Dim dr As DataRow
        For Itt = 1 To Nmat
            dr = dt.NewRow()

            ' Str gives a leading space for non-negative numbers, which Val ignores when the
            ' values are read back.
            dr(0) = Str(Itt)
            dr(1) = Str(KindMat(Itt))
            dr(2) = Str(Rou(Itt))
            dr(3) = Str(Ctherm(Itt))
            dr(4) = Str(Rlamda(Itt))
            dr(5) = Str(Rmyu(Itt))
            dr(6) = Str(Kvisc(Itt))
            For Jcom = 0 To 5
                dr(Jcom + 7) = Str(Avisc(Itt, Jcom))
            Next Jcom
            dt.Rows.Add(dr)
        Next Itt

        ' Binding a new table resets the grid's position, so the saved row and column are scrolled
        ' back into view.
        Dtx = dt

        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub

    Private Sub MDatStore()
        Dim Itt, Jdat, Jcom As Integer

        ' Row Jdat of the table is material Jdat+1, because MDatDisp adds the rows in material
        ' order.
        For Itt = 1 To Nmat
            Jdat = Itt - 1
            KindMat(Itt) = Val(Dtx.Rows(Jdat).Item(1))
            Rou(Itt) = Val(Dtx.Rows(Jdat).Item(2))
            Ctherm(Itt) = Val(Dtx.Rows(Jdat).Item(3))
            Rlamda(Itt) = Val(Dtx.Rows(Jdat).Item(4))
            Rmyu(Itt) = Val(Dtx.Rows(Jdat).Item(5))
            Kvisc(Itt) = Val(Dtx.Rows(Jdat).Item(6))
            For Jcom = 0 To 5
                Avisc(Itt, Jcom) = Val(Dtx.Rows(Jdat).Item(Jcom + 7))
            Next Jcom
        Next Itt
    End Sub

    Private Sub PasteTreat()
        Dim KR() As Char = {ControlChars.Cr}
        Dim KC() As Char = {ControlChars.Tab, ","}
        Dim I, Jdat, Jcom, Inum1, Itt, NumMatx, NumComx, NumLin, Jtt, Jc, Jr As Integer
        Dim Str As String() ' 結果を受ける配列
        Dim Str1 As String()

        'クリップボードにテキストが存在するか調べる
        If Clipboard.GetDataObject().GetDataPresent(DataFormats.Text) = False Then
            MsgBox("クリップボードのデータ形式が違います！", , "データエラー")
            Exit Sub
        End If

        '一度にすべて取得
        Str = Clipboard.GetText().Replace(ControlChars.Lf, "").Split(KR)
        NumLin = Str.Length
        ' A trailing line end leaves an empty last element, for example "1\t2\r\n3\t4\r\n" gives
        ' three parts, and that part is dropped, leaving two lines.
        If Str(NumLin - 1) = "" Then '最後の行がなし
            NumLin = NumLin - 1
        End If

        '貼り付け開始点の特定
        Jc = DataGrid1.CurrentCell.ColumnIndex
        ' In a grid sorted by a column header the current row is mapped to its material; the
        ' paste runs on in material order, as the rebuilt grid shows it.
        Jr = Dtx.Rows.IndexOf(DataGrid1.CurrentRow.DataBoundItem.Row)

        Inum = Jr
        ' After the rebuild the current cell is placed in the first visible column, not in the
        ' column the paste started from.
        Jnum = DataGrid1.FirstDisplayedScrollingColumnIndex

        Call MDatStore()

        NumMatx = Nmat - 1
        NumComx = 12
        ReDim DataBuf(NumComx, NumMatx)

        ' The undo snapshot is taken after MDatStore, so it includes typed edits. It is read from
        ' the table, whose rows stay in material order when the grid is sorted.
        For Jdat = 0 To NumMatx
            For Jcom = 0 To NumComx
                DataBuf(Jcom, Jdat) = Dtx.Rows(Jdat).Item(Jcom)
            Next Jcom
        Next Jdat

        '行で分割したものを、コピーする
        For I = 0 To NumLin - 1 ' 行
            Itt = Jr + I
            ' Clipboard lines past the last material are ignored.
            If Itt <= NumMatx Then
                Inum1 = Itt + 1
                Str1 = Str(I).Split(KC)
                For Jtt = 0 To Str1.Length - 1 ' 列
                    Jdat = Jc + Jtt
                    ' Cells that fall on column 0, the material number, or beyond column 12 are
                    ' skipped. Tab and comma both separate cells.
                    If Jdat <= NumComx And Jdat > 0 Then
                        Select Case Jdat
                            Case 1
                                KindMat(Inum1) = Val(Str1(Jtt))
                            Case 2
                                Rou(Inum1) = Val(Str1(Jtt))
                            Case 3
                                Ctherm(Inum1) = Val(Str1(Jtt))
                            Case 4
                                Rlamda(Inum1) = Val(Str1(Jtt))
                            Case 5
                                Rmyu(Inum1) = Val(Str1(Jtt))
                            Case 6
                                Kvisc(Inum1) = Val(Str1(Jtt))
                            ' Columns 7 to 12 map to coefficient indexes 0 to 5. For example, a
                            ' paste starting in column 5 of row 2 with "1\t2" on its first line
                            ' sets Rmyu(3)=1 and Kvisc(3)=2.
                            Case Else
                                Avisc(Inum1, Jdat - 7) = Val(Str1(Jtt))
                        End Select
                    End If
                Next Jtt
            End If
        Next I

        Call MDatDisp()
        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)

    End Sub

    Private Sub FlowTh3DDat1a_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A cleared cell is kept as "" (Val reads 0), not as a database null, and there is one
        ' row per material, so the grid deletes no rows.
        DataGrid1.DefaultCellStyle.DataSourceNullValue = ""
        DataGrid1.AllowUserToDeleteRows = False
        Call MDatDisp()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Grid edits are copied into the arrays before the next form opens.
        Call MDatStore()
        Dim HCFrm As New FlowTh3DDat2
        HCFrm.Show()
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' This button does not call MDatStore, so typed edits are not copied into the arrays,
        ' although values from earlier pastes already are.
        Dim HCFrm As New FlowTh3DDat1
        HCFrm.Show()
        Me.Close()
    End Sub

    Private Sub DataGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown

        If (e.Modifiers And Keys.Control) = Keys.Control AndAlso e.KeyCode = Keys.V Then
            Call PasteTreat()
        End If
        ' Any key press or mouse release in the grid raises the change flags, whether or not a
        ' value changed.
        KdataChange = 1
        Kchange = 1
    End Sub

    Private Sub DataGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        KdataChange = 1
        Kchange = 1
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Copies the grid's selected cells to the clipboard in the grid's own format, which
        ' PasteTreat can read back.
        Dim dataO As DataObject = DataGrid1.GetClipboardContent

        Clipboard.SetDataObject(dataO)

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Call PasteTreat()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Call CancelTreat()
    End Sub

End Class
