Imports System.IO

''' <summary>
''' X3Dファイルの出力: writes the outer faces of the model (KEInside = 0 after OutSideCheck) as one
''' IndexedFaceSet; each face lists its 8 SurfaceSet loop nodes (node number - 1) and ends with -1,
''' and the points are the nodes 1..Npoint.
''' </summary>
Public Class X3Dout
    Inherits System.Windows.Forms.Form

    Private Sub X3Dout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With no nodes or no elements there is nothing to write, so the form closes itself while
        ' loading.
        If Nelem < 1 Or Npoint < 1 Then
            MsgBox("構造データが入力されていません！", MsgBoxStyle.OkOnly, "データエラー")
            Me.Close()
            Exit Sub
        End If
        Dim Fxx As String = ""
        ' Without a current data file the box stays empty. Otherwise the name FileName derives
        ' from Fm, with ".x3d" added, is offered.
        If Fm <> "" Then
            Call FileName(Fm, Fxx)
            TextBox1.Text = Fxx & ".x3d"
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        SaveFileDialog1.Filter = "すべてのファイル(*.*)|*.*|X3Dファイル(*.x3d)|*.x3d"
        ' FilterIndex counts from 1, so 2 selects the X3D entry.
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.FileName = TextBox1.Text
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then TextBox1.Text = SaveFileDialog1.FileName
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If TextBox1.Text = "" Then
            MsgBox("ファイル名を入力してください！", MsgBoxStyle.OkOnly, "入力エラー")
            Return
        End If
        Dim inv = Globalization.CultureInfo.InvariantCulture
        ' Elem3DPrep and OutSideCheck run first on every save, so KEInside reflects the current
        ' model when the faces are chosen.
        Call Elem3DPrep()
        Call OutSideCheck()
        Dim ci As New System.Text.StringBuilder
        For i = 1 To Nelem
            For j = 1 To 6
                ' Only faces with KEInside 0 are written. Each contributes its 8 loop nodes and a
                ' −1 terminator; for example, a face with nodes 1..8 writes "0 1 2 3 4 5 6 7 -1".
                If KEInside(i, j) <> 0 Then Continue For
                Call SurfaceSet(i, j, KsurfPoint)
                For k = 1 To 8
                    ' X3D indices start at 0 while node numbers start at 1, so node n is written
                    ' as n − 1, which matches pt(n − 1) below.
                    ci.Append(KsurfPoint(k) - 1).Append(" ")
                Next k
                ci.Append("-1 ")
            Next j
        Next i
        Dim pt(Npoint - 1) As String
        For n = 1 To Npoint
            ' InvariantCulture keeps "." as the decimal mark. A locale that writes "," would split
            ' each coordinate in the comma-separated point list.
            pt(n - 1) = String.Format(inv, "{0} {1} {2}", Xdata(n), Ydata(n), Zdata(n))
        Next n
        Dim objWriter As New StreamWriter(TextBox1.Text)
        objWriter.WriteLine("<?xml version=""1.0"" encoding=""UTF-8""?>")
        objWriter.WriteLine("<X3D profile=""Interchange"" version=""3.3"">")
        objWriter.WriteLine("<Scene>")
        objWriter.WriteLine("<Shape>")
        ' In X3D, solid="false" asks viewers to draw both sides of each face. TrimEnd removes the
        ' space left after the last −1.
        objWriter.WriteLine("<IndexedFaceSet solid=""false"" coordIndex=""" & ci.ToString().TrimEnd() & """>")
        objWriter.WriteLine("<Coordinate point=""" & String.Join(", ", pt) & """/>")
        objWriter.WriteLine("</IndexedFaceSet>")
        objWriter.WriteLine("</Shape>")
        objWriter.WriteLine("</Scene>")
        objWriter.WriteLine("</X3D>")
        objWriter.Close()
        MsgBox("データをファイルへ保存しました。", , "ファイル保存完了")
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
