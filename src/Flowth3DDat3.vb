''' <summary>
''' 各種境界面の一括設定: gives every outer face of the wall elements (KindMat 1, KEInside 0 after
''' OutSideCheck) the boundary kind KindBoundS with the values BoundSVal(KindBoundS, 1..2): 1 fixed
''' temperature, 2 heat flux, 3 heat transfer, 4 radiation. Records are appended as FlowTh3DDraw2's
''' *StoreS routines do, and the duplicate check of the kind keeps one record per face.
''' </summary>
Public Class Flowth3DDat3
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Ks holds one row per outer wall face: column 1 is the element and column 2 is the face
    ''' number 1..6. Nb counts the rows in use. Append and Fill both read Ks and Nb, so they are
    ''' only valid after the face scan in Button1_Click has filled them.
    ''' </summary>
    Dim Ks(,) As Integer, Nb As Integer

    Private Sub Flowth3DDat3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RadioButton2.Checked = (KindBoundS = 2)
        RadioButton3.Checked = (KindBoundS = 3)
        RadioButton4.Checked = (KindBoundS = 4)
        ' RadioButton1 is the fallback, so any KindBoundS other than 2, 3 or 4 (for example 0
        ' before the first use) opens with fixed temperature chosen.
        RadioButton1.Checked = Not (RadioButton2.Checked Or RadioButton3.Checked Or RadioButton4.Checked)
        ' Calling the handler directly sets Label3, Label4 and TextBox2 for the chosen kind,
        ' whichever of the Checked assignments above raised the event or not.
        Call RadioButton_CheckedChanged(Nothing, Nothing)
    End Sub

    Private Sub RadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged, RadioButton2.CheckedChanged, RadioButton3.CheckedChanged, RadioButton4.CheckedChanged
        Label3.Text = If(RadioButton1.Checked, "温度", If(RadioButton2.Checked, "熱流束", If(RadioButton3.Checked, "伝達係数", "放射係数")))
        Label4.Text = If(RadioButton3.Checked, "外部温度", If(RadioButton4.Checked, "外の温度", ""))
        ' Only heat transfer and radiation take a second value, the outside temperature, which
        ' goes to BoundSVal(kind, 2).
        TextBox2.Enabled = RadioButton3.Checked Or RadioButton4.Checked
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim kind As Integer = If(RadioButton1.Checked, 1, If(RadioButton2.Checked, 2, If(RadioButton3.Checked, 3, 4)))
        ' TextBox2 is tested only while it is enabled, so for kinds 1 and 2 any text left in it is
        ' accepted.
        If Not IsNumeric(TextBox1.Text) Or (TextBox2.Enabled And Not IsNumeric(TextBox2.Text)) Then
            MsgBox("設定値を数値で入力してください！", MsgBoxStyle.OkOnly, "入力エラー")
            Exit Sub
        End If
        KindBoundS = kind
        BoundSVal(kind, 1) = CSng(TextBox1.Text)
        ' For kinds 1 and 2, BoundSVal(kind, 2) keeps whatever value it had before.
        If TextBox2.Enabled Then BoundSVal(kind, 2) = CSng(TextBox2.Text)
        '---壁外郭面---
        ReDim KdrawElem(Nelem), Ks(6 * Nelem, 2)
        ' KdrawElem is rebuilt with every element set to 1 before OutSideCheck is called, so any
        ' earlier drawn selection is lost. Ks was sized 6 × Nelem rows, which holds the case where
        ' every face of every element is outer.
        For i = 1 To Nelem
            KdrawElem(i) = 1
        Next i
        Call OutSideCheck()
        Nb = 0
        ' Only elements whose material kind is 1 contribute, one Ks row per face with KEInside 0.
        ' For example, 24 such elements with 2 outer faces each give Nb = 48.
        For i = 1 To Nelem
            If KindMat(NumMat(i)) <> 1 Then Continue For
            For j = 1 To 6
                If KEInside(i, j) = 0 Then Nb += 1 : Ks(Nb, 1) = i : Ks(Nb, 2) = j
            Next j
        Next i
        Dim nd As Integer
        Select Case kind
            Case 1
                ' Each case appends first, using the old count as n, then raises the count, copies
                ' it to the matching …b count, and runs that kind's duplicate check. Example: with
                ' NBtempS 4 and Nb 48, rows 5..52 receive the faces at the given temperature and
                ' NBtempS becomes 52.
                KsurfTrest = Append(KsurfTrest, NBtempS) : Fill(TempFixS, NBtempS, BoundSVal(1, 1))
                NBtempS += Nb : NBtempSb = NBtempS : Call TSDatDupCheck(nd)
            Case 2
                KsurfFlux = Append(KsurfFlux, Nflux) : Fill(Pnorm, Nflux, BoundSVal(2, 1))
                Nflux += Nb : Nfluxb = Nflux : Call FDatDupCheck(nd)
            Case 3
                KsurfAmb = Append(KsurfAmb, Namb) : Fill(Alpha, Namb, BoundSVal(3, 1)) : Fill(TempAmb, Namb, BoundSVal(3, 2))
                Namb += Nb : Nambb = Namb : Call AmbDatDupCheck(nd)
            Case 4
                KsurfRad = Append(KsurfRad, Nrad) : Fill(RadRate, Nrad, BoundSVal(4, 1)) : Fill(TempRad, Nrad, BoundSVal(4, 2))
                Nrad += Nb : Nradb = Nrad : Call RDatDupCheck(nd)
        End Select
        ' Marks the data as changed so that it is known to be unsaved.
        KdataChange = 1
        MsgBox("データ変更を終了しました。", MsgBoxStyle.OkOnly, "処理終了")
        Me.Close()
    End Sub

    ''' <summary>Rows 1..n of ka followed by the Nb new faces.</summary>
    Private Function Append(ByVal ka(,) As Integer, ByVal n As Integer) As Integer(,)
        ' kx has n + Nb rows. Row i > n takes Ks row i − n, and any rows of ka beyond n are not
        ' carried over.
        Dim kx(n + Nb, 2) As Integer
        For i = 1 To n + Nb
            For j = 1 To 2
                kx(i, j) = If(i <= n, ka(i, j), Ks(i - n, j))
            Next j
        Next i
        Return kx
    End Function

    ''' <summary>Keeps v(1..n) and gives the Nb new records the value vb.</summary>
    Private Sub Fill(ByRef v() As Single, ByVal n As Integer, ByVal vb As Single)
        ' ReDim Preserve keeps v(0..n) and cuts v to n + Nb, so values above n are only kept where
        ' the loop overwrites them.
        ReDim Preserve v(n + Nb)
        For i = n + 1 To n + Nb
            v(i) = vb
        Next i
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
