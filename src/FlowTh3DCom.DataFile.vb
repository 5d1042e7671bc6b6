' Moves a FlowTherm3D model between a comma-separated text file and the module-level counts and
' arrays that FlowTh3DCom shares. DfileInputU checks a two-field header, reads the scalar counts
' and flags, and re-dimensions every array from them. It then reads the sections in a fixed order,
' discarding caption lines. DfileOutU writes the same counts and sections in that same order, with
' the same number of caption lines, so a file it saves has the layout DfileInputU expects. Data
' rows use 1-based indices, and in most arrays slot 0 is left unused.
Imports System.IO

Partial Module FlowTh3DCom

    ''' <summary>
    ''' Loads a model from the file at path fxx into the shared module variables. Every section
    ''' after the counts is located only by line position, so a missing or extra line shifts all
    ''' later reads onto the wrong fields.
    ''' </summary>
    Public Sub DfileInputU(ByVal fxx As String)

        Dim sname As String
        Dim line As String
        Dim column() As String

        Dim i As Integer
        Dim j As Integer
        Dim NN As Integer
        Dim nrecord As Integer

        ' Number of viscosity coefficients after A0 for the current material, chosen from its
        ' viscosity-law code.
        Dim nboundC As Integer

        'Open file for input.
        Using objReader As New System.IO.StreamReader(fxx)

        ' The header line must split into the program-name label in column 0 and the program name
        ' in column 1; otherwise the sub shows a message and returns without changing any shared
        ' data.
        line = objReader.ReadLine()
        column = line.Split(","c)
        sname = column(0)
        If (sname <> "プログラム名") Then
            MsgBox("本ソフトのUTF-8データファイルとは違います！", , "データエラー")
            objReader.Close()
            Exit Sub
        Else
        End If

        ' Only the second field of the same header line is checked here; no new line is read.
        line = column(1)
        If (line <> "FlowTherm3D") Then
            MsgBox("データファイルが違います！", , "データエラー")
            objReader.Close()
            Exit Sub
        Else
        End If

        ' The title takes the whole second line unsplit, so it may contain commas.
        Title = objReader.ReadLine()

        ' Element connectivity is read as 20 node numbers per element, spread over two lines.
        NN = 20         ' 要素の節点数

        ' Each count line is "label,value"; only column 1 is parsed, so the label text is ignored.
        ' The sixteen count and flag lines must come in exactly the order DfileOutU writes them.
        line = objReader.ReadLine()
        column = line.Split(","c)
        Npoint = CInt(column(1))
        line = objReader.ReadLine()
        column = line.Split(","c)
        Nelem = CInt(column(1))
        line = objReader.ReadLine()
        column = line.Split(","c)
        Nmat = CInt(column(1))
        line = objReader.ReadLine()
        column = line.Split(","c)
        NboundP = CInt(column(1))
        line = objReader.ReadLine()
        column = line.Split(","c)
        NboundS = CInt(column(1))
        line = objReader.ReadLine()
        column = line.Split(","c)
        NBtempP = CInt(column(1))
        line = objReader.ReadLine()
        column = line.Split(","c)
        NBtempS = CInt(column(1))
        line = objReader.ReadLine()
        column = line.Split(","c)
        Nflux = CInt(column(1))
        line = objReader.ReadLine()
        column = line.Split(","c)
        Namb = CInt(column(1))
        line = objReader.ReadLine()
        column = line.Split(","c)
        Nrad = CInt(column(1))
        line = objReader.ReadLine()
        column = line.Split(","c)
        Nqint = CInt(column(1))

        ' These three values are presence flags: a value above 0 means the matching optional
        ' section appears near the end of the file.
        line = objReader.ReadLine()
        column = line.Split(","c)
        KBodyForce = CInt(column(1))
        line = objReader.ReadLine()
        column = line.Split(","c)
        InitDataV = CInt(column(1))
        line = objReader.ReadLine()
        column = line.Split(","c)
        InitDataT = CInt(column(1))

        ' Ndim is the number of variables per node. It bounds the per-node fix and initial-value
        ' loops, and since JfixP, VfixP, JfixS and VfixS are sized 4 per row, it must not exceed
        ' 4.
        line = objReader.ReadLine()
        column = line.Split(","c)
        Ngaus = CInt(column(1))
        line = objReader.ReadLine()
        column = line.Split(","c)
        Ndim = CInt(column(1))

        ' ReDim without Preserve allocates fresh zeroed arrays with indices 0 to n, so all data
        ' from a previously loaded model is discarded. Entries for sections that are absent from
        ' the file stay zero.
        ReDim KindMat(Nmat)
        ReDim Kvisc(Nmat)
        ReDim NNelem(Nelem, NN)
        ReDim NumMat(Nelem)
        ReDim Avisc(Nmat, 5)
        ReDim Ctherm(Nmat)
        ReDim Rlamda(Nmat)
        ReDim Rmyu(Nmat)
        ReDim Rou(Nmat)
        ReDim Xdata(Npoint)
        ReDim Ydata(Npoint)
        ReDim Zdata(Npoint)
        ReDim NrestP(NboundP)
        ReDim JfixP(NboundP, 4)
        ReDim VfixP(NboundP, 4)
        ReDim KsurfRest(NboundS, 2)
        ReDim JfixS(NboundS, 4)
        ReDim VfixS(NboundS, 4)
        ReDim NTrestP(NBtempP)
        ReDim TempFixP(NBtempP)
        ReDim KsurfTrest(NBtempS, 2)
        ReDim TempFixS(NBtempS)
        ReDim KsurfFlux(Nflux, 2)
        ReDim Pnorm(Nflux)
        ReDim KsurfAmb(Namb, 2)
        ReDim Alpha(Namb)
        ReDim TempAmb(Namb)
        ReDim KsurfRad(Nrad, 2)
        ReDim RadRate(Nrad)
        ReDim TempRad(Nrad)
        ReDim Kelemq(Nqint)
        ReDim Qint(Nqint)

        ' Vinit and TempInit are always allocated for every node, so they hold zeros when
        ' InitDataV or InitDataT is 0.
        ReDim Vinit(Npoint, Ndim)
        ReDim TempInit(Npoint)

        ' Discards the element-section caption line. Each element row is "index,material,n1..n10",
        ' so NumMat comes from column 1 and nodes 1 to 10 from columns 2 to 11.
        line = objReader.ReadLine()
        For i = 1 To Nelem
            line = objReader.ReadLine()
            column = line.Split(","c)
            NumMat(i) = CInt(column(1))
            For j = 1 To 10
                NNelem(i, j) = CInt(column(j + 1))
            Next j
            ' The second element line has no index columns: node j comes from column j-11, so node
            ' 11 is column 0 and node 20 is column 9. The leading spaces the writer puts there are
            ' tolerated by CInt.
            If (NN > 10) Then
                line = objReader.ReadLine()
                column = line.Split(","c)
                For j = 11 To NN
                    NNelem(i, j) = CInt(column(j - 11))
                Next j
            Else
            End If
        Next i

        ' 節点データの読み込み
        line = objReader.ReadLine()
        ' Node rows are "index,x,y,z". The index column is ignored, so nodes are numbered by their
        ' order in the file.
        For i = 1 To Npoint
            line = objReader.ReadLine()
            column = line.Split(","c)
            Xdata(i) = CSng(column(1))
            Ydata(i) = CSng(column(2))
            Zdata(i) = CSng(column(3))
        Next i

        ' 材料データの読み込み
        line = objReader.ReadLine()
        ' Material rows are "index,kind,density,specific heat,conductivity,viscosity,law code".
        ' Column 0 is ignored.
        For i = 1 To Nmat
            line = objReader.ReadLine()
            column = line.Split(","c)
            KindMat(i) = CInt(column(1))
            Rou(i) = CSng(column(2))
            Ctherm(i) = CSng(column(3))
            Rlamda(i) = CSng(column(4))
            Rmyu(i) = CSng(column(5))
            Kvisc(i) = CInt(column(6))

            ' A nonzero law code means three more lines follow: the formula text and the
            ' coefficient caption, both discarded, and then the coefficients A0, A1, ... starting
            ' at column 0.
            If (Kvisc(i) > 0) Then
                line = objReader.ReadLine()
                line = objReader.ReadLine()
                line = objReader.ReadLine()
                column = line.Split(","c)
                ' Laws 1 and 4 carry A0 to A2 and laws 2 and 3 carry A0 to A5. Avisc was
                ' dimensioned 0 to 5 per material to hold the six-coefficient case.
                Select Case (Kvisc(i))
                    Case 1
                        nboundC = 2
                    Case 2
                        nboundC = 5
                    Case 3
                        nboundC = 5
                    Case 4
                        nboundC = 2
                End Select
                Avisc(i, 0) = CSng(column(0))
                For j = 1 To nboundC
                    Avisc(i, j) = CSng(column(j))
                Next j
            Else
            End If
        Next i

        ' 速度・圧力固定の節点データの読み込み
        If (NboundP > 0) Then
            ' This section has a two-line caption, so two lines are discarded, matching the two
            ' caption lines DfileOutU writes.
            line = objReader.ReadLine()
            line = objReader.ReadLine()
            For i = 1 To NboundP
                line = objReader.ReadLine()
                column = line.Split(","c)
                NrestP(i) = CInt(column(1))
                For j = 1 To Ndim
                    ' Rows are "index,node,flag1,value1,flag2,value2,...". Variable j's flag is at
                    ' column 2j and its value at 2j+1; for example, j=3 reads columns 6 and 7.
                    nrecord = 2 * j
                    JfixP(i, j) = CInt(column(nrecord))
                    VfixP(i, j) = CSng(column(nrecord + 1))
                Next j
            Next i
        Else
        End If

        ' 速度・圧力固定の面データの読み込み
        If (NboundS > 0) Then
            ' The surface section also has a two-line caption. Its rows are "index,element,face"
            ' followed by flag/value pairs.
            line = objReader.ReadLine()
            line = objReader.ReadLine()
            For i = 1 To NboundS
                line = objReader.ReadLine()
                column = line.Split(","c)
                KsurfRest(i, 1) = CInt(column(1))
                KsurfRest(i, 2) = CInt(column(2))
                For j = 1 To Ndim
                    ' The pairs are shifted one column right compared with the node section
                    ' because of the extra face column: j=1 reads columns 3 and 4, and j=4 reads
                    ' columns 9 and 10.
                    nrecord = 2 * j
                    JfixS(i, j) = CInt(column(nrecord + 1))
                    VfixS(i, j) = CSng(column(nrecord + 2))
                Next j
            Next i
        Else
        End If

        ' 温度固定の節点データの読み込み
        If (NBtempP > 0) Then
            ' From here on each optional section has a single caption line. Rows are
            ' "index,node,temperature".
            line = objReader.ReadLine()
            For i = 1 To NBtempP
                line = objReader.ReadLine()
                column = line.Split(","c)
                NTrestP(i) = CInt(column(1))
                TempFixP(i) = CSng(column(2))
            Next i
        Else
        End If

        ' 温度固定の面データの読み込み
        If (NBtempS > 0) Then
            ' Rows are "index,element,face,temperature". The element and face numbers go into
            ' columns 1 and 2 of KsurfTrest.
            line = objReader.ReadLine()
            For i = 1 To NBtempS
                line = objReader.ReadLine()
                column = line.Split(","c)
                KsurfTrest(i, 1) = CInt(column(1))
                KsurfTrest(i, 2) = CInt(column(2))
                TempFixS(i) = CSng(column(3))
            Next i
        Else
        End If

        ' フラックス面データの読み込み
        If (Nflux > 0) Then
            ' Rows are "index,element,face,flux per unit area".
            line = objReader.ReadLine()
            For i = 1 To Nflux
                line = objReader.ReadLine()
                column = line.Split(","c)
                KsurfFlux(i, 1) = CInt(column(1))
                KsurfFlux(i, 2) = CInt(column(2))
                Pnorm(i) = CSng(column(3))
            Next i
        Else
        End If

        ' 熱伝達面データの読み込み
        If (Namb > 0) Then
            ' Rows are "index,element,face,coefficient,external temperature".
            line = objReader.ReadLine()
            For i = 1 To Namb
                line = objReader.ReadLine()
                column = line.Split(","c)
                KsurfAmb(i, 1) = CInt(column(1))
                KsurfAmb(i, 2) = CInt(column(2))
                Alpha(i) = CSng(column(3))
                TempAmb(i) = CSng(column(4))
            Next i
        Else
        End If

        ' 放射面データの読み込み
        If (Nrad > 0) Then
            ' Rows are "index,element,face,radiation coefficient,external temperature".
            line = objReader.ReadLine()
            For i = 1 To Nrad
                line = objReader.ReadLine()
                column = line.Split(","c)
                KsurfRad(i, 1) = CInt(column(1))
                KsurfRad(i, 2) = CInt(column(2))
                RadRate(i) = CSng(column(3))
                TempRad(i) = CSng(column(4))
            Next i
        Else
        End If

        ' 内部発熱データの読み込み
        If (Nqint > 0) Then
            ' Rows are "index,element,heat generation rate". The element number goes into Kelemq.
            line = objReader.ReadLine()
            For i = 1 To Nqint
                line = objReader.ReadLine()
                column = line.Split(","c)
                Kelemq(i) = CInt(column(1))
                Qint(i) = CSng(column(2))
            Next i
        Else
        End If

        ' 物体力の加速度の読み込み
        If (KBodyForce > 0) Then
            ' After the caption, one line holds the X, Y and Z accelerations from column 0 with no
            ' index column. Accel is not re-dimensioned here, so its size comes from its
            ' declaration.
            line = objReader.ReadLine()
            line = objReader.ReadLine()
            column = line.Split(","c)
            Accel(1) = CSng(column(0))
            Accel(2) = CSng(column(1))
            Accel(3) = CSng(column(2))
        Else
            ' Without body force the acceleration is explicitly zeroed, so a value from a
            ' previously loaded file cannot carry over.
            Accel(1) = 0.0F
            Accel(2) = 0.0F
            Accel(3) = 0.0F
        End If

        ' 速度・圧力の初期値データの読み込み
        If (InitDataV > 0) Then
            ' The initial-value section has one row per node in node order: "index,v1..vNdim".
            ' Variable j is read from column j.
            line = objReader.ReadLine()
            For i = 1 To Npoint
                line = objReader.ReadLine()
                column = line.Split(","c)
                For j = 1 To Ndim
                    Vinit(i, j) = CSng(column(j))
                Next j
            Next i
        Else
        End If

        ' 温度の初期値データの読み込み
        If (InitDataT > 0) Then
            ' Initial-temperature rows are "index,temperature", one per node.
            line = objReader.ReadLine()
            For i = 1 To Npoint
                line = objReader.ReadLine()
                column = line.Split(","c)
                TempInit(i) = CSng(column(1))
            Next i
        Else
        End If

        End Using

    End Sub

    ''' <summary>
    ''' Saves the shared model data to the file at path fxx, overwriting it, in the layout
    ''' DfileInputU reads. Number fields are formatted with Str, which puts a leading space before
    ''' non-negative values and always uses a period as the decimal point.
    ''' </summary>
    Public Sub DfileOutU(ByVal fxx As String)

        Dim line As String
        Dim strVisc As String = ""

        Dim i As Integer
        Dim j As Integer
        Dim nboundC As Integer

        ' A StreamWriter opened from a path writes UTF-8. This sub has no Using block, so the
        ' Close call below is what flushes the buffered text to disk.
        Dim objWriter As New System.IO.StreamWriter(fxx)

        ' The label and program name written here are exactly the two header fields DfileInputU
        ' checks.
        line = "プログラム名,FlowTherm3D"
        objWriter.WriteLine(line)
        objWriter.WriteLine(Title)

        ' The sixteen "label,value" lines below must keep this order, since the reader takes the
        ' values by position and ignores the labels.
        line = "節点数," & Str(Npoint)
        objWriter.WriteLine(line)
        line = "要素数," & Str(Nelem)
        objWriter.WriteLine(line)
        line = "材料データ数," & Str(Nmat)
        objWriter.WriteLine(line)
        line = "速度・圧力固定の節点数," & Str(NboundP)
        objWriter.WriteLine(line)
        line = "速度・圧力固定の面の数," & Str(NboundS)
        objWriter.WriteLine(line)
        line = "温度固定節点数," & Str(NBtempP)
        objWriter.WriteLine(line)
        line = "温度固定の面の数," & Str(NBtempS)
        objWriter.WriteLine(line)
        line = "熱流束境界の面の数," & Str(Nflux)
        objWriter.WriteLine(line)
        line = "熱伝達境界の面の数," & Str(Namb)
        objWriter.WriteLine(line)
        line = "熱放射境界の面の数," & Str(Nrad)
        objWriter.WriteLine(line)
        line = "内部発熱の要素の数," & Str(Nqint)
        objWriter.WriteLine(line)

        line = "物体力の有無（0:なし、1:有り）," & Str(KBodyForce)
        objWriter.WriteLine(line)
        line = "速度・圧力の初期値データの有無," & Str(InitDataV)
        objWriter.WriteLine(line)
        line = "温度の初期値データの有無," & Str(InitDataT)
        objWriter.WriteLine(line)

        line = "ガウス積分点数," & Str(Ngaus)
        objWriter.WriteLine(line)
        line = "１節点当りの変数の数," & Str(Ndim)
        objWriter.WriteLine(line)

        ' One caption line, then two lines per element. The first line holds the index, the
        ' material and nodes 1 to 10.
        objWriter.WriteLine("要素データ (要素番号、材料番号、20節点番号)")
        For i = 1 To Nelem
            line = Str(i) & "," & Str(NumMat(i))
            For j = 1 To 10
                line = line & "," & Str(NNelem(i, j))
            Next j
            objWriter.WriteLine(line)

            ' The continuation line has no index column; it begins with indentation and node 11.
            ' All 20 nodes are written regardless of the reader's per-element node count.
            line = "    " & Str(NNelem(i, 11))
            For j = 12 To 20
                line = line & "," & Str(NNelem(i, j))
            Next j
            objWriter.WriteLine(line)
        Next i

        line = "節点データ（節点番号、Ｘ座標、Ｙ座標、Ｚ座標）"
        objWriter.WriteLine(line)
        For i = 1 To Npoint
            line = Str(i)
            ' A comma followed by padding spaces separates the fields. The reader splits on the
            ' comma alone, and the numeric conversions accept the surrounding spaces.
            line = line & ",  " & Str(Xdata(i))
            line = line & ",  " & Str(Ydata(i))
            line = line & ",  " & Str(Zdata(i))
            objWriter.WriteLine(line)
        Next i

        line = "材料データ（材料番号、区分(0:流体 1:壁)、密度、比熱、熱伝導率、"
        line = line & "粘度（基準）、粘度式の種類）"
        objWriter.WriteLine(line)
        For i = 1 To Nmat
            line = Str(i) & ",  " & Str(KindMat(i))
            line = line & ",  " & Str(Rou(i))
            line = line & ",  " & Str(Ctherm(i))
            line = line & ",  " & Str(Rlamda(i))
            line = line & ",  " & Str(Rmyu(i))
            line = line & ",  " & Str(Kvisc(i))
            objWriter.WriteLine(line)

            ' For a nonzero law code, three extra lines are written after the material row: the
            ' formula text, the coefficient caption and the coefficients. The reader discards the
            ' first two.
            If (Kvisc(i) > 0) Then
                Select Case (Kvisc(i))
                    Case 1
                        strVisc = "(1)η=A0*EXP(A1*Temp)*(GD^A2)"
                        line = "  A0、A1、A2="
                        nboundC = 2
                    Case 2
                        strVisc = "(2)LGT(η)=A0+A1*LGT(GD)+A2*Temp"
                        strVisc = strVisc & "+A3*(LGT(GD)^2)+A4*LGT(GD)*Temp+A5*(Temp^2)"
                        line = "  A0、A1、A2、A3、A4、A5="
                        nboundC = 5
                    Case 3
                        strVisc = "(3)LOG(η)=A0+A1*LOG(GD)+A2*Temp"
                        strVisc = strVisc & "+A3*(LOG(GD)^2)+A4*LOG(GD)*Temp+A5*(Temp^2)"
                        line = "  A0、A1、A2、A3、A4、A5="
                        nboundC = 5
                    Case 4
                        strVisc = "(4)η=A0+A1*Temp+A2+Temp^2"
                        line = "  A0、A1、A2="
                        nboundC = 2
                End Select
                objWriter.WriteLine(strVisc)
                objWriter.WriteLine(line)
                ' A0 is written first without a leading comma, so on reading it lands in column 0.
                line = Str(Avisc(i, 0))
                For j = 1 To nboundC
                    line = line & ",  " & Str(Avisc(i, j))
                Next j
                objWriter.WriteLine(line)
            Else
            End If
        Next i

        ' The caption is split over two WriteLine calls to match the two lines the reader discards
        ' for this section.
        If (NboundP > 0) Then
            objWriter.WriteLine("速度・圧力固定の節点データ")
            line = "（節点固定番号、節点番号、U拘束、U値、V拘束、V値、"
            line = line & "W拘束、W値、P拘束、P値）"
            objWriter.WriteLine(line)
            For i = 1 To NboundP
                ' The index column written here is skipped by the reader, which takes the node
                ' from column 1 and then the flag/value pairs.
                line = Str(i) & ",  " & Str(NrestP(i))
                For j = 1 To Ndim
                    line = line & ",   " & Str(JfixP(i, j))
                    line = line & ",   " & Str(VfixP(i, j))
                Next j
                objWriter.WriteLine(line)
            Next i
        Else
        End If

        ' As with the node fixes, this section has two caption lines. Each row continues with the
        ' element and face numbers before the flag/value pairs.
        If (NboundS > 0) Then
            objWriter.WriteLine("速度・圧力固定の面のデータ")
            line = "（面固定番号、要素番号、面番号、U拘束、U値、"
            line = line & "V拘束、V値、W拘束、W値、P拘束、P値）"
            objWriter.WriteLine(line)
            For i = 1 To NboundS
                line = Str(i)
                For j = 1 To 2
                    line = line & ",  " & Str(KsurfRest(i, j))
                Next j
                For j = 1 To Ndim
                    line = line & ",   " & Str(JfixS(i, j))
                    line = line & ",   " & Str(VfixS(i, j))
                Next j
                objWriter.WriteLine(line)
            Next i
        Else
        End If

        ' Single-line caption, which the reader skips with one ReadLine.
        If (NBtempP > 0) Then
            objWriter.WriteLine("温度固定の節点データ（節点固定番号、節点番号、温度）")
            For i = 1 To NBtempP
                line = Str(i) & ",  " & Str(NTrestP(i))
                line = line & ",  " & Str(TempFixP(i))
                objWriter.WriteLine(line)
            Next i
        Else
        End If

        ' The caption text is joined into one string before writing, so it still occupies a single
        ' line.
        If (NBtempS > 0) Then
            line = "温度固定の面のデータ（面固定番号、要素番号、面番号、"
            line = line & "温度）"
            objWriter.WriteLine(line)
            For i = 1 To NBtempS
                line = Str(i)
                For j = 1 To 2
                    line = line & ",  " & Str(KsurfTrest(i, j))
                Next j
                line = line & ",  " & Str(TempFixS(i))
                objWriter.WriteLine(line)
            Next i
        Else
        End If

        ' Each row is the index, the element and face from KsurfFlux, and then the flux.
        If (Nflux > 0) Then
            line = "熱流束データ（熱流束番号、要素番号、面番号、"
            line = line & "熱流束（単位面積当り））"
            objWriter.WriteLine(line)
            For i = 1 To Nflux
                line = Str(i)
                For j = 1 To 2
                    line = line & ",  " & Str(KsurfFlux(i, j))
                Next j
                line = line & ",  " & Str(Pnorm(i))
                objWriter.WriteLine(line)
            Next i
        Else
        End If

        ' Each row is the index, element and face, followed by the coefficient and the external
        ' temperature.
        If (Namb > 0) Then
            line = "熱伝達データ（熱伝達番号、要素番号、面番号、熱伝達係数、外部温度）"
            objWriter.WriteLine(line)
            For i = 1 To Namb
                line = Str(i)
                For j = 1 To 2
                    line = line & ",  " & Str(KsurfAmb(i, j))
                Next j
                line = line & ",  " & Str(Alpha(i))
                line = line & ",  " & Str(TempAmb(i))
                objWriter.WriteLine(line)
            Next i
        Else
        End If

        ' Same layout as the heat-transfer rows, using the radiation coefficient and radiation
        ' temperature.
        If (Nrad > 0) Then
            line = "熱放射データ（熱放射番号、要素番号、面番号、放射係数、外の温度）"
            objWriter.WriteLine(line)
            For i = 1 To Nrad
                line = Str(i)
                For j = 1 To 2
                    line = line & ",  " & Str(KsurfRad(i, j))
                Next j
                line = line & ",  " & Str(RadRate(i))
                line = line & ",  " & Str(TempRad(i))
                objWriter.WriteLine(line)
            Next i
        Else
        End If

        ' Each row is the index, the heating element and its rate.
        If (Nqint > 0) Then
            line = "内部発熱データ（内部発熱番号、要素番号、内部発熱率）"
            objWriter.WriteLine(line)
            For i = 1 To Nqint
                line = Str(i) & ",  " & Str(Kelemq(i))
                line = line & ",  " & Str(Qint(i))
                objWriter.WriteLine(line)
            Next i
        Else
        End If

        ' The accelerations go on one line with no index column, which is why the reader parses
        ' them from column 0.
        If (KBodyForce > 0) Then
            objWriter.WriteLine("物体力の加速度（X方向、Y方向、Z方向）")
            line = Str(Accel(1)) & ",  " & Str(Accel(2)) & ",  " & Str(Accel(3))
            objWriter.WriteLine(line)
        Else
        End If

        ' One row per node with its Ndim initial values. The reader expects exactly Npoint rows
        ' after this caption.
        If (InitDataV > 0) Then
            line = "節点番号、初期速度U、初期速度V、初期速度W、初期圧力P"
            objWriter.WriteLine(line)
            For i = 1 To Npoint
                line = Str(i)
                For j = 1 To Ndim
                    line = line & ",  " & Str(Vinit(i, j))
                Next
                objWriter.WriteLine(line)
            Next
        Else
        End If

        ' One row per node, giving only the index and the initial temperature.
        If (InitDataT > 0) Then
            line = "節点番号、初期温度T"
            objWriter.WriteLine(line)
            For i = 1 To Npoint
                line = Str(i)
                line = line & ",  " & Str(TempInit(i))
                objWriter.WriteLine(line)
            Next
        Else
        End If

        ' The completion message is shown only after the writer has been closed.
        objWriter.Close()

        line = "データをファイルへ保存しました。"
        MsgBox(line, , "ファイル保存完了")

    End Sub

End Module 'FlowTh3DCom
