' Hosts the progress window for a three-dimensional flow analysis by the band matrix method, and
' holds the routines that build the coefficient matrix of one 20-node element with four unknowns
' per node. For each element, CalcPrep or CalcPrepT first copies node coordinates, temperatures,
' velocities and velocity gradients into the element arrays. CalcParam then sets the factor TauPS
' at the element centre. CoefMatrix integrates the element's 20×20 sub-blocks by Gauss quadrature
' and packs them into Ek. The sub-block arrays, PDE and TauPS are form fields shared between these
' calls, so the calls must run in this order.
Partial Public Class FlowTh3DCal4
    Inherits System.Windows.Forms.Form

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The designer container is disposed only on an explicit Dispose call (disposing True),
        ' not during finalization; the base form is released in both cases.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(120, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(254, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "３次元流れ解析計算の実行（バンドマトリックス法）"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(24, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(256, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Label2"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(40, 96)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 12)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Label3"
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox1.Location = New System.Drawing.Point(128, 192)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(145, 24)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox2.Location = New System.Drawing.Point(128, 136)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(337, 24)
        Me.PictureBox2.TabIndex = 4
        Me.PictureBox2.TabStop = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(48, 248)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(400, 24)
        Me.ProgressBar1.TabIndex = 5
        '
        'FlowTh3DCal4
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ClientSize = New System.Drawing.Size(496, 302)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "FlowTh3DCal4"
        Me.Text = "FlowTh3DCal4"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Dim SwK As IO.StreamWriter
    Dim Kinit As Integer
    Dim MbfMax As Integer
    Dim NBvar As Integer
    Dim NeffMax As Integer
    Dim NumEffMax As Integer
    Dim Nvf As Integer
    Dim NxF As Integer
    Dim NxMax As Integer
    Dim Fw1 As Single
    Dim Fw2 As Single
    Dim Iconv() As Integer
    Dim JfixF(,) As Integer
    Dim KBkind() As Integer
    Dim KRelax(,) As Integer
    Dim KTempRange(2) As Integer
    Dim KVarMax(,) As Integer
    Dim MbandF() As Integer
    Dim NBvarF() As Integer
    Dim NPrefT() As Integer
    Dim NTrest() As Integer
    Dim NumEff() As Integer
    Dim RateMAmax As Single
    Dim Stempold As Single
    Dim TimeStd As Single
    ''' <summary>
    ''' Set by CalcParam for the current element and read by CoefMatrix; CoefMatrix uses whatever
    ''' value the last CalcParam call left.
    ''' </summary>
    Dim TauPS As Single
    Dim VelAve0 As Single
    Dim VelAve1 As Single
    ''' <summary>
    ''' Per-node 20×20 sub-blocks indexed 1 to 20 by local node, with index 0 unused. CoefMatrix
    ''' only adds into these arrays, so they must be zero before each element is integrated.
    ''' </summary>
    Dim Bkx(20, 20) As Double
    Dim Bky(20, 20) As Double
    Dim Bkz(20, 20) As Double
    Dim DvelFmax() As Single
    ''' <summary>
    ''' Element matrix for 20 nodes with four unknowns each, indexed 1 to 80; local node i owns rows
    ''' and columns 4i-3 to 4i.
    ''' </summary>
    Dim Ek(80, 80) As Double
    Dim Exx(20, 20) As Double
    Dim Exy(20, 20) As Double
    Dim Exz(20, 20) As Double
    Dim Eyx(20, 20) As Double
    Dim Eyy(20, 20) As Double
    Dim Eyz(20, 20) As Double
    Dim Ezx(20, 20) As Double
    Dim Ezy(20, 20) As Double
    Dim Ezz(20, 20) As Double
    ''' <summary>
    ''' Body-force terms per node: columns 1 to 3 hold the directional terms, and column 4 collects
    ''' the TauPS-weighted term from all directions.
    ''' </summary>
    Dim ForceB(20, 4) As Double
    Dim HElem() As Single
    Dim Hp(20, 20) As Double
    Dim Hsx(20, 20) As Double
    Dim Hsy(20, 20) As Double
    Dim Hsz(20, 20) As Double
    Dim Hx(20, 20) As Double
    Dim Hy(20, 20) As Double
    Dim Hz(20, 20) As Double
    ''' <summary>
    ''' Nodal velocity gradients copied from PDVel. Column 3(d-1)+c holds the derivative of
    ''' component c (u, v, w) along direction d (x, y, z), so columns 1, 4 and 7 are the x, y and z
    ''' derivatives of u.
    ''' </summary>
    Dim PDE(20, 9) As Double
    Dim Qq(20) As Double
    Dim RM(20) As Double
    ''' <summary>
    ''' Second-level nodal temperatures taken from Tftx, filled only by CalcPrepT.
    ''' </summary>
    Dim TEb(20) As Double
    Dim TempFix() As Double
    Dim TempRange(2) As Single
    Dim Tf() As Double
    Dim Tff0(,) As Double
    Dim Tft() As Double
    Dim Tftx() As Double
    Dim TimeVMax(,) As Single
    Dim Tk(,) As Double
    Dim Told() As Double
    Dim Toldx() As Double
    Dim TTempRange(2) As Single
    Dim VarMax(,) As Single
    Dim VfixF(,) As Single
    Dim Vold(,) As Double
    Dim Voldx(,) As Double

    ''' <summary>
    ''' Computes TauPS for element ie from values at the element centre as Cratio/sqrt(DD²+EE²+FF²),
    ''' so the largest of the time, advection and diffusion terms dominates. Example: a steady run
    ''' (DD 0) with speed 1, hk 0.1, viscosity 0.001 and density 1 gives EE 20, FF 0.4 and RTau
    ''' about 0.04998.
    ''' </summary>
    Private Sub CalcParam(ByVal kfb As Integer, ByVal ie As Integer, _
                          ByVal kindvisc As Integer)
        'ie 番目の要素の諸量の計算

        'kfb: Indicator for Iteration(=0; Start step, >0: Other step)

        Dim kt As Integer
        Dim nM As Integer
        Dim aa As Double        '粘性係数
        Dim absuvw As Double    '速度の絶対値
        Dim DD As Double        '行列係数，行列社数の各項
        Dim EE As Double
        Dim FF As Double
        Dim RTau As Double
        Dim SD2 As Double
        Dim EDOT As Double
        Dim xe As Double

        Dim xds As Double
        Dim yds As Double
        Dim zds As Double

        Dim AJ As Double        'Jacobianの行列式
        Dim hk As Double        '要素サイズ

        nM = NumMat(ie)
        kt = 0

        xds = 0
        yds = 0
        zds = 0
        ' Shape functions are evaluated at the reference centre (0,0,0), so the whole element gets
        ' one factor rather than one per Gauss point.
        Call ShapeFunc(1, xds, yds, zds)                'Sub 1-3

        ' kt is 0 here, and the speed and temperature below are read from slot 0 of UG, VG, WG and
        ' TG.
        Call JacobElem(ie, 1, kt, AJ)                      'Sub 7-3  kt:Integration Point

        aa = Rmyu(nM)

        ' The constant Rmyu value is replaced by the shear-rate value only when the caller asks
        ' for it and the material's Kvisc flag is positive.
        If kindvisc > 0 And Kvisc(nM) > 0 Then
            Call ShearRate(SD2, AJ, EDOT)           ' Sub8-1
            xe = TG(kt)
            Call ViscEqua(nM, aa, EDOT, xe)
        End If

        absuvw = Math.Sqrt((UG(kt) ^ 2) + (VG(kt) ^ 2) + (WG(kt) ^ 2))    '速度の絶対値

        '時間方向の項
        If Mstat = 0 Then
            DD = 0
        Else
            ' The time term 2/Dtime applies only when Mstat is not 0; otherwise it drops out.
            DD = 2 / Dtime
        End If

        hk = HElem(ie)
        EE = 2 * absuvw / hk                                '対流項

        ' Diffusion term based on the kinematic viscosity aa/Rou(nM); it grows as 1/hk².
        FF = 4 * (aa / Rou(nM) / (hk * hk))                 '拡散項

        RTau = 1 / Math.Sqrt(DD * DD + EE * EE + FF * FF)

        TauPS = CSng(Cratio * RTau)

        Return
    End Sub

    ''' <summary>
    ''' Copies element ie's node data into the element arrays. Coordinates and current temperatures
    ''' are always copied. When kfb is above 0, it also copies the velocities from row kfb of Tff,
    ''' the global index of each of the node's four unknowns and the nine velocity gradients.
    ''' </summary>
    Private Sub CalcPrep(ByVal kfb As Integer, ByVal ie As Integer)
        'Sub about 各要素での，速度値，温度値の初期設定

        Dim np As Integer
        Dim nsum As Integer
        Dim i As Integer
        Dim n As Integer
        Dim nm As Integer
        Dim nmm As Integer
        Dim nsum0 As Integer


        ' nsum runs across all 20 nodes, so NPrefer ends up with 80 entries in element order, four
        ' per local node.
        nsum = 0
        For i = 1 To 20
            n = NNelem(ie, i)                       'ie要素のi番目の節点番号
            nm = NumTransP(n)                       '節点温度解析格子点番号

            XE(i) = Xdata(n)                        'XE(i)はx座標
            YE(i) = Ydata(n)
            ZE(i) = Zdata(n)

            NPrefT(i) = n                           'NPrefT(i)は節点格子点番号
            TE(i) = Tft(n)                          '温度値節点温度

            ' When kfb is 0, neither the velocities, NPrefer nor PDE are refreshed, so they keep
            ' the values left by the previous element.
            If kfb > 0 Then                         '2ステップ目以降

                ' First global unknown of this node. For example, with Ndim 4 and nm 3, the node's
                ' unknowns are 9, 10, 11 and 12.
                nsum0 = Ndim * (nm - 1) + 1         'nmは流れ解析格子点番号

                For nmm = 0 To 3
                    nsum = nsum + 1                 'nsumは使い回しながら

                    np = nsum0 + nmm
                    'npは流れ解析総節点番号
                    NPrefer(nsum) = np
                    'NPrefer(nsum)は流れ解析総節点番号

                    If nmm = 0 Then
                        ' Offsets 0, 1 and 2 fill the three velocity components; offset 3 gets an
                        ' NPrefer entry but no nodal value.
                        UE(i) = Tff(kfb, np)
                    ElseIf nmm = 1 Then
                        VE(i) = Tff(kfb, np)
                    ElseIf nmm = 2 Then
                        WE(i) = Tff(kfb, np)
                    End If
                Next

                For nmm = 1 To 9

                    PDE(i, nmm) = PDVel(n, nmm)

                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same gathering as CalcPrep, except each temperature and velocity is the mean of the Tft/Tff
    ''' value and the Tftx/Tffx value. The Tftx/Tffx value alone is kept in TEb, UEb, VEb and WEb.
    ''' Example: 20 and 30 give TE 25 and TEb 30.
    ''' </summary>
    Private Sub CalcPrepT(ByVal kfb As Integer, ByVal ie As Integer)
        'Sub about 各要素での，速度値，温度値の初期設定

        Dim np As Integer
        Dim nme3 As Integer
        Dim nm As Integer
        Dim i As Integer
        Dim k As Integer
        Dim kp As Integer
        Dim n As Integer
        Dim Vav As Double

        ' np counts across all nodes to fill NPrefer(1..80) in the same order as CalcPrep.
        np = 0

        For i = 1 To 20

            n = NNelem(ie, i)                       'ie要素のi番目の節点番号
            nm = NumTransP(n)                       '節点温度解析格子点番号

            XE(i) = Xdata(n)                        'XE(i)はx座標
            YE(i) = Ydata(n)
            ZE(i) = Zdata(n)

            NPrefT(i) = n                           'NPrefT(i)は節点格子点番号
            TE(i) = 0.5 * (Tft(n) + Tftx(n))        '温度値節点温度
            TEb(i) = Tftx(n)

            If kfb > 0 Then                         '2ステップ目以降

                kp = Ndim * (nm - 1) + 1

                For k = 0 To 3

                    nme3 = kp + k


                    np = np + 1
                    NPrefer(np) = nme3

                    Vav = 0.5 * (Tff(kfb, nme3) + Tffx(kfb, nme3))

                    If k = 0 Then
                        UE(i) = Vav
                        UEb(i) = Tffx(kfb, nme3)

                    ElseIf k = 1 Then
                        VE(i) = Vav
                        VEb(i) = Tffx(kfb, nme3)

                    ElseIf k = 2 Then
                        WE(i) = Vav
                        WEb(i) = Tffx(kfb, nme3)
                    End If
                Next

                For k = 1 To 9

                    PDE(i, k) = PDVel(n, k)

                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Integrates element ie over Ngaus³ Gauss points and packs the sums into Ek. Each point's
    ''' weight Cdum is the Jacobian determinant times three one-dimensional weights. mtg above 0
    ''' adds the velocity-gradient terms, and KBodyForce above 0 fills ForceB. The routine relies on
    ''' PDE and TauPS being set beforehand and on the sub-block fields being zero at entry.
    ''' </summary>
    Private Sub CoefMatrix(ByVal kfb As Integer, ByVal ie As Integer, _
                           ByVal kindvisc As Integer, ByVal mtg As Integer)
        '流れ方程式及び，温度方程式の行列成分(Ek,Hsなど)を計算するSubルーチン

        'kfb:    Indicator for Iteration( =0: Start step, >0: Other step)

        Dim i As Integer
        Dim j As Integer  'Dummy about Integration range
        Dim k As Integer  'Dummy about Integration range
        Dim l As Integer  'Dummy about Integration range
        Dim m As Integer  'Loop counter, Dummy
        Dim n As Integer  'Dummy about stiffness matrix
        Dim m1 As Integer
        Dim m2 As Integer
        Dim m3 As Integer

        Dim ll As Integer
        Dim m4 As Integer

        Dim Duds As Double 'dU
        Dim Dvds As Double 'dV
        Dim Dwds As Double 'dW
        Dim RKxy1 As Double 'Kernel Kx * Ky * 2
        Dim RKxy2 As Double '
        Dim Exyz As Double
        Dim RKxx1 As Double 'Kernel Kx * Kx + Ky*Ky + Kz*Kz

        Dim absuvw As Double

        '   Program Name: CoefMatrix
        '   Function:     流れ及び温度方程式の行列成分(Ek,Hsなど)を計算する．
        '                  Ek=流れ方程式の係数マトリックス, Hsc=温度方程式の時間項
        '                  ガウスの数値積分を実行する．

        Dim codUdR(3) As Double 'dU/dX_i, i=1,2,3
        Dim codVdR(3) As Double 'dV/dX_i, i=1,2,3
        Dim codWdR(3) As Double 'dW/dX_i, i=1,2,3
        Dim RK1234(20) As Double 'Kernel of equations

        Dim RJcb As Double
        Dim Wj As Double      'Dummy weeight for numeric integration
        Dim Wk As Double      'Dummy weeight for numeric integration
        Dim Wl As Double      'Dummy weeight for numeric integration
        Dim Cdum As Double
        Dim aa As Double      '粘性係数
        Dim SD2 As Double
        Dim EDOT As Double
        Dim xe As Double
        Dim nM As Integer     'Material No. of elements
        Dim kt As Integer     'Dummy for No. of integration points
        Dim xds As Double
        Dim yds As Double
        Dim zds As Double

        nM = NumMat(ie)   ' 材質番号

        kt = 0
        For j = 1 To Ngaus  '　x軸の積分点の配置？

            Wj = PosGaus(j)  'PosGaus(point) 座標のデータ 初期化plotから

            For k = 1 To (Ngaus)
                Wk = PosGaus(k)

                For l = 1 To (Ngaus)
                    Wl = PosGaus(l)
                    ' kt numbers the points from 1 to Ngaus³, with l varying fastest; the same
                    ' number goes to JacobElem and indexes TG.
                    kt = kt + 1
                    xds = Wj
                    yds = Wk
                    zds = Wl
                    Call ShapeFunc(1, xds, yds, zds)         '　Sub1-3

                    Call JacobElem(ie, 1, kt, RJcb) '　Sub7-3

                    Call ShapeFunc2(xds, yds, zds)  '　Sub1-4


                    Cdum = RJcb * WeightG(j) * WeightG(k) * WeightG(l)

                    aa = Rmyu(nM)  ' 　粘性係数



                    ' Viscosity is re-evaluated at every point, so aa can differ between points of
                    ' one element.
                    If kindvisc > 0 And Kvisc(nM) > 0 Then

                        Call ShearRate(SD2, RJcb, EDOT)    '　Sub8-1   せん断速度
                        xe = TG(kt)
                        Call ViscEqua(nM, aa, EDOT, xe) 'Sub7-4

                    End If

                    For m = 1 To 3     '初期化   偏微分方程式の計算

                        codUdR(m) = 0
                        codVdR(m) = 0
                        codWdR(m) = 0

                    Next m

                    ' Point velocity gradients are interpolated from the nodal gradients in PDE
                    ' with the shape functions, not differentiated from nodal velocities.
                    For i = 1 To 20
                        codUdR(1) = codUdR(1) + (Shape(i) * PDE(i, 1))               ' X
                        codUdR(2) = codUdR(2) + (Shape(i) * PDE(i, 4))               ' Y
                        codUdR(3) = codUdR(3) + (Shape(i) * PDE(i, 7))               ' Z

                        codVdR(1) = codVdR(1) + (Shape(i) * PDE(i, 2))
                        codVdR(2) = codVdR(2) + (Shape(i) * PDE(i, 5))
                        codVdR(3) = codVdR(3) + (Shape(i) * PDE(i, 8))

                        codWdR(1) = codWdR(1) + (Shape(i) * PDE(i, 3))
                        codWdR(2) = codWdR(2) + (Shape(i) * PDE(i, 6))
                        codWdR(3) = codWdR(3) + (Shape(i) * PDE(i, 9))

                    Next i

                    For ll = 1 To 20           '初期化 RK1234(20)

                        RK1234(ll) = 0

                    Next

                    ' RK1234(ll) combines the reference-coordinate second derivatives of shape ll
                    ' with RinvJT columns. Pure derivatives are weighted by the squared column
                    ' length. Mixed ones (st, tu, us) are doubled and weighted by the dot product
                    ' of column pairs (1,2), (2,3) and (3,1).
                    For ll = 1 To 20

                        RKxx1 = 0

                        For m = 1 To 3
                            Select Case m
                                Case 1
                                    RKxy1 = Dss(ll)
                                Case 2
                                    RKxy1 = Dtt(ll)
                                Case 3
                                    RKxy1 = Duu(ll)
                            End Select

                            RKxx1 = RKxx1 + (RKxy1 * ((RinvJT(1, m) ^ 2) + _
                                                      (RinvJT(2, m) ^ 2) + _
                                                      (RinvJT(3, m) ^ 2)))

                        Next m

                        RKxy2 = 0

                        For m = 1 To 3
                            Select Case m
                                Case 1
                                    n = 2
                                    RKxy1 = 2 * (Dst(ll))
                                Case 2
                                    n = 3
                                    RKxy1 = 2 * (Dtu(ll))
                                Case 3
                                    n = 1
                                    RKxy1 = 2 * (Dus(ll))
                            End Select

                            Exyz = 0

                            For m3 = 1 To 3

                                Exyz = Exyz + (RinvJT(m3, m) * RinvJT(m3, n))

                            Next m3

                            RKxy2 = RKxy2 + RKxy1 * (Exyz)

                        Next m

                        RK1234(ll) = RKxx1 + RKxy2

                    Next ll

                    For i = 1 To 20

                        Duds = Dx(i) * codUdR(1) + Dy(i) * codUdR(2) + Dz(i) * codUdR(3)
                        Dvds = Dx(i) * codVdR(1) + Dy(i) * codVdR(2) + Dz(i) * codVdR(3)
                        Dwds = Dx(i) * codWdR(1) + Dy(i) * codWdR(2) + Dz(i) * codWdR(3)

                        For ll = 1 To 20

                            ' Viscous term: aa times the dot product of the two shape-function
                            ' gradients; the same value goes onto all three diagonal blocks.
                            RKxx1 = Dx(i) * Dx(ll) + Dy(i) * Dy(ll) + Dz(i) * Dz(ll)
                            RKxy1 = aa * RKxx1 * Cdum

                            Bkx(i, ll) = Bkx(i, ll) + RKxy1

                            Bky(i, ll) = Bky(i, ll) + RKxy1

                            Bkz(i, ll) = Bkz(i, ll) + RKxy1

                            RKxy2 = Shape(i) * Cdum

                            Hx(i, ll) = Hx(i, ll) + RKxy2 * Dx(ll)

                            Hy(i, ll) = Hy(i, ll) + RKxy2 * Dy(ll)

                            Hz(i, ll) = Hz(i, ll) + RKxy2 * Dz(ll)

                            ' absuvw is reused here to carry RK1234(ll), not a speed.
                            absuvw = RK1234(ll)

                            RKxy2 = Shape(i) * Cdum

                            Hsx(i, ll) = Hsx(i, ll) + RKxy2 * Dx(ll)

                            Hsy(i, ll) = Hsy(i, ll) + RKxy2 * Dy(ll)

                            Hsz(i, ll) = Hsz(i, ll) + RKxy2 * Dz(ll)

                            ' Subtracts TauPS·aa/Rou times RK1234(ll) along the gradient of shape
                            ' i.
                            RKxy2 = -TauPS * aa * absuvw * Cdum / Rou(nM)
                            Hsx(i, ll) = Hsx(i, ll) + (Dx(i) * RKxy2)
                            Hsy(i, ll) = Hsy(i, ll) + (Dy(i) * RKxy2)
                            Hsz(i, ll) = Hsz(i, ll) + (Dz(i) * RKxy2)

                            RKxy2 = TauPS * Cdum / Rou(nM)
                            RKxx1 = (Dx(i) * Dx(ll)) + (Dy(i) * Dy(ll)) + (Dz(i) * Dz(ll))
                            ' Fourth-row/fourth-column block: dot product of the gradients scaled
                            ' by TauPS/Rou.
                            Hp(i, ll) = Hp(i, ll) + (RKxy2 * RKxx1)

                            ' The E blocks and the TauPS·Shape(ll) terms that use the interpolated
                            ' velocity gradients are added only when mtg is above 0; otherwise the
                            ' E blocks keep their values from entry.
                            If mtg > 0 Then
                                RKxy1 = Rou(nM) * Shape(i) * Shape(ll) * Cdum

                                Exx(i, ll) = Exx(i, ll) + RKxy1 * codUdR(1)
                                Exy(i, ll) = Exy(i, ll) + RKxy1 * codVdR(1)
                                Exz(i, ll) = Exz(i, ll) + RKxy1 * codWdR(1)
                                Eyx(i, ll) = Eyx(i, ll) + RKxy1 * codUdR(2)
                                Eyy(i, ll) = Eyy(i, ll) + RKxy1 * codVdR(2)
                                Eyz(i, ll) = Eyz(i, ll) + RKxy1 * codWdR(2)
                                Ezx(i, ll) = Ezx(i, ll) + RKxy1 * codUdR(3)
                                Ezy(i, ll) = Ezy(i, ll) + RKxy1 * codVdR(3)
                                Ezz(i, ll) = Ezz(i, ll) + RKxy1 * codWdR(3)

                                RKxy2 = TauPS * Shape(ll) * Cdum

                                Hsx(i, ll) = Hsx(i, ll) + RKxy2 * Duds
                                Hsy(i, ll) = Hsy(i, ll) + RKxy2 * Dvds
                                Hsz(i, ll) = Hsz(i, ll) + RKxy2 * Dwds

                            End If
                        Next ll

                        If KBodyForce > 0 Then

                            For m = 1 To 3

                                ' Zero acceleration components are skipped; ForceB(i,4) sums the
                                ' TauPS-weighted gradient of shape i along each nonzero direction.
                                If Accel(m) <> 0.0 Then

                                    RKxy1 = Rou(nM) * Accel(m) * Cdum

                                    ForceB(i, m) = ForceB(i, m) + (Shape(i) * RKxy1)

                                    absuvw = TauPS * Accel(m) * Cdum

                                    Select Case m
                                        Case 1      'x軸方向
                                            RKxy1 = Dx(i)
                                        Case 2      'y軸方向
                                            RKxy1 = Dy(i)
                                        Case 3      'z軸方向
                                            RKxy1 = Dz(i)
                                    End Select

                                    ForceB(i, 4) = ForceB(i, 4) + (RKxy1 * absuvw)

                                End If

                            Next m

                        End If

                    Next i

                Next l

            Next k

        Next j


        ' Interleaves the blocks so each node's three velocity rows are followed by its fourth
        ' row. Example: i 2 and j 3 fill rows 5 to 8 and columns 9 to 12. Entries are assigned
        ' rather than added, so every call overwrites all of Ek(1..80, 1..80).
        For i = 1 To 20

            m1 = 4 * i - 3
            m2 = 4 * i - 2
            m3 = 4 * i - 1
            m4 = 4 * i

            For j = 1 To 20
                k = 4 * j - 3
                l = 4 * j - 2
                m = 4 * j - 1
                n = 4 * j

                Ek(m1, k) = Bkx(i, j) + Exx(i, j)
                Ek(m1, l) = Exy(i, j)
                Ek(m1, m) = Exz(i, j)
                Ek(m2, k) = Eyx(i, j)
                Ek(m2, l) = Bky(i, j) + Eyy(i, j)
                Ek(m2, m) = Eyz(i, j)
                Ek(m3, k) = Ezx(i, j)
                Ek(m3, l) = Ezy(i, j)
                Ek(m3, m) = Bkz(i, j) + Ezz(i, j)
                Ek(m1, n) = Hx(i, j)
                Ek(m2, n) = Hy(i, j)
                Ek(m3, n) = Hz(i, j)
                Ek(m4, k) = Hsx(i, j)
                Ek(m4, l) = Hsy(i, j)
                Ek(m4, m) = Hsz(i, j)
                Ek(m4, n) = Hp(i, j)


            Next j
        Next i
    End Sub

End Class
