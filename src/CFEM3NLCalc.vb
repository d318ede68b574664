Imports System.Math

Public Class CFEM3NLCalc
    '   非線形弾性のＦＥＭ解析（割線剛性の反復計算）
    '   立体要素：８節点アイソパラメトリック六面体、部材要素：軸力部材
    '          共通変数のCLASS   COMMOM     CFEM3NLCom.vb

    Dim Es() As Double      '   割線弾性係数（立体要素 1..NE、部材要素 NE+1..NE+NB）
    ''' <summary>
    ''' Es holds one secant modulus per element, solids at 1..NE and bars at NE+1..NE+NB, so bar b
    ''' reads Es(NE + b); Solve builds stiffness from these and EsUpdate replaces them. U holds the
    ''' loads while Solve eliminates and the displacements afterwards, with node n, direction d at
    ''' index 3*(n-1)+d.
    ''' </summary>
    Dim U() As Double       '   節点変位（自由度 1..3*NN）

    '   六面体の節点の自然座標
    ReadOnly SX() As Double = {-1, 1, 1, -1, -1, 1, 1, -1}
    ''' <summary>
    ''' The corner sign order follows the element node order of NodeE; SolidK reuses these signs,
    ''' scaled by 1/√3, as the 2×2×2 Gauss points.
    ''' </summary>
    ReadOnly SY() As Double = {-1, -1, 1, 1, -1, -1, 1, 1}
    ReadOnly SZ() As Double = {-1, -1, -1, -1, 1, 1, 1, 1}

    '*****  材料 k の割線弾性係数 σ(|ε|)/|ε|；区分ごとに線形、最後の区分の先はその延長
    Private Function Secant(ByVal k As Integer, ByVal eps As Double) As Double
        Dim i As Integer
        Dim e As Double = Abs(eps)

        ' At zero strain the slope of the first segment, the initial tangent, is returned in place
        ' of 0/0; CalcRun uses it for the starting moduli.
        If e = 0 Then Return (SigmaMat(k, 1) - SigmaMat(k, 0)) / (EpsMat(k, 1) - EpsMat(k, 0))
        ' Finds the first segment whose end strain reaches |eps|; if none does, i ends at NMdiv(k)
        ' and the last segment is extended. Example with points (0,0), (0.001,200), (0.011,400):
        ' eps = 0.006 stops at i = 2, σ = 200 + 200·0.005/0.01 = 300, and the secant is 300/0.006
        ' = 50000. The sign of eps is dropped, so compression follows the tension curve.
        For i = 1 To NMdiv(k) - 1
            If e <= EpsMat(k, i) Then Exit For
        Next i
        Return (SigmaMat(k, i - 1) + (SigmaMat(k, i) - SigmaMat(k, i - 1)) _
            * (e - EpsMat(k, i - 1)) / (EpsMat(k, i) - EpsMat(k, i - 1))) / e
    End Function

    '*****  立体要素の弾性マトリックス
    Private Function DMat(ByVal E As Double, ByVal v As Double) As Double(,)
        Dim D(5, 5) As Double
        ' Lamé constants; Poisson's ratio must stay below 0.5 for Lm to be finite. Example: E = 1,
        ' v = 0 gives Lm = 0 and G = 0.5, so the diagonal is 1,1,1,0.5,0.5,0.5.
        Dim Lm As Double = E * v / ((1 + v) * (1 - 2 * v))
        Dim G As Double = E / (2 * (1 + v))

        For i As Integer = 0 To 2
            For j As Integer = 0 To 2
                D(i, j) = Lm
            Next j
            D(i, i) = Lm + 2 * G
            ' Shear terms use G, not 2G, because BMat rows 3..5 are engineering shear strains.
            D(i + 3, i + 3) = G
        Next i
        Return D
    End Function

    '*****  立体要素の歪み変位マトリックス（自然座標 r,s,t）
    Private Function BMat(ByVal e As Integer, ByVal r As Double, ByVal s As Double, ByVal t As Double, ByRef detJ As Double) As Double(,)
        ' dN holds the derivatives of the trilinear shape functions (1+ξiξ)(1+ηiη)(1+ζiζ)/8 with
        ' respect to r, s, t. J(a, c) sums ∂x_c/∂(natural a) over the eight nodes, starting from
        ' zero on each call.
        Dim dN(2, 7), dX(2, 7), J(2, 2), Ji(2, 2), B(5, 23) As Double
        Dim i, a, c As Integer

        For i = 0 To 7
            dN(0, i) = SX(i) * (1 + SY(i) * s) * (1 + SZ(i) * t) / 8
            dN(1, i) = SY(i) * (1 + SX(i) * r) * (1 + SZ(i) * t) / 8
            dN(2, i) = SZ(i) * (1 + SX(i) * r) * (1 + SY(i) * s) / 8
            For a = 0 To 2
                For c = 0 To 2
                    J(a, c) += dN(a, i) * XYZ(NodeE(e, i + 1), c + 1)
                Next c
            Next a
        Next i

        '  ヤコビ行列の逆行列
        For c = 0 To 2
            ' Ji receives the adjugate of J through cyclic cofactor indices and is not yet divided
            ' by the determinant. detJ is then the expansion of J along row 0 with the same
            ' cofactors.
            For a = 0 To 2
                Ji(c, a) = J((a + 1) Mod 3, (c + 1) Mod 3) * J((a + 2) Mod 3, (c + 2) Mod 3) _
                         - J((a + 1) Mod 3, (c + 2) Mod 3) * J((a + 2) Mod 3, (c + 1) Mod 3)
            Next a
        Next c
        detJ = J(0, 0) * Ji(0, 0) + J(0, 1) * Ji(1, 0) + J(0, 2) * Ji(2, 0)

        ' Global derivatives are adjugate·dN/detJ. Columns 3i..3i+2 are ux, uy, uz of element node
        ' i+1, and rows are εx, εy, εz, γxy, γyz, γzx, the order of SigE columns 1..6.
        For i = 0 To 7
            For c = 0 To 2
                For a = 0 To 2
                    dX(c, i) += Ji(c, a) * dN(a, i) / detJ
                Next a
            Next c
            B(0, 3 * i) = dX(0, i) : B(1, 3 * i + 1) = dX(1, i) : B(2, 3 * i + 2) = dX(2, i)
            B(3, 3 * i) = dX(1, i) : B(3, 3 * i + 1) = dX(0, i)
            B(4, 3 * i + 1) = dX(2, i) : B(4, 3 * i + 2) = dX(1, i)
            B(5, 3 * i) = dX(2, i) : B(5, 3 * i + 2) = dX(0, i)
        Next i
        Return B
    End Function

    '*****  立体要素の剛性マトリックス（2×2×2 ガウス積分）
    Private Function SolidK(ByVal e As Integer) As Double(,)
        ' Ke is the sum of Bᵀ D B |detJ| over eight unit-weight points, with D from the element's
        ' current secant modulus, so Ke changes every iteration.
        Dim Ke(23, 23) As Double
        Dim D(,) As Double = DMat(Es(e), PoisE(e))
        Dim g As Double = 1 / Sqrt(3)
        Dim detJ, DB As Double

        For gp As Integer = 0 To 7
            Dim Bg(,) As Double = BMat(e, SX(gp) * g, SY(gp) * g, SZ(gp) * g, detJ)
            ' DB is entry (a, q) of D·B, and it is spread at once over column q with B(a, p), so
            ' D·B is never stored whole.
            For q As Integer = 0 To 23
                For a As Integer = 0 To 5
                    DB = 0
                    For b As Integer = 0 To 5
                        DB += D(a, b) * Bg(b, q)
                    Next b
                    For p As Integer = 0 To 23
                        Ke(p, q) += Bg(a, p) * DB * Abs(detJ)
                    Next p
                Next a
            Next q
        Next gp
        Return Ke
    End Function

    '*****  部材要素の長さと方向余弦
    Private Function BarDir(ByVal b As Integer, ByRef L As Double) As Double()
        ' Returns the unit vector from end 1 to end 2 and passes the length out through L; BarK
        ' and EsUpdate both rely on it.
        Dim c(2) As Double
        L = 0
        For j As Integer = 0 To 2
            c(j) = XYZ(NodeB(b, 2), j + 1) - XYZ(NodeB(b, 1), j + 1)
            L += c(j) * c(j)
        Next j
        L = Sqrt(L)
        For j As Integer = 0 To 2
            c(j) = c(j) / L
        Next j
        Return c
    End Function

    '*****  部材要素の剛性マトリックス Es･A/L
    Private Function BarK(ByVal b As Integer) As Double(,)
        Dim Ke(5, 5) As Double
        Dim L As Double
        Dim c() As Double = BarDir(b, L)

        ' Ke = Es·A/L·[c cᵀ, −c cᵀ; −c cᵀ, c cᵀ], where p\3 picks the end and p Mod 3 the
        ' direction. Example: for a bar along x, only Ke(0,0) = Ke(3,3) = EA/L and Ke(0,3) =
        ' Ke(3,0) = −EA/L are non-zero.
        For p As Integer = 0 To 5
            For q As Integer = 0 To 5
                Ke(p, q) = Es(NE + b) * AreaB(b) / L * c(p Mod 3) * c(q Mod 3) * If(p \ 3 = q \ 3, 1, -1)
            Next q
        Next p
        Return Ke
    End Function

    '*****  全体剛性への加算（上三角のバンド）
    Private Sub AddK(ByVal K(,) As Double, ByVal Ke(,) As Double, ByVal nd() As Integer)
        Dim gi, gj As Integer
        ' Local index p maps to global DOF 3*(node−1)+direction+1. Only entries with gj ≥ gi are
        ' kept, at K(gi, gj − gi), which needs gj − gi < nw as Solve ensures. Example: p = 4 with
        ' nd(1) = 2 gives gi = 5.
        For p As Integer = 0 To 3 * nd.Length - 1
            For q As Integer = 0 To 3 * nd.Length - 1
                gi = 3 * (nd(p \ 3) - 1) + p Mod 3 + 1
                gj = 3 * (nd(q \ 3) - 1) + q Mod 3 + 1
                If gj >= gi Then K(gi, gj - gi) += Ke(p, q)
            Next q
        Next p
    End Sub

    Private Function SolidNodes(ByVal e As Integer) As Integer()
        Dim nd(7) As Integer
        For i As Integer = 0 To 7
            nd(i) = NodeE(e, i + 1)
        Next i
        Return nd
    End Function

    '*****  剛性方程式の組み立てと解（対称バンド行列の消去法）
    Private Sub Solve()
        Dim n As Integer = 3 * NN
        Dim nw, i, j, l, e As Integer
        Dim f As Double

        '  半バンド幅
        nw = 1
        ' The half bandwidth is 3 × (largest node-number span in one element + 1). Nodes 1..8 give
        ' 24 columns, which covers the largest offset 3·7+2 = 23, so node numbering sets the size
        ' of K.
        For e = 1 To NE
            Dim nd() As Integer = SolidNodes(e)
            nw = Max(nw, nd.Max() - nd.Min() + 1)
        Next e
        For e = 1 To NB
            nw = Max(nw, Abs(NodeB(e, 2) - NodeB(e, 1)) + 1)
        Next e
        nw = 3 * nw

        ' Row 0 is unused because DOFs start at 1; K(i, j) holds the stiffness term between DOF i
        ' and DOF i+j.
        Dim K(n, nw - 1), Dg(n) As Double
        ReDim U(n)
        For e = 1 To NE
            Call AddK(K, SolidK(e), SolidNodes(e))
        Next e
        For e = 1 To NB
            Call AddK(K, BarK(e), New Integer() {NodeB(e, 1), NodeB(e, 2)})
        Next e

        '  荷重と拘束
        For i = 1 To NN
            ' A fixed DOF gets its row and column zeroed (the column is stored as K(l−e, e)), a
            ' unit diagonal and a zero load. This forces u = 0 without coupling to other
            ' equations, so only zero prescribed displacements are possible.
            For j = 1 To 3
                l = 3 * (i - 1) + j
                U(l) = PLoad(i, j)
                If IFix(i, j) = 1 Then
                    For e = 0 To nw - 1
                        K(l, e) = 0
                        If l - e >= 1 Then K(l - e, e) = 0
                    Next e
                    K(l, 0) = 1
                    U(l) = 0
                End If
            Next j
        Next i

        '  前進消去
        For i = 1 To n
            ' Dg keeps the original diagonals so the pivot test is relative. A pivot fallen to
            ' 1e−9 of its start, a negative one or NaN (which the Not form also catches) means too
            ' few supports.
            Dg(i) = K(i, 0)
        Next i
        For i = 1 To n
            If Not K(i, 0) > 0.000000001 * Dg(i) Then
                Throw New ApplicationException("剛性方程式が解けません（支点が不足しています）！")
            End If
            ' The multiplier K(i, j)/K(i, 0) uses symmetry for row i+j, and only that row's upper
            ' band is updated. Rows are not normalized, so back substitution divides by the pivot.
            For j = 1 To Min(nw - 1, n - i)
                f = K(i, j) / K(i, 0)
                For l = j To Min(nw - 1, n - i)
                    K(i + j, l - j) -= f * K(i, l)
                Next l
                U(i + j) -= f * U(i)
            Next j
        Next i

        '  後退代入
        For i = n To 1 Step -1
            ' Runs from the last DOF upward, using the already solved U(i+j) inside the band.
            For j = 1 To Min(nw - 1, n - i)
                U(i) -= K(i, j) * U(i + j)
            Next j
            U(i) = U(i) / K(i, 0)
        Next i
    End Sub

    '*****  応力の計算と割線弾性係数の更新；変化した係数があれば True
    Private Function EsUpdate() As Boolean
        Dim changed As Boolean = False
        Dim e, a, b, q As Integer
        Dim detJ, L, Enew As Double

        For e = 1 To NE
            ' Strain is taken only at the element centre, and D uses the modulus of the last
            ' solve, so stresses match U.
            Dim Bc(,) As Double = BMat(e, 0, 0, 0, detJ)
            Dim D(,) As Double = DMat(Es(e), PoisE(e))
            Dim nd() As Integer = SolidNodes(e)
            Dim eps(5) As Double
            For a = 0 To 5
                For q = 0 To 23
                    eps(a) += Bc(a, q) * U(3 * (nd(q \ 3) - 1) + q Mod 3 + 1)
                Next q
            Next a
            For a = 0 To 5
                SigE(e, a + 1) = 0
                For b = 0 To 5
                    SigE(e, a + 1) += D(a, b) * eps(b)
                Next b
            Next a
            ' Column 7 is the von Mises stress. Divided by the current modulus it gives the
            ' equivalent strain looked up on the curve; for example Es = 200000 and σeq = 1200
            ' give strain 0.006.
            SigE(e, 7) = Sqrt(((SigE(e, 1) - SigE(e, 2)) ^ 2 + (SigE(e, 2) - SigE(e, 3)) ^ 2 _
                + (SigE(e, 3) - SigE(e, 1)) ^ 2) / 2 + 3 * (SigE(e, 4) ^ 2 + SigE(e, 5) ^ 2 + SigE(e, 6) ^ 2))
            Enew = Secant(MatE(e), SigE(e, 7) / Es(e))
            ' A relative change above 1e−4 in any element means another iteration.
            If Abs(Enew - Es(e)) > 0.0001 * Abs(Es(e)) Then changed = True
            Es(e) = Enew
        Next e

        For b = 1 To NB
            Dim c() As Double = BarDir(b, L)
            ResB(b, 1) = 0
            For a = 0 To 2
                ' Axial strain is the end displacement difference projected on the bar direction,
                ' over L. Stress and force use the modulus before the update, so they are
                ' consistent with U.
                ResB(b, 1) += c(a) * (U(3 * (NodeB(b, 2) - 1) + a + 1) - U(3 * (NodeB(b, 1) - 1) + a + 1)) / L
            Next a
            ResB(b, 2) = Es(NE + b) * ResB(b, 1)
            ResB(b, 3) = ResB(b, 2) * AreaB(b)
            Enew = Secant(MatB(b), ResB(b, 1))
            If Abs(Enew - Es(NE + b)) > 0.0001 * Abs(Es(NE + b)) Then changed = True
            Es(NE + b) = Enew
        Next b
        Return changed
    End Function

    '*****  構造データの読み込み、解析、解析結果ファイルの書き出し；終了のメッセージを返す
    Public Function CalcRun() As String
        Dim i, m As Integer

        Try
            ' Any read failure, including a short or malformed file, becomes one
            ' ApplicationException.
            Call StructFileIn(Fstruct)
        Catch
            Throw New ApplicationException("構造データファイルを読み込めません！")
        End Try

        '  要素の材料と初期の割線弾性係数
        ReDim Es(NE + NB), SigE(NE, 7), ResB(NB, 3), Disp(NN, 3)
        ' Element i ≤ NE takes a solid material, otherwise bar i − NE. Every material number must
        ' point to data with at least one segment, or the run stops before any file is written.
        For i = 1 To NE + NB
            m = If(i <= NE, MatE(i), MatB(i - NE))
            If m < 1 OrElse m > NmatC OrElse NMdiv(m) < 1 Then
                Throw New ApplicationException("材料番号" & Str(m) & " の材料データがありません！")
            End If
            Es(i) = Secant(m, 0)
        Next i

        '  反復計算
        Kconv = 0
        ' Niter is the shared loop variable: an early exit leaves the converged iteration in it,
        ' and a full loop leaves 101, hence the clamp. Kconv stays 0 unless an update changes no
        ' modulus.
        For Niter = 1 To 100
            Call Solve()
            If Not EsUpdate() Then
                Kconv = 1
                Exit For
            End If
        Next
        If Niter > 100 Then Niter = 100

        For i = 1 To NN
            For m = 1 To 3
                Disp(i, m) = U(3 * (i - 1) + m)
            Next m
        Next i

        '  解析結果ファイル
        Call FileName(Fstruct, Fy)
        ' The result file replaces the structure file's extension with ".res" (s.dat → s.res). Its
        ' lines are the title, "NN,NE,NB,Niter,Kconv" and numbered rows of Disp, SigE and ResB,
        ' the order ResFileIn reads. Fy is set only here, so the failures above leave it
        ' unchanged.
        Fy = Fy & ".res"
        Using SW As New System.IO.StreamWriter(Fy)
            SW.WriteLine(TitleS)
            SW.WriteLine(NN & "," & NE & "," & NB & "," & Niter & "," & Kconv)
            Call RowsOut(SW, NN, Disp, Function(v) Str(v))
            Call RowsOut(SW, NE, SigE, Function(v) Str(v))
            Call RowsOut(SW, NB, ResB, Function(v) Str(v))
        End Using
        ' Records the three file names for the next start.
        Call TmpFileOut()

        Return "解析計算が終了しました。" & Cr & "反復回数 =" & Str(Niter) & Cr _
            & If(Kconv = 1, "収束しました。", "収束しませんでした。") & Cr & "解析結果ファイル：" & Fy
    End Function

    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        CFEM3NLCom.KfileOK = 1
    End Sub

    Private Sub CFEM3NLCalc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim fstr As String

        '*****  既存ファイルの確認
        If CFEM3NLCom.Fstruct = "" Then Call CFEM3NLCom.TmpFileIn()
        ' With no structure file chosen, the previous run's names supply the dialog default.
        ' KfileOK is cleared here and set to 1 only by FileOk, so cancelling skips the analysis.
        CFEM3NLCom.KfileOK = 0

        '*****	構造データファイルの選択
        fstr = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.Filter = fstr
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = CFEM3NLCom.Fstruct
        OpenFileDialog1.ShowDialog()

        If CFEM3NLCom.KfileOK > 0 Then
            CFEM3NLCom.Fstruct = OpenFileDialog1.FileName
            Try
                MsgBox(CalcRun(), MsgBoxStyle.OkOnly, "解析計算")
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, "計算エラー")
            End Try
        End If

        ' The form hosts a single run and closes itself inside Load.
        Me.Close()

    End Sub

End Class 'CFEM3NLCalc
