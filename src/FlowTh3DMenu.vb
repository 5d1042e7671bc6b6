' Main menu form for the 3D flow program. Each menu item either opens another form or toggles a
' stored option, and it passes its choice through shared variables (InOut, Fm, Mstat, KindPost)
' that are set just before the form is created. Items that start a new job call DataStoreCheck
' first and stop when iedit comes back as 7: calculation, post-processing, volume, X3Dout,
' loading, recent files and exit. The data-entry and drawing items instead require Nelem and
' Npoint to be at least 1. On load the form sets defaults, reads the options and the recent-file
' list, then fills the six recent-file items, which the popup rebuilds only while KnewUFileA is
' positive.
Imports VB = Microsoft.VisualBasic

Public Class FlowTh3DMenu
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fm and InOut are set before AnalDat6 is created. InOut 0 matches the "load file" menu, while
    ''' saving uses 1. As in that menu, DataStoreCheck runs first, while Fm still names the changed
    ''' file.
    ''' </summary>
    Private Sub UFileAOpen(ByVal i As Integer)
        ' Only an iedit of 7 after DataStoreCheck aborts the open; any other value lets it
        ' continue.
        Dim iedit As Integer
        DataStoreCheck(iedit)
        If iedit = 7 Then Exit Sub ' データ非保存で中断
        ' i is the 1-based slot, 1 to 6, matching the "n: " label prefix, so UseFileA3 opens
        ' UFileA(3).
        Fm = UFileA(i)
        InOut = 0
        ' Show is modeless, so this returns at once and the menu stays usable; every click creates
        ' a fresh AnalDat6 instance.
        Dim AnalDat6 As New AnalDat6
        AnalDat6.Show()
    End Sub
    ''' <summary>
    ''' Rebuilds the six recent-file items in a fixed order from UFileA(1) to UFileA(6). A non-empty
    ''' entry enables its item and labels it with its slot number, e.g. UFileA(2) = "a.dat" gives
    ''' "2: a.dat". An empty entry disables the item and blanks its text.
    ''' </summary>
    Private Sub UFileAtreat()
        If UFileA(1) <> "" Then
            UseFileA1.Enabled = True
            UseFileA1.Text = "1: " & UFileA(1)
        Else
            UseFileA1.Enabled = False
            UseFileA1.Text = ""
        End If
        If UFileA(2) <> "" Then
            UseFileA2.Enabled = True
            UseFileA2.Text = "2: " & UFileA(2)
        Else
            UseFileA2.Enabled = False
            UseFileA2.Text = ""
        End If
        If UFileA(3) <> "" Then
            UseFileA3.Enabled = True
            UseFileA3.Text = "3: " & UFileA(3)
        Else
            UseFileA3.Enabled = False
            UseFileA3.Text = ""
        End If
        If UFileA(4) <> "" Then
            UseFileA4.Enabled = True
            UseFileA4.Text = "4: " & UFileA(4)
        Else
            UseFileA4.Enabled = False
            UseFileA4.Text = ""
        End If
        If UFileA(5) <> "" Then
            UseFileA5.Enabled = True
            UseFileA5.Text = "5: " & UFileA(5)
        Else
            UseFileA5.Enabled = False
            UseFileA5.Text = ""
        End If
        If UFileA(6) <> "" Then
            UseFileA6.Enabled = True
            UseFileA6.Text = "6: " & UFileA(6)
        Else
            UseFileA6.Enabled = False
            UseFileA6.Text = ""
        End If
        ' Clearing KnewUFileA marks the items as current, so later popups skip the rebuild until
        ' the flag is set above 0 again.
        KnewUFileA = 0
    End Sub
    Private Sub FlowTh3DMenu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' DirOpen starts at the executable's folder, and Cr holds the CR LF pair.
        DirOpen = Application.StartupPath
        Cr = ControlChars.CrLf
        Ndim = 4
        Ngaus = 3
        ' All three options default to 1 before OptFileIn, so any option it leaves unchanged stays
        ' on.
        For i = 1 To 3
            Koption(i) = 1
        Next i
        OptFileIn()
        ' These lines only ever set Checked. An option read as 0 leaves its item in the state the
        ' form designer gave it.
        If Koption(1) > 0 Then MenuOpt1.Checked = True
        If Koption(2) > 0 Then MenuOpt2.Checked = True
        If Koption(3) > 0 Then MenuOpt3.Checked = True
        ' The recent-file list is read before UFileAtreat so the items are filled from the first
        ' display.
        UseFileAIn()
        UFileAtreat()
    End Sub

    Private Sub menuCal0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCal0.Click
        Dim iedit As Integer
        DataStoreCheck(iedit)
        If iedit = 7 Then Exit Sub ' データ非保存で中断
        ' Mstat must be set before FL3DCalc is created. MenuCal0 sets 0 and MenuCal1 sets 1; that
        ' is the only difference between the two handlers.
        Mstat = 0
        Dim fl3dcalc As New FL3DCalc
        fl3dcalc.Show()
    End Sub

    Private Sub menuCal1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCal1.Click
        Dim iedit As Integer
        DataStoreCheck(iedit)
        If iedit = 7 Then Exit Sub ' データ非保存で中断
        Mstat = 1
        Dim fl3dcalc As New FL3DCalc
        fl3dcalc.Show()
    End Sub

    Private Sub menuVector_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuVector.Click
        Dim iedit As Integer
        DataStoreCheck(iedit)
        If iedit = 7 Then Exit Sub ' データ非保存で中断
        ' KindPost is 0 here, 1 from menuContour, 2 from MenuVSlide and 3 from MenuContSlide; it
        ' is the only thing that distinguishes the four FL3DPost handlers.
        KindPost = 0
        Dim FL3DPost As New FL3DPost
        FL3DPost.Show()
    End Sub

    Private Sub menuContour_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuContour.Click
        Dim iedit As Integer
        DataStoreCheck(iedit)
        If iedit = 7 Then Exit Sub ' データ非保存で中断
        KindPost = 1
        Dim FL3DPost As New FL3DPost
        FL3DPost.Show()
    End Sub
    Private Sub MenuVSlide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuVSlide.Click
        Dim iedit As Integer
        DataStoreCheck(iedit)
        If iedit = 7 Then Exit Sub ' データ非保存で中断
        KindPost = 2
        Dim FL3DPost As New FL3DPost
        FL3DPost.Show()
    End Sub
    Private Sub MenuContSlide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuContSlide.Click
        Dim iedit As Integer
        DataStoreCheck(iedit)
        If iedit = 7 Then Exit Sub ' データ非保存で中断
        KindPost = 3
        Dim FL3DPost As New FL3DPost
        FL3DPost.Show()
    End Sub

    ''' <summary>
    ''' After the same unsaved-data check, End stops the whole program at once, without the usual
    ''' form closing events.
    ''' </summary>
    Private Sub menuEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEnd.Click
        Dim iedit As Integer
        DataStoreCheck(iedit)
        If iedit = 7 Then Exit Sub ' データ非保存で中断
        End
    End Sub

    Private Sub MenuFile0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile0.Click
        Dim iedit As Integer
        DataStoreCheck(iedit)
        If iedit = 7 Then Exit Sub ' データ非保存で中断
        ' InOut 0 is the load mode of AnalDat6; unlike UFileAOpen, this handler leaves Fm as it
        ' is.
        InOut = 0
        Dim AnalDat6 As New AnalDat6
        AnalDat6.Show()
    End Sub
    Private Sub MenuFile1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile1.Click
        ' Opens FlowTh3DDat1 directly, with no unsaved-data check and no shared variable set.
        Dim FlowTh3DDat1 As New FlowTh3DDat1
        FlowTh3DDat1.Show()
    End Sub
    Private Sub MenuFile3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile3.Click
        ' Saving opens AnalDat6 with InOut 1 and does not call DataStoreCheck.
        InOut = 1
        Dim AnalDat6 As New AnalDat6
        AnalDat6.Show()
    End Sub

    Private Sub MenuFile5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile5.Click
        ' Or evaluates both counts, and either one below 1 blocks the form; e.g. Nelem 0 with
        ' Npoint 8 still shows the error.
        If Nelem < 1 Or Npoint < 1 Then
            MsgBox("構造データが入力されていません！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If
        ' Elem3DPrep runs on every open, and only after the structure check passes, before
        ' FL3DDraw is created.
        Elem3DPrep()
        Dim FL3DDraw1 As New FL3DDraw
        FL3DDraw1.Show()
    End Sub

    Private Sub MenuFile6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile6.Click
        If Nelem < 1 Or Npoint < 1 Then
            MsgBox("構造データが入力されていません！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If
        Dim AnalDat8 As New AnalDat8
        AnalDat8.Show()
    End Sub

    Private Sub MenuFile8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile8.Click
        Dim iedit As Integer
        ' DataCheck is called with 1, and iedit is not read afterward; this item opens no form.
        DataCheck(1, iedit)
    End Sub

    Private Sub MenuFile9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile9.Click
        Dim iedit As Integer
        DataStoreCheck(iedit)
        If iedit = 7 Then Exit Sub ' データ非保存で中断
        ' X3Dout also opens only after the unsaved-data check.
        Dim X3Dout As New X3Dout
        X3Dout.Show()
    End Sub

    Private Sub UseFileA1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA1.Click
        UFileAOpen(1)
    End Sub


    Private Sub UseFileA2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA2.Click
        UFileAOpen(2)
    End Sub

    Private Sub UseFileA3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA3.Click
        UFileAOpen(3)
    End Sub

    Private Sub UseFileA4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA4.Click
        UFileAOpen(4)
    End Sub

    Private Sub UseFileA5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA5.Click
        UFileAOpen(5)
    End Sub

    Private Sub UseFileA6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA6.Click
        UFileAOpen(6)
    End Sub

    Private Sub UseFileA_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileA.Popup
        ' The rebuild happens only when KnewUFileA is positive; otherwise the items keep their
        ' last labels.
        If KnewUFileA > 0 Then UFileAtreat()
    End Sub

    Private Sub MenuVolume_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuVolume.Click
        Dim iedit As Integer
        DataStoreCheck(iedit)
        If iedit = 7 Then Exit Sub ' データ非保存で中断
        ' FL3DVol opens only after the unsaved-data check, with no shared variable set.
        Dim FL3DVol As New FL3DVol
        FL3DVol.Show()
    End Sub

    Private Sub MenuBoundS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuBoundS.Click
        If Nelem < 1 Or Npoint < 1 Then
            MsgBox("構造データが入力されていません！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If
        ' ReDim without Preserve gives a new 5-by-3 array, indices 0–4 by 0–2, so values from an
        ' earlier open are discarded before Flowth3DDat3 starts.
        ReDim BoundSVal(4, 2)
        Dim Flowth3DDat3 As New Flowth3DDat3

        Flowth3DDat3.Show()
    End Sub

   
    Private Sub MenuOpt1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOpt1.Click
        ' The check mark and Koption(1) flip together so they stay consistent. OptFileOut then
        ' writes the options, so every click is saved at once.
        If MenuOpt1.Checked = True Then
            MenuOpt1.Checked = False
            Koption(1) = 0
        Else
            MenuOpt1.Checked = True
            Koption(1) = 1
        End If
        OptFileOut()
    End Sub

    Private Sub MenuOpt2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOpt2.Click
        ' Same toggle for option 2, saved immediately through OptFileOut.
        If MenuOpt2.Checked = True Then
            MenuOpt2.Checked = False
            Koption(2) = 0
        Else
            MenuOpt2.Checked = True
            Koption(2) = 1
        End If
        OptFileOut()
    End Sub

    Private Sub MenuOpt3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOpt3.Click
        ' Same toggle for option 3, saved immediately through OptFileOut.
        If MenuOpt3.Checked = True Then
            MenuOpt3.Checked = False
            Koption(3) = 0
        Else
            MenuOpt3.Checked = True
            Koption(3) = 1
        End If
        OptFileOut()
    End Sub

  
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        ' Same structure guard as the other data-entry items; FL3DDat4 opens without
        ' DataStoreCheck.
        If Nelem < 1 Or Npoint < 1 Then
            MsgBox("構造データが入力されていません！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If
        Dim FL3DDat4 As New FL3DDat4
        FL3DDat4.Show()
    End Sub

End Class
