' Runs a staged data-entry form for a three-dimensional flow and heat analysis, where a shared
' stage number in FlowTh3DCom picks one input table at a time: elements (0), nodes (1), velocity,
' pressure and temperature constraints, heat flux, heat transfer, radiation, internal heat and
' body force (2 to 10), and initial values (11, 12). Each ...Disp routine turns the FlowTh3DCom
' arrays into a string DataTable bound to DataGrid1, and the matching ...Store routine parses that
' table back with Val. For the list stages, Store also drops and compacts rows whose first number
' is negative. Paste, undo and the bulk operations store the grid first, change the arrays, then
' rebuild the grid so both agree. The next button skips every stage with nothing to enter and,
' past stage 12, hands control back to FlowTh3DDat1.
Imports System
Imports System.Data
Imports System.IO

Public Class FlowTh3DDat2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Undo snapshot taken by PasteTreat, indexed (grid column, zero-based row); column 0, the row
    ''' number, is never held, and CancelTreat reads it back with the same column layout the Store
    ''' routines use.
    ''' </summary>
    Dim DataBuf(,) As String
    '表示スタート用
    Dim Inum As Integer
    ''' <summary>
    ''' Grid column partner of Inum, used for the first displayed scrolling column and, after a
    ''' paste or undo, for the current cell.
    ''' </summary>
    Dim Jnum As Integer
    ''' <summary>
    ''' Set to 1 by any key press, mouse release or bulk operation on the grid and cleared on a
    ''' stage change; Button1_Click stores the grid into the arrays only when it is above 0, so an
    ''' untouched table is not parsed again.
    ''' </summary>
    Dim Kchange As Integer
    ''' <summary>
    ''' Stage of the last paste snapshot plus one, so the field default 0 means no snapshot:
    ''' CancelTreat compares KStage with KStageP - 1, and with no paste yet that is -1, which
    ''' matches no stage.
    ''' </summary>
    Dim KStageP As Integer
    ''' <summary>
    ''' Table currently bound to DataGrid1; every Disp routine replaces it and every Store routine
    ''' reads its row r into array index r + 1.
    ''' </summary>
    Dim Dtx As New DataTable

    ''' <summary>
    ''' Builds the single-row body-force table, a label cell followed by Accel(1) to Accel(3) in
    ''' columns 1 to 3, and hides Button3 and buttons 5 to 7 through ButtonDisp(0).
    ''' </summary>
    Private Sub ADatDisp()

        Dim i As Integer
        'DataGridのカラム作成
        Dim Dt As New DataTable
        '代表選択画面へ
        Label1.Text = "物体力の加速度の入力"
        Label2.Text = ""
        Label3.Text = ""
        Call ButtonDisp(0)
        Dt.MinimumCapacity = 1
        'Columnの作成、型は文字列型
        Dt.Columns.Add("項目", GetType(System.String))
        Dt.Columns.Add("Ｘ方向", GetType(System.String))
        Dt.Columns.Add("Ｙ方向", GetType(System.String))
        Dt.Columns.Add("Ｚ方向", GetType(System.String))
        'TableにRecordを追加する。
        Dim dw As DataRow
        dw = Dt.NewRow()
        dw(0) = "加速度"
        ' Str puts a leading space before non-negative numbers, e.g. Str(9.8) gives " 9.8"; Val
        ' skips that space when ADatStore reads the cell back.
        For i = 1 To 3
            dw(i) = Str(FlowTh3DCom.Accel(i))
        Next i
        'TableにRecordを追加する。
        Dt.Rows.Add(dw)
        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        ' Restores the scroll position kept in Inum and Jnum; both are 0 after a stage change, so
        ' a new stage opens at its top-left cell.
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads the three acceleration cells of row 0 back into Accel(1..3); Val turns an empty or
    ''' non-numeric cell into 0.
    ''' </summary>
    Private Sub ADatStore()

        Dim i As Integer
        For i = 1 To 3
            FlowTh3DCom.Accel(i) = Val(Dtx.Rows(0).Item(i))
        Next i

    End Sub

    ''' <summary>
    ''' Builds the heat-transfer boundary table with one row per entry 1 to Namb: row number,
    ''' element and face number from KsurfAmb columns 1 and 2, coefficient Alpha and outside
    ''' temperature TempAmb. With Namb = 0 the table has its columns but no rows.
    ''' </summary>
    Private Sub AmbDatDisp()

        Dim s As String
        Dim i, j As Integer
        'DataGridのカラム作成
        Dim Dt As New DataTable
        '代表選択画面へ
        Label1.Text = "熱伝達境界の入力"
        Label2.Text = ""
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        Call ButtonDisp(2)

        ' MinimumCapacity only presizes the table's storage; the rows still come from the loop
        ' below.
        Dt.MinimumCapacity = FlowTh3DCom.Namb
        'Columnの作成、型は文字列型
        Dt.Columns.Add("番号", GetType(System.String))
        Dt.Columns.Add("要素番号", GetType(System.String))
        Dt.Columns.Add("面番号", GetType(System.String))
        Dt.Columns.Add("伝達係数", GetType(System.String))
        Dt.Columns.Add("外部温度", GetType(System.String))

        'TableにRecordを追加する。
        For i = 1 To FlowTh3DCom.Namb
            Dim dw As DataRow
            dw = Dt.NewRow()
            ' j = 0 writes the shown row number and j = 1 and 2 take element and face from
            ' KsurfAmb(i, 1) and KsurfAmb(i, 2), so grid column k matches array column k.
            For j = 0 To 2
                If j = 0 Then
                    s = Str(i)
                Else
                    s = Str(FlowTh3DCom.KsurfAmb(i, j))
                End If
                dw(j) = s
            Next j
            dw(3) = Str(FlowTh3DCom.Alpha(i))
            dw(4) = Str(FlowTh3DCom.TempAmb(i))
            'TableにRecordを追加する。
            Dt.Rows.Add(dw)
        Next i
        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Parses each grid row back into KsurfAmb, Alpha and TempAmb while counting in iliv the rows
    ''' whose element number is 0 or more. If any row is negative, those rows are dropped, the rest
    ''' move up in their order, and Namb and Nambb become the kept count.
    ''' </summary>
    Private Sub AmbDatStore()

        Dim ii, jj As Integer
        Dim iliv As Integer
        iliv = 0
        For ii = 1 To FlowTh3DCom.Namb
            jj = ii - 1
            For kk As Integer = 1 To 2
                FlowTh3DCom.KsurfAmb(ii, kk) = Val(Dtx.Rows(jj).Item(kk))
            Next kk
            ' Only the element column decides whether a row survives, so a row with element -1 is
            ' dropped whatever its face, coefficient and temperature hold.
            If FlowTh3DCom.KsurfAmb(ii, 1) >= 0 Then iliv = iliv + 1
            FlowTh3DCom.Alpha(ii) = Val(Dtx.Rows(jj).Item(3))
            FlowTh3DCom.TempAmb(ii) = Val(Dtx.Rows(jj).Item(4))
        Next ii
        ' Example: Namb = 4 with element numbers 12, -1, 15, -1 gives iliv = 2, so old rows 1 and
        ' 3 become rows 1 and 2 and Namb becomes 2.
        If iliv < FlowTh3DCom.Namb Then
            'データ再設定
            Dim IXData(FlowTh3DCom.Namb, 2) As Integer
            Dim ADat(FlowTh3DCom.Namb) As Single
            Dim BDat(FlowTh3DCom.Namb) As Single
            ' The whole list is copied to local arrays first because the ReDim statements below,
            ' having no Preserve, discard the contents of the shared arrays.
            For ii = 1 To FlowTh3DCom.Namb
                For kk As Integer = 1 To 2
                    IXData(ii, kk) = FlowTh3DCom.KsurfAmb(ii, kk)
                Next kk
                ADat(ii) = FlowTh3DCom.Alpha(ii)
                BDat(ii) = FlowTh3DCom.TempAmb(ii)
            Next ii
            'データ再設定
            ReDim FlowTh3DCom.KsurfAmb(iliv, 2)
            ReDim FlowTh3DCom.Alpha(iliv)
            ReDim FlowTh3DCom.TempAmb(iliv)
            iliv = 0
            ' The second pass repeats the sign test on the copies and writes each kept row at the
            ' next free index, so iliv ends equal to its count from the first pass.
            For ii = 1 To FlowTh3DCom.Namb
                If IXData(ii, 1) >= 0 Then
                    iliv = iliv + 1
                    For kk As Integer = 1 To 2
                        FlowTh3DCom.KsurfAmb(iliv, kk) = IXData(ii, kk)
                    Next kk
                    FlowTh3DCom.Alpha(iliv) = ADat(ii)
                    FlowTh3DCom.TempAmb(iliv) = BDat(ii)
                End If
            Next ii
            ' From here Namb matches the resized arrays, so later loops from 1 to Namb stay within
            ' their bounds.
            FlowTh3DCom.Namb = iliv
            FlowTh3DCom.Nambb = FlowTh3DCom.Namb
        End If

    End Sub

    ''' <summary>
    ''' Builds the table of nodes with fixed velocity or pressure: row number, node number NrestP,
    ''' then a flag column and a value column for each of the Ndim unknowns. Headers exist for j = 1
    ''' to 4 as U, V, W and P.
    ''' </summary>
    Private Sub BDatDisp()

        Dim st1, st2, st3 As String
        Dim i, j, ida As Integer
        'DataGridのカラム作成
        Dim Dt As New DataTable
        st1 = ""
        st2 = ""
        '代表選択画面へ
        Label1.Text = "速度・圧力固定の節点の入力"
        Label2.Text = "［拘束値］0：固定しない、 1：固定する"
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        Call ButtonDisp(2)

        Dt.MinimumCapacity = FlowTh3DCom.NboundP
        'Columnの作成、型は文字列型
        Dt.Columns.Add("固定番号", GetType(System.String))
        Dt.Columns.Add("節点番号", GetType(System.String))
        ' Unknown j takes columns 2j and 2j + 1; with Ndim = 4 the table has columns 0 to 9, and 9
        ' is the jmax PasteTreat uses for this stage.
        For j = 1 To FlowTh3DCom.Ndim
            Select Case j
                Case 1
                    st1 = "U拘束"
                    st2 = "U値"
                Case 2
                    st1 = "V拘束"
                    st2 = "V値"
                Case 3
                    st1 = "W拘束"
                    st2 = "W値"
                Case 4
                    st1 = "P拘束"
                    st2 = "P値"
            End Select
            Dt.Columns.Add(st1, GetType(System.String))
            Dt.Columns.Add(st2, GetType(System.String))
        Next j

        'TableにRecordを追加する。
        For i = 1 To FlowTh3DCom.NboundP
            Dim dw As DataRow
            dw = Dt.NewRow()
            dw(0) = Str(i)
            dw(1) = Str(FlowTh3DCom.NrestP(i))
            For j = 1 To FlowTh3DCom.Ndim
                ida = 2 * j
                dw(ida) = Str(FlowTh3DCom.JfixP(i, j))
                dw(ida + 1) = Str(FlowTh3DCom.VfixP(i, j))
            Next j
            'TableにRecordを追加する。
            Dt.Rows.Add(dw)
        Next i
        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads node numbers and every flag and value pair back from the grid; a negative node number
    ''' marks a row for deletion, and when one is found NrestP, JfixP and VfixP are rebuilt with
    ''' only the kept rows and NboundP and NboundPb are set to their count.
    ''' </summary>
    Private Sub BDatStore()

        Dim ii, jj, ida, idb As Integer
        Dim iliv As Integer
        iliv = 0
        For ii = 1 To FlowTh3DCom.NboundP
            jj = ii - 1
            FlowTh3DCom.NrestP(ii) = Val(Dtx.Rows(jj).Item(1))
            ' Only the node-number column decides whether a row survives; the constraint cells of
            ' a deleted row are read here but then discarded.
            If FlowTh3DCom.NrestP(ii) >= 0 Then iliv = iliv + 1
            For kk As Integer = 1 To FlowTh3DCom.Ndim
                ida = 2 * kk
                ' Column 2kk holds the flag and 2kk + 1 the value, the layout BDatDisp writes;
                ' e.g. kk = 3 reads columns 6 and 7.
                FlowTh3DCom.JfixP(ii, kk) = Val(Dtx.Rows(jj).Item(ida))
                FlowTh3DCom.VfixP(ii, kk) = Val(Dtx.Rows(jj).Item(ida + 1))
            Next kk
        Next ii

        If iliv < FlowTh3DCom.NboundP Then
            'データ再設定
            Dim NboundDat(FlowTh3DCom.NboundP) As Integer
            ' The copies are sized by the old NboundP and by Ndim so every row, kept or not, fits
            ' before ReDim empties the shared arrays.
            Dim IXData(FlowTh3DCom.NboundP, FlowTh3DCom.Ndim) As Integer
            Dim VFixData(FlowTh3DCom.NboundP, FlowTh3DCom.Ndim) As Single
            For ii = 1 To FlowTh3DCom.NboundP
                NboundDat(ii) = FlowTh3DCom.NrestP(ii)
                For kk As Integer = 1 To FlowTh3DCom.Ndim
                    IXData(ii, kk) = FlowTh3DCom.JfixP(ii, kk)
                    VFixData(ii, kk) = FlowTh3DCom.VfixP(ii, kk)
                Next kk
            Next ii

            'データ再設定
            ReDim FlowTh3DCom.NrestP(iliv)
            ReDim FlowTh3DCom.JfixP(iliv, FlowTh3DCom.Ndim)
            ReDim FlowTh3DCom.VfixP(iliv, FlowTh3DCom.Ndim)
            iliv = 0
            For ii = 1 To FlowTh3DCom.NboundP
                If NboundDat(ii) >= 0 Then
                    iliv = iliv + 1
                    FlowTh3DCom.NrestP(iliv) = NboundDat(ii)
                    For kk As Integer = 1 To FlowTh3DCom.Ndim
                        FlowTh3DCom.JfixP(iliv, kk) = IXData(ii, kk)
                        FlowTh3DCom.VfixP(iliv, kk) = VFixData(ii, kk)
                    Next kk
                End If
            Next ii

            FlowTh3DCom.NboundP = iliv
            FlowTh3DCom.NboundPb = FlowTh3DCom.NboundP
        End If

    End Sub

    ''' <summary>
    ''' Builds the table of surfaces with fixed velocity or pressure: row number, element and face
    ''' number from KsurfRest, then flag and value pairs per unknown. Label2 tells the user that a
    ''' flag of -1 also fixes the value, and VinitDisp treats any nonzero flag as fixed.
    ''' </summary>
    Private Sub BSDatDisp()

        Dim st1, st2, st3 As String
        Dim i, j, ida As Integer
        'DataGridのカラム作成
        Dim Dt As New DataTable
        st1 = ""
        st2 = ""
        '代表選択画面へ
        Label1.Text = "速度・圧力固定の面の入力"
        st3 = "［拘束値］0：固定しない、 1：固定する、-1：固定する"
        Label2.Text = st3 & "（強制非壁面、速度固定のみ）"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        Call ButtonDisp(2)

        Dt.MinimumCapacity = FlowTh3DCom.NboundS
        'Columnの作成、型は文字列型
        Dt.Columns.Add("固定番号", GetType(System.String))
        Dt.Columns.Add("要素番号", GetType(System.String))
        Dt.Columns.Add("面番号", GetType(System.String))
        For j = 1 To FlowTh3DCom.Ndim
            Select Case j
                Case 1
                    st1 = "U拘束"
                    st2 = "U値"
                Case 2
                    st1 = "V拘束"
                    st2 = "V値"
                Case 3
                    st1 = "W拘束"
                    st2 = "W値"
                Case 4
                    st1 = "P拘束"
                    st2 = "P値"
            End Select
            Dt.Columns.Add(st1, GetType(System.String))
            Dt.Columns.Add(st2, GetType(System.String))
        Next j

        'TableにRecordを追加する。
        For i = 1 To FlowTh3DCom.NboundS
            Dim dw As DataRow
            dw = Dt.NewRow()
            dw(0) = Str(i)
            dw(1) = Str(FlowTh3DCom.KsurfRest(i, 1))
            dw(2) = Str(FlowTh3DCom.KsurfRest(i, 2))
            For j = 1 To FlowTh3DCom.Ndim
                ' The extra face column shifts every pair one place right of BDatDisp's: unknown j
                ' uses columns 2j + 1 and 2j + 2, so with Ndim = 4 the last column is 10.
                ida = 2 * j + 1
                dw(ida) = Str(FlowTh3DCom.JfixS(i, j))
                dw(ida + 1) = Str(FlowTh3DCom.VfixS(i, j))
            Next j
            'TableにRecordを追加する。
            Dt.Rows.Add(dw)
        Next i
        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads element, face and the flag and value pairs back into KsurfRest, JfixS and VfixS, then
    ''' drops every row whose element number is negative and compacts the rest in order, setting
    ''' NboundS and NboundSb to the kept count.
    ''' </summary>
    Private Sub BSDatStore()

        Dim ii, jj, kk, jsf As Integer
        Dim iliv As Integer
        iliv = 0
        For ii = 1 To FlowTh3DCom.NboundS
            jj = ii - 1
            FlowTh3DCom.KsurfRest(ii, 1) = Val(Dtx.Rows(jj).Item(1))
            If FlowTh3DCom.KsurfRest(ii, 1) >= 0 Then iliv = iliv + 1
            FlowTh3DCom.KsurfRest(ii, 2) = Val(Dtx.Rows(jj).Item(2))
            For kk = 1 To FlowTh3DCom.Ndim
                ' jsf = 2kk + 1 follows the shifted layout; kk = 1 reads the U flag from column 3
                ' and the U value from column 4.
                jsf = 2 * kk + 1
                FlowTh3DCom.JfixS(ii, kk) = Val(Dtx.Rows(jj).Item(jsf))
                FlowTh3DCom.VfixS(ii, kk) = Val(Dtx.Rows(jj).Item(jsf + 1))
            Next kk
        Next ii

        ' Example: NboundS = 3 with element numbers 7, -1, 9 keeps two rows, and the old third row
        ' becomes row 2 with its face, flags and values.
        If iliv < FlowTh3DCom.NboundS Then
            'データ再設定
            Dim KsurfDat(FlowTh3DCom.NboundS, 2) As Integer
            Dim IXData(FlowTh3DCom.NboundS, FlowTh3DCom.Ndim) As Integer
            Dim VFixData(FlowTh3DCom.NboundS, FlowTh3DCom.Ndim) As Single
            For ii = 1 To FlowTh3DCom.NboundS
                For kk = 1 To 2
                    KsurfDat(ii, kk) = FlowTh3DCom.KsurfRest(ii, kk)
                Next kk
                For kk = 1 To FlowTh3DCom.Ndim
                    IXData(ii, kk) = FlowTh3DCom.JfixS(ii, kk)
                    VFixData(ii, kk) = FlowTh3DCom.VfixS(ii, kk)
                Next kk
            Next ii

            'データ再設定
            ReDim FlowTh3DCom.KsurfRest(iliv, 2)
            ReDim FlowTh3DCom.JfixS(iliv, FlowTh3DCom.Ndim)
            ReDim FlowTh3DCom.VfixS(iliv, FlowTh3DCom.Ndim)
            iliv = 0
            For ii = 1 To FlowTh3DCom.NboundS
                If KsurfDat(ii, 1) >= 0 Then
                    iliv = iliv + 1
                    For kk = 1 To 2
                        FlowTh3DCom.KsurfRest(iliv, kk) = KsurfDat(ii, kk)
                    Next kk
                    For kk = 1 To FlowTh3DCom.Ndim
                        FlowTh3DCom.JfixS(iliv, kk) = IXData(ii, kk)
                        FlowTh3DCom.VfixS(iliv, kk) = VFixData(ii, kk)
                    Next kk
                End If
            Next ii

            FlowTh3DCom.NboundS = iliv
            FlowTh3DCom.NboundSb = FlowTh3DCom.NboundS
        End If

    End Sub

    ''' <summary>
    ''' kind 0 hides and disables Button3 and buttons 5 to 7, kind 1 shows only buttons 5 to 7, and
    ''' kind 2 shows all four; ADatDisp passes 0, EDatDisp 1 and every other Disp routine 2, and
    ''' each Disp routine sets Button3's caption itself.
    ''' </summary>
    Private Sub ButtonDisp(ByVal kind As Integer)

        If kind < 2 Then
            Button3.Visible = False
            Button3.Enabled = False
        Else
            Button3.Visible = True
            Button3.Enabled = True
        End If
        If kind = 0 Then
            Button5.Visible = False
            Button5.Enabled = False
            Button6.Visible = False
            Button6.Enabled = False
            Button7.Visible = False
            Button7.Enabled = False
        Else
            Button5.Visible = True
            Button5.Enabled = True
            Button6.Visible = True
            Button6.Enabled = True
            Button7.Visible = True
            Button7.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Undoes the last paste by writing DataBuf back into the shared arrays and rebuilding the
    ''' grid. Each case uses the column layout of the matching Store routine, but unlike those it
    ''' deletes no rows and loops over the current counts.
    ''' </summary>
    Private Sub CancelTreat()

        Dim ii, jj, jja, jjb As Integer
        Dim jcolmax As Integer
        Dim ncol As Integer
        Dim stgp As Integer
        ' Undo is refused unless the current stage is the one whose snapshot is held; once Button1
        ' moves on, KStage no longer matches and the old snapshot cannot be applied.
        If FlowTh3DCom.KStage <> KStageP - 1 Then
            MsgBox("貼り付けたデータ種類が異なります！", , "操作エラー")
            Exit Sub
        End If
        ' Twenty node slots per element, matching EDatDisp's node columns after the element and
        ' material columns.
        jcolmax = 20
        'データストア
        stgp = FlowTh3DCom.KStage
        Select Case stgp
            Case 0
                'EDatStore
                For ii = 1 To FlowTh3DCom.Nelem
                    ' Snapshot rows are zero-based while array indices start at 1, hence jj = ii -
                    ' 1; DataBuf column jja + 1 holds node slot jja because column 1 holds the
                    ' material.
                    jj = ii - 1
                    FlowTh3DCom.NumMat(ii) = Val(DataBuf(1, jj))
                    For jja = 1 To jcolmax
                        FlowTh3DCom.NNelem(ii, jja) = Val(DataBuf(jja + 1, jj))
                    Next jja
                Next ii
                Call EDatDisp()
            Case 1
                'PDatStore
                For ii = 1 To FlowTh3DCom.Npoint
                    jj = ii - 1
                    FlowTh3DCom.Xdata(ii) = Val(DataBuf(1, jj))
                    FlowTh3DCom.Ydata(ii) = Val(DataBuf(2, jj))
                    FlowTh3DCom.Zdata(ii) = Val(DataBuf(3, jj))
                Next ii
                Call PDatDisp()
            Case 2
                'BDatStore
                For ii = 1 To FlowTh3DCom.NboundP
                    jj = ii - 1
                    FlowTh3DCom.NrestP(ii) = Val(DataBuf(1, jj))
                    For jja = 1 To FlowTh3DCom.Ndim
                        ' ncol = 2 * jja picks the flag column as in BDatStore, and the value
                        ' follows in ncol + 1.
                        ncol = 2 * jja
                        FlowTh3DCom.JfixP(ii, jja) = Val(DataBuf(ncol, jj))
                        FlowTh3DCom.VfixP(ii, jja) = Val(DataBuf(ncol + 1, jj))
                    Next jja
                Next ii
                Call BDatDisp()
            Case 3
                'BSDatStore
                For ii = 1 To FlowTh3DCom.NboundS
                    jj = ii - 1
                    FlowTh3DCom.KsurfRest(ii, 1) = Val(DataBuf(1, jj))
                    FlowTh3DCom.KsurfRest(ii, 2) = Val(DataBuf(2, jj))
                    For jja = 1 To FlowTh3DCom.Ndim
                        ' Surface layout: flag in column 2jja + 1 and value in 2jja + 2, e.g. jja
                        ' = 2 uses columns 5 and 6.
                        ncol = 2 * jja + 1
                        FlowTh3DCom.JfixS(ii, jja) = Val(DataBuf(ncol, jj))
                        FlowTh3DCom.VfixS(ii, jja) = Val(DataBuf(ncol + 1, jj))
                    Next jja
                Next ii
                Call BSDatDisp()
            Case 4
                'TDatStore
                For ii = 1 To FlowTh3DCom.NBtempP
                    FlowTh3DCom.NTrestP(ii) = Val(DataBuf(1, ii - 1))
                    FlowTh3DCom.TempFixP(ii) = Val(DataBuf(2, ii - 1))
                Next ii
                Call TDatDisp()
            Case 5
                'TSDatStore
                For ii = 1 To FlowTh3DCom.NBtempS
                    jj = ii - 1
                    FlowTh3DCom.KsurfTrest(ii, 1) = Val(DataBuf(1, jj))
                    FlowTh3DCom.KsurfTrest(ii, 2) = Val(DataBuf(2, jj))
                    FlowTh3DCom.TempFixS(ii) = Val(DataBuf(3, jj))
                Next ii
                Call TSDatDisp()
            Case 6
                'FluxDatStore
                For ii = 1 To FlowTh3DCom.Nflux
                    jj = ii - 1
                    For jja = 1 To 2
                        FlowTh3DCom.KsurfFlux(ii, jja) = Val(DataBuf(jja, jj))
                    Next jja
                    FlowTh3DCom.Pnorm(ii) = Val(DataBuf(3, jj))
                Next ii
                Call FluxDatDisp()
            Case 7
                'AmbDatStore
                For ii = 1 To FlowTh3DCom.Namb
                    jj = ii - 1
                    For jja = 1 To 2
                        FlowTh3DCom.KsurfAmb(ii, jja) = Val(DataBuf(jja, jj))
                    Next jja
                    FlowTh3DCom.Alpha(ii) = Val(DataBuf(3, jj))
                    FlowTh3DCom.TempAmb(ii) = Val(DataBuf(4, jj))
                Next ii
                Call AmbDatDisp()
            Case 8
                'RDatStore
                For ii = 1 To FlowTh3DCom.Nrad
                    jj = ii - 1
                    For jja = 1 To 2
                        FlowTh3DCom.KsurfRad(ii, jja) = Val(DataBuf(jja, jj))
                    Next jja
                    FlowTh3DCom.RadRate(ii) = Val(DataBuf(3, jj))
                    FlowTh3DCom.TempRad(ii) = Val(DataBuf(4, jj))
                Next ii
                Call RDatDisp()
            Case 9
                'QDatStore
                For ii = 1 To FlowTh3DCom.Nqint
                    jj = ii - 1
                    FlowTh3DCom.Kelemq(ii) = Val(DataBuf(1, jj))
                    FlowTh3DCom.Qint(ii) = Val(DataBuf(2, jj))
                Next ii
                Call QDatDisp()
            Case 11
                'VinitStore
                For ii = 1 To FlowTh3DCom.Npoint
                    For jja = 1 To FlowTh3DCom.Ndim
                        ' DataBuf column jja is the grid column of component jja, since column 0
                        ' is the node number.
                        FlowTh3DCom.Vinit(ii, jja) = Val(DataBuf(jja, ii - 1))
                    Next jja
                Next ii
                Call VinitDisp()
            Case 12
                'TinitStore
                For ii = 1 To FlowTh3DCom.Npoint
                    FlowTh3DCom.TempInit(ii) = Val(DataBuf(1, ii - 1))
                Next ii
                Call TinitDisp()
        End Select
        '最初の選択状態へ
        DataGrid1.CurrentCell = DataGrid1(Jnum, Inum)

    End Sub

    ''' <summary>
    ''' Reads a comma- and line-delimited file with the VB Input statement to recover the analysis
    ''' settings. mstatb comes from the field after the analysis-type label (0 when that label is
    ''' absent) and ntimeb from the transient block. kthermb is 0 only when the flow-type field
    ''' reads 等温流 and 1 for any other text. Fields are read strictly in sequence, so the file must
    ''' list them in exactly this order.
    ''' </summary>
    Private Sub CfileSpec(ByVal fxx As String, ByRef kthermb As Integer, ByRef mstatb As Integer, ByRef ntimeb As Integer)

        Dim lnchar As String
        Dim lnstr1 As String
        Dim lnstr2 As String
        Dim lnstr3 As String
        Dim lnnum1 As Integer
        Dim lnreal1 As Single
        'read file specification
        lnstr1 = ""
        lnstr2 = ""
        lnstr3 = ""
        lnchar = ""
        ' FreeFile returns the next unused VB file number for FileOpen, Input and FileClose.
        Dim FreeF As Integer = FreeFile()
        FileOpen(FreeF, fxx, OpenMode.Input)
        Input(FreeF, lnstr1)
        Input(FreeF, lnstr2)
        Input(FreeF, lnstr3)
        Input(FreeF, lnchar)
        Input(FreeF, lnstr2)
        ' The fifth field is compared with the analysis-type label; a file without it is taken as
        ' steady, and its next field is read as the flow type.
        If lnstr2 = "解析種類（0:定常、1:非定常）" Then
            Input(FreeF, mstatb)
            ' Steady case: an increment-steps label and its count may follow and are skipped, and
            ' the field read after this block is then taken as the flow type.
            If mstatb = 0 Then
                Input(FreeF, lnstr3)
                If lnstr3 = "増分のステップ数" Then
                    Input(FreeF, lnnum1)
                    Input(FreeF, lnstr2)
                End If
            Else
                ' Transient case: the fifth field read here is stored as ntimeb, then two label
                ' and real-value pairs and one more field are skipped.
                Input(FreeF, lnstr1)
                Input(FreeF, lnnum1)
                Input(FreeF, lnstr1)
                Input(FreeF, lnstr1)
                Input(FreeF, ntimeb)
                Input(FreeF, lnstr3)
                Input(FreeF, lnreal1)
                Input(FreeF, lnstr3)
                Input(FreeF, lnreal1)
                Input(FreeF, lnstr2)
            End If
            Input(FreeF, lnstr3)
        Else
            mstatb = 0
            Input(FreeF, lnstr3)
        End If
        ' Any flow-type text other than exactly 等温流, an empty field included, gives kthermb = 1.
        If lnstr3 = "等温流" Then
            kthermb = 0
        Else
            kthermb = 1
        End If
        FileClose(FreeF)

    End Sub

    ''' <summary>
    ''' Line-based reader of the same settings: after three skipped lines, field 1 of the fourth
    ''' comma-separated line gives mstatb, and when mstatb is above 0, field 3 of the next line
    ''' gives ntimeb. It then reads lines until one is exactly 等温流 (kthermb = 0) or 非等温流 (kthermb =
    ''' 1).
    ''' </summary>
    Private Sub CfileSpecU(ByVal fxx As String, ByRef kthermb As Integer, ByRef mstatb As Integer, ByRef ntimeb As Integer)

        Dim lnchar As String
        Dim st As String
        Dim i As Integer
        Dim str() As String
        Dim reader = New StreamReader(fxx)
        For i = 1 To 3      ' Skip 3 lines.
            lnchar = reader.ReadLine()
        Next i

        lnchar = reader.ReadLine()
        str = lnchar.Split(","c)
        ' str(1) is the second comma field, converted implicitly from text to Integer, so a
        ' non-numeric field raises a conversion error.
        mstatb = str(1)
        If mstatb > 0 Then
            lnchar = reader.ReadLine()
            str = lnchar.Split(","c)
            ntimeb = CType(str(3), Integer)
        End If

        ' Lines are compared whole, so a flow-type line with extra fields or spaces does not match
        ' and the scan goes on to the next line.
        Do
            lnchar = reader.ReadLine()
            If lnchar = "等温流" Then
                kthermb = 0
                Exit Do
            ElseIf lnchar = "非等温流" Then
                kthermb = 1
                Exit Do
            End If
        Loop
        reader.Close()

    End Sub

    ''' <summary>
    ''' Builds the element table: element number, material number, then 20 node columns headed 節点順 1
    ''' to 20 from NNelem(i, 1..20). ButtonDisp(1) shows copy, paste and undo but not Button3.
    ''' </summary>
    Private Sub EDatDisp()

        Dim s As String
        Dim i, j, ismat As Integer
        Dim jcolmax As Integer
        Dim icolmax As Integer
        'DataGridのカラム作成
        Dim Dt As New DataTable
        '代表選択画面へ
        Label1.Text = "要素データの入力"
        Label2.Text = ""
        Label3.Text = ""
        Call ButtonDisp(1)

        Dt.MinimumCapacity = FlowTh3DCom.Nelem
        'Columnの作成、型は文字列型
        Dt.Columns.Add("要素番号", GetType(System.String))
        Dt.Columns.Add("材料番号", GetType(System.String))
        jcolmax = 20
        For j = 1 To jcolmax
            s = "節点順" & Str(j)
            Dt.Columns.Add(s, GetType(System.String))
        Next j
        'TableにRecordを追加する。
        For i = 1 To FlowTh3DCom.Nelem
            Dim dw As DataRow
            dw = Dt.NewRow()
            icolmax = jcolmax + 1
            ' j covers all 22 columns: 0 is the row number, 1 the material, and j from 2 to 21
            ' shows node slot j - 1.
            For j = 0 To icolmax
                Select Case j
                    Case 0
                        s = Str(i)
                    Case 1
                        ismat = FlowTh3DCom.NumMat(i)
                        ' A material of 0 is shown as 1, so once EDatStore runs the array holds 1
                        ' for that element too; e.g. NumMat(4) = 0 appears as " 1".
                        If ismat = 0 Then ismat = 1
                        s = Str(ismat)
                    Case Else
                        s = Str(FlowTh3DCom.NNelem(i, j - 1))
                End Select
                dw(j) = s
            Next j
            'TableにRecordを追加する。
            Dt.Rows.Add(dw)
        Next i
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads the material and the 20 node slots of each row back; this stage deletes no rows and
    ''' leaves Nelem unchanged.
    ''' </summary>
    Private Sub EDatStore()

        Dim ii, jj, jja As Integer
        Dim jcolmax As Integer
        jcolmax = 20
        For ii = 1 To FlowTh3DCom.Nelem
            jj = ii - 1
            FlowTh3DCom.NumMat(ii) = Val(Dtx.Rows(jj).Item(1))
            For jja = 1 To jcolmax
                FlowTh3DCom.NNelem(ii, jja) = Val(Dtx.Rows(jj).Item(jja + 1))
            Next jja
        Next ii

    End Sub

    ''' <summary>
    ''' Builds the heat-flux table: row number, element and face from KsurfFlux, and the flux Pnorm
    ''' in column 3.
    ''' </summary>
    Private Sub FluxDatDisp()

        Dim s As String
        Dim i, j As Integer
        'DataGridのカラム作成
        Dim Dt As New DataTable
        '代表選択画面へ
        Label1.Text = "熱流束境界の入力"
        Label2.Text = "熱流束は、単位面積当たりの垂直方向（流出が正）の値を入力してください。"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        Call ButtonDisp(2)

        Dt.MinimumCapacity = FlowTh3DCom.Nflux
        'Columnの作成、型は文字列型
        Dt.Columns.Add("番号", GetType(System.String))
        Dt.Columns.Add("要素番号", GetType(System.String))
        Dt.Columns.Add("面番号", GetType(System.String))
        Dt.Columns.Add("熱流束", GetType(System.String))
        'TableにRecordを追加する。
        For i = 1 To FlowTh3DCom.Nflux
            Dim dw As DataRow
            dw = Dt.NewRow()
            For j = 0 To 2
                If j = 0 Then
                    s = Str(i)
                Else
                    s = Str(FlowTh3DCom.KsurfFlux(i, j))
                End If
                dw(j) = s
            Next j
            dw(3) = Str(FlowTh3DCom.Pnorm(i))
            'TableにRecordを追加する。
            Dt.Rows.Add(dw)
        Next i
        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads element, face and flux back and, when any element number is negative, rebuilds
    ''' KsurfFlux and Pnorm with only the other rows, in order, setting Nflux and Nfluxb to the kept
    ''' count. If every row is deleted the count becomes 0 and the arrays get upper bound 0.
    ''' </summary>
    Private Sub FluxDatStore()

        Dim ii, jj As Integer
        Dim iliv As Integer
        iliv = 0
        For ii = 1 To FlowTh3DCom.Nflux
            jj = ii - 1
            For kk As Integer = 1 To 2
                FlowTh3DCom.KsurfFlux(ii, kk) = Val(Dtx.Rows(jj).Item(kk))
            Next kk
            If FlowTh3DCom.KsurfFlux(ii, 1) >= 0 Then iliv = iliv + 1
            FlowTh3DCom.Pnorm(ii) = Val(Dtx.Rows(jj).Item(3))
        Next ii
        ' Example: Nflux = 2 with elements -1 and 4 gives iliv = 1, so the second row moves to
        ' index 1 and Nflux becomes 1.
        If iliv < FlowTh3DCom.Nflux Then
            'データ再設定
            Dim IXData(FlowTh3DCom.Nflux, 2) As Integer
            Dim ADat(FlowTh3DCom.Nflux) As Single
            For ii = 1 To FlowTh3DCom.Nflux
                For kk As Integer = 1 To 2
                    IXData(ii, kk) = FlowTh3DCom.KsurfFlux(ii, kk)
                Next kk
                ADat(ii) = FlowTh3DCom.Pnorm(ii)
            Next ii
            'データ再設定
            ReDim FlowTh3DCom.KsurfFlux(iliv, 2)
            ReDim FlowTh3DCom.Pnorm(iliv)
            iliv = 0
            For ii = 1 To FlowTh3DCom.Nflux
                If IXData(ii, 1) >= 0 Then
                    iliv = iliv + 1
                    For kk As Integer = 1 To 2
                        FlowTh3DCom.KsurfFlux(iliv, kk) = IXData(ii, kk)
                    Next kk
                    FlowTh3DCom.Pnorm(iliv) = ADat(ii)
                End If
            Next ii
            FlowTh3DCom.Nflux = iliv
            FlowTh3DCom.Nfluxb = iliv
        End If

    End Sub

    ''' <summary>
    ''' Pastes clipboard text into the current stage's arrays starting at the grid's current cell.
    ''' It stores the grid first (which may delete rows), snapshots the table into DataBuf for
    ''' CancelTreat, writes each clipboard cell to the array slot of its target column, and rebuilds
    ''' the grid. Lines go down the rows and cells across the columns; anything below the last row,
    ''' on column 0 or right of the last data column is ignored.
    ''' </summary>
    Private Sub PasteTreat()

        Dim i, ii, jrow, imax, nline, j, jcol, jmax, icol, irowc, ida As Integer
        Dim strLine() As String
        Dim strCell() As String
        ' Lines are split on CR after every LF is removed, so CRLF line ends work; cells split on
        ' tab or comma, e.g. "1.5<tab>2,3" gives three cells.
        Dim sepLine() As Char = {ControlChars.Cr}
        Dim sepCell() As Char = {ControlChars.Tab, ","c}
        'クリップボードのデータ形式チェック
        If Not Clipboard.GetDataObject().GetDataPresent(DataFormats.Text) Then
            MsgBox("クリップボードのデータ形式が違います！", , "データエラー")
            Exit Sub
        End If
        strLine = Clipboard.GetText().Replace(vbLf, "").Split(sepLine)
        nline = strLine.Length
        ' A trailing line break leaves an empty last piece that is not counted; e.g.
        ' "a<CR><LF>b<CR><LF>" gives three pieces and nline = 2.
        If strLine(nline - 1) = "" Then nline = nline - 1
        ' A paste starting on column 0, the row-number column, skips its first cell, since column
        ' 0 is never written.
        icol = DataGrid1.CurrentCell.ColumnIndex
        ' In a grid sorted by a column header the current row is mapped to its record; the paste
        ' runs on in record order, as the rebuilt grid shows it.
        irowc = Dtx.Rows.IndexOf(DataGrid1.CurrentRow.DataBoundItem.Row)
        ' Inum and Jnum keep the cursor so the rebuilt grid and CancelTreat return to it.
        Inum = irowc
        Jnum = icol
        ' Marks the stage DataBuf below belongs to, offset by one so 0 keeps meaning no snapshot.
        KStageP = FlowTh3DCom.KStage + 1
        'データストア
        Select Case FlowTh3DCom.KStage
            ' Each case stores the grid first so edits typed before the paste are kept, and sets
            ' imax to the last zero-based row and jmax to the last data column of that table.
            Case 0
                Call EDatStore()
                imax = FlowTh3DCom.Nelem - 1
                jmax = 21
            Case 1
                Call PDatStore()
                imax = FlowTh3DCom.Npoint - 1
                jmax = 3
            Case 2
                Call BDatStore()
                imax = FlowTh3DCom.NboundP - 1
                ' Fixed nodes: jmax = 2 * Ndim + 1, e.g. 9 for Ndim = 4, the value column of the
                ' last unknown.
                jmax = 2 * FlowTh3DCom.Ndim + 1
            Case 3
                Call BSDatStore()
                imax = FlowTh3DCom.NboundS - 1
                ' Fixed surfaces: the face column shifts the pairs, so jmax = 2 * Ndim + 2, e.g.
                ' 10 for Ndim = 4.
                jmax = 2 * FlowTh3DCom.Ndim + 2
            Case 4
                Call TDatStore()
                imax = FlowTh3DCom.NBtempP - 1
                jmax = 2
            Case 5
                Call TSDatStore()
                imax = FlowTh3DCom.NBtempS - 1
                jmax = 3
            Case 6
                Call FluxDatStore()
                imax = FlowTh3DCom.Nflux - 1
                jmax = 3
            Case 7
                Call AmbDatStore()
                imax = FlowTh3DCom.Namb - 1
                jmax = 4
            Case 8
                Call RDatStore()
                imax = FlowTh3DCom.Nrad - 1
                jmax = 4
            Case 9
                Call QDatStore()
                imax = FlowTh3DCom.Nqint - 1
                jmax = 2
            ' Initial values use 4 columns for velocity and pressure and 1 for temperature; these
            ' stores do not change Npoint, so setting imax before them gives the same bound.
            Case 11
                imax = FlowTh3DCom.Npoint - 1
                jmax = 4
                Call VinitStore()
            Case 12
                imax = FlowTh3DCom.Npoint - 1
                jmax = 1
                Call TinitStore()
        End Select
        ' Rows deleted by the store can leave the current row past the last one.
        If Inum > imax Then Inum = imax
        '取り消し用に現在のデータを保存
        ReDim DataBuf(jmax, imax)
        ' The snapshot is read from the grid's table, not from the arrays, so it holds what was on
        ' screen before the paste, in record order even when the grid is sorted.
        For i = 0 To imax
            ' DataBuf(j, i) holds grid column j of row i, the indexing CancelTreat reads back.
            For j = 1 To jmax
                DataBuf(j, i) = CStr(Dtx.Rows(i).Item(j))
            Next j
        Next i
        '貼り付け
        Select Case FlowTh3DCom.KStage
            ' Element table: column 1 goes to NumMat and columns 2 to 21 to node slot jcol - 1.
            Case 0
                ' Clipboard line i lands on row irowc + i; e.g. three lines pasted at row 5 fill
                ' rows 5, 6 and 7, and the loop stops at the first row past imax.
                For i = 0 To nline - 1
                    jrow = irowc + i
                    If jrow > imax Then Exit For
                    ii = jrow + 1
                    ' Each line is split on its own, so lines of different lengths fill different
                    ' numbers of columns.
                    strCell = strLine(i).Split(sepCell)
                    For j = 0 To strCell.Length - 1
                        ' Cell j lands on column icol + j; e.g. three cells pasted at column 20
                        ' write columns 20 and 21, and the third, column 22, is past jmax and
                        ' dropped.
                        jcol = icol + j
                        If jcol = 1 Then
                            FlowTh3DCom.NumMat(ii) = Val(strCell(j))
                        ElseIf jcol <= jmax And jcol > 0 Then
                            FlowTh3DCom.NNelem(ii, jcol - 1) = Val(strCell(j))
                        End If
                    Next j
                Next i
                Call EDatDisp()
            Case 1
                For i = 0 To nline - 1
                    jrow = irowc + i
                    If jrow > imax Then Exit For
                    ii = jrow + 1
                    strCell = strLine(i).Split(sepCell)
                    For j = 0 To strCell.Length - 1
                        jcol = icol + j
                        ' Node table: columns 1 to 3 are X, Y and Z; e.g. a line of four cells
                        ' pasted at column 1 sets all three coordinates and drops the fourth.
                        If jcol <= jmax And jcol > 0 Then
                            Select Case jcol
                                Case 1
                                    FlowTh3DCom.Xdata(ii) = Val(strCell(j))
                                Case 2
                                    FlowTh3DCom.Ydata(ii) = Val(strCell(j))
                                Case 3
                                    FlowTh3DCom.Zdata(ii) = Val(strCell(j))
                            End Select
                        End If
                    Next j
                Next i
                Call PDatDisp()
            Case 2
                For i = 0 To nline - 1
                    jrow = irowc + i
                    If jrow > imax Then Exit For
                    ii = jrow + 1
                    strCell = strLine(i).Split(sepCell)
                    For j = 0 To strCell.Length - 1
                        jcol = icol + j
                        If jcol <= jmax And jcol > 0 Then
                            ' Column 1 is the node number; any other column is turned into an
                            ' unknown number and a kind in the next step.
                            If jcol = 1 Then
                                FlowTh3DCom.NrestP(ii) = Val(strCell(j))
                            Else
                                ' ida keeps the grid column while jcol becomes the unknown Int(ida
                                ' / 2): column 5 gives unknown 2 and, being odd, the value VfixP;
                                ' column 4 gives unknown 2 and, being even, the flag JfixP. The
                                ' next cell recomputes jcol from icol + j, so this reuse does not
                                ' carry over.
                                ida = jcol
                                jcol = Int(ida / 2)
                                If ida Mod 2 = 0 Then
                                    FlowTh3DCom.JfixP(ii, jcol) = Val(strCell(j))
                                Else
                                    FlowTh3DCom.VfixP(ii, jcol) = Val(strCell(j))
                                End If
                            End If
                        End If
                    Next j
                Next i
                Call BDatDisp()
            Case 3
                For i = 0 To nline - 1
                    jrow = irowc + i
                    If jrow > imax Then Exit For
                    ii = jrow + 1
                    strCell = strLine(i).Split(sepCell)
                    For j = 0 To strCell.Length - 1
                        jcol = icol + j
                        If jcol <= jmax And jcol > 0 Then
                            Select Case jcol
                                Case 1
                                    FlowTh3DCom.KsurfRest(ii, 1) = Val(strCell(j))
                                Case 2
                                    FlowTh3DCom.KsurfRest(ii, 2) = Val(strCell(j))
                                Case Else
                                    ' Surfaces shift the pairs right by one, so ida = jcol - 1
                                    ' first: column 6 gives ida 5, unknown 2, odd, so VfixS(ii,
                                    ' 2); column 3 gives ida 2, unknown 1, even, so the flag
                                    ' JfixS(ii, 1).
                                    ida = jcol - 1
                                    jcol = Int(ida / 2)
                                    If ida Mod 2 = 0 Then
                                        FlowTh3DCom.JfixS(ii, jcol) = Val(strCell(j))
                                    Else
                                        FlowTh3DCom.VfixS(ii, jcol) = Val(strCell(j))
                                    End If
                            End Select
                        End If
                    Next j
                Next i
                Call BSDatDisp()
            Case 4
                For i = 0 To nline - 1
                    jrow = irowc + i
                    If jrow > imax Then Exit For
                    ii = jrow + 1
                    strCell = strLine(i).Split(sepCell)
                    For j = 0 To strCell.Length - 1
                        jcol = icol + j
                        ' This Select matches only columns 1 and 2, so any other column falls
                        ' through unwritten without a separate jmax test; stages 5 and 6 work the
                        ' same way with columns 1 to 3.
                        Select Case jcol
                            Case 1
                                FlowTh3DCom.NTrestP(ii) = Val(strCell(j))
                            Case 2
                                FlowTh3DCom.TempFixP(ii) = Val(strCell(j))
                        End Select
                    Next j
                Next i
                Call TDatDisp()
            Case 5
                For i = 0 To nline - 1
                    jrow = irowc + i
                    If jrow > imax Then Exit For
                    ii = jrow + 1
                    strCell = strLine(i).Split(sepCell)
                    For j = 0 To strCell.Length - 1
                        jcol = icol + j
                        Select Case jcol
                            Case 1
                                FlowTh3DCom.KsurfTrest(ii, 1) = Val(strCell(j))
                            Case 2
                                FlowTh3DCom.KsurfTrest(ii, 2) = Val(strCell(j))
                            Case 3
                                FlowTh3DCom.TempFixS(ii) = Val(strCell(j))
                        End Select
                    Next j
                Next i
                Call TSDatDisp()
            Case 6
                For i = 0 To nline - 1
                    jrow = irowc + i
                    If jrow > imax Then Exit For
                    ii = jrow + 1
                    strCell = strLine(i).Split(sepCell)
                    For j = 0 To strCell.Length - 1
                        jcol = icol + j
                        Select Case jcol
                            Case 1
                                FlowTh3DCom.KsurfFlux(ii, 1) = Val(strCell(j))
                            Case 2
                                FlowTh3DCom.KsurfFlux(ii, 2) = Val(strCell(j))
                            Case 3
                                FlowTh3DCom.Pnorm(ii) = Val(strCell(j))
                        End Select
                    Next j
                Next i
                Call FluxDatDisp()
            Case 7
                For i = 0 To nline - 1
                    jrow = irowc + i
                    If jrow > imax Then Exit For
                    ii = jrow + 1
                    strCell = strLine(i).Split(sepCell)
                    For j = 0 To strCell.Length - 1
                        jcol = icol + j
                        If jcol <= jmax And jcol > 0 Then
                            Select Case jcol
                                Case 1
                                    FlowTh3DCom.KsurfAmb(ii, 1) = Val(strCell(j))
                                Case 2
                                    FlowTh3DCom.KsurfAmb(ii, 2) = Val(strCell(j))
                                Case 3
                                    FlowTh3DCom.Alpha(ii) = Val(strCell(j))
                                Case 4
                                    FlowTh3DCom.TempAmb(ii) = Val(strCell(j))
                            End Select
                        End If
                    Next j
                Next i
                Call AmbDatDisp()
            Case 8
                For i = 0 To nline - 1
                    jrow = irowc + i
                    If jrow > imax Then Exit For
                    ii = jrow + 1
                    strCell = strLine(i).Split(sepCell)
                    For j = 0 To strCell.Length - 1
                        jcol = icol + j
                        If jcol <= jmax And jcol > 0 Then
                            Select Case jcol
                                Case 1
                                    FlowTh3DCom.KsurfRad(ii, 1) = Val(strCell(j))
                                Case 2
                                    FlowTh3DCom.KsurfRad(ii, 2) = Val(strCell(j))
                                Case 3
                                    FlowTh3DCom.RadRate(ii) = Val(strCell(j))
                                Case 4
                                    FlowTh3DCom.TempRad(ii) = Val(strCell(j))
                            End Select
                        End If
                    Next j
                Next i
                Call RDatDisp()
            Case 9
                For i = 0 To nline - 1
                    jrow = irowc + i
                    If jrow > imax Then Exit For
                    ii = jrow + 1
                    strCell = strLine(i).Split(sepCell)
                    For j = 0 To strCell.Length - 1
                        jcol = icol + j
                        If jcol <= jmax And jcol > 0 Then
                            If jcol = 1 Then
                                FlowTh3DCom.Kelemq(ii) = Val(strCell(j))
                            Else
                                FlowTh3DCom.Qint(ii) = Val(strCell(j))
                            End If
                        End If
                    Next j
                Next i
                Call QDatDisp()
            Case 11
                For i = 0 To nline - 1
                    jrow = irowc + i
                    If jrow > imax Then Exit For
                    ii = jrow + 1
                    strCell = strLine(i).Split(sepCell)
                    For j = 0 To strCell.Length - 1
                        jcol = icol + j
                        If jcol <= jmax And jcol > 0 Then
                            ' Grid column and Vinit component share one number, so a paste at
                            ' column 2 starts at the second component.
                            FlowTh3DCom.Vinit(ii, jcol) = Val(strCell(j))
                        End If
                    Next j
                Next i
                ' VinitDisp writes the fixed node and surface values into Vinit again, so a value
                ' pasted onto a fixed component is replaced by its fixed value.
                Call VinitDisp()
            Case 12
                For i = 0 To nline - 1
                    jrow = irowc + i
                    If jrow > imax Then Exit For
                    ii = jrow + 1
                    strCell = strLine(i).Split(sepCell)
                    For j = 0 To strCell.Length - 1
                        jcol = icol + j
                        ' Only column 1 holds data in the temperature table; cells on the
                        ' node-number column or to the right of column 1 are skipped.
                        If jcol = 1 Then
                            FlowTh3DCom.TempInit(ii) = Val(strCell(j))
                        End If
                    Next j
                Next i
                ' TinitDisp writes the fixed temperatures again before showing the table, so a
                ' value pasted onto a temperature-fixed node is replaced by its fixed temperature.
                Call TinitDisp()
        End Select
        '最初の選択状態へ
        DataGrid1.CurrentCell = DataGrid1(Jnum, Inum)

    End Sub

    ''' <summary>
    ''' Builds the node table of X, Y and Z coordinates for nodes 1 to Npoint; Button3 here scales
    ''' every coordinate, so its caption is set to that operation.
    ''' </summary>
    Private Sub PDatDisp()

        Dim i As Integer
        'DataGridのカラム作成
        Dim Dt As New DataTable
        '代表選択画面へ
        Label1.Text = "節点データの入力"
        Label2.Text = ""
        Label3.Text = ""
        Call ButtonDisp(2)
        Button3.Text = "一括定数掛算"
        Dt.MinimumCapacity = FlowTh3DCom.Npoint
        'Columnの作成、型は文字列型
        Dt.Columns.Add("節点番号", GetType(System.String))
        Dt.Columns.Add("Ｘ座標", GetType(System.String))
        Dt.Columns.Add("Ｙ座標", GetType(System.String))
        Dt.Columns.Add("Ｚ座標", GetType(System.String))
        'TableにRecordを追加する。
        For i = 1 To FlowTh3DCom.Npoint
            Dim dw As DataRow
            dw = Dt.NewRow()
            dw(0) = Str(i)
            dw(1) = Str(FlowTh3DCom.Xdata(i))
            dw(2) = Str(FlowTh3DCom.Ydata(i))
            dw(3) = Str(FlowTh3DCom.Zdata(i))
            'TableにRecordを追加する。
            Dt.Rows.Add(dw)
        Next i
        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads X, Y and Z back from columns 1 to 3 of each row; the node count never changes here, so
    ''' no row is deleted.
    ''' </summary>
    Private Sub PDatStore()

        Dim ii, jja As Integer
        Dim st As String
        For ii = 1 To FlowTh3DCom.Npoint
            For jja = 1 To 3
                st = CStr(Dtx.Rows(ii - 1).Item(jja))
                Select Case jja
                    Case 1
                        FlowTh3DCom.Xdata(ii) = Val(st)
                    Case 2
                        FlowTh3DCom.Ydata(ii) = Val(st)
                    Case 3
                        FlowTh3DCom.Zdata(ii) = Val(st)
                End Select
            Next jja
        Next ii

    End Sub

    ''' <summary>
    ''' Builds the internal heat generation table: row number, element number Kelemq and rate Qint.
    ''' </summary>
    Private Sub QDatDisp()

        Dim s As String
        Dim i, j As Integer
        'DataGridのカラム作成
        Dim Dt As New DataTable
        '代表選択画面へ
        Label1.Text = "内部発熱データの入力"
        Label2.Text = "発熱率は、単位体積当たりの値を入力してください。"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        Call ButtonDisp(2)

        Dt.MinimumCapacity = FlowTh3DCom.Nqint
        'Columnの作成、型は文字列型
        Dt.Columns.Add("番号", GetType(System.String))
        Dt.Columns.Add("要素番号", GetType(System.String))
        Dt.Columns.Add("発熱率", GetType(System.String))
        'TableにRecordを追加する。
        For i = 1 To FlowTh3DCom.Nqint
            Dim dw As DataRow
            dw = Dt.NewRow()
            dw(0) = Str(i)
            dw(1) = Str(FlowTh3DCom.Kelemq(i))
            dw(2) = Str(FlowTh3DCom.Qint(i))
            'TableにRecordを追加する。
            Dt.Rows.Add(dw)
        Next i
        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads element numbers and rates back; rows with a negative element number are removed, the
    ''' rest move up in order, and Nqint and Nqintb are set to the number kept.
    ''' </summary>
    Private Sub QDatStore()

        Dim ii, jj As Integer
        Dim iliv As Integer
        iliv = 0
        For ii = 1 To FlowTh3DCom.Nqint
            jj = ii - 1
            FlowTh3DCom.Kelemq(ii) = Val(Dtx.Rows(jj).Item(1))
            If FlowTh3DCom.Kelemq(ii) >= 0 Then iliv = iliv + 1
            FlowTh3DCom.Qint(ii) = Val(Dtx.Rows(jj).Item(2))
        Next ii
        ' Example: elements 3, 8, -1 give iliv = 2, so ReDim leaves Kelemq and Qint with upper
        ' bound 2 holding the first two rows unchanged.
        If iliv < FlowTh3DCom.Nqint Then
            'データ再設定
            Dim IXData(FlowTh3DCom.Nqint) As Integer
            Dim KFxData(FlowTh3DCom.Nqint) As Single
            For ii = 1 To FlowTh3DCom.Nqint
                IXData(ii) = FlowTh3DCom.Kelemq(ii)
                KFxData(ii) = FlowTh3DCom.Qint(ii)
            Next ii
            'データ再設定
            ReDim FlowTh3DCom.Kelemq(iliv)
            ReDim FlowTh3DCom.Qint(iliv)
            iliv = 0
            For ii = 1 To FlowTh3DCom.Nqint
                If IXData(ii) >= 0 Then
                    iliv = iliv + 1
                    FlowTh3DCom.Kelemq(iliv) = IXData(ii)
                    FlowTh3DCom.Qint(iliv) = KFxData(ii)
                End If
            Next ii
            FlowTh3DCom.Nqint = iliv
            FlowTh3DCom.Nqintb = FlowTh3DCom.Nqint
        End If

    End Sub

    ''' <summary>
    ''' Builds the radiation table: row number, element and face from KsurfRad, coefficient RadRate
    ''' and outside temperature TempRad. Per Label2, the one coefficient per row is the product of
    ''' the Stefan–Boltzmann constant, emissivity and view factor.
    ''' </summary>
    Private Sub RDatDisp()

        Dim s As String
        Dim i, j As Integer
        'DataGridのカラム作成
        Dim Dt As New DataTable
        '代表選択画面へ
        Label1.Text = "熱放射境界の入力"
        Label2.Text = "熱放射係数＝ｽﾃﾌｧﾝﾎﾞﾙﾂﾏﾝ定数×放射率×形状係数"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        Call ButtonDisp(2)

        Dt.MinimumCapacity = FlowTh3DCom.Nrad
        'Columnの作成、型は文字列型
        Dt.Columns.Add("番号", GetType(System.String))
        Dt.Columns.Add("要素番号", GetType(System.String))
        Dt.Columns.Add("面番号", GetType(System.String))
        Dt.Columns.Add("放射係数", GetType(System.String))
        Dt.Columns.Add("外の温度", GetType(System.String))
        'TableにRecordを追加する。
        For i = 1 To FlowTh3DCom.Nrad
            Dim dw As DataRow
            dw = Dt.NewRow()
            For j = 0 To 2
                If j = 0 Then
                    s = Str(i)
                Else
                    s = Str(FlowTh3DCom.KsurfRad(i, j))
                End If
                dw(j) = s
            Next j
            dw(3) = Str(FlowTh3DCom.RadRate(i))
            dw(4) = Str(FlowTh3DCom.TempRad(i))
            'TableにRecordを追加する。
            Dt.Rows.Add(dw)
        Next i
        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Same read-back and compaction as AmbDatStore, applied to KsurfRad, RadRate and TempRad, with
    ''' Nrad and Nradb set to the kept count.
    ''' </summary>
    Private Sub RDatStore()

        Dim ii, jj As Integer
        Dim iliv As Integer
        iliv = 0
        For ii = 1 To FlowTh3DCom.Nrad
            jj = ii - 1
            For kk As Integer = 1 To 2
                FlowTh3DCom.KsurfRad(ii, kk) = Val(Dtx.Rows(jj).Item(kk))
            Next kk
            If FlowTh3DCom.KsurfRad(ii, 1) >= 0 Then iliv = iliv + 1
            FlowTh3DCom.RadRate(ii) = Val(Dtx.Rows(jj).Item(3))
            FlowTh3DCom.TempRad(ii) = Val(Dtx.Rows(jj).Item(4))
        Next ii
        If iliv < FlowTh3DCom.Nrad Then
            'データ再設定
            Dim IXData(FlowTh3DCom.Nrad, 2) As Integer
            Dim ADat(FlowTh3DCom.Nrad) As Single
            Dim BDat(FlowTh3DCom.Nrad) As Single
            For ii = 1 To FlowTh3DCom.Nrad
                For kk As Integer = 1 To 2
                    IXData(ii, kk) = FlowTh3DCom.KsurfRad(ii, kk)
                Next kk
                ADat(ii) = FlowTh3DCom.RadRate(ii)
                BDat(ii) = FlowTh3DCom.TempRad(ii)
            Next ii
            'データ再設定
            ReDim FlowTh3DCom.KsurfRad(iliv, 2)
            ReDim FlowTh3DCom.RadRate(iliv)
            ReDim FlowTh3DCom.TempRad(iliv)

            iliv = 0
            For ii = 1 To FlowTh3DCom.Nrad
                If IXData(ii, 1) >= 0 Then
                    iliv = iliv + 1
                    For kk As Integer = 1 To 2
                        FlowTh3DCom.KsurfRad(iliv, kk) = IXData(ii, kk)
                    Next kk
                    FlowTh3DCom.RadRate(iliv) = ADat(ii)
                    FlowTh3DCom.TempRad(iliv) = BDat(ii)
                End If
            Next ii

            FlowTh3DCom.Nrad = iliv
            FlowTh3DCom.Nradb = FlowTh3DCom.Nrad
        End If

    End Sub

    ''' <summary>
    ''' Stage-skip test for the stage loops: kb is the count or option flag of the current stage.
    ''' With 0 there is nothing to enter, so KStage moves on; any other value, negative included,
    ''' sets icc to 1 and stops the loop at this stage.
    ''' </summary>
    Private Sub StageCheck(ByRef icc As Integer, ByVal kb As Integer)

        If kb = 0 Then
            FlowTh3DCom.KStage = FlowTh3DCom.KStage + 1
        Else
            icc = 1
        End If

    End Sub

    ''' <summary>
    ''' Builds the table of temperature-fixed nodes: row number, node number NTrestP and fixed
    ''' temperature TempFixP.
    ''' </summary>
    Private Sub TDatDisp()

        Dim i As Integer
        'DataGridのカラム作成
        Dim Dt As New DataTable
        '代表選択画面へ
        Label1.Text = "温度固定の節点の入力"
        Label2.Text = ""
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        Call ButtonDisp(2)

        Dt.MinimumCapacity = FlowTh3DCom.NBtempP
        'Columnの作成、型は文字列型
        Dt.Columns.Add("固定番号", GetType(System.String))
        Dt.Columns.Add("節点番号", GetType(System.String))
        Dt.Columns.Add("温度", GetType(System.String))
        'TableにRecordを追加する。
        For i = 1 To FlowTh3DCom.NBtempP
            Dim dw As DataRow
            dw = Dt.NewRow()
            dw(0) = Str(i)
            dw(1) = Str(FlowTh3DCom.NTrestP(i))
            dw(2) = Str(FlowTh3DCom.TempFixP(i))
            'TableにRecordを追加する。
            Dt.Rows.Add(dw)
        Next i
        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads node numbers and temperatures back; a negative node number deletes its row, the kept
    ''' rows move up in order, and NBtempP and NBtempPb are set to their count.
    ''' </summary>
    Private Sub TDatStore()

        Dim ii As Integer
        Dim iliv As Integer
        iliv = 0
        For ii = 1 To FlowTh3DCom.NBtempP
            FlowTh3DCom.NTrestP(ii) = Val(Dtx.Rows(ii - 1).Item(1))
            If FlowTh3DCom.NTrestP(ii) >= 0 Then iliv = iliv + 1
            FlowTh3DCom.TempFixP(ii) = Val(Dtx.Rows(ii - 1).Item(2))
        Next ii
        ' Example: NBtempP = 3 with nodes 10, 11, -1 keeps two rows, and NBtempP becomes 2.
        If iliv < FlowTh3DCom.NBtempP Then
            'データ再設定
            Dim IXData(FlowTh3DCom.NBtempP) As Integer
            Dim AData(FlowTh3DCom.NBtempP) As Single
            For ii = 1 To FlowTh3DCom.NBtempP
                IXData(ii) = FlowTh3DCom.NTrestP(ii)
                AData(ii) = FlowTh3DCom.TempFixP(ii)
            Next ii
            'データ再設定
            ReDim FlowTh3DCom.NTrestP(iliv)
            ReDim FlowTh3DCom.TempFixP(iliv)
            iliv = 0
            For ii = 1 To FlowTh3DCom.NBtempP
                If IXData(ii) >= 0 Then
                    iliv = iliv + 1
                    FlowTh3DCom.NTrestP(iliv) = IXData(ii)
                    FlowTh3DCom.TempFixP(iliv) = AData(ii)
                End If
            Next ii
            FlowTh3DCom.NBtempP = iliv
            FlowTh3DCom.NBtempPb = FlowTh3DCom.NBtempP
        End If

    End Sub

    ''' <summary>
    ''' Builds the initial-temperature table, one row per node, after writing the fixed temperatures
    ''' into TempInit: first each temperature-fixed node, then every node of each temperature-fixed
    ''' surface. A node that is both keeps the surface temperature, since surfaces are applied last.
    ''' </summary>
    Private Sub TinitDisp()

        Dim i, ii, jj, ncel, kk, nc As Integer
        ' Filled by SurfaceSet; entries 1 to 8 are read as node numbers.
        Dim juse(8) As Integer
        Dim Dt As New DataTable

        ncel = 8

        Label1.Text = "温度の初期値データの入力"
        Label2.Text = "温度固定の節点は固定温度を示します。"
        Label3.Text = ""
        Button3.Text = "材料別一括設定"
        Call ButtonDisp(2)
        Dt.MinimumCapacity = FlowTh3DCom.Npoint
        'Columnの作成、型は文字列型
        Dt.Columns.Add("節点番号", GetType(System.String))
        Dt.Columns.Add("初期温度", GetType(System.String))
        'TableにRecordを追加する。
        If FlowTh3DCom.NBtempP > 0 Then
            For i = 1 To FlowTh3DCom.NBtempP
                ii = FlowTh3DCom.NTrestP(i)
                FlowTh3DCom.TempInit(ii) = FlowTh3DCom.TempFixP(i)
            Next i
        End If
        If FlowTh3DCom.NBtempS > 0 Then
            For jj = 1 To FlowTh3DCom.NBtempS

                kk = FlowTh3DCom.KsurfTrest(jj, 1)
                nc = FlowTh3DCom.KsurfTrest(jj, 2)
                ' SurfaceSet takes element kk and face nc and fills juse; all eight entries then
                ' get TempFixS(jj).
                Call FlowTh3DCom.SurfaceSet(kk, nc, juse)
                For i = 1 To ncel
                    ii = juse(i)
                    FlowTh3DCom.TempInit(ii) = FlowTh3DCom.TempFixS(jj)
                Next i
            Next jj
        End If
        For ii = 1 To FlowTh3DCom.Npoint
            Dim dw As DataRow
            dw = Dt.NewRow()
            dw(0) = Str(ii)
            dw(1) = Str(FlowTh3DCom.TempInit(ii))
            'TableにRecordを追加する。
            Dt.Rows.Add(dw)
        Next ii
        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads column 1 of each node row back into TempInit; values on fixed nodes are stored too,
    ''' but TinitDisp overwrites them on the next rebuild.
    ''' </summary>
    Private Sub TinitStore()

        Dim ii As Integer
        For ii = 1 To FlowTh3DCom.Npoint
            FlowTh3DCom.TempInit(ii) = Val(Dtx.Rows(ii - 1).Item(1))
        Next ii

    End Sub

    ''' <summary>
    ''' Builds the table of temperature-fixed surfaces: row number, element and face from
    ''' KsurfTrest, and the temperature TempFixS.
    ''' </summary>
    Private Sub TSDatDisp()

        Dim i As Integer
        'DataGridのカラム作成
        Dim Dt As New DataTable
        '代表選択画面へ
        Label1.Text = "温度固定の面の入力"
        Label2.Text = ""
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Button3.Text = "一括コピー"
        Call ButtonDisp(2)

        Dt.MinimumCapacity = FlowTh3DCom.NBtempS
        'Columnの作成、型は文字列型
        Dt.Columns.Add("固定番号", GetType(System.String))
        Dt.Columns.Add("要素番号", GetType(System.String))
        Dt.Columns.Add("面番号", GetType(System.String))
        Dt.Columns.Add("温度", GetType(System.String))
        'TableにRecordを追加する。
        For i = 1 To FlowTh3DCom.NBtempS
            Dim dw As DataRow
            dw = Dt.NewRow()
            dw(0) = Str(i)
            dw(1) = Str(FlowTh3DCom.KsurfTrest(i, 1))
            dw(2) = Str(FlowTh3DCom.KsurfTrest(i, 2))
            dw(3) = Str(FlowTh3DCom.TempFixS(i))
            'TableにRecordを追加する。
            Dt.Rows.Add(dw)
        Next i
        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads element, face and temperature back; rows with a negative element number are dropped,
    ''' the rest compact in order, and NBtempS and NBtempSb are set to the kept count.
    ''' </summary>
    Private Sub TSDatStore()

        Dim ii, jj, kk As Integer
        Dim iliv As Integer
        iliv = 0
        For ii = 1 To FlowTh3DCom.NBtempS
            jj = ii - 1
            FlowTh3DCom.KsurfTrest(ii, 1) = Val(Dtx.Rows(jj).Item(1))
            If FlowTh3DCom.KsurfTrest(ii, 1) >= 0 Then iliv = iliv + 1
            FlowTh3DCom.KsurfTrest(ii, 2) = Val(Dtx.Rows(jj).Item(2))
            FlowTh3DCom.TempFixS(ii) = Val(Dtx.Rows(jj).Item(3))
        Next ii
        If iliv < FlowTh3DCom.NBtempS Then
            'データ再設定
            Dim KsurfDat(FlowTh3DCom.NBtempS, 2) As Integer
            Dim TempData(FlowTh3DCom.NBtempS) As Single
            For ii = 1 To FlowTh3DCom.NBtempS
                For kk = 1 To 2
                    KsurfDat(ii, kk) = FlowTh3DCom.KsurfTrest(ii, kk)
                Next kk
                TempData(ii) = FlowTh3DCom.TempFixS(ii)
            Next ii

            'データ再設定
            ReDim FlowTh3DCom.KsurfTrest(iliv, 2)
            ReDim FlowTh3DCom.TempFixS(iliv)
            iliv = 0
            For ii = 1 To FlowTh3DCom.NBtempS
                If KsurfDat(ii, 1) >= 0 Then
                    iliv = iliv + 1
                    For kk = 1 To 2
                        FlowTh3DCom.KsurfTrest(iliv, kk) = KsurfDat(ii, kk)
                    Next kk
                    FlowTh3DCom.TempFixS(iliv) = TempData(ii)
                End If
            Next ii

            FlowTh3DCom.NBtempS = iliv
            FlowTh3DCom.NBtempSb = FlowTh3DCom.NBtempS
        End If

    End Sub

    ''' <summary>
    ''' Builds the initial velocity and pressure table, one row per node, after writing fixed values
    ''' into Vinit. Each fixed node sets the components whose JfixP flag is nonzero, then each fixed
    ''' surface sets those components on the eight nodes SurfaceSet returns. The table always has
    ''' four value columns, but only columns 1 to Ndim are filled.
    ''' </summary>
    Private Sub VinitDisp()

        Dim juse(8) As Integer
        Dim ii, i, j, jj, ncel, kk, nc As Integer
        Dim vvv As Single
        Dim Dt As New DataTable

        ncel = 8
        Label1.Text = "速度・圧力の初期値データの入力"
        Label2.Text = "速度・圧力固定の節点は固定値を示します。"
        Label3.Text = ""
        Button3.Text = "一括コピー"
        Call ButtonDisp(2)
        Dt.MinimumCapacity = FlowTh3DCom.Npoint
        'Columnの作成、型は文字列型
        Dt.Columns.Add("節点番号", GetType(System.String))
        Dt.Columns.Add("初期U", GetType(System.String))
        Dt.Columns.Add("初期V", GetType(System.String))
        Dt.Columns.Add("初期W", GetType(System.String))
        Dt.Columns.Add("初期P", GetType(System.String))
        If FlowTh3DCom.NboundP > 0 Then
            For ii = 1 To FlowTh3DCom.NboundP
                jj = FlowTh3DCom.NrestP(ii)
                For j = 1 To FlowTh3DCom.Ndim
                    ' Only flagged components are overwritten; e.g. flags 1, 0, 1, 0 set U and W
                    ' from VfixP and leave V and P as entered.
                    If FlowTh3DCom.JfixP(ii, j) <> 0 Then
                        FlowTh3DCom.Vinit(jj, j) = FlowTh3DCom.VfixP(ii, j)
                    End If
                Next j
            Next ii
        End If
        If FlowTh3DCom.NboundS > 0 Then
            For i = 1 To FlowTh3DCom.NboundS

                kk = FlowTh3DCom.KsurfRest(i, 1)
                nc = FlowTh3DCom.KsurfRest(i, 2)
                Call FlowTh3DCom.SurfaceSet(kk, nc, juse)
                For j = 1 To FlowTh3DCom.Ndim
                    ' A nonzero flag, 1 or -1, applies the surface value for that component to all
                    ' eight nodes.
                    If FlowTh3DCom.JfixS(i, j) <> 0 Then
                        vvv = FlowTh3DCom.VfixS(i, j)
                        For ii = 1 To ncel
                            FlowTh3DCom.Vinit(juse(ii), j) = vvv
                        Next ii
                    End If
                Next j
            Next i
        End If

        For ii = 1 To FlowTh3DCom.Npoint
            Dim dw As DataRow
            dw = Dt.NewRow()
            dw(0) = Str(ii)
            For j = 1 To FlowTh3DCom.Ndim
                dw(j) = Str(FlowTh3DCom.Vinit(ii, j))
            Next j
            Dt.Rows.Add(dw)
        Next ii
        'TableにRecordを追加する。
        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads components 1 to Ndim of each node back; VinitDisp writes the fixed values into Vinit
    ''' again on the next rebuild.
    ''' </summary>
    Private Sub VinitStore()

        Dim ii, jja As Integer
        For ii = 1 To FlowTh3DCom.Npoint
            For jja = 1 To FlowTh3DCom.Ndim
                FlowTh3DCom.Vinit(ii, jja) = Val(Dtx.Rows(ii - 1).Item(jja))
            Next jja
        Next ii

    End Sub

    ''' <summary>
    ''' Next button: stores the grid if it was touched, moves KStage past every stage with nothing
    ''' to enter, resets the cursor and change flag, and shows the next table; after stage 12 it
    ''' opens FlowTh3DDat1 and closes this form.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim st As String
        Dim i As Integer
        'データストア
        If Kchange > 0 Then
            ' Stores the table of the stage being left, so rows marked -1 are deleted at this
            ' point.
            Select Case FlowTh3DCom.KStage
                Case 0
                    Call EDatStore()
                Case 1
                    Call PDatStore()
                Case 2
                    Call BDatStore()
                Case 3
                    Call BSDatStore()
                Case 4
                    Call TDatStore()
                Case 5
                    Call TSDatStore()
                Case 6
                    Call FluxDatStore()
                Case 7
                    Call AmbDatStore()
                Case 8
                    Call RDatStore()
                Case 9
                    Call QDatStore()
                Case 10
                    Call ADatStore()
                Case 11
                    Call VinitStore()
                Case 12
                    Call TinitStore()
            End Select
        End If
        'ストリームスタートアップ処理
        FlowTh3DCom.KStage = FlowTh3DCom.KStage + 1
        ' From stage 12 the increment gives 13, which bypasses the skip loop and goes straight to
        ' the closing case.
        If FlowTh3DCom.KStage < 13 Then
            ' i stays 0 while StageCheck skips empty stages and becomes 1 at the first stage with
            ' data.
            i = 0
            'ノード数による１次元代表選択ストリーム
            Do
                ' Example: leaving stage 1 with NboundP = 0 and NboundS = 2, stage 2 is skipped,
                ' stage 3 stops the loop, and BSDatDisp is shown.
                Select Case FlowTh3DCom.KStage
                    Case 1
                        Call Me.StageCheck(i, FlowTh3DCom.Koption(3))
                    Case 2
                        Call Me.StageCheck(i, FlowTh3DCom.NboundP)
                    Case 3
                        Call Me.StageCheck(i, FlowTh3DCom.NboundS)
                    Case 4
                        Call Me.StageCheck(i, FlowTh3DCom.NBtempP)
                    Case 5
                        Call Me.StageCheck(i, FlowTh3DCom.NBtempS)
                    Case 6
                        Call Me.StageCheck(i, FlowTh3DCom.Nflux)
                    Case 7
                        Call Me.StageCheck(i, FlowTh3DCom.Namb)
                    Case 8
                        Call Me.StageCheck(i, FlowTh3DCom.Nrad)
                    Case 9
                        Call Me.StageCheck(i, FlowTh3DCom.Nqint)
                    Case 10
                        Call Me.StageCheck(i, FlowTh3DCom.KBodyForce)
                    Case 11
                        Call Me.StageCheck(i, FlowTh3DCom.InitDataV)
                    Case 12
                        Call Me.StageCheck(i, FlowTh3DCom.InitDataT)
                        ' Stage 12 always ends the loop: KStage stays 12 when InitDataT is nonzero
                        ' and becomes 13 when it is 0.
                        i = 1
                End Select
            Loop While i = 0
        End If
        ' A new stage starts at its top-left cell and counts as unchanged until the grid is
        ' touched.
        Inum = 0
        Jnum = 0
        Kchange = 0
        '２次元代表選択画面へ
        Select Case FlowTh3DCom.KStage
            Case 1
                Call Me.PDatDisp()
            Case 2
                Call Me.BDatDisp()
            Case 3
                Call Me.BSDatDisp()
            Case 4
                Call Me.TDatDisp()
            Case 5
                Call Me.TSDatDisp()
            Case 6
                Call Me.FluxDatDisp()
            Case 7
                Call Me.AmbDatDisp()
            Case 8
                Call Me.RDatDisp()
            Case 9
                Call Me.QDatDisp()
            Case 10
                Call Me.ADatDisp()
            Case 11
                Call Me.VinitDisp()
            Case 12
                Call Me.TinitDisp()
            ' 13 means every stage is done, so control passes to FlowTh3DDat1 and this form
            ' closes.
            Case 13
                Dim fm As New FlowTh3DDat1
                fm.Show()
                Me.Close()
        End Select

    End Sub

    ''' <summary>
    ''' Returns to FlowTh3DDat1 without a store, so grid edits not yet stored are not written to the
    ''' shared arrays.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim fm As New FlowTh3DDat1
        fm.Show()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs Button3's bulk operation for the stage: scaling coordinates at stage 1, setting the
    ''' initial temperature of all nodes of one material at stage 12, and otherwise copying one
    ''' row's data to a range of rows. Each path stores the grid first, changes the arrays, marks
    ''' the data changed and rebuilds the grid scrolled to the first target row.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        Dim st As String
        Dim stb As String
        Dim stc As String
        Dim std As String
        Dim ste As String
        Dim stp As String
        Dim i, j, icol, ismat, imax, jmax, iret, jstart, jfinl, javisf As Integer
        Dim aaxx, tmpg As Single

        st = ""
        stb = "データ入力が間違っています！"
        Dim delimiter As String = vbCrLf
        'データストア
        If FlowTh3DCom.KStage = 1 Then
            Call PDatStore()
            ste = "座標値に一括掛算する定数値を入力してください。"
            Try
                std = InputBox(ste, "一括定数掛算", "")
                ' An empty reply, also what Cancel gives, leaves without a rebuild; the grid still
                ' matches the arrays because PDatStore has just read it.
                If std = "" Then Exit Sub
                aaxx = Val(std)
            Catch
                Exit Sub
            End Try
            ' Val gives 0 for non-numeric text, so 0 and invalid input both change nothing; e.g. 2
            ' doubles every coordinate and -1 mirrors them through the origin.
            If aaxx <> 0.0 Then
                For i = 1 To FlowTh3DCom.Npoint
                    FlowTh3DCom.Xdata(i) = aaxx * FlowTh3DCom.Xdata(i)
                    FlowTh3DCom.Ydata(i) = aaxx * FlowTh3DCom.Ydata(i)
                    FlowTh3DCom.Zdata(i) = aaxx * FlowTh3DCom.Zdata(i)
                Next i
                ' jstart = 1 makes the rebuilt grid open at its first row.
                jstart = 1
            Else
                Exit Sub
            End If

        ElseIf FlowTh3DCom.KStage = 12 Then
            'TinitStore
            Call TinitStore()

            ste = "材料番号を入力してください。"
            stc = "材料別の初期温度入力"
            Try
                std = InputBox(ste, stc, "")
                If std = "" Then Exit Sub
                ismat = Val(std)
            Catch
                Exit Sub
            End Try
            ' The material must be 1 to Nmat; anything else, including non-numeric text read as 0,
            ' shows an error and leaves.
            If ismat > 0 And ismat <= FlowTh3DCom.Nmat Then
                ste = "材料番号" & Str(ismat) & "の初期温度を入力してください。"
                Try
                    std = InputBox(ste, stc, "")
                    If std = "" Then Exit Sub
                    tmpg = Val(std)
                Catch
                    Exit Sub
                End Try
            Else
                std = "材料番号が間違っています！"
                MsgBox(std, , "入力エラー")
                Exit Sub
            End If
            ' Every node slot of each element with this material gets tmpg; TinitDisp then writes
            ' the fixed temperatures again, so temperature-fixed nodes keep theirs.
            For i = 1 To FlowTh3DCom.Nelem
                If FlowTh3DCom.NumMat(i) = ismat Then
                    For j = 1 To 20
                        FlowTh3DCom.TempInit(FlowTh3DCom.NNelem(i, j)) = tmpg
                    Next j
                End If
            Next i
            jstart = 1
        Else
            ' Copy path: storing first applies any deletions, so imax is the row count the rebuilt
            ' grid will show; st names the number column for the prompts.
            Select Case FlowTh3DCom.KStage
                Case 2
                    'BDatStore
                    Call BDatStore()
                    st = "固定番号"
                    imax = FlowTh3DCom.NboundP
                Case 3
                    'BSDatStore
                    Call BSDatStore()
                    st = "固定番号"
                    imax = FlowTh3DCom.NboundS
                Case 4
                    'TDatStore
                    Call TDatStore()
                    st = "固定番号"
                    imax = FlowTh3DCom.NBtempP
                Case 5
                    'TSDatStore
                    Call TSDatStore()
                    st = "固定番号"
                    imax = FlowTh3DCom.NBtempS
                Case 6
                    'FluxDatStore
                    Call FluxDatStore()
                    st = "番号"
                    imax = FlowTh3DCom.Nflux
                Case 7
                    'AmbDatStore
                    Call AmbDatStore()
                    st = "番号"
                    imax = FlowTh3DCom.Namb
                Case 8
                    'RDatStore
                    Call RDatStore()
                    st = "番号"
                    imax = FlowTh3DCom.Nrad
                Case 9
                    'QDatStore
                    Call QDatStore()
                    st = "番号"
                    imax = FlowTh3DCom.Nqint
                Case 11
                    'VinitStore
                    Call VinitStore()
                    st = "節点番号"
                    imax = FlowTh3DCom.Npoint
            End Select

            stp = "次の３項目を入力します。"
            stp = stp + delimiter & "  1)コピー元の" & st
            stp = stp + delimiter & "  2)コピー先の開始" & st
            stp = stp + delimiter & "  3)コピー先の終了" & st
            stp = stp + delimiter & "先ず、コピー元の" & st & "を入力してください。"
            stp = stp + delimiter & "終了させる場合は、-1を入れてください。"
            stp = stp + delimiter
            stc = "データをコピーしました。"
            stc = stc + delimiter
            ' iret switches the prompt to start with the data-copied line once a copy has been
            ' made.
            iret = 0
            ' Loops so several copies can be made in one go; each round asks for the source, first
            ' target and last target as 1-based numbers from the number column.
            Do
                If iret = 0 Then
                    ste = stp & delimiter
                Else
                    ste = stc & stp
                End If
                ste = ste + delimiter
                Try
                    std = InputBox(ste, "一括コピー", "")
                    ' An empty reply, which is also what Cancel returns, ends the loop, and the
                    ' grid is rebuilt with the copies done so far.
                    If std = "" Then Exit Do
                    javisf = Val(std)
                Catch
                    Exit Do
                End Try
                ' Any negative source number ends the loop.
                If javisf < 0 Then Exit Do
                ste = "次に、コピー先の開始" & st & "を入力してください。"
                Try
                    std = InputBox(ste, "一括コピー", "")
                    If std = "" Then Exit Do
                    jstart = Val(std)
                Catch
                    Exit Do
                End Try
                ste = "最後に、コピー先の終了" & st & "を入力してください。"
                Try
                    std = InputBox(ste, "一括コピー", "")
                    If std = "" Then Exit Do
                    jfinl = Val(std)
                Catch
                    Exit Do
                End Try
                ' All three numbers must lie in 1 to imax; e.g. with imax = 10, a target end of 12
                ' shows the error and ends the loop without copying.
                For i = 1 To 3
                    Select Case i
                        Case 1
                            jmax = javisf
                        Case 2
                            jmax = jstart
                        Case 3
                            jmax = jfinl
                    End Select
                    If jmax < 1 Or jmax > imax Then
                        MsgBox(stb, , "データエラー")
                        Exit Do
                    End If
                Next i
                ' A reversed range, e.g. start 6 and end 4, is also rejected.
                If jfinl < jstart Then
                    MsgBox(stb, , "データエラー")
                    Exit Do
                End If

                ' Only data cells are copied: node and element numbers stay, while face numbers,
                ' flags and values follow the source; e.g. at stage 6, source 2 with targets 5 to
                ' 8 gives rows 5 to 8 the face number and flux of row 2.
                Select Case FlowTh3DCom.KStage
                    Case 2
                        For i = jstart To jfinl
                            For icol = 1 To FlowTh3DCom.Ndim
                                FlowTh3DCom.JfixP(i, icol) = FlowTh3DCom.JfixP(javisf, icol)
                                FlowTh3DCom.VfixP(i, icol) = FlowTh3DCom.VfixP(javisf, icol)
                            Next icol
                        Next i
                    Case 3
                        For i = jstart To jfinl
                            FlowTh3DCom.KsurfRest(i, 2) = FlowTh3DCom.KsurfRest(javisf, 2)
                            For icol = 1 To FlowTh3DCom.Ndim
                                FlowTh3DCom.JfixS(i, icol) = FlowTh3DCom.JfixS(javisf, icol)
                                FlowTh3DCom.VfixS(i, icol) = FlowTh3DCom.VfixS(javisf, icol)
                            Next icol
                        Next i
                    Case 4
                        For i = jstart To jfinl
                            FlowTh3DCom.TempFixP(i) = FlowTh3DCom.TempFixP(javisf)
                        Next i
                    Case 5
                        For i = jstart To jfinl
                            FlowTh3DCom.KsurfTrest(i, 2) = FlowTh3DCom.KsurfTrest(javisf, 2)
                            FlowTh3DCom.TempFixS(i) = FlowTh3DCom.TempFixS(javisf)
                        Next i
                    Case 6
                        For i = jstart To jfinl
                            FlowTh3DCom.KsurfFlux(i, 2) = FlowTh3DCom.KsurfFlux(javisf, 2)
                            FlowTh3DCom.Pnorm(i) = FlowTh3DCom.Pnorm(javisf)
                        Next i
                    Case 7
                        For i = jstart To jfinl
                            FlowTh3DCom.KsurfAmb(i, 2) = FlowTh3DCom.KsurfAmb(javisf, 2)
                            FlowTh3DCom.Alpha(i) = FlowTh3DCom.Alpha(javisf)
                            FlowTh3DCom.TempAmb(i) = FlowTh3DCom.TempAmb(javisf)
                        Next i
                    Case 8
                        For i = jstart To jfinl
                            FlowTh3DCom.KsurfRad(i, 2) = FlowTh3DCom.KsurfRad(javisf, 2)
                            FlowTh3DCom.RadRate(i) = FlowTh3DCom.RadRate(javisf)
                            FlowTh3DCom.TempRad(i) = FlowTh3DCom.TempRad(javisf)
                        Next i
                    Case 9
                        For i = jstart To jfinl
                            FlowTh3DCom.Qint(i) = FlowTh3DCom.Qint(javisf)
                        Next i
                    Case 11
                        For i = jstart To jfinl
                            For icol = 1 To FlowTh3DCom.Ndim
                                FlowTh3DCom.Vinit(i, icol) = FlowTh3DCom.Vinit(javisf, icol)
                            Next icol
                        Next i
                End Select
                iret = 1
            Loop
        End If
        ' Marks the data changed even when no copy was made, and sets Kchange so Button1 stores
        ' the table again.
        FlowTh3DCom.KdataChange = 1
        Kchange = 1
        ' Stages 1 and 12 never set imax, so it is 0 and jstart becomes 1; on the copy path an
        ' out-of-range start from an early exit also becomes 1.
        If jstart < 1 Or jstart > imax Then jstart = 1
        ' Inum is zero-based, so target row jstart is grid row jstart - 1; e.g. a copy to rows 5
        ' to 8 reopens the grid with row 5 first.
        Inum = jstart - 1
        ' Keeps the current horizontal scroll.
        Jnum = DataGrid1.FirstDisplayedScrollingColumnIndex

        Select Case FlowTh3DCom.KStage
            Case 1
                Call Me.PDatDisp()
            Case 2
                Call Me.BDatDisp()
            Case 3
                Call Me.BSDatDisp()
            Case 4
                Call Me.TDatDisp()
            Case 5
                Call Me.TSDatDisp()
            Case 6
                Call Me.FluxDatDisp()
            Case 7
                Call Me.AmbDatDisp()
            Case 8
                Call Me.RDatDisp()
            Case 9
                Call Me.QDatDisp()
            Case 11
                Call Me.VinitDisp()
            Case 12
                Call Me.TinitDisp()
            ' Stage 10 hides Button3 through ButtonDisp(0), so it has nothing to rebuild here.
            Case 10
        End Select
    End Sub

    ''' <summary>
    ''' Chooses the first stage: elements when Koption(2) is above 0, else nodes when Koption(3) is
    ''' above 0, else the first of stages 2 to 12 with a nonzero count. If none has data, stage 13
    ''' is reached, and the form reports that no counts are set and closes.
    ''' </summary>
    Private Sub FlowTh3DDat2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim i As Integer
        ' A cleared cell is kept as "" (Val reads 0), not as a database null, and rows are deleted
        ' by a -1 number, not by the grid.
        DataGrid1.DefaultCellStyle.DataSourceNullValue = ""
        DataGrid1.AllowUserToDeleteRows = False
        '代表選択画面へ
        If FlowTh3DCom.Koption(2) > 0 Then
            ' Returns at once, since the skip loop is needed only for the stages after the node
            ' table.
            FlowTh3DCom.KStage = 0
            Call EDatDisp()
            Exit Sub
        ElseIf FlowTh3DCom.Koption(3) > 0 Then
            FlowTh3DCom.KStage = 1
            Call PDatDisp()
            Exit Sub
        Else
            ' Starting at 2 skips the node stage, so the loop's Koption(3) case is not reached
            ' from here.
            FlowTh3DCom.KStage = 2
            i = 0
            'ノード数による１次元代表選択ストリーム
            Do
                Select Case FlowTh3DCom.KStage
                    Case 1
                        Call Me.StageCheck(i, FlowTh3DCom.Koption(3))
                    Case 2
                        Call Me.StageCheck(i, FlowTh3DCom.NboundP)
                    Case 3
                        Call Me.StageCheck(i, FlowTh3DCom.NboundS)
                    Case 4
                        Call Me.StageCheck(i, FlowTh3DCom.NBtempP)
                    Case 5
                        Call Me.StageCheck(i, FlowTh3DCom.NBtempS)
                    Case 6
                        Call Me.StageCheck(i, FlowTh3DCom.Nflux)
                    Case 7
                        Call Me.StageCheck(i, FlowTh3DCom.Namb)
                    Case 8
                        Call Me.StageCheck(i, FlowTh3DCom.Nrad)
                    Case 9
                        Call Me.StageCheck(i, FlowTh3DCom.Nqint)
                    Case 10
                        Call Me.StageCheck(i, FlowTh3DCom.KBodyForce)
                    Case 11
                        Call Me.StageCheck(i, FlowTh3DCom.InitDataV)
                    Case 12
                        Call Me.StageCheck(i, FlowTh3DCom.InitDataT)
                        i = 1
                End Select
            Loop While i = 0
            '２次元代表選択画面へ
            Select Case FlowTh3DCom.KStage
                Case 1
                    Call Me.PDatDisp()
                Case 2
                    Call Me.BDatDisp()
                Case 3
                    Call Me.BSDatDisp()
                Case 4
                    Call Me.TDatDisp()
                Case 5
                    Call Me.TSDatDisp()
                Case 6
                    Call Me.FluxDatDisp()
                Case 7
                    Call Me.AmbDatDisp()
                Case 8
                    Call Me.RDatDisp()
                Case 9
                    Call Me.QDatDisp()
                Case 10
                    Call Me.ADatDisp()
                Case 11
                    Call Me.VinitDisp()
                Case 12
                    Call Me.TinitDisp()
                Case 13
                    MsgBox("入力データの個数が設定されていません！", , "データエラー")
                    Me.Close()
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Ctrl+V pastes through PasteTreat; every key press, navigation keys and the paste itself
    ''' included, marks the data changed so the next Button1 stores the grid.
    ''' </summary>
    Private Sub DataGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown

        If (e.Modifiers And Keys.Control) = Keys.Control AndAlso e.KeyCode = Keys.V Then
            Call PasteTreat()
        End If
        FlowTh3DCom.KdataChange = 1
        Kchange = 1

    End Sub

    ''' <summary>
    ''' A mouse release on the grid counts as a possible edit in the same way.
    ''' </summary>
    Private Sub DataGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp

        FlowTh3DCom.KdataChange = 1
        Kchange = 1

    End Sub

    ''' <summary>
    ''' GetClipboardContent includes a tab-separated text form of the selected cells, which
    ''' PasteTreat splits on tabs when it is pasted back.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Clipboard.SetDataObject(DataGrid1.GetClipboardContent())
    End Sub

    ''' <summary>
    ''' Paste button, running the same routine as Ctrl+V.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click

        Call PasteTreat()

    End Sub

    ''' <summary>
    ''' Undo button for the last paste; CancelTreat refuses it once the stage has changed.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click

        Call CancelTreat()

    End Sub

    ''' <summary>
    ''' KfileOK is set to 1 when the file dialog is confirmed with OK.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        FlowTh3DCom.KfileOK = 1
    End Sub

End Class
