''' <summary>
''' Edits the model's size and boundary-condition counts in a dialog and resizes the shared data
''' arrays to match. Load fills the text boxes from the current counts and records each count as a
''' previous value. SpecSet reads the boxes back, sets KdataChange when anything differs, and calls
''' a DatSet helper for each count that grew. Each helper enlarges its arrays and keeps the rows up
''' to the previous count. The previous values must still hold the old counts while the helpers run,
''' so SpecSet only updates them at its end. Button1 and Button3 apply the edits before moving on;
''' Button2 closes without applying.
''' </summary>
Public Class FlowTh3DDat1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Counts as they stood at load or after the last SpecSet. The helpers use them as the old
    ''' array sizes, and SpecSet compares against them to detect edits.
    ''' </summary>
    Dim Nmatb As Integer
    Dim Npointb As Integer
    Dim Nelemb As Integer
    Dim InitVb As Integer
    Dim InitTb As Integer

    ''' <summary>
    ''' Grows KsurfAmb, Alpha and TempAmb to Namb rows and keeps rows 1 to Nambb. ReDim without
    ''' Preserve clears the arrays, so rows are copied out to locals first and back afterwards.
    ''' </summary>
    Private Sub ADatSet()
        Dim i As Integer
        Dim j As Integer
        Dim KsurfAmbb(Nambb, 2) As Integer
        Dim Alphab(Nambb) As Single
        Dim TempAmbb(Nambb) As Single

        ' With Nambb at 0 nothing is copied, and the arrays below are simply allocated empty at
        ' the new size.
        For i = 1 To Nambb
            For j = 1 To 2
                KsurfAmbb(i, j) = KsurfAmb(i, j)
            Next j
            Alphab(i) = Alpha(i)
            TempAmbb(i) = TempAmb(i)
        Next i


        ReDim KsurfAmb(Namb, 2)
        ReDim Alpha(Namb)
        ReDim TempAmb(Namb)

        For i = 1 To Nambb
            For j = 1 To 2
                KsurfAmb(i, j) = KsurfAmbb(i, j)
            Next j
            Alpha(i) = Alphab(i)
            TempAmb(i) = TempAmbb(i)
        Next i

    End Sub

    ''' <summary>
    ''' Uses the same copy-out, ReDim, copy-back steps as ADatSet for the fixed-velocity node
    ''' arrays. Each row carries columns 1 to Ndim, so Ndim must be the same as when the old arrays
    ''' were sized.
    ''' </summary>
    Private Sub BDatSet()
        'NboundPbを前の節点数として境界面配列を大きくする

        Dim i As Integer
        Dim j As Integer
        Dim NrestPb(NboundPb) As Integer
        Dim JfixPb(NboundPb, Ndim) As Integer
        Dim VfixPb(NboundPb, Ndim) As Single      '壁面の速度データ

        'もとの値を配列に移す
        For i = 1 To NboundPb
            NrestPb(i) = NrestP(i)
            For j = 1 To Ndim
                JfixPb(i, j) = JfixP(i, j)
                VfixPb(i, j) = VfixP(i, j)
            Next j
        Next i

        ReDim NrestP(NboundP)
        ReDim JfixP(NboundP, Ndim)
        ReDim VfixP(NboundP, Ndim)

        'もとの値を戻す
        For i = 1 To NboundPb
            NrestP(i) = NrestPb(i)
            For j = 1 To Ndim
                JfixP(i, j) = JfixPb(i, j)
                VfixP(i, j) = VfixPb(i, j)
            Next
        Next i

    End Sub

    ''' <summary>
    ''' Surface counterpart of BDatSet: two columns of KsurfRest per row plus Ndim columns of
    ''' restraint flags and velocities, kept for rows 1 to NboundSb.
    ''' </summary>
    Private Sub BSDatSet()

        Dim i As Integer
        Dim j As Integer
        Dim KsurfRestb(NboundSb, 2) As Integer
        Dim JfixSb(NboundSb, Ndim) As Integer
        Dim VfixSb(NboundSb, Ndim) As Single      '壁面の速度データ

        'もとの値を配列に移す
        For i = 1 To NboundSb
            For j = 1 To 2
                KsurfRestb(i, j) = KsurfRest(i, j)
            Next
            For j = 1 To Ndim
                JfixSb(i, j) = JfixS(i, j)
                VfixSb(i, j) = VfixS(i, j)
            Next j
        Next i

        ReDim KsurfRest(NboundS, 2)
        ReDim JfixS(NboundS, Ndim)
        ReDim VfixS(NboundS, Ndim)

        'もとの値を戻す
        For i = 1 To NboundSb
            For j = 1 To 2
                KsurfRest(i, j) = KsurfRestb(i, j)
            Next
            For j = 1 To Ndim
                JfixS(i, j) = JfixSb(i, j)
                VfixS(i, j) = VfixSb(i, j)
            Next
        Next i

    End Sub

    ''' <summary>
    ''' Str puts a leading space before non-negative numbers, for example Str(12) gives " 12", and
    ''' LTrim strips it so the boxes show just the digits.
    ''' </summary>
    Private Sub DispSet()
        TextBox6.Text = LTrim(Str(NBtempP))
        TextBox7.Text = LTrim(Str(NBtempS))
        TextBox13.Text = LTrim(Str(Nmat))
        TextBox4.Text = LTrim(Str(NboundP))
        TextBox5.Text = LTrim(Str(NboundS))
        TextBox12.Text = LTrim(Str(Nflux))
        TextBox8.Text = LTrim(Str(Namb))
        TextBox14.Text = LTrim(Str(Nrad))
        TextBox15.Text = LTrim(Str(Nqint))
        TextBox9.Text = LTrim(Str(KBodyForce))
        TextBox10.Text = LTrim(Str(InitDataV))
        TextBox11.Text = LTrim(Str(InitDataT))

    End Sub

    ''' <summary>
    ''' Each element row holds 20 node numbers in columns 1 to 20, copied along with its material
    ''' number.
    ''' </summary>
    Private Sub EDatSet()

        Dim i As Integer
        Dim j As Integer
        Dim NumMatb(Nelemb) As Single
        Dim NNelemb(Nelemb, 20) As Single

        'もとの値を配列に移す
        For i = 1 To Nelemb
            NumMatb(i) = NumMat(i)
            For j = 1 To 20
                NNelemb(i, j) = NNelem(i, j)
            Next j
        Next i

        '変数の再確保

        ReDim NNelem(Nelem, 20)
        ReDim NumMat(Nelem)

        'もとの値を戻す
        For i = 1 To Nelemb
            NumMat(i) = NumMatb(i)
            For j = 1 To 20
                NNelem(i, j) = NNelemb(i, j)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Keeps rows 1 to Nfluxb of the flux-surface pairs and their values when Nflux grows.
    ''' </summary>
    Private Sub FluxDatSet()

        Dim i As Integer
        Dim j As Integer
        Dim KsurfFluxb(Nfluxb, 2) As Integer
        Dim Pnormb(Nfluxb) As Single

        For i = 1 To Nfluxb
            For j = 1 To 2
                KsurfFluxb(i, j) = KsurfFlux(i, j)
            Next j
            Pnormb(i) = Pnorm(i)
        Next i

        ReDim KsurfFlux(Nflux, 2)
        ReDim Pnorm(Nflux)

        For i = 1 To Nfluxb
            For j = 1 To 2
                KsurfFlux(i, j) = KsurfFluxb(i, j)
            Next j
            Pnorm(i) = Pnormb(i)
        Next i

    End Sub

    ''' <summary>
    ''' Runs only when initial temperatures already existed and Npoint grew. New nodes after Npointb
    ''' start at zero.
    ''' </summary>
    Private Sub IDatTSet()
        Dim i As Integer
        Dim TempInitb(Npointb) As Single

        For i = 1 To Npointb
            TempInitb(i) = TempInit(i)
        Next i

        ReDim TempInit(Npoint)

        For i = 1 To Npointb
            TempInit(i) = TempInitb(i)
        Next i

        '節点データ領域の拡張

    End Sub

    ''' <summary>
    ''' Same as IDatTSet for the per-node initial velocity, with Ndim components per node.
    ''' </summary>
    Private Sub IDatVSet()
        Dim i As Integer
        Dim j As Integer
        Dim Vinitb(Npointb, Ndim) As Single

        For i = 1 To Npointb
            For j = 1 To Ndim
                Vinitb(i, j) = Vinit(i, j)
            Next j
        Next i

        ReDim Vinit(Npoint, Ndim)

        For i = 1 To Npointb
            For j = 1 To Ndim
                Vinit(i, j) = Vinitb(i, j)
            Next j
        Next i

        '節点データ領域の拡張

    End Sub

    ''' <summary>
    ''' Avisc is copied from column 0 through 5, while the other two-dimensional arrays in this form
    ''' start at column 1.
    ''' </summary>
    Private Sub MDatSet()

        Dim i As Integer
        Dim j As Integer
        Dim KindMatb(Nmatb) As Integer      '材料の種類を表すパラメータ
        Dim Kviscb(Nmatb) As Integer
        Dim Avb(Nmatb, 5) As Single
        Dim Ctb(Nmatb) As Single
        Dim Rlb(Nmatb) As Single
        Dim Rmb(Nmatb) As Single
        Dim Roub(Nmatb) As Single

        '元の値をコピーする
        For i = 1 To Nmatb
            KindMatb(i) = KindMat(i)
            Roub(i) = Rou(i)
            Ctb(i) = Ctherm(i)
            Rlb(i) = Rlamda(i)
            Rmb(i) = Rmyu(i)
            Kviscb(i) = Kvisc(i)
            For j = 0 To 5
                Avb(i, j) = Avisc(i, j)
            Next j
        Next i

        '必要な場合は配列を拡張する
        ReDim KindMat(Nmat)  '材料の種類
        ReDim Kvisc(Nmat)
        ReDim Rou(Nmat)    '密度
        ReDim Ctherm(Nmat)
        ReDim Rlamda(Nmat) '熱伝導率
        ReDim Rmyu(Nmat)   '動粘性係数
        ReDim Avisc(Nmat, 5) '粘性数の定数

        'もとに戻す

        For i = 1 To Nmatb
            KindMat(i) = KindMatb(i)  '材料の種類
            Rou(i) = Roub(i) '密度
            Ctherm(i) = Ctb(i)
            Rlamda(i) = Rlb(i) '熱伝導率
            Rmyu(i) = Rmb(i) '動粘性係数
            Kvisc(i) = Kviscb(i)
            For j = 0 To 5
                Avisc(i, j) = Avb(i, j)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Keeps the coordinates of nodes 1 to Npointb. New nodes start at the origin until they are
    ''' edited.
    ''' </summary>
    Private Sub PDatSet()

        Dim i As Integer
        Dim Xdatab(Npointb) As Single
        Dim Ydatab(Npointb) As Single
        Dim Zdatab(Npointb) As Single

        For i = 1 To Npointb
            Xdatab(i) = Xdata(i)
            Ydatab(i) = Ydata(i)
            Zdatab(i) = Zdata(i)
        Next i

        ReDim Xdata(Npoint)
        ReDim Ydata(Npoint)
        ReDim Zdata(Npoint)

        For i = 1 To Npointb
            Xdata(i) = Xdatab(i)
            Ydata(i) = Ydatab(i)
            Zdata(i) = Zdatab(i)
        Next i

    End Sub

    ''' <summary>
    ''' Keeps the element numbers and heat values of the first Nqintb internal-heat entries.
    ''' </summary>
    Private Sub QDatSet()
        Dim i As Integer
        Dim Kelemqb(Nqintb) As Integer
        Dim Qintb(Nqintb) As Single

        For i = 1 To Nqintb
            Kelemqb(i) = Kelemq(i)
            Qintb(i) = Qint(i)
        Next i

        ReDim Kelemq(Nqint)
        ReDim Qint(Nqint)

        For i = 1 To Nqintb
            Kelemq(i) = Kelemqb(i)
            Qint(i) = Qintb(i)
        Next i

    End Sub

    ''' <summary>
    ''' Keeps the surface pairs, rates and temperatures of the first Nradb radiation entries.
    ''' </summary>
    Private Sub RDatSet()

        Dim i As Integer
        Dim j As Integer
        Dim KsurfRadb(Nradb, 2) As Integer
        Dim RadRateb(Nradb) As Single
        Dim TempRadb(Nradb) As Single

        For i = 1 To Nradb
            For j = 1 To 2
                KsurfRadb(i, j) = KsurfRad(i, j)
            Next j
            RadRateb(i) = RadRate(i)
            TempRadb(i) = TempRad(i)
        Next i

        ReDim KsurfRad(Nrad, 2)
        ReDim RadRate(Nrad)
        ReDim TempRad(Nrad)

        For i = 1 To Nradb
            For j = 1 To 2
                KsurfRad(i, j) = KsurfRadb(i, j)
            Next j
            RadRate(i) = RadRateb(i)
            TempRad(i) = TempRadb(i)
        Next i
    End Sub

    ''' <summary>
    ''' Reads every box and flags any difference. It grows only the arrays whose count increased,
    ''' then records the new counts as the baseline. KdataChange is only ever set to 1 here, never
    ''' cleared.
    ''' </summary>
    Private Sub SpecSet()

        Dim Titleb As String

        Titleb = Title
        Title = TextBox1.Text
        If Titleb <> Title Then KdataChange = 1

        ' Val takes the leading number and gives 0 when there is none, and CInt rounds it. A box
        ' holding 12 or "abc" therefore both end up as 20 nodes.
        Npoint = CInt(Val(TextBox2.Text))
        If Npoint < 20 Then Npoint = 20
        If Npointb <> Npoint Then KdataChange = 1

        ' An empty box gives 0, which is raised to 1 element.
        Nelem = CInt(Val(TextBox3.Text))
        If Nelem < 1 Then Nelem = 1
        If Nelemb <> Nelem Then KdataChange = 1

        Nmat = CInt(Val(TextBox13.Text))
        If Nmat < 1 Then Nmat = 1
        If Nmat <> Nmatb Then KdataChange = 1

        'データの追加設定
        If Npoint > Npointb Then
            '節点データ領域の拡張
            Call PDatSet()

        End If

        If Nelem > Nelemb Then
            '要素データ領域の拡張
            Call EDatSet()
        End If

        If Nmat > Nmatb Then
            '材料データ領域の拡張
            Call MDatSet()
        End If


        '解析条件の設定
        NboundP = CInt(Val(TextBox4.Text))
        ' From here on the counts are not clamped. Only growth resizes: a smaller count leaves the
        ' arrays at their larger size. If NboundP goes from 10 to 6 and later from 6 to 8, BDatSet
        ' copies only rows 1 to 6, so rows 7 and 8 come back cleared.
        If NboundPb <> NboundP Then KdataChange = 1
        If NboundP > NboundPb Then
            'NboundPbを前の節点数として境界面配列を大きくする
            Call BDatSet()
        End If

        NboundS = CInt(Val(TextBox5.Text))
        If NboundSb <> NboundS Then KdataChange = 1
        If NboundS > NboundSb Then
            Call BSDatSet()
        End If

        NBtempP = CInt(Val(TextBox6.Text))
        If NBtempPb <> NBtempP Then KdataChange = 1
        If NBtempP > NBtempPb Then
            '固定節点温度データ配列の拡張
            Call TDatSet()
        End If

        NBtempS = CInt(Val(TextBox7.Text))
        If NBtempSb <> NBtempS Then KdataChange = 1
        If NBtempS > NBtempSb Then
            '固定節点温度データ配列の拡張
            Call TSDatSet()
        End If


        Nflux = CInt(Val(TextBox12.Text))
        If Nfluxb <> Nflux Then KdataChange = 1
        If Nflux > Nfluxb Then
            '熱流束流入境界面の追加
            Call FluxDatSet()
        End If

        Namb = CInt(Val(TextBox8.Text))
        If Nambb <> Namb Then KdataChange = 1
        If Namb > Nambb Then
            '熱伝達境界面の追加
            Call ADatSet()
        End If

        Nrad = CInt(Val(TextBox14.Text))
        If Nradb <> Nrad Then KdataChange = 1
        If Nrad > Nradb Then
            '熱放射境界面の追加
            Call RDatSet()
        End If

        Nqint = CInt(Val(TextBox15.Text))
        If Nqintb <> Nqint Then KdataChange = 1
        If Nqint > Nqintb Then
            '内部発熱要素の追加
            Call QDatSet()
        End If

        ' KBodyForce has no array behind it here. A change only sets the flag.
        Dim KBodyForceb As Integer
        KBodyForceb = KBodyForce
        KBodyForce = CInt(Val(TextBox9.Text))
        If KBodyForceb <> KBodyForce Then KdataChange = 1

        InitDataV = CInt(Val(TextBox10.Text))
        InitDataT = CInt(Val(TextBox11.Text))

        ' Any change to either initial-data switch marks the data as changed, even when the arrays
        ' below are left alone.
        If InitVb <> InitDataV Or InitTb <> InitDataT Then KdataChange = 1

        If InitDataV > 0 Then
            ' When initial velocities were off before, a fresh zeroed array of Npoint rows is made
            ' and nothing is kept. When they were on, rows are kept only if the node count grew.
            If InitVb = 0 Then
                ReDim Vinit(Npoint, Ndim)
            ElseIf Npoint > Npointb Then
                Call IDatVSet()
            End If
        End If

        ' A switch of 0 or less leaves TempInit untouched. The same rule as for Vinit applies.
        If InitDataT > 0 Then
            If InitTb = 0 Then
                ReDim TempInit(Npoint)
            ElseIf Npoint > Npointb Then
                Call IDatTSet()
            End If
        End If


        ' These must come after every helper call, because the helpers read these fields as the
        ' old sizes. Updating them earlier would copy too few rows or none.
        Npointb = Npoint
        Nelemb = Nelem
        Nmatb = Nmat
        NboundPb = NboundP
        NboundSb = NboundS
        NBtempPb = NBtempP
        NBtempSb = NBtempS
        InitVb = InitDataV
        InitTb = InitDataT
        Nfluxb = Nflux
        Nambb = Namb
        Nradb = Nrad
        Nqintb = Nqint

    End Sub

    ''' <summary>
    ''' Keeps the node numbers and fixed temperatures of the first NBtempPb entries.
    ''' </summary>
    Private Sub TDatSet()
        Dim i As Integer

        Dim NTrestPb(NBtempPb) As Integer
        Dim TempFixPb(NBtempPb) As Single

        For i = 1 To NBtempPb
            NTrestPb(i) = NTrestP(i)
            TempFixPb(i) = TempFixP(i)
        Next i
        ReDim NTrestP(NBtempP)
        ReDim TempFixP(NBtempP)

        For i = 1 To NBtempPb
            NTrestP(i) = NTrestPb(i)
            TempFixP(i) = TempFixPb(i)
        Next i
    End Sub

    ''' <summary>
    ''' Keeps the surface pairs and fixed temperatures of the first NBtempSb entries.
    ''' </summary>
    Private Sub TSDatSet()
        Dim i As Integer
        Dim j As Integer

        Dim KsurfTrestb(NBtempSb, 2) As Integer
        Dim TempFixSb(NBtempSb) As Single

        For i = 1 To NBtempSb
            For j = 1 To 2
                KsurfTrestb(i, j) = KsurfTrest(i, j)
            Next j
            TempFixSb(i) = TempFixS(i)
        Next i
        ReDim KsurfTrest(NBtempS, 2)
        ReDim TempFixS(NBtempS)

        For i = 1 To NBtempSb
            For j = 1 To 2
                KsurfTrest(i, j) = KsurfTrestb(i, j)
            Next j
            TempFixS(i) = TempFixSb(i)
        Next i
    End Sub

    ''' <summary>
    ''' SpecSet resizes the arrays before the review form opens, so that form sees the new counts.
    ''' This form closes after the next one is shown.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        'データの変更を行い、次の画面で変更された内容を表示して確認する
        SpecSet()

        Dim FlowTh3DDat1aDlg As New FlowTh3DDat1a
        FlowTh3DDat1aDlg.Show()
        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        '変更を行った後、ファイルに書き込む
        SpecSet()
        Dim YORN As Integer
        ' On No, the edits applied by SpecSet stay in effect and this form stays open.
        YORN = MsgBox("ファイルへ保存しますか？", MsgBoxStyle.YesNo, "ファイル保存")

        If YORN = MsgBoxResult.Yes Then
            InOut = 1
            Dim FTDatFileOutput1Dlg As New AnalDat6
            FTDatFileOutput1Dlg.Show()
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' TextBox2 and TextBox3 are filled here rather than in DispSet. The baseline recorded below is
    ''' what the first SpecSet compares against.
    ''' </summary>
    Private Sub FlowTh3DDat1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        TextBox1.Text = Title
        TextBox2.Text = LTrim(Str(Npoint))
        TextBox3.Text = LTrim(Str(Nelem))

        Call DispSet()

        Npointb = Npoint
        Nelemb = Nelem
        Nmatb = Nmat
        NboundPb = NboundP
        NboundSb = NboundS
        NBtempPb = NBtempP
        NBtempSb = NBtempS
        InitVb = InitDataV
        InitTb = InitDataT
        Nfluxb = Nflux
        Nambb = Namb
        Nradb = Nrad
        Nqintb = Nqint

    End Sub
End Class
