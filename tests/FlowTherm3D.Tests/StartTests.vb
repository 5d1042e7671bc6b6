''' <summary>
''' Checks that the start menu reads its option flags and recent-file list from files in the startup
''' folder, and that picking a recent file while data is marked changed warns first and, on No,
''' opens no data window.
''' </summary>
<Collection("program")>
Public Class StartTests
    <Fact>
    Public Sub MenuLoadsItsOptionsAndRecentFilesWithItsFourMenus()
        Dim dir = Application.StartupPath
        ' Only the second of the first three flags is 1, so only MenuOpt2 should be checked.
        File.WriteAllLines(Path.Combine(dir, "FlowTh3DMenu.tmp"), {"0", "1", "0", "0", "0"})
        ' Two names fill recent-file slots 1 and 2, which leaves the third entry disabled.
        File.WriteAllLines(Path.Combine(dir, "FlowTh3DUFileA.tmp"), {"a.dat", "b.dat"})
        Try
            Dim menu As New FlowTh3DMenu
            menu.Show()
            Dialogs.Pump()
            Assert.Equal(New String() {"解析データ", "計算", "後処理", "終了"},
                         menu.Menu.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text.Trim()).ToArray())
            Assert.Equal(dir, DirOpen)
            Assert.Equal({False, True, False}, {menu.MenuOpt1.Checked, menu.MenuOpt2.Checked, menu.MenuOpt3.Checked})
            Assert.Equal({"1: a.dat", "2: b.dat"}, {menu.UseFileA1.Text, menu.UseFileA2.Text})
            Assert.False(menu.UseFileA3.Enabled)
            FlowTh3DCom.Fm = "x.dat"
            KdataChange = 1
            ' Answering No to the unsaved-data warning must stop the file from opening.
            Dialogs.Expect(DialogResult.No)
            menu.UseFileA1.PerformClick()
            Assert.Equal({"データ変更の警告|x.datファイルが変更されていますが、保存なしでよいですか？"}, Dialogs.Seen)
            Assert.Empty(Application.OpenForms.OfType(Of AnalDat6)())
            KdataChange = 0
            menu.Close()
        Finally
            File.Delete(Path.Combine(dir, "FlowTh3DMenu.tmp"))
            File.Delete(Path.Combine(dir, "FlowTh3DUFileA.tmp"))
            ' Resets the recent-file array to seven empty slots (0 to 6) so later tests start
            ' clean.
            UFileA = New String(6) {}
        End Try
    End Sub
End Class
