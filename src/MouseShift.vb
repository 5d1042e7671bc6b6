''' <summary>
''' 説明: a text window on the mouse operations of the drawing forms (FL3DDraw, FlowTh3DPos6).
''' </summary>
Public Class MouseShift
    Inherits System.Windows.Forms.Form

    Private Sub MouseShift_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The text is one string joined with Cr. A line starting with full-width spaces continues
        ' the item above it. Changing the mouse handling of the drawing forms means editing the
        ' matching lines here by hand.
        Label2.Text = "［回転］　Shift＋左ドラッグ：50ピクセルで3°回転します。" & Cr &
            "　　画面の上下の帯ではＺ軸回り、左右の帯ではＸ軸回り、" & Cr &
            "　　それ以外では視線回りに回転します。" & Cr &
            "［移動］　中ボタンのドラッグで図を移動します。" & Cr &
            "［拡大・縮小］　マウスホイールで拡大・縮小します。" & Cr &
            "［部分拡大］　左ドラッグで囲んだ範囲を拡大します。" & Cr &
            "［一括データ設定］　Ctrl＋左ドラッグで囲んだ範囲に" & Cr &
            "　　境界条件を一括設定します。" & Cr &
            "［選択］　右クリックで要素・面・節点を選びます" & Cr &
            "　　（データ設定モードでは境界条件の設定）。" & Cr &
            "［消去］　Esc キーで表示した数値を消します。" & Cr &
            "［ホーム］　ホームボタンで初期の向きに戻ります。"
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The button only closes the window; nothing is stored.
        Me.Close()
    End Sub
End Class
