' Edits the boundary and load records of a 3D flow and heat model that are kept in shared arrays,
' chosen by KmouseDset: 1 node and 2 face velocity/pressure fixes, 3 node and 4 face temperature
' fixes, 5 heat flux, 6 heat transfer, 7 radiation and 8 internal heat generation. When
' KDrawDatMod is 0, the load handler first runs a setCheck routine, which collects the records
' tied to the clicked element, face or its nodes into Ndata and KDset. It then runs a DatDisp
' routine, which shows those records in DataGrid1 above one add row of zeros. Button1 then runs
' the matching DatStore, which writes rows back through KDset, appends the add row when its number
' is positive and squeezes out records numbered negative. In the other mode a one-row value table
' is shown, and the StoreS routines add records, or remove them from Button3, one per flagged
' element, face or node. Ndata, KDset and Dtx carry state from display to store, so a store must
' run against the table built for the same KmouseDset.
Imports System

Public Class FlowTh3DDraw2
    ''' <summary>
    ''' Count of existing records shown above the add row, set by the setCheck routines. The add row
    ''' therefore sits at zero-based grid row Ndata, which each DatStore reads as Dtx.Rows(Ndata).
    ''' The face checks leave it at 0 or 1, while the node and element checks can count higher.
    ''' </summary>
    Private Ndata As Integer                              ' データ数
    ''' <summary>
    ''' 1-based map from grid row to record index: grid row k - 1 edits record KDset(k) of the
    ''' current list. Only entries 1 to Ndata are used, and when Ndata is 0 the array is left as it
    ''' was.
    ''' </summary>
    Private KDset() As Integer                            ' データ格納数
    ''' <summary>
    ''' Table bound to DataGrid1. Each display routine replaces it, and the store routines read the
    ''' edits back by row and column position. The column order a display routine builds is
    ''' therefore what its store routine relies on.
    ''' </summary>
    Private Dtx As New DataTable   ' データ格納用
    '-------------------------　各種境界設定用　-------------------------
    '   Ndata   : デ－タの数
    '   Kdset(k): データベースのセット番号
    '   Dtx     : データセット用

    Private Sub AmbDatDisp()
        ' Builds the heat-transfer grid: one row per matched record showing its record index,
        ' element, face, coefficient and outside temperature, then the add row. Column 0 is only
        ' for display: AmbDatStore never reads it back, so editing it changes nothing.
        Dim k, j, kset As Integer
        Dim Cx As String
        Dim Dtable As New DataTable()
        '------------------------- 熱伝達境界データ表示 -------------------------
        Label1.Text = "熱伝達境界の入力"
        Label2.Text = ""
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Label4.Visible = True

        ' Room for Ndata matched rows plus one add row. MinimumCapacity only reserves space and
        ' does not limit how many rows the table may hold.
        Dtable.MinimumCapacity = Ndata + 1 ' １記録配列の設定

        ' テーブルへの項目設定
        Dtable.Columns.Add("番号", GetType(String))
        Dtable.Columns.Add("要素番号", GetType(String))
        Dtable.Columns.Add("面番号", GetType(String))
        Dtable.Columns.Add("伝達係数", GetType(String))
        Dtable.Columns.Add("外部温度", GetType(String))

        If Ndata > 0 Then
            For k = 1 To Ndata
                Dim dr As DataRow
                dr = Dtable.NewRow() ' データ行を新規作成
                ' kset is the record's position in the KsurfAmb, Alpha and TempAmb arrays. The j
                ' loop puts that index in column 0 and KsurfAmb(kset, 1) and KsurfAmb(kset, 2) in
                ' columns 1 and 2.
                kset = KDset(k)
                For j = 0 To 2
                    If j = 0 Then
                        Cx = Str(kset)
                    Else
                        Cx = Str(KsurfAmb(kset, j))
                    End If
                    dr(j) = Cx
                Next

                dr(3) = Str(Alpha(kset))
                dr(4) = Str(TempAmb(kset))
                Dtable.Rows.Add(dr) ' テーブルにデータを追加
            Next
        End If

        Dim dr1 As DataRow = Dtable.NewRow()
        ' The add row is labelled with the index a new record would receive, Namb + 1, so with 4
        ' stored records it shows 5. Its element is 0, so pressing 設定 without typing anything
        ' appends nothing, because AmbDatStore appends only when that cell reads above 0.
        kset = Namb + 1
        For j = 0 To 2
            If j = 0 Then
                Cx = Str(kset)
            Else
                Cx = Str(0)
            End If
            dr1(j) = Cx
        Next
        dr1(3) = Str(0)
        dr1(4) = Str(0)

        Dtable.Rows.Add(dr1) ' テーブルにデータを追加

        Dtx = Dtable
        DataGrid1.DataSource = Dtx ' データの設定
    End Sub
    Private Sub AmbDatDispS()
        ' Batch-mode heat-transfer table: one row with the coefficient in column 0 and the outside
        ' temperature in column 1, the positions AmbDatStoreS(0) reads from Dtx.Rows(0). Label4 is
        ' hidden here and shown by the single-record view.
        Dim Dtable As New DataTable() ' テーブル作成
        '------------------------- 熱伝達境界データ表示 -------------------------
        Label1.Text = "熱伝達境界の入力"
        Label2.Text = ""
        Label3.Text = ""
        Label4.Visible = False

        Dtable.MinimumCapacity = 1 ' １記録配列の設定

        ' テーブルへの項目設定
        Dtable.Columns.Add("伝達係数", GetType(String))
        Dtable.Columns.Add("外部温度", GetType(String))

        Dim dr1 As DataRow = Dtable.NewRow()

        dr1(0) = Str(0)
        dr1(1) = Str(0)

        Dtable.Rows.Add(dr1) ' テーブルにデータを追加

        Dtx = Dtable
        DataGrid1.DataSource = Dtx ' データの設定
    End Sub
    Private Sub AmbDatStore() '  「設定」ボタンがクリックされた場合の処理
        ' Writes the edited heat-transfer rows back, appends the add row, then removes marked
        ' records. Edits are written first, while KDset still points at unchanged positions.
        ' Appending adds at the end and cannot shift them. The removal pass runs last because it
        ' renumbers records.
        Dim k, jset, Nnew, i, j As Integer

        '------------------------- 熱伝達境界データ格納 -------------------------
        If Ndata > 0 Then
            For kk = 1 To Ndata
                ' DataTable rows are zero-based while KDset is 1-based, so record KDset(kk) is
                ' edited from row kk - 1.
                k = kk - 1
                jset = KDset(kk)
                For kd = 1 To 2
                    ' Val parses the cell text and the result is rounded into an Integer, so 3.6
                    ' becomes 4 and text that does not start with a number becomes 0. The element
                    ' and face typed here overwrite the record, so a record can be moved to
                    ' another face by editing these cells.
                    KsurfAmb(jset, kd) = Val(Dtx.Rows(k).Item(kd))
                Next
                If KsurfAmb(jset, 1) >= 0 Then
                    Nnew = Nnew + 1
                End If
                Alpha(jset) = Val(Dtx.Rows(k).Item(3))
                TempAmb(jset) = Val(Dtx.Rows(k).Item(4))
            Next
        End If

        Dim kelem As Integer
        ' Grid row Ndata is the add row built by AmbDatDisp; its column 1 holds the element number
        ' for a new record.
        kelem = Val(Dtx.Rows(Ndata).Item(1))    ' 強制外部境界要素番号

        ' ReDim without Preserve clears an array, and Preserve cannot grow the first dimension of
        ' KsurfAmb(Namb, 2). The existing records are therefore copied to scratch arrays, the
        ' globals are reallocated one larger and the copies restored before the new record is
        ' written at the end.
        If kelem > 0 Then
            Dim KJset(,) As Integer
            ReDim KJset(Namb, 2)
            Dim AlphaX(), TempAmbX() As Single
            ReDim AlphaX(Namb)
            ReDim TempAmbX(Namb)

            For i = 1 To Namb
                For j = 1 To 2
                    KJset(i, j) = KsurfAmb(i, j)
                Next
                AlphaX(i) = Alpha(i)
                TempAmbX(i) = TempAmb(i)
            Next

            Nnew = Namb + 1
            ReDim KsurfAmb(Nnew, 2)
            ReDim Alpha(Nnew)
            ReDim TempAmb(Nnew)
            For i = 1 To Namb
                For j = 1 To 2
                    KsurfAmb(i, j) = KJset(i, j)
                Next
                ' 従来格納分の壁面境界の設定
                Alpha(i) = AlphaX(i)
                TempAmb(i) = TempAmbX(i)    ' 外部温度
            Next
            ' Example: with Namb = 3 and an add row of element 12, face 2, coefficient 10 and
            ' temperature 20, record 4 becomes (12, 2, 10, 20) and Namb and Nambb both become 4.
            KsurfAmb(Nnew, 1) = kelem
            KsurfAmb(Nnew, 2) = Val(Dtx.Rows(Ndata).Item(2))    ' 外部面番号
            Alpha(Nnew) = Val(Dtx.Rows(Ndata).Item(3))
            TempAmb(Nnew) = Val(Dtx.Rows(Ndata).Item(4))
            Namb = Nnew
            Nambb = Nnew
        End If

        ' Removal pass: a record is kept when its element number is 0 or more, so only negative
        ' numbers such as the -1 named in Label3 delete. A row left at 0 stays as a record with
        ' element 0.
        Nnew = 0
        For i = 1 To Namb
            If KsurfAmb(i, 1) >= 0 Then
                Nnew = Nnew + 1
            End If
        Next

        ' The arrays are rebuilt only when something was marked: survivors are copied out, the
        ' globals are reallocated to exactly Nnew entries and refilled in their original order.
        ' Example: elements (7, -1, 9, 4) give Nnew = 3 and the list (7, 9, 4), so old records 3
        ' and 4 become 2 and 3.
        If Nnew < Namb Then
            Dim KsurfAmbX(,) As Integer
            ReDim KsurfAmbX(Namb, 2)
            Dim AlphaX(), TempAmbX() As Single
            ReDim AlphaX(Namb)
            ReDim TempAmbX(Namb)
            For i = 1 To Namb
                For j = 1 To 2
                    KsurfAmbX(i, j) = KsurfAmb(i, j)
                Next
                AlphaX(i) = Alpha(i)
                TempAmbX(i) = TempAmb(i)
            Next
            ReDim KsurfAmb(Nnew, 2)
            ReDim Alpha(Nnew)
            ReDim TempAmb(Nnew)
            Nnew = 0
            For i = 1 To Namb
                If KsurfAmbX(i, 1) >= 0 Then
                    Nnew = Nnew + 1
                    For j = 1 To 2
                        KsurfAmb(Nnew, j) = KsurfAmbX(i, j)
                    Next
                    Alpha(Nnew) = AlphaX(i)
                    TempAmb(Nnew) = TempAmbX(i)
                End If
            Next
            Namb = Nnew
            Nambb = Nnew
        End If
    End Sub
    Private Sub AmbDatStoreS(kind As Integer)
        ' Batch heat-transfer update. With kind 0 it appends one record for each element face
        ' flagged in KAppSide, all with the coefficient and temperature from row 0 of the batch
        ' table. With any other kind it removes the stored records whose element and face are
        ' flagged.
        Dim kset, kelem, kmax As Integer
        Dim DupFlg As Integer     ' 重複フラグ
        Dim BDupFlg As Integer     ' 重複フラグ
        Dim k, j As Integer
        kmax = 6
        '------------------------- 熱伝達境界データ格納 -------------------------
        If kind = 0 Then
            Dim Alp, Tmp As Single
            Alp = Val(Dtx.Rows(0).Item(0))
            Tmp = Val(Dtx.Rows(0).Item(1))

            Dim Nnew, Nmax, i As Integer
            Nmax = Namb
            ' 新たな境界の数
            For i = 1 To Nelem
                For j = 1 To kmax
                    If KAppSide(i, j) > 0 Then
                        Nmax = Nmax + 1
                    End If
                Next
            Next
            ' Same copy, reallocate and restore sequence as in AmbDatStore, here growing by all
            ' flagged faces at once.
            Dim KsurfAmbX(,) As Integer
            ReDim KsurfAmbX(Namb, 2)
            Dim AlpX(), TmpX() As Single
            ReDim AlpX(Namb)
            ReDim TmpX(Namb)
            ' 従来格納分の壁面境界の設定（退避）
            For i = 1 To Namb
                For j = 1 To 2
                    KsurfAmbX(i, j) = KsurfAmb(i, j)
                Next
                AlpX(i) = Alpha(i)
                TmpX(i) = TempAmb(i)

            Next
            ReDim KsurfAmb(Nmax, 2)
            ReDim Alpha(Nmax)
            ReDim TempAmb(Nmax)
            ' 従来格納分の壁面境界の設定（復元）
            For i = 1 To Namb
                For j = 1 To 2
                    KsurfAmb(i, j) = KsurfAmbX(i, j)
                Next
                Alpha(i) = AlpX(i)
                TempAmb(i) = TmpX(i)
            Next
            ' 新たな境界の設定
            Nnew = Namb
            ' Example: Namb = 2 and element 5 flagged on sides 1 and 3 give Nmax = 4. Records 3
            ' and 4 become (5, 1) and (5, 3), each with coefficient Alp and temperature Tmp. A
            ' face that already has a record is appended again at this point.
            For i = 1 To Nelem
                For j = 1 To kmax
                    If KAppSide(i, j) > 0 Then
                        Nnew = Nnew + 1
                        KsurfAmb(Nnew, 1) = i
                        KsurfAmb(Nnew, 2) = j
                        Alpha(Nnew) = Alp
                        TempAmb(Nnew) = Tmp
                    End If
                Next
            Next
            ' Namb is raised to the filled count, and the list, which may hold the same face
            ' twice, is then passed to AmbDatDupCheck with BDupFlg.
            Namb = Nnew
            Nambb = Nnew

            ' 重複節点のチェック
            Call AmbDatDupCheck(BDupFlg)
        Else    ' 全部削除
            ' Delete-all branch: each stored record whose element and face equal a flagged (i, j)
            ' pair is marked by setting its element to 0. No record is removed until the
            ' compaction below.
            Dim inew As Integer
            For i = 1 To Nelem
                For j = 1 To kmax
                    If KAppSide(i, j) > 0 Then
                        For inew = 1 To Namb
                            kset = KsurfAmb(inew, 1)
                            kelem = KsurfAmb(inew, 2)
                            If kset = i And kelem = j Then
                                KsurfAmb(inew, 1) = 0
                            End If
                        Next
                    End If
                Next
            Next
            ' Compaction in place: records with an element above 0 are moved forward in order.
            ' Because 0 marks deletion here, a record that already had element 0 is dropped too.
            ' Only the counts shrink; the arrays keep their old length, and entries past the new
            ' count are not cleared.
            inew = 0
            For i = 1 To Namb
                If KsurfAmb(i, 1) > 0 Then
                    inew = inew + 1
                    KsurfAmb(inew, 1) = KsurfAmb(i, 1)
                    KsurfAmb(inew, 2) = KsurfAmb(i, 2)
                    Alpha(inew) = Alpha(i)
                    TempAmb(inew) = TempAmb(i)
                End If
            Next
            Namb = inew
            Nambb = inew
        End If
    End Sub
    Private Sub AmbSetCheck()
        ' Finds the heat-transfer record on the clicked element and face (KmouseElem, KmouseSurf).
        ' The search stops at the first match, so Ndata is 0 or 1 and at most one record is shown
        ' even if the face was stored twice.
        Dim kNdata, k, kset As Integer

        '---------------------- 境界デ－タが設定されているかのチェック ----------------
        kNdata = 0
        kset = 0
        If Namb > 0 Then
            For k = 1 To Namb
                If KsurfAmb(k, 1) = KmouseElem And KsurfAmb(k, 2) = KmouseSurf Then
                    kNdata = 1
                    kset = k
                    Exit For
                End If
            Next k
        End If
        Ndata = kNdata
        ' KDset is reallocated only when a record was found. With Ndata = 0 the display shows just
        ' the add row.
        If Ndata > 0 Then
            ReDim KDset(1)
            KDset(1) = kset
        End If
    End Sub
    '---------------------------  節点拘束条件設定用　--------------------------
    '   Ndata   : デ－タの数
    '   Kdset(k): データベースのセット番号
    '   Dtx     : データセット用

    Private Sub BDatDisp()
        ' Builds the node-fix grid: column 0 holds the record index and column 1 the node number.
        ' Then comes a fix flag followed by a value for each of the Ndim components, headed U, V,
        ' W and P in that order.
        Dim Cx, Cd1, Cd2 As String

        Dim Dtable As New DataTable()  ' 節点条件テーブル
        '------------------------- 節点拘束条件データ表示 -------------------------
        Dim k, j, kset, j2 As Integer
        Cx = "" : Cd1 = "" : Cd2 = ""
        Label1.Text = "速度・圧力固定の節点の入力"
        Label2.Text = "［拘束値］0：固定しない、 1：固定する"
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"
        Dtable.MinimumCapacity = Ndata + 1 ' １記録配列の設定

        ' テーブルへの項目設定
        Dtable.Columns.Add("固定番号", GetType(String))
        Dtable.Columns.Add("節点番号", GetType(String))

        ' Components take columns 2j and 2j + 1. With Ndim = 4, U uses 2 and 3, V 4 and 5, W 6 and
        ' 7, and P 8 and 9. BDatStore reads the same positions, and the headings cover up to four
        ' components.
        For j = 1 To Ndim
            Select Case j
                Case 1
                    Cd1 = "U拘束" : Cd2 = "U値"
                Case 2
                    Cd1 = "V拘束" : Cd2 = "V値"
                Case 3
                    Cd1 = "W拘束" : Cd2 = "W値"
                Case 4
                    Cd1 = "P拘束" : Cd2 = "P値"
            End Select

            Dtable.Columns.Add(Cd1, GetType(String))
            Dtable.Columns.Add(Cd2, GetType(String))
        Next

        If Ndata > 0 Then
            For k = 1 To Ndata
                Dim dr As DataRow
                dr = Dtable.NewRow() ' データ行を新規作成
                kset = KDset(k)
                dr(0) = Str(kset)
                dr(1) = Str(NrestP(kset))
                For j = 1 To Ndim
                    j2 = 2 * j
                    dr(j2) = Str(JfixP(kset, j))
                    dr(j2 + 1) = Str(VfixP(kset, j))
                Next
                Dtable.Rows.Add(dr) ' テーブルにデータを追加
            Next
        End If


        ' データ行を新規作成
        Dim dr1 As DataRow = Dtable.NewRow()

        ' The add row shows the index NboundP + 1 and zeros for the node, each flag and each
        ' value. BDatStore appends it only if a node number above 0 is typed.
        kset = NboundP + 1
        dr1(0) = Str(kset)          ' 固定番号
        dr1(1) = Str(0)             ' 節点番号
        For j = 1 To Ndim
            j2 = 2 * j
            dr1(j2) = Str(0)
            dr1(j2 + 1) = Str(0)
        Next

        Dtable.Rows.Add(dr1)
        Dtx = Dtable
        DataGrid1.DataSource = Dtx ' データの設定
    End Sub
    Private Sub BDatDispS()
        ' Batch node-fix table with just the 2 × Ndim flag and value columns, and no index or node
        ' column. It sets no Label1 or Label2 text; the load handler sets those before calling it.
        ' It also serves the face-fix batch mode, whose store reads the same layout.
        Dim Cd1, Cd2 As String
        Dim j2 As Integer

        Dim Dtable As New DataTable()  ' 節点条件テーブル
        '------------------------- 節点拘束条件データ表示 -------------------------
        Dim j As Integer
        Cd1 = "" : Cd2 = ""
        Label3.Text = ""
        Label4.Visible = False
        Dtable.MinimumCapacity = 1 ' １記録配列の設定

        For j = 1 To Ndim
            Select Case j
                Case 1
                    Cd1 = "U拘束" : Cd2 = "U値"
                Case 2
                    Cd1 = "V拘束" : Cd2 = "V値"
                Case 3
                    Cd1 = "W拘束" : Cd2 = "W値"
                Case 4
                    Cd1 = "P拘束" : Cd2 = "P値"
            End Select

            Dtable.Columns.Add(Cd1, GetType(String))
            Dtable.Columns.Add(Cd2, GetType(String))
        Next

        Dim dr1 As DataRow = Dtable.NewRow()
        ' Columns are zero-based here, so component j occupies columns 2(j - 1) and 2(j - 1) + 1,
        ' the positions BDatStoreS and BSDatStoreS read from row 0.
        For j = 1 To 2 * Ndim
            dr1(j - 1) = Str(0)
        Next

        Dtable.Rows.Add(dr1)

        Dtx = Dtable
        DataGrid1.DataSource = Dtx ' データの設定
    End Sub
    Private Sub BDatStore()
        ' Writes edited node-fix rows back through KDset, appends the add row when its node number
        ' is positive, then drops records whose node number was set negative. Each record spans
        ' NrestP plus rows of Ndim entries in JfixP and VfixP, and these are moved together so
        ' they stay aligned by index.
        Dim kset, k, j, j2, kelem As Integer

        '------------------------- 節点拘束条件データ格納 -------------------------
        If Ndata > 0 Then
            For kk = 1 To Ndata
                k = kk - 1                            ' データ表の行に合わせる
                kset = KDset(kk)                      ' 節点番号，規制パターン入力
                ' The node number in column 1 replaces the record's node; typing -1 here marks the
                ' record for the removal pass below.
                NrestP(kset) = Val(Dtx.Rows(k).Item(1))
                For j = 1 To Ndim
                    j2 = 2 * j
                    JfixP(kset, j) = Val(Dtx.Rows(k).Item(j2))  ' 規制種別
                    VfixP(kset, j) = Val(Dtx.Rows(k).Item(j2 + 1))  ' 規制値取得
                Next
            Next
        End If

        Dim kpoint As Integer
        ' The add row is grid row Ndata, and its column 1 is the node for the new record.
        kpoint = Val(Dtx.Rows(Ndata).Item(1))    ' 節点拘束追加要素

        ' Grows the three arrays by one through scratch copies, since the first dimension of JfixP
        ' and VfixP cannot be changed with Preserve. Example: NboundP = 2 and node 15 typed with U
        ' flag 1 and value 0.5 give record 3 with node 15, JfixP(3, 1) = 1 and VfixP(3, 1) = 0.5.
        If kpoint > 0 Then
            Dim Nnew As Integer
            Dim NrestX() As Integer                     '仮設定用
            ReDim NrestX(NboundP)                       '仮設定用メモリ（節点拘束）
            Dim JfixX(,) As Integer
            Dim VfixX(,) As Single
            ReDim JfixX(NboundP, Ndim)
            ReDim VfixX(NboundP, Ndim)

            For k = 1 To NboundP
                NrestX(k) = NrestP(k)
                For j = 1 To Ndim
                    JfixX(k, j) = JfixP(k, j)
                    VfixX(k, j) = VfixP(k, j)
                Next
            Next
            ' 領域を広げる
            Nnew = NboundP + 1
            ReDim NrestP(Nnew)
            ReDim JfixP(Nnew, Ndim)
            ReDim VfixP(Nnew, Ndim)
            For k = 1 To NboundP
                NrestP(k) = NrestX(k)
                For j = 1 To Ndim
                    JfixP(k, j) = JfixX(k, j)
                    VfixP(k, j) = VfixX(k, j)
                Next
            Next
            ' 新たに設定
            NrestP(Nnew) = kpoint
            For j = 1 To Ndim
                j2 = 2 * j
                JfixP(Nnew, j) = Val(Dtx.Rows(Ndata).Item(j2))
                VfixP(Nnew, j) = Val(Dtx.Rows(Ndata).Item(j2 + 1))
            Next
            NboundP = Nnew
            NboundPb = Nnew
        End If

        Dim kcount, k1 As Integer

        ' Counts the records to keep, those with a node number of 0 or more. If any are negative,
        ' the arrays are rebuilt at exactly kcount entries with the survivors in their original
        ' order, and both counters take the new size.
        kcount = 0
        For k = 1 To NboundP
            If NrestP(k) >= 0 Then
                kcount = kcount + 1
            End If
        Next

        If kcount < NboundP Then
            Dim NrestX() As Integer                     '仮設定用
            ReDim NrestX(NboundP)                       '仮設定用メモリ（節点拘束）
            Dim JfixX(,) As Integer
            Dim VfixX(,) As Single
            ReDim JfixX(NboundP, Ndim)
            ReDim VfixX(NboundP, Ndim)

            For k = 1 To NboundP
                NrestX(k) = NrestP(k)
                For j = 1 To Ndim
                    JfixX(k, j) = JfixP(k, j)
                    VfixX(k, j) = VfixP(k, j)
                Next
            Next

            ReDim NrestP(kcount)
            ReDim JfixP(kcount, Ndim)
            ReDim VfixP(kcount, Ndim)
            kcount = 0
            For k = 1 To NboundP
                If NrestX(k) >= 0 Then
                    kcount = kcount + 1
                    NrestP(kcount) = NrestX(k)
                    For j = 1 To Ndim
                        JfixP(kcount, j) = JfixX(k, j)
                        VfixP(kcount, j) = VfixX(k, j)
                    Next
                End If
            Next
            NboundP = kcount
            NboundPb = kcount
        End If
    End Sub
    Private Sub BDatStoreS(kind As Integer)
        ' Batch node-fix update. Kind 0 reads one flag and one value per component from row 0 and
        ' appends a record for each node flagged in KAppPoint. Any other kind removes the records
        ' whose node is flagged.
        Dim kset, kelem, kmax As Integer
        Dim DupFlg As Integer     ' 重複フラグ
        Dim j, j2, k As Integer
        Dim JfixC() As Integer                      ' 境界節点の状態設定用
        ReDim JfixC(Ndim)                          ' 境界節点の状態設定用メモリ（節点拘束）
        Dim VfixC() As Single                      ' 節点拘束境界節点の状態設定用メモリ
        ReDim VfixC(Ndim)
        kmax = 6
        '------------------------- 節点拘束条件データ格納 -------------------------
        If kind = 0 Then
            ' Row 0 of the batch table holds component j at columns 2(j - 1) and 2(j - 1) + 1,
            ' matching BDatDispS.
            For j = 1 To Ndim
                j2 = 2 * (j - 1)
                JfixC(j) = Val(Dtx.Rows(0).Item(j2))
                VfixC(j) = Val(Dtx.Rows(0).Item(j2 + 1))
            Next

            Dim Nnew, Nmax, i As Integer
            Dim NrestX() As Integer                     '仮設定用
            Dim JfixX(,) As Integer
            Dim VfixX(,) As Single

            Nmax = NboundP
            ' 新たに追加される拘束面数
            For i = 1 To Npoint
                If KAppPoint(i) > 0 Then
                    Nmax = Nmax + 1
                End If
            Next
            ReDim NrestX(NboundP)                       '仮設定用メモリ（節点拘束）
            ReDim JfixX(NboundP, Ndim)
            ReDim VfixX(NboundP, Ndim)
            For k = 1 To NboundP
                NrestX(k) = NrestP(k)
                For j = 1 To Ndim
                    JfixX(k, j) = JfixP(k, j)
                    VfixX(k, j) = VfixP(k, j)
                Next
            Next
            ' 領域を広げる
            ReDim NrestP(Nmax)
            ReDim JfixP(Nmax, Ndim)
            ReDim VfixP(Nmax, Ndim)

            For k = 1 To NboundP
                NrestP(k) = NrestX(k)
                For j = 1 To Ndim
                    JfixP(k, j) = JfixX(k, j)
                    VfixP(k, j) = VfixX(k, j)
                Next
            Next
            ' 新たに設定
            Nmax = NboundP
            ' Nmax is reset to NboundP and the new records fill the following indices. With
            ' NboundP = 3 and nodes 8 and 11 flagged, they go to records 4 and 5, both taking the
            ' flags and values in JfixC and VfixC.
            Nnew = Nmax
            For i = 1 To Npoint
                If KAppPoint(i) > 0 Then
                    Nnew = Nnew + 1
                    NrestP(Nnew) = i
                    For j = 1 To Ndim
                        JfixP(Nnew, j) = JfixC(j)
                        VfixP(Nnew, j) = VfixC(j)
                    Next
                End If
            Next
            ' The counts cover each appended node, including nodes that already had a record,
            ' before BDatDupCheck is called with DupFlg.
            NboundP = Nnew
            NboundPb = Nnew
            ' 重複節点のチェック
            Call BDatDupCheck(DupFlg)
        Else    ' 全部削除
            ' Delete-all: each record whose node equals a flagged node is marked by setting its
            ' node to 0. The loop below then moves the records with nodes above 0 forward. The
            ' arrays keep their length; only NboundP and NboundPb shrink.
            For i = 1 To Npoint
                If KAppPoint(i) > 0 Then
                    For k = 1 To NboundP
                        If i = NrestP(k) Then
                            NrestP(k) = 0    ' 新しい番号
                        End If
                    Next
                End If
            Next
            Dim inew As Integer
            inew = 0
            For i = 1 To NboundP
                If NrestP(i) > 0 Then
                    inew = inew + 1
                    NrestP(inew) = NrestP(i)
                    For j = 1 To Ndim
                        JfixP(inew, j) = JfixP(i, j)
                        VfixP(inew, j) = VfixP(i, j)
                    Next
                End If
            Next
            NboundP = inew
            NboundPb = inew
        End If
    End Sub
    Private Sub BsetCheck()
        ' Finds node-fix records on the nodes of the clicked face. After SurfaceSet is called with
        ' the clicked element and surface, entries 1 to 8 of KsurfPoint are compared with each
        ' stored node.
        Dim kNdata, k As Integer
        Dim k1, k2 As Integer

        '---------------------- 格納数点でクリックした節点番号をカーソルに最も近い節点番号に ----------------
        Call SurfaceSet(KmouseElem, KmouseSurf, KsurfPoint)
        '---------------------- 拘束デ－タが設定されているかのチェック ----------------
        kNdata = 0
        ' The first pass counts matching records so KDset can be sized. Exit For stops at the
        ' first matching slot, so a record is counted once even if its node fills more than one
        ' slot. Example: slots that include nodes 3, 4, 7 and 8, and records on nodes 4 and 20,
        ' give Ndata = 1.
        If NboundP > 0 Then
            For k = 1 To NboundP
                For j = 1 To 8
                    If KsurfPoint(j) = NrestP(k) Then
                        kNdata = kNdata + 1
                        Exit For
                    End If
                Next
            Next k
        End If
        Ndata = kNdata
        If Ndata > 0 Then
            ' The second pass repeats the same test in the same order and stores each matching
            ' record index. KDset thus lists them in record order, and grid row k - 1 shows record
            ' KDset(k).
            ReDim KDset(Ndata)
            kNdata = 0
            For k = 1 To NboundP
                For j = 1 To 8
                    If KsurfPoint(j) = NrestP(k) Then
                        kNdata = kNdata + 1
                        KDset(kNdata) = k
                        Exit For
                    End If
                Next
            Next k
        End If
    End Sub
    '---------------------------  面拘束条件設定用　--------------------------
    '   Ndata   : デ－タの数
    '   Kdset(k): データベースのセット番号
    '   Dtx     : データセット用

    Private Sub BSDatDisp()
        ' Builds the face-fix grid: record index, element and face, then a flag and a value per
        ' component. Label2 lists -1 as a further flag value alongside 0 and 1.
        Dim Cx, Cd1, Cd2 As String

        Dim Dtable As New DataTable()  ' 面条件テーブル
        '------------------------- 面拘束条件データ表示 -------------------------
        Dim k, j, kset, j2 As Integer
        Cx = "" : Cd1 = "" : Cd2 = ""
        Label1.Text = "速度・圧力固定の面の入力"
        Cx = "［拘束値］0：固定しない、 1：固定する、-1：固定する"
        Label2.Text = Cx & "（強制非壁面、速度固定のみ）"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Dtable.MinimumCapacity = Ndata + 1 ' １記録配列の設定
        ' テーブルへの項目設定
        Dtable.Columns.Add("固定番号", GetType(String))
        Dtable.Columns.Add("要素番号", GetType(String))
        Dtable.Columns.Add("面番号", GetType(String))
        ' With the extra face column, component j uses columns 2j + 1 and 2j + 2. For Ndim = 3, U
        ' is 3 and 4, V 5 and 6, and W 7 and 8. BSDatStore reads the same positions.
        For j = 1 To Ndim
            Select Case j
                Case 1
                    Cd1 = "U拘束" : Cd2 = "U値"
                Case 2
                    Cd1 = "V拘束" : Cd2 = "V値"
                Case 3
                    Cd1 = "W拘束" : Cd2 = "W値"
                Case 4
                    Cd1 = "P拘束" : Cd2 = "P値"
            End Select

            Dtable.Columns.Add(Cd1, GetType(String))
            Dtable.Columns.Add(Cd2, GetType(String))
        Next

        If Ndata > 0 Then
            For k = 1 To Ndata
                Dim dr As DataRow
                dr = Dtable.NewRow() ' データ行を新規作成
                kset = KDset(k)
                dr(0) = Str(kset)
                dr(1) = Str(KsurfRest(kset, 1))
                dr(2) = Str(KsurfRest(kset, 2))
                For j = 1 To Ndim
                    j2 = 2 * j + 1
                    dr(j2) = Str(JfixS(kset, j))
                    dr(j2 + 1) = Str(VfixS(kset, j))
                Next
                Dtable.Rows.Add(dr) ' テーブルにデータを追加
            Next
        End If
        ' データ行を新規作成
        Dim dr1 As DataRow = Dtable.NewRow()
        '
        kset = NboundS + 1
        ' The add row shows NboundS + 1 and zeros; BSDatStore appends it only when its element
        ' number is above 0.
        dr1(0) = Str(kset)            ' 固定番号
        dr1(1) = Str(0)               ' 要素番号
        dr1(2) = Str(0)              ' 面番号
        For j = 1 To Ndim
            j2 = 2 * j + 1
            dr1(j2) = Str(0)         ' 適用拘束要素
            dr1(j2 + 1) = Str(0)     ' 適用拘束面
        Next
        Dtable.Rows.Add(dr1)
        Dtx = Dtable
        DataGrid1.DataSource = Dtx ' データの設定
    End Sub
    Private Sub BSDatStore()
        ' Writes edited face-fix rows back, appends the add row, then drops records whose element
        ' number is negative. KsurfRest, JfixS and VfixS share the record index and are copied,
        ' grown and compacted together.
        Dim kset, k, j, j2, kelem, ksurf As Integer

        '------------------------- 節点拘束条件データ格納 -------------------------
        If Ndata > 0 Then
            For kk = 1 To Ndata
                k = kk - 1                          ' データ表の行に合わせる
                kset = KDset(kk)                    ' 固定番号
                KsurfRest(kset, 1) = Val(Dtx.Rows(k).Item(1))
                KsurfRest(kset, 2) = Val(Dtx.Rows(k).Item(2))
                For j = 1 To Ndim
                    j2 = 2 * j + 1
                    JfixS(kset, j) = Val(Dtx.Rows(k).Item(j2))  ' 規制種別
                    VfixS(kset, j) = Val(Dtx.Rows(k).Item(j2 + 1))  ' 規制値取得
                Next
            Next
        End If

        Dim kelem1 As Integer
        kelem1 = Val(Dtx.Rows(Ndata).Item(1))    ' 面拘束追加要素

        ' Growth copies through scratch arrays because Preserve cannot resize the first dimension.
        ' The new record takes element kelem1, the face from column 2, and the flags and values
        ' from columns 2j + 1 and 2j + 2 of the add row.
        If kelem1 > 0 Then
            Dim Nnew As Integer
            Dim KsurfRestX(,) As Integer    ' 仮設定用
            ReDim KsurfRestX(NboundS, 2)    ' 仮設定用メモリ（面拘束）
            Dim JfixX(,) As Integer
            Dim VfixX(,) As Single
            ReDim JfixX(NboundS, Ndim)
            ReDim VfixX(NboundS, Ndim)
            For k = 1 To NboundS
                KsurfRestX(k, 1) = KsurfRest(k, 1)
                KsurfRestX(k, 2) = KsurfRest(k, 2)
                For j = 1 To Ndim
                    JfixX(k, j) = JfixS(k, j)
                    VfixX(k, j) = VfixS(k, j)
                Next
            Next
            ' 領域を広げる
            Nnew = NboundS + 1
            ReDim KsurfRest(Nnew, 2)
            ReDim JfixS(Nnew, Ndim)
            ReDim VfixS(Nnew, Ndim)
            For k = 1 To NboundS
                KsurfRest(k, 1) = KsurfRestX(k, 1)
                KsurfRest(k, 2) = KsurfRestX(k, 2)
                For j = 1 To Ndim
                    JfixS(k, j) = JfixX(k, j)
                    VfixS(k, j) = VfixX(k, j)
                Next
            Next
            ' 新たに設定
            KsurfRest(Nnew, 1) = kelem1
            KsurfRest(Nnew, 2) = Val(Dtx.Rows(Ndata).Item(2))
            For j = 1 To Ndim
                j2 = 2 * j + 1
                JfixS(Nnew, j) = Val(Dtx.Rows(Ndata).Item(j2))
                VfixS(Nnew, j) = Val(Dtx.Rows(Ndata).Item(j2 + 1))
            Next
            NboundS = Nnew
            NboundSb = Nnew
        End If

        Dim kcount, k1 As Integer

        ' Removal keeps element numbers of 0 or more. If any element is negative, the arrays are
        ' rebuilt at the survivor count with the order unchanged.
        kcount = 0
        For k = 1 To NboundS
            If KsurfRest(k, 1) >= 0 Then
                kcount = kcount + 1
            End If
        Next

        If kcount < NboundS Then
            Dim KsurfRestX(,) As Integer   '仮設定用
            ReDim KsurfRestX(NboundS, 2)   '仮設定用メモリ（面拘束）
            Dim JfixX(,) As Integer
            Dim VfixX(,) As Single
            ReDim JfixX(NboundS, Ndim)
            ReDim VfixX(NboundS, Ndim)
            For k = 1 To NboundS
                KsurfRestX(k, 1) = KsurfRest(k, 1)
                KsurfRestX(k, 2) = KsurfRest(k, 2)
                For j = 1 To Ndim
                    JfixX(k, j) = JfixS(k, j)
                    VfixX(k, j) = VfixS(k, j)
                Next
            Next
            ReDim KsurfRest(kcount, 2)
            ReDim JfixS(kcount, Ndim)
            ReDim VfixS(kcount, Ndim)
            kcount = 0
            For k = 1 To NboundS
                If KsurfRestX(k, 1) >= 0 Then
                    kcount = kcount + 1
                    KsurfRest(kcount, 1) = KsurfRestX(k, 1)
                    KsurfRest(kcount, 2) = KsurfRestX(k, 2)
                    For j = 1 To Ndim
                        JfixS(kcount, j) = JfixX(k, j)
                        VfixS(kcount, j) = VfixX(k, j)
                    Next
                End If
            Next
            NboundS = kcount
            NboundSb = kcount
        End If
    End Sub
    Private Sub BSDatStoreS(kind As Integer)
        ' Batch face-fix update. Kind 0 applies the flags and values in row 0 to each face flagged
        ' in KAppSide; other kinds remove the records on flagged faces.
        Dim kset, kelem, kmax As Integer
        Dim j, j2, k As Integer
        Dim JfixC() As Integer                      ' 境界要素面の状態設定用
        ReDim JfixC(Ndim)                          ' 境界節点の状態設定用メモリ（面拘束）
        Dim VfixC() As Single                      ' 要素面拘束境界節点の状態設定用メモリ
        ReDim VfixC(Ndim)
        Dim DupFlg As Integer     ' 重複フラグ
        kmax = 6
        '------------------------- 要素面拘束条件データ格納 -------------------------
        If kind = 0 Then
            ' Reads component j from columns 2(j - 1) and 2(j - 1) + 1, the layout of BDatDispS,
            ' which the load handler also shows for this face mode.
            For j = 1 To Ndim
                j2 = 2 * (j - 1)
                JfixC(j) = Val(Dtx.Rows(0).Item(j2))
                VfixC(j) = Val(Dtx.Rows(0).Item(j2 + 1))
            Next

            Dim Nnew, Nmax, ib, i, kd As Integer
            Dim KsurfRestX(,) As Integer    '仮設定用
            Dim JfixX(,) As Integer
            Dim VfixX(,) As Single
            ' Counts flagged faces over sides 1 to kmax so the arrays can be reallocated once at
            ' the final size.
            Nmax = NboundS
            ' 新たな境界の数
            For i = 1 To Nelem
                For j = 1 To kmax
                    If KAppSide(i, j) > 0 Then
                        Nmax = Nmax + 1
                    End If
                Next
            Next
            ReDim KsurfRestX(NboundS, 2)   '仮設定用メモリ（面拘束）
            ReDim JfixX(NboundS, Ndim)
            ReDim VfixX(NboundS, Ndim)

            For k = 1 To NboundS
                KsurfRestX(k, 1) = KsurfRest(k, 1)
                KsurfRestX(k, 2) = KsurfRest(k, 2)
                For j = 1 To Ndim
                    JfixX(k, j) = JfixS(k, j)
                    VfixX(k, j) = VfixS(k, j)
                Next
            Next
            ' 領域を広げる
            ReDim KsurfRest(Nmax, 2)
            ReDim JfixS(Nmax, Ndim)
            ReDim VfixS(Nmax, Ndim)

            For k = 1 To NboundS
                KsurfRest(k, 1) = KsurfRestX(k, 1)
                KsurfRest(k, 2) = KsurfRestX(k, 2)
                For j = 1 To Ndim
                    JfixS(k, j) = JfixX(k, j)
                    VfixS(k, j) = VfixX(k, j)
                Next
            Next
            ' 新たに設定
            Nmax = NboundS
            Nnew = Nmax
            For i = 1 To Nelem
                ' ib runs to kmax, as in the counting pass. The two must agree or the fill would
                ' overrun Nmax.
                For ib = 1 To kmax
                    If KAppSide(i, ib) > 0 Then
                        Nnew = Nnew + 1
                        KsurfRest(Nnew, 1) = i
                        KsurfRest(Nnew, 2) = ib
                        For j = 1 To Ndim
                            JfixS(Nnew, j) = JfixC(j)
                            VfixS(Nnew, j) = VfixC(j)
                        Next
                    End If
                Next
            Next
            NboundS = Nnew
            NboundSb = Nnew
            ' 重複節点のチェック
            Call BSDatDupCheck(DupFlg)
        Else    ' 全部削除
            ' Delete-all zeroes the element of each record whose element and face match a flagged
            ' pair, then moves records with an element above 0 forward. Records already at element
            ' 0 are dropped as well, and the arrays keep their length.
            Dim inew As Integer
            For i = 1 To Nelem
                For j = 1 To kmax
                    If KAppSide(i, j) > 0 Then
                        For inew = 1 To NboundS
                            kset = KsurfRest(inew, 1)
                            kelem = KsurfRest(inew, 2)
                            If kset = i And kelem = j Then
                                KsurfRest(inew, 1) = 0
                            End If
                        Next
                    End If
                Next
            Next
            inew = 0
            For i = 1 To NboundS
                If KsurfRest(i, 1) > 0 Then
                    inew = inew + 1
                    KsurfRest(inew, 1) = KsurfRest(i, 1)
                    KsurfRest(inew, 2) = KsurfRest(i, 2)
                    For j = 1 To Ndim
                        JfixS(inew, j) = JfixS(i, j)
                        VfixS(inew, j) = VfixS(i, j)
                    Next
                End If
            Next
            NboundS = inew
            NboundSb = inew
        End If
    End Sub
    Private Sub BSsetCheck()
        ' Finds the first face-fix record on the clicked element and face, so Ndata becomes 0 or
        ' 1.
        Dim kNdata, k, kset As Integer

        '---------------------- 面固定デ－タが設定されているかのチェック ----------------
        kNdata = 0
        kset = 0
        If NboundS > 0 Then
            For k = 1 To NboundS
                If KsurfRest(k, 1) = KmouseElem And KsurfRest(k, 2) = KmouseSurf Then
                    kNdata = 1
                    kset = k
                    Exit For
                End If
            Next k
        End If
        Ndata = kNdata
        If Ndata > 0 Then
            ReDim KDset(1)
            KDset(1) = kset
        End If
    End Sub
    Private Sub FluxDatDisp()
        ' Builds the heat-flux grid: record index, element, face and flux, then the add row.
        ' Label2 asks for the flux per unit area normal to the face, with outflow positive.
        Dim k, j, kset As Integer
        Dim Cx As String
        Dim Dtable As New DataTable()
        '------------------------- 熱流束データ表示 -------------------------
        Label1.Text = "熱流束境界の入力"
        Label2.Text = "熱流束は、単位面積当たりの垂直方向（流出が正）の値を入力してください。"

        Dtable.MinimumCapacity = Ndata + 1 ' １記録配列の設定

        ' テーブルへの項目設定
        Dtable.Columns.Add("番号", GetType(String))
        Dtable.Columns.Add("要素番号", GetType(String))
        Dtable.Columns.Add("面番号", GetType(String))
        Dtable.Columns.Add("熱流束", GetType(String))

        If Ndata > 0 Then
            For k = 1 To Ndata
                Dim dr As DataRow
                kset = KDset(k)
                dr = Dtable.NewRow() ' データ行を新規作成

                For j = 0 To 2
                    If j = 0 Then
                        Cx = Str(kset)
                    Else
                        Cx = Str(KsurfFlux(kset, j))
                    End If
                    dr(j) = Cx
                Next
                dr(3) = Str(Pnorm(kset))
                Dtable.Rows.Add(dr) ' テーブルにデータを追加
            Next
        End If
        ' データ行を新規作成
        Dim dr1 As DataRow = Dtable.NewRow()
        ' Add row numbered Nflux + 1 with zeros; a zero element means nothing is appended.
        kset = Nflux + 1
        dr1(0) = Str(kset)
        dr1(1) = Str(0)
        dr1(2) = Str(0)
        dr1(3) = Str(0)
        Dtable.Rows.Add(dr1) ' テーブルにデータを追加

        Dtx = Dtable
        DataGrid1.DataSource = Dtx ' データの設定
    End Sub
    Private Sub FluxDatDispS()
        ' Batch heat-flux table with a single flux cell, read by FluxDatStoreS(0) as
        ' Rows(0).Item(0).
        Dim Dtable As New DataTable() ' テーブル作成
        '------------------------- 熱流束データ表示 -------------------------
        Label1.Text = "熱流束境界の入力"
        Label2.Text = "熱流束は、単位面積当たりの垂直方向（流出が正）の値を入力してください。"
        Label3.Text = ""
        Label4.Visible = False

        Dtable.MinimumCapacity = 1

        ' テーブルへの項目設定
        Dtable.Columns.Add("熱流束", GetType(String))

        Dim dr1 As DataRow = Dtable.NewRow()
        dr1(0) = Str(0)
        Dtable.Rows.Add(dr1) ' テーブルにデータを追加

        Dtx = Dtable
        DataGrid1.DataSource = Dtx ' データの設定
    End Sub
    Private Sub FluxDatStore()      ' 面固定の処理
        ' Writes edited heat-flux rows back through KDset and appends the add row when its element
        ' is positive. It then rebuilds KsurfFlux and Pnorm without the records whose element is
        ' negative.
        Dim kset, k, kelem, ksurf, Nnew, i, j As Integer

        '------------------------- 熱流束境界データ格納 -------------------------
        If Ndata > 0 Then
            For kk = 1 To Ndata
                k = kk - 1
                kset = KDset(kk)
                For kd = 1 To 2
                    KsurfFlux(kset, kd) = Val(Dtx.Rows(k).Item(kd))
                Next
                If KsurfFlux(kset, 1) >= 0 Then
                    Nnew = Nnew + 1
                End If
                Pnorm(kset) = Val(Dtx.Rows(k).Item(3))
            Next
        End If

        Dim kelem1 As Integer
        ' Row Ndata is the add row, with the element in column 1, the face in column 2 and the
        ' flux in column 3.
        kelem1 = Val(Dtx.Rows(Ndata).Item(1))    ' 熱流束境界追加要素

        If kelem1 > 0 Then
            Dim KsurfFluxX(,) As Integer    ' 仮設定用
            ReDim KsurfFluxX(Nflux, 2)
            Dim PnormX() As Single
            ReDim PnormX(Nflux)
            For i = 1 To Nflux
                For j = 1 To 2
                    KsurfFluxX(i, j) = KsurfFlux(i, j)
                Next
                PnormX(i) = Pnorm(i)
            Next
            ' Example: Nflux = 1 and an add row of (6, 4, 250) give record 2 with element 6, face
            ' 4 and Pnorm 250, and Nflux and Nfluxb both become 2.
            Nnew = Nflux + 1
            ReDim KsurfFlux(Nnew, 2)
            ReDim Pnorm(Nnew)
            For i = 1 To Nflux
                For j = 1 To 2
                    KsurfFlux(i, j) = KsurfFluxX(i, j)
                Next
                Pnorm(i) = PnormX(i)
            Next
            KsurfFlux(Nnew, 1) = kelem1
            KsurfFlux(Nnew, 2) = Val(Dtx.Rows(Ndata).Item(2))
            Pnorm(Nnew) = Val(Dtx.Rows(Ndata).Item(3))
            Nflux = Nnew
            Nfluxb = Nnew
        End If
        ' Nnew is reset and recounted over all records here, so the running count from the edit
        ' loop above does not feed the rebuild. Records with an element of 0 or more are kept; a
        ' negative element removes its record, and the others keep their order.
        Nnew = 0
        For i = 1 To Nflux
            If KsurfFlux(i, 1) >= 0 Then
                Nnew = Nnew + 1
            End If
        Next

        If Nnew < Nflux Then
            Dim KsurfFluxX(,) As Integer
            ReDim KsurfFluxX(Nflux, 2)
            Dim PnormX() As Single
            ReDim PnormX(Nflux)
            For i = 1 To Nflux
                For j = 1 To 2
                    KsurfFluxX(i, j) = KsurfFlux(i, j)
                Next
                PnormX(i) = Pnorm(i)
            Next
            ReDim KsurfFlux(Nnew, 2)
            ReDim Pnorm(Nnew)
            Nnew = 0
            For i = 1 To Nflux
                If KsurfFluxX(i, 1) >= 0 Then
                    Nnew = Nnew + 1
                    For j = 1 To 2
                        KsurfFlux(Nnew, j) = KsurfFluxX(i, j)
                    Next
                    Pnorm(Nnew) = PnormX(i)
                End If
            Next
            Nflux = Nnew
            Nfluxb = Nnew
        End If
    End Sub
    Private Sub FluxDatStoreS(kind As Integer)  '  面固定の処理
        ' Batch heat-flux update: kind 0 appends a record with flux Pn for each flagged face and
        ' then calls FDatDupCheck. Other kinds remove the records on flagged faces.
        Dim kset, kelem, kmax As Integer
        Dim DupFlg As Integer     ' 重複フラグ
        Dim j, k As Integer
        kmax = 6
        '------------------------- 熱流束境界データ格納 -------------------------
        If kind = 0 Then
            Dim Pn As Single
            Pn = Val(Dtx.Rows(0).Item(0))

            Dim Nnew, Nmax, i As Integer
            Nmax = Nflux
            ' 新たな境界の数
            For i = 1 To Nelem
                For j = 1 To kmax
                    If KAppSide(i, j) > 0 Then
                        Nmax = Nmax + 1
                    End If
                Next
            Next
            Dim KsurfFluxX(,) As Integer
            ReDim KsurfFluxX(Nflux, 2)
            Dim PnormX() As Single
            ReDim PnormX(Nflux)
            ' 従来格納分の壁面境界の設定（退避）
            For i = 1 To Nflux
                For j = 1 To 2
                    KsurfFluxX(i, j) = KsurfFlux(i, j)
                Next
                PnormX(i) = Pnorm(i)

            Next
            ReDim KsurfFlux(Nmax, 2)
            ReDim Pnorm(Nmax)
            ' 従来格納分の壁面境界の設定（復元）
            For i = 1 To Nflux
                For j = 1 To 2
                    KsurfFlux(i, j) = KsurfFluxX(i, j)
                Next
                Pnorm(i) = PnormX(i)
            Next
            ' 新たな境界の設定
            Nnew = Nflux
            For i = 1 To Nelem
                For j = 1 To kmax
                    If KAppSide(i, j) > 0 Then
                        Nnew = Nnew + 1
                        KsurfFlux(Nnew, 1) = i
                        KsurfFlux(Nnew, 2) = j
                        Pnorm(Nnew) = Pn
                    End If
                Next
            Next
            Nflux = Nnew
            Nfluxb = Nnew

            ' 重複節点のチェック
            Call FDatDupCheck(DupFlg)
        Else    ' 全部削除
            ' Deletion marks each matching record by setting its element to 0, then moves records
            ' with an element above 0 forward within the same arrays. Nflux and Nfluxb take the
            ' surviving count.
            Dim kset_new, kelem_new As Integer
            For i = 1 To Nelem
                For j = 1 To kmax
                    If KAppSide(i, j) > 0 Then
                        For kset_new = 1 To Nflux
                            kset = KsurfFlux(kset_new, 1)
                            kelem = KsurfFlux(kset_new, 2)
                            If kset = i And kelem = j Then
                                KsurfFlux(kset_new, 1) = 0
                            End If
                        Next
                    End If
                Next
            Next
            kset_new = 0
            For k = 1 To Nflux
                If KsurfFlux(k, 1) > 0 Then
                    kset_new = kset_new + 1
                    KsurfFlux(kset_new, 1) = KsurfFlux(k, 1)
                    KsurfFlux(kset_new, 2) = KsurfFlux(k, 2)
                    Pnorm(kset_new) = Pnorm(k)
                End If
            Next
            Nflux = kset_new
            Nfluxb = kset_new
        End If
    End Sub
    Private Sub FluxsetCheck()
        ' Finds the first heat-flux record on the clicked element and face, giving Ndata 0 or 1.
        Dim kNdata, k, kset As Integer

        '---------------------- 境界デ－タが設定されているかのチェック ----------------
        kNdata = 0
        kset = 0
        If Nflux > 0 Then
            For k = 1 To Nflux
                If KsurfFlux(k, 1) = KmouseElem And KsurfFlux(k, 2) = KmouseSurf Then
                    kNdata = 1
                    kset = k
                    Exit For
                End If
            Next k
        End If
        Ndata = kNdata
        If Ndata > 0 Then
            ReDim KDset(1)
            KDset(1) = kset
        End If
    End Sub
    Private Sub QDatDisp()
        ' Builds the internal heat generation grid: record index, element and rate per unit
        ' volume, then the add row. Unlike the face lists, several records may share one element,
        ' and all of them are shown.
        Dim k, kset As Integer
        '------------------------- 熱境界データ表示 -------------------------
        Dim Dtable As New DataTable()   ' 熱流束データテーブル

        Label1.Text = "内部発熱データの入力"
        Label2.Text = "発熱率は、単位体積当たりの値を入力してください。"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Label4.Visible = True
        Dtable.MinimumCapacity = Ndata + 1 ' １記録配列の設定

        ' テーブルへの項目設定
        Dtable.Columns.Add("番号", GetType(String))
        Dtable.Columns.Add("要素番号", GetType(String))
        Dtable.Columns.Add("発熱率", GetType(String))
        '
        If Ndata > 0 Then
            For k = 1 To Ndata
                Dim dr As DataRow
                kset = KDset(k)
                dr = Dtable.NewRow() ' データ行を新規作成
                dr(0) = Str(kset)
                dr(1) = Str(Kelemq(kset))
                dr(2) = Str(Qint(kset))
                Dtable.Rows.Add(dr) ' テーブルにデータを追加
            Next
        End If

        Dim dr1 As DataRow = Dtable.NewRow()
        ' Add row numbered Nqint + 1; QDatStore appends it only when an element above 0 is typed.
        kset = Nqint + 1
        dr1(0) = Str(kset)          ' 固定番号
        dr1(1) = Str(0)             ' 要素番号
        dr1(2) = Str(0)             ' 発熱率

        Dtable.Rows.Add(dr1)
        '
        Dtx = Dtable
        DataGrid1.DataSource = Dtx ' データの設定
    End Sub
    Private Sub QDatDispS()
        ' Batch heat generation table with one rate cell, read by QDatStoreS(0) from
        ' Rows(0).Item(0).
        Dim Dtable As New DataTable() ' テーブル作成
        '------------------------- 熱境界データ表示 -------------------------
        Label1.Text = "内部発熱データの入力"
        Label2.Text = "発熱率は、単位体積当たりの値を入力してください。"
        Label3.Text = ""
        Label4.Visible = False

        Dtable.MinimumCapacity = 1 ' １記録配列の設定
        '
        ' テーブルへの項目設定
        Dtable.Columns.Add("発熱率", GetType(String))
        '
        Dim dr1 As DataRow = Dtable.NewRow()
        '
        dr1(0) = Str(0)       ' 発熱率
        Dtable.Rows.Add(dr1)        ' テーブルにデータを追加
        '
        Dtx = Dtable
        DataGrid1.DataSource = Dtx ' データの設定
    End Sub
    Private Sub QDatStore()     '   要素内発熱の処理
        ' Writes edited heat generation rows back, appends the add row, then removes records whose
        ' element is negative. Kelemq and Qint share the record index and are moved together.
        Dim kset, k, kelem As Integer

        '------------------------- 内部発熱データ格納 -------------------------
        If Ndata > 0 Then
            For kk = 1 To Ndata
                k = kk - 1                            ' データ表の行に合わせる
                kset = KDset(kk)                      ' 節点番号
                Kelemq(kset) = Val(Dtx.Rows(k).Item(1))
                Qint(kset) = Val(Dtx.Rows(k).Item(2))
            Next
        End If

        Dim Nnew1 As Integer
        ' Nnew1 holds the element number typed in the add row, not a count.
        Nnew1 = Val(Dtx.Rows(Ndata).Item(1))    ' 固定化追加要素

        If Nnew1 > 0 Then
            Dim KelemqX() As Integer
            Dim QintX() As Single
            ReDim KelemqX(Nqint)
            ReDim QintX(Nqint)

            For i = 1 To Nqint
                KelemqX(i) = Kelemq(i)
                QintX(i) = Qint(i)
            Next
            Dim Nnew As Integer
            Nnew = Nqint + 1
            ReDim Kelemq(Nnew)
            ReDim Qint(Nnew)
            For i = 1 To Nqint
                Kelemq(i) = KelemqX(i)
                Qint(i) = QintX(i)
            Next
            Kelemq(Nnew) = Nnew1
            Qint(Nnew) = Val(Dtx.Rows(Ndata).Item(2))
            Nqintb = Nnew
            Nqint = Nnew
        End If

        ' Example: Kelemq = (3, -1, 5) gives kcount = 2, and the rebuilt list is (3, 5) with their
        ' rates; Nqint and Nqintb both become 2.
        Dim kcount, k1 As Integer
        kcount = 0
        For k = 1 To Nqint
            If Kelemq(k) >= 0 Then
                kcount = kcount + 1
            End If
        Next

        If kcount < Nqint Then
            Dim Kelemqx() As Integer
            ReDim Kelemqx(Nqint)
            Dim Qintx() As Single
            ReDim Qintx(Nqint)
            For k = 1 To Nqint
                Kelemqx(k) = Kelemq(k)
                Qintx(k) = Qint(k)
            Next
            ReDim Kelemq(kcount)
            ReDim Qint(kcount)
            kcount = 0
            For k = 1 To Nqint
                If Kelemqx(k) >= 0 Then
                    kcount = kcount + 1
                    Kelemq(kcount) = Kelemqx(k)
                    Qint(kcount) = Qintx(k)
                End If
            Next
            Nqintb = kcount
            Nqint = kcount
        End If
    End Sub
    Private Sub QDatStoreS(kind As Integer)   '  要素内発熱の処理
        ' Batch heat generation update, driven by KdrawElem rather than by faces or nodes. Kind 0
        ' appends one record with rate qq for each element whose KdrawElem is above 0; other kinds
        ' remove the records on those elements. Both branches then set each KdrawElem entry back
        ' from KdrawElemOld.
        Dim kset, kelem As Integer
        Dim qq As Single
        Dim DupFlg As Integer     ' 重複フラグ
        Dim j As Integer
        '------------------------- 内部発熱データ格納 -------------------------
        If kind = 0 Then
            qq = Val(Dtx.Rows(0).Item(0))
            Dim Nmax, i As Integer
            Nmax = Nqint
            ' The counting pass reads KdrawElem before any entry is reset. It therefore matches
            ' the fill loop below, which tests each element before restoring its entry.
            For i = 1 To Nelem
                If KdrawElem(i) > 0 Then
                    Nmax = Nmax + 1
                End If
            Next
            Dim KqintX() As Integer
            ReDim KqintX(Nqint)
            Dim QqintX() As Single
            ReDim QqintX(Nqint)
            For i = 1 To Nqint
                KqintX(i) = Kelemq(i)
                QqintX(i) = Qint(i)
            Next
            ReDim Kelemq(Nmax)
            ReDim Qint(Nmax)

            For i = 1 To Nqint
                Kelemq(i) = KqintX(i)
                Qint(i) = QqintX(i)
            Next
            Nmax = Nqint
            For i = 1 To Nelem
                If KdrawElem(i) > 0 Then
                    Nmax = Nmax + 1
                    Kelemq(Nmax) = i
                    Qint(Nmax) = qq
                End If
                ' Each element's entry is restored from KdrawElemOld after that element's test,
                ' whether it was flagged or not, so the records just added are unaffected.
                KdrawElem(i) = KdrawElemOld(i)
            Next
            Nqintb = Nmax
            Nqint = Nmax
            Call QDatDupCheck(DupFlg)
        Else
            ' Deletion sets Kelemq to 0 for records on flagged elements and restores each
            ' KdrawElem entry. It then moves records with an element above 0 forward, and kmax
            ' counts the survivors.
            Dim kk, kmax As Integer
            kmax = 0
            For i = 1 To Nelem
                If KdrawElem(i) > 0 Then
                    For kk = 1 To Nqint
                        If i = Kelemq(kk) Then
                            Kelemq(kk) = 0
                        End If
                    Next
                End If
                KdrawElem(i) = KdrawElemOld(i)
            Next
            For k = 1 To Nqint
                If Kelemq(k) > 0 Then
                    kmax = kmax + 1
                    Kelemq(kmax) = Kelemq(k)
                    Qint(kmax) = Qint(k)
                End If
            Next
            Nqintb = kmax
            Nqint = kmax
        End If
    End Sub
    Private Sub QsetCheck()
        ' Collects each heat generation record on the clicked element. Two passes are needed: one
        ' counts the records to size KDset, and the other fills it in record order.
        Dim kNdata, k As Integer
        Dim kset As Integer

        '---------------------- 固定化デ－タが設定されているかのチェック ----------------
        kNdata = 0
        kset = 0
        If Nqint > 0 Then
            For k = 1 To Nqint
                If KmouseElem = Kelemq(k) Then
                    kNdata = kNdata + 1
                End If
            Next k
        End If
        Ndata = kNdata
        If Ndata > 0 Then
            ReDim KDset(Ndata)
            kNdata = 0
            For k = 1 To Nqint
                If KmouseElem = Kelemq(k) Then
                    kNdata = kNdata + 1
                    KDset(kNdata) = k
                End If
            Next k
        End If
    End Sub
    Private Sub RDatDisp()
        ' Builds the radiation grid: record index, element, face, radiation coefficient and
        ' outside temperature, then the add row. Label2 gives the coefficient as the
        ' Stefan–Boltzmann constant times emissivity times view factor.
        Dim k, j, kset As Integer
        Dim Cx As String
        Dim Dtable As New DataTable()
        '------------------------- 熱境界データ表示 -------------------------
        Label1.Text = "熱放射境界の入力"
        Label2.Text = "熱放射係数＝ｽﾃﾌｧﾝﾎﾞﾙﾂﾏﾝ定数×放射率×形状係数"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Label4.Visible = True

        Dtable.MinimumCapacity = Ndata + 1 ' １記録配列の設定

        ' テーブルへの項目設定
        Dtable.Columns.Add("番号", GetType(String))
        Dtable.Columns.Add("要素番号", GetType(String))
        Dtable.Columns.Add("面番号", GetType(String))
        Dtable.Columns.Add("放射係数", GetType(String))
        Dtable.Columns.Add("外の温度", GetType(String))

        If Ndata > 0 Then
            For k = 1 To Ndata
                Dim dr As DataRow
                dr = Dtable.NewRow() ' データ行を新規作成
                kset = KDset(k)
                For j = 0 To 2
                    If j = 0 Then
                        Cx = Str(kset)
                    Else
                        Cx = Str(KsurfRad(kset, j))
                    End If
                    dr(j) = Cx
                Next

                dr(3) = Str(RadRate(kset))
                dr(4) = Str(TempRad(kset))
                Dtable.Rows.Add(dr) ' テーブルにデータを追加
            Next
        End If

        Dim dr1 As DataRow = Dtable.NewRow()
        ' Add row numbered Nrad + 1 with zeros; RDatStore appends it when column 1 holds an
        ' element above 0.
        kset = Nrad + 1
        dr1(0) = Str(kset)          ' 固定番号
        dr1(1) = Str(0)             ' 節点番号
        dr1(2) = Str(0)             ' 面番号
        dr1(3) = Str(0)
        dr1(4) = Str(0)

        Dtable.Rows.Add(dr1) ' テーブルにデータを追加

        Dtx = Dtable
        DataGrid1.DataSource = Dtx ' データの設定
    End Sub
    Private Sub RDatDispS()
        ' Batch radiation table with the coefficient in column 0 and the temperature in column 1,
        ' read by RDatStoreS(0).
        Dim Dtable As New DataTable() '  テーブル作成
        '------------------------- 熱放射境界データ表示 -------------------------
        Label1.Text = "熱放射境界の入力"
        Label2.Text = "熱放射係数＝ｽﾃﾌｧﾝﾎﾞﾙﾂﾏﾝ定数×放射率×形状係数"
        Label3.Text = ""
        Label4.Visible = False

        Dtable.MinimumCapacity = 1 ' １記録配列の設定

        ' テーブルへの項目設定
        Dtable.Columns.Add("放射係数", GetType(String))
        Dtable.Columns.Add("外の温度", GetType(String))


        Dim dr1 As DataRow = Dtable.NewRow()
        dr1(0) = Str(0)
        dr1(1) = Str(0)

        Dtable.Rows.Add(dr1) ' テーブルにデータを追加

        Dtx = Dtable
        DataGrid1.DataSource = Dtx ' データの設定
    End Sub
    Private Sub RDatStore()     ' 面固定の処理
        ' Writes edited radiation rows back and appends the add row. It then rebuilds KsurfRad,
        ' RadRate and TempRad without the records whose element is negative, keeping the order.
        Dim kset, k, kelem, ksurf, Nnew, i, j As Integer
        '------------------------- 熱放射境界データ格納 -------------------------
        If Ndata > 0 Then
            For kk = 1 To Ndata
                k = kk - 1
                kset = KDset(kk)
                For kd = 1 To 2
                    KsurfRad(kset, kd) = Val(Dtx.Rows(k).Item(kd))
                Next
                RadRate(kset) = Val(Dtx.Rows(k).Item(3))
                TempRad(kset) = Val(Dtx.Rows(k).Item(4))
            Next
        End If

        Dim kelem1 As Integer
        kelem1 = Val(Dtx.Rows(Ndata).Item(1))    ' 熱放射境界追加要素

        If kelem1 > 0 Then
            Dim KsurfRadX(,) As Integer    ' 仮設定用
            ReDim KsurfRadX(Nrad, 2)
            Dim RadRateX(), TempRadX() As Single
            ReDim RadRateX(Nrad)
            ReDim TempRadX(Nrad)
            For i = 1 To Nrad
                For j = 1 To 2
                    KsurfRadX(i, j) = KsurfRad(i, j)
                Next
                RadRateX(i) = RadRate(i)
                TempRadX(i) = TempRad(i)
            Next
            ' Example: Nrad = 2 and an add row of (9, 5, 0.3, 300) give record 3 with element 9,
            ' face 5, coefficient 0.3 and temperature 300.
            Nnew = Nrad + 1
            ReDim KsurfRad(Nnew, 2)
            ReDim RadRate(Nnew)
            ReDim TempRad(Nnew)
            For i = 1 To Nrad
                For j = 1 To 2
                    KsurfRad(i, j) = KsurfRadX(i, j)
                Next
                RadRate(i) = RadRateX(i)
                TempRad(i) = TempRadX(i)    ' 外部温度
            Next
            KsurfRad(Nnew, 1) = kelem1
            KsurfRad(Nnew, 2) = Val(Dtx.Rows(Ndata).Item(2))    ' 外部面番号
            RadRate(Nnew) = Val(Dtx.Rows(Ndata).Item(3))
            TempRad(Nnew) = Val(Dtx.Rows(Ndata).Item(4))
            Nrad = Nnew
            Nradb = Nnew
        End If
        ' Keeps records with an element of 0 or more; a negative element removes the record.
        Nnew = 0
        For i = 1 To Nrad
            If KsurfRad(i, 1) >= 0 Then
                Nnew = Nnew + 1
            End If
        Next

        If Nnew < Nrad Then
            Dim KsurfRadX(,) As Integer
            ReDim KsurfRadX(Nrad, 2)
            Dim RadRateX(), TempRadX() As Single
            ReDim RadRateX(Nrad)
            ReDim TempRadX(Nrad)
            For i = 1 To Nrad
                For j = 1 To 2
                    KsurfRadX(i, j) = KsurfRad(i, j)
                Next
                RadRateX(i) = RadRate(i)
                TempRadX(i) = TempRad(i)
            Next
            ReDim KsurfRad(Nnew, 2)
            ReDim RadRate(Nnew)
            ReDim TempRad(Nnew)
            Nnew = 0
            For i = 1 To Nrad
                If KsurfRadX(i, 1) >= 0 Then
                    Nnew = Nnew + 1
                    For j = 1 To 2
                        KsurfRad(Nnew, j) = KsurfRadX(i, j)
                    Next
                    RadRate(Nnew) = RadRateX(i)
                    TempRad(Nnew) = TempRadX(i)
                End If
            Next
            Nrad = Nnew
            Nradb = Nnew
        End If
    End Sub
    Private Sub RDatStoreS(kind As Integer) '  要素面境界の処理
        ' Batch radiation update: kind 0 appends one record per flagged face with coefficient Alp
        ' and temperature Tmp, then calls RDatDupCheck. Other kinds remove the records on flagged
        ' faces.
        Dim kset, kelem, kmax As Integer
        Dim DupFlg As Integer     ' 重複フラグ
        Dim j, k As Integer
        kmax = 6
        '------------------------- 熱放射境界データ格納 -------------------------
        If kind = 0 Then
            Dim Alp, Tmp As Single
            Alp = Val(Dtx.Rows(0).Item(0))
            Tmp = Val(Dtx.Rows(0).Item(1))

            Dim Nnew, Nmax, i As Integer
            Nmax = Nrad
            ' 新たな境界の数
            For i = 1 To Nelem
                For j = 1 To kmax
                    If KAppSide(i, j) > 0 Then
                        Nmax = Nmax + 1
                    End If
                Next
            Next
            Dim KsurfRadX(,) As Integer
            ReDim KsurfRadX(Nrad, 2)
            Dim RadRateX(), TempRadX() As Single
            ReDim RadRateX(Nrad)
            ReDim TempRadX(Nrad)
            ' 従来格納分の壁面境界の設定（退避）
            For i = 1 To Nrad
                For j = 1 To 2
                    KsurfRadX(i, j) = KsurfRad(i, j)
                Next
                RadRateX(i) = RadRate(i)
                TempRadX(i) = TempRad(i)

            Next
            ReDim KsurfRad(Nmax, 2)
            ReDim RadRate(Nmax)
            ReDim TempRad(Nmax)
            ' 従来格納分の壁面境界の設定（復元）
            For i = 1 To Nrad
                For j = 1 To 2
                    KsurfRad(i, j) = KsurfRadX(i, j)
                Next
                RadRate(i) = RadRateX(i)
                TempRad(i) = TempRadX(i)
            Next
            ' 新たな境界の設定
            Nnew = Nrad
            For i = 1 To Nelem
                For j = 1 To kmax
                    If KAppSide(i, j) > 0 Then
                        Nnew = Nnew + 1
                        KsurfRad(Nnew, 1) = i
                        KsurfRad(Nnew, 2) = j
                        RadRate(Nnew) = Alp
                        TempRad(Nnew) = Tmp
                    End If
                Next
            Next
            Nrad = Nnew
            Nradb = Nnew

            ' 重複節点のチェック
            Call RDatDupCheck(DupFlg)
        Else    ' 全部削除
            ' Delete-all zeroes the element of matching records, then moves records with an
            ' element above 0 forward. The arrays keep their length, and Nrad and Nradb take the
            ' survivor count.
            Dim inew As Integer
            For i = 1 To Nelem
                For j = 1 To kmax
                    If KAppSide(i, j) > 0 Then
                        For inew = 1 To Nrad
                            kset = KsurfRad(inew, 1)
                            kelem = KsurfRad(inew, 2)
                            If kset = i And kelem = j Then
                                KsurfRad(inew, 1) = 0
                            End If
                        Next
                    End If
                Next
            Next
            inew = 0
            For i = 1 To Nrad
                If KsurfRad(i, 1) > 0 Then
                    inew = inew + 1
                    KsurfRad(inew, 1) = KsurfRad(i, 1)
                    KsurfRad(inew, 2) = KsurfRad(i, 2)
                    RadRate(inew) = RadRate(i)
                    TempRad(inew) = TempRad(i)
                End If
            Next
            Nrad = inew
            Nradb = inew
        End If
    End Sub
    Private Sub RsetCheck()
        ' Finds the first radiation record on the clicked element and face, so Ndata ends as 0 or
        ' 1.
        Dim kNdata, k, kset As Integer

        '---------------------- 境界デ－タが設定されているかのチェック ----------------
        kNdata = 0
        kset = 0
        If Nrad > 0 Then
            For k = 1 To Nrad
                If KsurfRad(k, 1) = KmouseElem And KsurfRad(k, 2) = KmouseSurf Then
                    kNdata = 1
                    kset = k
                    Exit For
                End If
            Next k
        End If
        Ndata = kNdata
        If Ndata > 0 Then
            ReDim KDset(1)
            KDset(1) = kset
        End If
    End Sub
    '------------------------- 境界温度固定条件設定用　--------------------------
    '   Ndata   : デ－タの数
    '   Kdset(k): データベースのセット番号
    '   Dtx     : データセット用

    Private Sub TDatDisp()
        '------------------------- 境界温度固定条件データ表示 -------------------------
        Dim Dtable As New DataTable()   ' 温度固定テーブル
        ' Builds the node temperature-fix grid: record index, node number and temperature, then
        ' the add row numbered NBtempP + 1.
        Dim k, kset As Integer
        Label1.Text = "温度固定の節点の入力"
        Label2.Text = ""
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"

        Dtable.MinimumCapacity = Ndata + 1 ' １記録配列の設定

        ' テーブルへの項目設定
        Dtable.Columns.Add("固定番号", GetType(String))
        Dtable.Columns.Add("節点番号", GetType(String))
        Dtable.Columns.Add("温度", GetType(String))
        '
        If Ndata > 0 Then
            For k = 1 To Ndata
                Dim dr As DataRow
                dr = Dtable.NewRow() ' データ行を新規作成
                kset = KDset(k)
                dr(0) = Str(kset)
                dr(1) = Str(NTrestP(kset))
                dr(2) = Str(TempFixP(kset))
                Dtable.Rows.Add(dr) ' テーブルにデータを追加
            Next
        End If

        Dim dr1 As DataRow = Dtable.NewRow()
        kset = NBtempP + 1
        dr1(0) = Str(kset)  ' 適用拘束要素番号
        dr1(1) = Str(0)     ' 要素番号
        dr1(2) = Str(0)   ' 温度
        Dtable.Rows.Add(dr1) ' テーブルにデータを追加
        '
        Dtx = Dtable
        DataGrid1.DataSource = Dtx ' データの設定
    End Sub
    Private Sub TDatDispS()
        '------------------------- 境界温度固定条件データ表示 -------------------------
        Dim Dtable As New DataTable() ' 温度固定テーブル

        ' Batch node temperature table with one temperature cell. The load handler sets Label1
        ' before the call, and the face temperature batch mode uses this same table.
        Label2.Text = ""
        Label3.Text = ""
        Label4.Visible = False

        Dtable.MinimumCapacity = 1 ' １記録配列の設定
        ' テーブルへの項目設定
        Dtable.Columns.Add("温度", GetType(String))
        Dim dr1 As DataRow = Dtable.NewRow()
        dr1(0) = Str(0)   ' 温度
        Dtable.Rows.Add(dr1)        ' テーブルにデータを追加
        '
        Dtx = Dtable
        DataGrid1.DataSource = Dtx ' データの設定
    End Sub
    ''' <summary>
    ''' A positive node number typed in the add row (kpoint) appends a record. A negative node
    ''' number in any row removes that record.
    ''' </summary>
    Private Sub TDatStore()     ' 節点固定の処理
        Dim kset, k, kelem As Integer
        '------------------------- 境界温度固定条件データ格納 -------------------------
        If Ndata > 0 Then
            ' Rows 0 to Ndata - 1 overwrite records KDset(1) to KDset(Ndata), taking the node and
            ' temperature as typed.
            For kk = 1 To Ndata
                k = kk - 1                            ' データ表の行に合わせる
                kset = KDset(kk)                      ' 節点番号，規制パターン入力
                NTrestP(kset) = Val(Dtx.Rows(k).Item(1))
                TempFixP(kset) = Val(Dtx.Rows(k).Item(2))   ' 温度
            Next
        End If

        Dim kpoint As Integer
        kpoint = Val(Dtx.Rows(Ndata).Item(1))    ' 温度固定追加要素

        If kpoint > 0 Then
            Dim Nnew As Integer
            Dim Ntemp() As Integer                      ' データ退避用
            ReDim Ntemp(NBtempP)                       ' データ退避用
            Dim Tmp() As Single                          ' データ退避用
            ReDim Tmp(NBtempP)                           ' データ退避用

            ' NTrestP and TempFixP are grown through the scratch copies Ntemp and Tmp followed by
            ' ReDim. The old records stay at 1 to NBtempP and the new one goes to NBtempP + 1.
            For k = 1 To NBtempP
                Ntemp(k) = NTrestP(k)
                Tmp(k) = TempFixP(k)
            Next
            ' 領域を広げる
            Nnew = NBtempP + 1
            ReDim NTrestP(Nnew)
            ReDim TempFixP(Nnew)
            For k = 1 To NBtempP
                NTrestP(k) = Ntemp(k)
                TempFixP(k) = Tmp(k)
            Next
            ' 新たに設定
            NTrestP(Nnew) = kpoint
            TempFixP(Nnew) = Val(Dtx.Rows(Ndata).Item(2))   ' 温度
            NBtempP = Nnew
            NBtempPb = Nnew
        End If

        Dim kcount, k1 As Integer

        ' Example: NTrestP = (12, -1, 30, 31) gives kcount = 3 and the list (12, 30, 31) with
        ' their temperatures; a node left at 0 counts as kept.
        kcount = 0
        For k = 1 To NBtempP
            If NTrestP(k) >= 0 Then
                kcount = kcount + 1
            End If
        Next

        If kcount < NBtempP Then
            Dim Ntemp() As Integer
            ReDim Ntemp(NBtempP)
            Dim Tmp() As Single
            ReDim Tmp(NBtempP)
            For k = 1 To NBtempP
                Ntemp(k) = NTrestP(k)
                Tmp(k) = TempFixP(k)
            Next
            ReDim NTrestP(kcount)
            ReDim TempFixP(kcount)
            kcount = 0
            For k = 1 To NBtempP
                If Ntemp(k) >= 0 Then
                    kcount = kcount + 1
                    NTrestP(kcount) = Ntemp(k)
                    TempFixP(kcount) = Tmp(k)
                End If
            Next
            NBtempP = kcount
            NBtempPb = kcount
        End If
    End Sub
    Private Sub TDatStoreS(kind As Integer) '  節点固定の処理
        ' Batch node temperature update: kind 0 appends each node flagged in KAppPoint with
        ' temperature tt from row 0. Other kinds remove the records on flagged nodes.
        Dim kset, kelem As Integer
        Dim tt As Single
        Dim DupFlg As Integer     ' 重複フラグ
        Dim j As Integer
        '------------------------- 境界温度固定条件データ格納 -------------------------
        If kind = 0 Then
            Dim Nmax, i As Integer
            tt = Val(Dtx.Rows(0).Item(0))
            ' 新たな境界の数
            Nmax = NBtempP
            ' Counts flagged nodes first, so NTrestP and TempFixP are reallocated once. The fill
            ' pass below walks the nodes in the same order.
            For i = 1 To Npoint
                If KAppPoint(i) > 0 Then
                    Nmax = Nmax + 1
                End If
            Next
            Dim NtempX() As Integer
            ReDim NtempX(NBtempP)
            Dim TempX() As Single
            ReDim TempX(NBtempP)
            For i = 1 To NBtempP
                NtempX(i) = NTrestP(i)
                TempX(i) = TempFixP(i)
            Next
            ReDim NTrestP(Nmax)
            ReDim TempFixP(Nmax)
            For i = 1 To NBtempP
                NTrestP(i) = NtempX(i)
                TempFixP(i) = TempX(i)
            Next
            ' Nmax restarts at NBtempP and serves as the fill index. With NBtempP = 2 and nodes 5
            ' and 9 flagged, records 3 and 4 become nodes 5 and 9 at temperature tt.
            Nmax = NBtempP
            For i = 1 To Npoint
                If KAppPoint(i) > 0 Then
                    Nmax = Nmax + 1
                    NTrestP(Nmax) = i
                    TempFixP(Nmax) = tt
                End If
            Next
            NBtempP = Nmax
            NBtempPb = Nmax

            ' 重複節点のチェック
            Call TDatDupCheck(DupFlg)
        Else    ' 全部削除
            Dim i, kmax As Integer
            Dim jbc, kjset As Integer
            ' Deletion sets NTrestP to 0 for each record on a flagged node, then moves records
            ' with a node above 0 forward; kmax ends as the survivor count.
            For i = 1 To Npoint
                If KAppPoint(i) > 0 Then
                    For jbc = 1 To NBtempP
                        If i = NTrestP(jbc) Then
                            NTrestP(jbc) = 0    ' 新しい番号
                        End If
                    Next
                End If
            Next
            kmax = 0
            For i = 1 To NBtempP
                If NTrestP(i) > 0 Then
                    kmax = kmax + 1
                    NTrestP(kmax) = NTrestP(i)
                    TempFixP(kmax) = TempFixP(i)
                End If
            Next
            NBtempP = kmax
            NBtempPb = kmax
        End If
    End Sub
    Private Sub TsetCheck()
        ' Finds node temperature records on the nodes of the clicked face, using entries 1 to 8 of
        ' KsurfPoint after SurfaceSet. It uses the same count-then-fill passes as BsetCheck.
        Dim kNdata, k, kset As Integer
        Dim k1, k2 As Integer

        '---------------------- 格納数点でクリックした節点番号をカーソルに最も近い節点番号に ----------------
        Call SurfaceSet(KmouseElem, KmouseSurf, KsurfPoint)
        '---------------------- 温度固定デ－タが設定されているかのチェック ----------------
        kNdata = 0
        If NBtempP > 0 Then
            For k = 1 To NBtempP
                For j = 1 To 8
                    If KsurfPoint(j) = NTrestP(k) Then
                        kNdata = kNdata + 1
                        Exit For
                    End If
                Next
            Next k
        End If
        Ndata = kNdata
        If Ndata > 0 Then
            ReDim KDset(Ndata)
            kNdata = 0
            For k = 1 To NBtempP
                For j = 1 To 8
                    If KsurfPoint(j) = NTrestP(k) Then
                        kNdata = kNdata + 1
                        KDset(kNdata) = k
                        Exit For
                    End If
                Next
            Next
        End If
    End Sub
    '------------------------- ■固定面⇔要素面番号設定用　--------------------------
    '   Ndata   : デ－タの数
    '   Kdset(k): データベースのセット番号
    '   Dtx     : データセット用

    Private Sub TSDatDisp()
        '------------------------- 固定面条件データ表示 -------------------------
        Dim Dtable As New DataTable() ' 境界固定面テーブル
        ' Builds the face temperature-fix grid: record index, element, face and temperature, then
        ' the add row numbered NBtempS + 1.
        Dim k, kset As Integer
        Label1.Text = "温度固定の面の入力"
        Label2.Text = ""
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"

        Dtable.MinimumCapacity = Ndata + 1 ' １記録配列の設定

        ' テーブルへの項目設定
        Dtable.Columns.Add("固定番号", GetType(String))
        Dtable.Columns.Add("要素番号", GetType(String))
        Dtable.Columns.Add("面番号", GetType(String))
        Dtable.Columns.Add("温度", GetType(String))

        If Ndata > 0 Then
            For k = 1 To Ndata
                Dim dr As DataRow
                dr = Dtable.NewRow()         ' データ行を新規作成
                kset = KDset(k)
                dr(0) = Str(kset)
                dr(1) = Str(KsurfTrest(kset, 1))       ' 要素番号
                dr(2) = Str(KsurfTrest(kset, 2))       ' 面番号
                dr(3) = Str(TempFixS(kset))
                Dtable.Rows.Add(dr) ' テーブルにデータを追加
            Next
        End If
        Dim dr1 As DataRow = Dtable.NewRow()
        kset = NBtempS + 1
        dr1(0) = Str(kset)
        dr1(1) = Str(0)       ' 要素番号
        dr1(2) = Str(0)
        dr1(3) = Str(0)
        Dtable.Rows.Add(dr1) ' テーブルにデータを追加
        '
        Dtx = Dtable
        DataGrid1.DataSource = Dtx ' データの設定

    End Sub
    Private Sub TSDatStore()        ' 面固定の処理
        ' Writes edited face temperature rows back and appends the add row when its element is
        ' positive. It then rebuilds KsurfTrest and TempFixS without the records whose element is
        ' negative. The scratch array named KsurfRestX holds KsurfTrest data here.
        Dim kset, k, kelem, ksurf As Integer

        '------------------------- 面境界温度固定条件データ格納 -------------------------
        If Ndata > 0 Then
            For kk = 1 To Ndata
                k = kk - 1
                kset = KDset(kk)
                KsurfTrest(kset, 1) = Val(Dtx.Rows(k).Item(1))  ' 要素番号
                KsurfTrest(kset, 2) = Val(Dtx.Rows(k).Item(2))  ' 面番号
                TempFixS(kset) = Val(Dtx.Rows(k).Item(3))   ' 温度
            Next
        End If
        Dim kelem1 As Integer
        kelem1 = Val(Dtx.Rows(Ndata).Item(1))    ' 面温度固定追加要素

        If kelem1 > 0 Then
            Dim Nnew As Integer
            Dim KsurfRestX(,) As Integer    ' 仮設定用
            ReDim KsurfRestX(NBtempS, 2)    ' 仮設定用メモリ（温度固定）
            Dim TempX() As Single
            ReDim TempX(NBtempS)
            For k = 1 To NBtempS
                KsurfRestX(k, 1) = KsurfTrest(k, 1)
                KsurfRestX(k, 2) = KsurfTrest(k, 2)
                TempX(k) = TempFixS(k)
            Next
            ' 領域を広げる
            Nnew = NBtempS + 1
            ReDim KsurfTrest(Nnew, 2)
            ReDim TempFixS(Nnew)
            For k = 1 To NBtempS
                KsurfTrest(k, 1) = KsurfRestX(k, 1)
                KsurfTrest(k, 2) = KsurfRestX(k, 2)
                TempFixS(k) = TempX(k)
            Next

            ' 新たに設定
            KsurfTrest(Nnew, 1) = kelem1
            KsurfTrest(Nnew, 2) = Val(Dtx.Rows(Ndata).Item(2))  ' 面番号
            TempFixS(Nnew) = Val(Dtx.Rows(Ndata).Item(3))   ' 温度
            ' Example: NBtempS = 0 and an add row of (4, 6, 80) give record 1 with element 4, face
            ' 6 and temperature 80; the copy loops run zero times.
            NBtempS = Nnew
            NBtempSb = Nnew
        End If
        Dim kcount As Integer

        ' The removal pass keeps element numbers of 0 or more, in their original order.
        kcount = 0
        For k = 1 To NBtempS
            If KsurfTrest(k, 1) >= 0 Then
                kcount = kcount + 1
            End If
        Next

        If kcount < NBtempS Then
            Dim KsurfRestX(,) As Integer   '仮設定用
            ReDim KsurfRestX(NBtempS, 2)   '仮設定用メモリ（温度固定）
            Dim TempX() As Single
            ReDim TempX(NBtempS)
            For k = 1 To NBtempS
                KsurfRestX(k, 1) = KsurfTrest(k, 1)
                KsurfRestX(k, 2) = KsurfTrest(k, 2)
                TempX(k) = TempFixS(k)
            Next
            ReDim KsurfTrest(kcount, 2)
            ReDim TempFixS(kcount)
            kcount = 0
            For k = 1 To NBtempS
                If KsurfRestX(k, 1) >= 0 Then
                    kcount = kcount + 1
                    KsurfTrest(kcount, 1) = KsurfRestX(k, 1)
                    KsurfTrest(kcount, 2) = KsurfRestX(k, 2)
                    TempFixS(kcount) = TempX(k)
                End If
            Next
            NBtempS = kcount
            NBtempSb = kcount
        End If
    End Sub
    Private Sub TSDatStoreS(kind As Integer)        ' 面固定の処理
        ' Batch face temperature update: kind 0 appends each flagged face with temperature tt,
        ' then calls TSDatDupCheck. Other kinds remove the records on flagged faces.
        Dim kset, kelem, kmax As Integer
        Dim DupFlg As Integer     ' 重複フラグ
        Dim j, k As Integer
        kmax = 6
        '------------------------- 面境界温度固定条件データ格納 -------------------------
        If kind = 0 Then
            Dim tt As Single
            tt = Val(Dtx.Rows(0).Item(0))

            Dim Nnew, Nmax, i As Integer
            Nmax = NBtempS
            ' 新たな境界の数
            For i = 1 To Nelem
                For j = 1 To kmax
                    If KAppSide(i, j) > 0 Then
                        Nmax = Nmax + 1
                    End If
                Next
            Next
            Dim KsurfRestX(,) As Integer
            ReDim KsurfRestX(NBtempS, 2)
            Dim TempX() As Single
            ReDim TempX(NBtempS)
            For i = 1 To NBtempS
                For j = 1 To 2
                    KsurfRestX(i, j) = KsurfTrest(i, j)
                Next
                TempX(i) = TempFixS(i)
            Next
            ReDim KsurfTrest(Nmax, 2)
            ReDim TempFixS(Nmax)
            For i = 1 To NBtempS
                For j = 1 To 2
                    KsurfTrest(i, j) = KsurfRestX(i, j)
                Next
                TempFixS(i) = TempX(i)
            Next
            ' 新たな境界の設定
            Nnew = NBtempS
            For i = 1 To Nelem
                For j = 1 To kmax
                    If KAppSide(i, j) > 0 Then
                        Nnew = Nnew + 1
                        KsurfTrest(Nnew, 1) = i
                        KsurfTrest(Nnew, 2) = j
                        TempFixS(Nnew) = tt
                    End If
                Next
            Next
            NBtempS = Nnew
            NBtempSb = Nnew

            ' 重複節点のチェック
            Call TSDatDupCheck(DupFlg)
        Else    ' 全部削除
            Dim inew As Integer
            Dim TempC As Single
            ' Deletion zeroes the element of records that match a flagged (element, side) pair,
            ' then moves records with an element above 0 forward. The arrays keep their length.
            For i = 1 To Nelem
                For j = 1 To kmax
                    If KAppSide(i, j) > 0 Then
                        For inew = 1 To NBtempS
                            kset = KsurfTrest(inew, 1)
                            kelem = KsurfTrest(inew, 2)
                            If kset = i And kelem = j Then
                                KsurfTrest(inew, 1) = 0
                            End If
                        Next
                    End If
                Next
            Next
            inew = 0
            For i = 1 To NBtempS
                If KsurfTrest(i, 1) > 0 Then
                    inew = inew + 1
                    KsurfTrest(inew, 1) = KsurfTrest(i, 1)
                    KsurfTrest(inew, 2) = KsurfTrest(i, 2)
                    TempFixS(inew) = TempFixS(i)
                End If
            Next
            NBtempS = inew
            NBtempSb = inew
        End If
    End Sub
    Private Sub TSsetCheck()
        ' Finds the first face temperature record on the clicked element and face, so Ndata
        ' becomes 0 or 1.
        Dim kNdata, k, kset As Integer
        Dim k1, k2 As Integer

        '---------------------- 面固定デ－タが設定されているかのチェック ----------------
        kNdata = 0
        kset = 0
        If NBtempS > 0 Then
            For k = 1 To NBtempS
                If KsurfTrest(k, 1) = KmouseElem And KsurfTrest(k, 2) = KmouseSurf Then
                    kNdata = 1
                    kset = k
                    Exit For
                End If
            Next k
        End If
        Ndata = kNdata
        If Ndata > 0 Then
            ReDim KDset(1)
            KDset(1) = kset
        End If
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '----------------------  「設定」ボタンがクリックされた場合の処理
        If KDrawDatMod = 0 Then
            ' Runs the store routine for the current list. KDrawDatMod chooses between two paths.
            ' The single-record DatStore routines read the grid laid out by the matching DatDisp.
            ' The batch StoreS(0) routines read the one-row value table. A KmouseDset outside 1 to
            ' 8 stores nothing but still shows the message and closes.
            Select Case KmouseDset
                Case 1
                    Call BDatStore()
                Case 2
                    Call BSDatStore()
                Case 3
                    Call TDatStore()
                Case 4
                    Call TSDatStore()
                Case 5
                    Call FluxDatStore()
                Case 6
                    Call AmbDatStore()
                Case 7
                    Call RDatStore()
                Case 8
                    Call QDatStore()
            End Select
        Else
            Select Case KmouseDset
                Case 1
                    Call BDatStoreS(0)
                Case 2
                    Call BSDatStoreS(0)
                Case 3
                    Call TDatStoreS(0)
                Case 4
                    Call TSDatStoreS(0)
                Case 5
                    Call FluxDatStoreS(0)
                Case 6
                    Call AmbDatStoreS(0)
                Case 7
                    Call RDatStoreS(0)
                Case 8
                    Call QDatStoreS(0)
            End Select
        End If

        MsgBox("データ変更を終了しました。", MsgBoxStyle.OkOnly, "処理終了")

        KmouseDchange = 1

        Me.Close()
    End Sub
    ''' <summary>
    ''' Closes the form without calling any store routine, so grid edits are not written to the
    ''' arrays.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '----------------------  「終了」ボタンがクリックされた場合の処理
        Me.Close()
    End Sub

    Private Sub FlowTh3DDraw2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A cleared cell is kept as "" (Val reads 0), not as a database null, and records are
        ' deleted by a -1 number, not by the grid, whose last row is the add row.
        DataGrid1.DefaultCellStyle.DataSourceNullValue = ""
        DataGrid1.AllowUserToDeleteRows = False
        ' Single mode pairs each setCheck with its display routine. The check must run first
        ' because it sets Ndata and KDset, which the display and later the store read.
        If KDrawDatMod = 0 Then
            Select Case KmouseDset
                Case 1
                    Call BsetCheck()
                    Call BDatDisp()
                Case 2
                    Call BSsetCheck()
                    Call BSDatDisp()
                Case 3
                    Call TsetCheck()
                    Call TDatDisp()
                Case 4
                    Call TSsetCheck()
                    Call TSDatDisp()
                Case 5
                    Call FluxsetCheck()
                    Call FluxDatDisp()
                Case 6
                    Call AmbSetCheck()
                    Call AmbDatDisp()
                Case 7
                    Call RsetCheck()
                    Call RDatDisp()
                Case 8
                    Call QsetCheck()
                    Call QDatDisp()
            End Select
        Else
            ' Batch mode shows only value tables. Node and face velocity/pressure fixes share
            ' BDatDispS, and node and face temperature fixes share TDatDispS, so the headings are
            ' set here first. The matching StoreS routines read these shared layouts.
            Dim Cx As String      ' 定型出力用
            Select Case KmouseDset
                Case 1
                    Label1.Text = "速度・圧力固定の節点の入力"
                    Label2.Text = "［拘束値］0：固定しない、 1：固定する"
                    Call BDatDispS()

                Case 2
                    Label1.Text = "速度・圧力固定の面の入力"
                    Cx = "［拘束値］0：固定しない、 1：固定する、-1：固定する"
                    Label2.Text = Cx & "（強制非壁面、速度固定のみ）"
                    Call BDatDispS()

                Case 3
                    Label1.Text = "温度固定の節点の入力"
                    Call TDatDispS()

                Case 4
                    Label1.Text = "温度固定の面の入力"
                    Call TDatDispS()

                Case 5
                    Call FluxDatDispS()
                Case 6
                    Call AmbDatDispS()
                Case 7
                    Call RDatDispS()
                Case 8
                    Call QDatDispS()
            End Select
        End If

        ' Button4 is shown only for node temperature fixes in single mode, the one case its
        ' handler acts on.
        If KDrawDatMod = 0 And KmouseDset = 3 Then
            Button4.Visible = True
            Button4.Enabled = True
        Else
            Button4.Visible = False
        End If
    End Sub

    Private Sub DataGrid1_MouseUp(sender As Object, e As MouseEventArgs) Handles DataGrid1.MouseUp
        ' Any mouse release over the grid sets KdataChange to 1, whether or not a cell was edited.
        KdataChange = 1
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        '----------------------  「一括削除」ボタンがクリックされた場合の処理
        Select Case KmouseDset
            ' Delete-all for the current list: each StoreS routine is called with kind 1 and
            ' removes the records on the flagged faces, nodes or elements. The grid contents are
            ' not read.
            Case 1
                Call BDatStoreS(1)
            Case 2
                Call BSDatStoreS(1)
            Case 3
                Call TDatStoreS(1)
            Case 4
                Call TSDatStoreS(1)
            Case 5
                Call FluxDatStoreS(1)
            Case 6
                Call AmbDatStoreS(1)
            Case 7
                Call RDatStoreS(1)
            Case 8
                Call QDatStoreS(1)
        End Select

        MsgBox("データ変更を終了しました。", MsgBoxStyle.OkOnly, "処理終了")

        KmouseDchange = 1

        Me.Close()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' Sets one temperature on kmaxe nodes taken from the clicked element's row of NNelem. It
        ' appends them as node temperature-fix records, then calls TDatDupCheck with DupFlg.
        Dim Kinput As String    ' 数値データ
        Dim Tmp As Single
        Dim k, kk, kmax, kmaxe, ke, kset As Integer
        Dim DupFlg As Integer     ' 重複フラグ

        If KmouseDset = 3 Then
            ' 一括設定ボタンクリック
            Kinput = InputBox("一括の温度を入力してください", "温度入力")
            ' InputBox returns an empty string when cancelled or left blank, and nothing changes
            ' in that case. Other text goes through Val, so non-numeric text gives 0.
            If Kinput <> "" Then
                Tmp = Val(Kinput)
                kmaxe = 20
                Dim NTemp() As Integer      ' 仮設定用
                Dim TempFix() As Single
                kmax = NBtempP
                ReDim NTemp(NBtempP)      ' 仮設定用メモリ（温度固定）
                ReDim TempFix(NBtempP)
                For k = 1 To NBtempP
                    NTemp(k) = NTrestP(k)
                    TempFix(k) = TempFixP(k)
                Next

                ' Grows NTrestP and TempFixP by kmaxe (20) through scratch copies, keeping the
                ' existing records at 1 to NBtempP.
                kmax = NBtempP + kmaxe
                ReDim NTrestP(kmax)    ' 新面固定番号
                ReDim TempFixP(kmax)    ' 新面固定番号
                For k = 1 To NBtempP
                    NTrestP(k) = NTemp(k)
                    TempFixP(k) = TempFix(k)
                Next

                kmax = NBtempP
                ' Example: NBtempP = 5 gives new records 6 to 25, with record 5 + k holding
                ' NNelem(KmouseElem, k) at temperature Tmp.
                For k = 1 To kmaxe
                    kmax = kmax + 1
                    kk = NNelem(KmouseElem, k)
                    NTrestP(kmax) = kk
                    TempFixP(kmax) = Tmp
                Next

                ' NBtempP takes the enlarged count before TDatDupCheck is called.
                NBtempP = kmax
                Call TDatDupCheck(DupFlg)
                MsgBox("データ変更を終了しました。", MsgBoxStyle.OkOnly, "処理終了")

                KmouseDchange = 1

                Me.Close()
            End If
        End If
    End Sub
End Class
