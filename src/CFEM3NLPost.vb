Imports System.Math

Public Class CFEM3NLPost
    '   後処理（KindPost 1:等高線図 2:変位図 3:応力図 4:端数処理 5:主要値表示）
    '          共通変数のCLASS   COMMOM     CFEM3NLCom.vb

    '   六面体の面と辺（要素内の節点番号）
    ReadOnly Faces(,) As Integer = {{1, 2, 3, 4}, {5, 6, 7, 8}, {1, 2, 6, 5}, {2, 3, 7, 6}, {3, 4, 8, 7}, {4, 1, 5, 8}}
    ''' <summary>
    ''' Local node numbers 1..8 of the six faces and twelve edges, in NodeE's element node order.
    ''' </summary>
    ReadOnly Edges(,) As Integer = {{1, 2}, {2, 3}, {3, 4}, {4, 1}, {5, 6}, {6, 7}, {7, 8}, {8, 5}, {1, 5}, {2, 6}, {3, 7}, {4, 8}}

    ''' <summary>
    ''' FitView sets these and Pt reads them, so FitView must run before any Pt call used for
    ''' drawing.
    ''' </summary>
    Dim Scl, X0, Y0 As Double   '   作画の倍率と原点
    Dim Ud As Double            '   変位の倍率（変位図）

    Private Function Fmt(ByVal v As Double, ByVal f As String) As String
        Return v.ToString(f, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    '*****  解析結果ファイルの読み込み（構造データの読み込みの後）
    Private Sub ResFileIn(ByVal f As String)
        Dim a() As String

        ' These arrays are sized from StructFileIn's counts, so it must run first. The title is
        ' skipped, and only fields 3 and 4 of the count line are used.
        ReDim Disp(NN, 3), SigE(NE, 7), ResB(NB, 3)
        Using SR As New System.IO.StreamReader(f)
            SR.ReadLine()
            a = Fields(SR)
            Niter = CInt(a(3))
            Kconv = CInt(a(4))
            Call RowsIn(SR, NN, Disp)
            Call RowsIn(SR, NE, SigE)
            Call RowsIn(SR, NB, ResB)
        End Using
    End Sub

    '*****  等角投影（z 上向き）；k=1 で変位を加えた位置
    Private Function Pt(ByVal n As Integer, ByVal k As Integer) As PointF
        ' k = 0 gives the original position and k = 1 adds the displacement times Ud. Screen x is
        ' (y − x)·0.866 and screen y is (x + y)/2 − z, so z points up; with Scl = 1 and origin 0,
        ' node (1,0,0) maps to (−0.866, 0.5).
        Dim x As Double = XYZ(n, 1) + k * Ud * Disp(n, 1)
        Dim y As Double = XYZ(n, 2) + k * Ud * Disp(n, 2)
        Dim z As Double = XYZ(n, 3) + k * Ud * Disp(n, 3)
        Return New PointF(CSng(X0 + Scl * (y - x) * 0.866), CSng(Y0 + Scl * ((x + y) * 0.5 - z)))
    End Function

    '*****  図の大きさに合わせる
    Private Sub FitView(ByVal w As Integer, ByVal h As Integer)
        Dim xmin, xmax, ymin, ymax As Double
        Dim p As PointF

        ' Resetting scale and origin makes Pt return raw projected coordinates for measuring.
        ' Deformed positions are included only for the displacement picture, so Ud must be set
        ' before this call there.
        Scl = 1 : X0 = 0 : Y0 = 0
        xmin = Double.MaxValue : ymin = Double.MaxValue : xmax = -Double.MaxValue : ymax = -Double.MaxValue
        For n As Integer = 1 To NN
            For k As Integer = 0 To If(KindPost = 2, 1, 0)
                p = Pt(n, k)
                xmin = Min(xmin, p.X) : xmax = Max(xmax, p.X)
                ymin = Min(ymin, p.Y) : ymax = Max(ymax, p.Y)
            Next k
        Next n
        ' Taking the smaller scale fits the picture in w−40 by h−60, with 20 px left and 40 px top
        ' margins; 1e−30 guards a zero extent. Example: an extent of 10 by 5 in a 440 by 360 area
        ' gives min(40, 60) = 40.
        Scl = Min((w - 40) / Max(xmax - xmin, 1.0E-30), (h - 60) / Max(ymax - ymin, 1.0E-30))
        X0 = 20 - Scl * xmin
        Y0 = 40 - Scl * ymin
    End Sub

    '*****  応力の帯の色（青から赤）
    Private Function BandColor(ByVal b As Integer) As Color
        ' b = 0 is pure blue and b = 9 pure red, with green peaking near the middle; b = 4 gives
        ' (113, 226, 142).
        Return Color.FromArgb(255 * b \ 9, 255 - Abs(510 * b \ 9 - 255), 255 - 255 * b \ 9)
    End Function

    '*****  作画（KindPost 1..3）
    Private Sub DrawPost()
        ' The bitmap is at least 100 by 100 pixels even when the box is smaller.
        Dim bmp As New Bitmap(Max(PictureBox1.ClientSize.Width, 100), Max(PictureBox1.ClientSize.Height, 100))
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim ft As New Font(Me.Font.FontFamily, 9)
        Dim e, i, k, n As Integer
        Dim s, smin, smax, size, umax As Double

        g.Clear(Color.White)
        g.DrawString(TitleS, ft, Brushes.Black, 8, 8)

        Select Case KindPost
            Case 1
                '  相当応力の範囲と遠い面からの塗り分け
                smin = Double.MaxValue : smax = -Double.MaxValue
                For e = 1 To NE
                    smin = Min(smin, SigE(e, 7)) : smax = Max(smax, SigE(e, 7))
                Next e
                ' The narrower width leaves 120 px for the legend.
                Call FitView(bmp.Width - 120, bmp.Height)
                Dim fl As New List(Of KeyValuePair(Of Double, Integer()))
                ' Faces are painted in ascending order of their four nodes' summed x+y+z, so
                ' larger sums cover smaller ones. Every face of every element is painted,
                ' including faces shared by two elements.
                For e = 1 To NE
                    For i = 0 To 5
                        s = 0
                        For k = 0 To 3
                            n = NodeE(e, Faces(i, k))
                            s += XYZ(n, 1) + XYZ(n, 2) + XYZ(n, 3)
                        Next k
                        fl.Add(New KeyValuePair(Of Double, Integer())(s, New Integer() {e, i}))
                    Next i
                Next e
                For Each fc In fl.OrderBy(Function(v) v.Key)
                    e = fc.Value(0)
                    Dim pf(3) As PointF
                    For k = 0 To 3
                        pf(k) = Pt(NodeE(e, Faces(fc.Value(1), k)), 0)
                    Next k
                    ' Band = floor(10·(σ − smin)/(smax − smin)), capped at 9 so smax falls in the
                    ' top band; equal stresses give band 0. Example: smin 0, smax 100 and σ 55
                    ' give band 5.
                    k = If(smax > smin, CInt(Int((SigE(e, 7) - smin) / (smax - smin) * 10)), 0)
                    g.FillPolygon(New SolidBrush(BandColor(Min(k, 9))), pf)
                    g.DrawPolygon(Pens.Black, pf)
                Next fc

                '  凡例
                For k = 0 To 9
                    ' Bands stack from the bottom up, each labelled with its lower bound smin +
                    ' k·(smax − smin)/10.
                    g.FillRectangle(New SolidBrush(BandColor(k)), bmp.Width - 110, 40 + (9 - k) * 20, 20, 20)
                    g.DrawString(Fmt(smin + (smax - smin) * k / 10, "G5"), ft, Brushes.Black, bmp.Width - 86, 50 + (9 - k) * 20)
                Next k
                g.DrawString("相当応力", ft, Brushes.Black, bmp.Width - 110, 22)

            Case 2
                '  最大変位がモデルの大きさの 1/10 になる倍率
                size = 0 : umax = 0 : k = 0
                ' size is the largest coordinate range of the three axes, umax the largest nodal
                ' displacement length and k its node. Ud draws umax at one tenth of size: size
                ' 1000 and umax 2 give Ud 50, and zero displacement gives Ud 0.
                For e = 1 To 3
                    smin = Double.MaxValue : smax = -Double.MaxValue
                    For n = 1 To NN
                        smin = Min(smin, XYZ(n, e)) : smax = Max(smax, XYZ(n, e))
                    Next n
                    size = Max(size, smax - smin)
                Next e
                For n = 1 To NN
                    s = Sqrt(Disp(n, 1) ^ 2 + Disp(n, 2) ^ 2 + Disp(n, 3) ^ 2)
                    If s > umax Then umax = s : k = n
                Next n
                Ud = If(umax > 0, size / 10 / umax, 0)
                ' Called after Ud is set because FitView also measures the deformed shape.
                Call FitView(bmp.Width, bmp.Height)
                ' Pass 0 draws the original shape in grey, and pass 1 the deformed shape in red on
                ' top.
                For i = 0 To 1
                    Dim pn As Pen = If(i = 0, Pens.Gray, Pens.Red)
                    For e = 1 To NE
                        For n = 0 To 11
                            g.DrawLine(pn, Pt(NodeE(e, Edges(n, 0)), i), Pt(NodeE(e, Edges(n, 1)), i))
                        Next n
                    Next e
                    For e = 1 To NB
                        g.DrawLine(pn, Pt(NodeB(e, 1), i), Pt(NodeB(e, 2), i))
                    Next e
                Next i
                g.DrawString("変位の倍率 = " & Fmt(Ud, "G5") & "    最大変位 = " & Fmt(umax, "G5") & " (節点" & Str(k) & ")", _
                    ft, Brushes.Black, 8, 24)

            Case 3
                '  引張りは赤、圧縮は青
                Call FitView(bmp.Width, bmp.Height)
                For e = 1 To NB
                    Dim p1 As PointF = Pt(NodeB(e, 1), 0)
                    Dim p2 As PointF = Pt(NodeB(e, 2), 0)
                    ' Colour follows the sign of the axial stress, with zero drawn as tension; the
                    ' value is written at the bar midpoint.
                    g.DrawLine(New Pen(If(ResB(e, 2) >= 0, Color.Red, Color.Blue), 3), p1, p2)
                    g.DrawString(Fmt(ResB(e, 2), "G5"), ft, Brushes.Black, (p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2)
                Next e
        End Select

        g.Dispose()
        PictureBox1.Image = bmp
    End Sub

    '*****  端数処理した解析結果の一覧とファイル
    Private Sub RoundList()
        ' TextBox1 gives the digits after the point; negative or non-numeric input gives "F0".
        Dim f As String = "F" & Max(0, CInt(Val(TextBox1.Text)))
        ' Invariant culture keeps a period as the decimal point on any system.
        Dim fm As Func(Of Double, String) = Function(v) " " & Fmt(v, f)
        Dim fout As String = ""
        Dim sw As New System.IO.StringWriter

        sw.WriteLine(TitleS)
        sw.WriteLine("節点変位")
        sw.WriteLine("節点, ux, uy, uz")
        Call RowsOut(sw, NN, Disp, fm)
        If NE > 0 Then
            sw.WriteLine("立体要素の応力")
            sw.WriteLine("要素, σx, σy, σz, τxy, τyz, τzx, 相当応力")
            Call RowsOut(sw, NE, SigE, fm)
        End If
        If NB > 0 Then
            sw.WriteLine("部材要素")
            sw.WriteLine("部材, 軸歪み, 軸応力, 軸力")
            Call RowsOut(sw, NB, ResB, fm)
        End If

        TextBox2.Text = sw.ToString()
        Call FileName(Fy, fout)
        ' The list is also saved beside the result file with "_R.txt" in place of its extension:
        ' s.res → s_R.txt.
        System.IO.File.WriteAllText(fout & "_R.txt", sw.ToString())
    End Sub

    '*****  主要値の表示
    Private Sub KeyValues()
        Dim sb As New System.Text.StringBuilder
        Dim i, j, k As Integer
        Dim v As Double
        Dim ax() As String = {"", "ux", "uy", "uz"}

        sb.AppendLine(TitleS)
        For j = 1 To 3
            ' Each search starts at 0 with node 1, so all-zero displacements report node 1; on
            ' ties the lower node wins.
            v = 0 : k = 1
            For i = 1 To NN
                If Abs(Disp(i, j)) > v Then v = Abs(Disp(i, j)) : k = i
            Next i
            sb.AppendLine("最大 |" & ax(j) & "| = " & Fmt(v, "G6") & "  (節点" & Str(k) & ")")
        Next j
        If NE > 0 Then
            ' On ties the lower element number wins.
            k = 1
            For i = 1 To NE
                If SigE(i, 7) > SigE(k, 7) Then k = i
            Next i
            sb.AppendLine("立体要素の最大相当応力 = " & Fmt(SigE(k, 7), "G6") & "  (要素" & Str(k) & ")")
        End If
        If NB > 0 Then
            ' 0 means none found yet. The strict comparisons mean a bar with zero stress counts as
            ' neither tension nor compression.
            j = 0 : k = 0
            For i = 1 To NB
                If ResB(i, 2) > 0 And (j = 0 OrElse ResB(i, 2) > ResB(j, 2)) Then j = i
                If ResB(i, 2) < 0 And (k = 0 OrElse ResB(i, 2) < ResB(k, 2)) Then k = i
            Next i
            sb.AppendLine("部材要素の最大引張応力 = " & If(j > 0, Fmt(ResB(j, 2), "G6") & "  (部材" & Str(j) & ")", "なし"))
            sb.AppendLine("部材要素の最大圧縮応力 = " & If(k > 0, Fmt(ResB(k, 2), "G6") & "  (部材" & Str(k) & ")", "なし"))
        End If
        sb.AppendLine("反復回数 =" & Str(Niter) & "  " & If(Kconv = 1, "収束しました。", "収束しませんでした。"))
        TextBox2.Text = sb.ToString()
    End Sub

    '   端数処理
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Rebuilds the list with the digits now in TextBox1.
        Call RoundList()
    End Sub

    Private Sub CFEM3NLPost_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim caption() As String = {"", "等高線図の作画（立体要素）", "変位図の作画", "応力図の作画（部材要素）", _
            "解析結果の端数処理", "解析結果の主要値表示"}

        ' KindPost 1..5 picks the caption, the visible controls and the routine run below; the
        ' digit panel shows only for the rounding list.
        Me.Text = caption(KindPost)
        Panel1.Visible = (KindPost = 4)
        TextBox2.Visible = (KindPost >= 4)
        PictureBox1.Visible = (KindPost <= 3)

        '*****  構造データと解析結果の読み込み
        If Fy = "" Then Call TmpFileIn()
        ' When this session has set no result file, the previous run's names are used; a missing
        ' file closes the form after a message.
        If Not System.IO.File.Exists(Fy) Then
            MsgBox("解析結果ファイルがありません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Me.Close()
            Exit Sub
        End If
        ' Structure data must come first because ResFileIn sizes its arrays from it.
        Try
            Call StructFileIn(Fstruct)
            Call ResFileIn(Fy)
        Catch
            MsgBox("解析結果を読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Me.Close()
            Exit Sub
        End Try

        Select Case KindPost
            Case 1, 2, 3
                Call DrawPost()
            Case 4
                Call RoundList()
            Case 5
                Call KeyValues()
        End Select
    End Sub

End Class 'CFEM3NLPost
