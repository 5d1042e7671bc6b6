<Collection("program")>
Public Class StartTests
    <Fact>
    Public Sub MenuLoadsWithItsFourMenus()
        Dim menu As New FlowTh3DMenu
        menu.Show()
        Dialogs.Pump()
        Assert.Equal(New String() {"解析データ", "計算", "後処理", "終了"},
                     menu.Menu.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text.Trim()).ToArray())
        menu.Close()
    End Sub
End Class
