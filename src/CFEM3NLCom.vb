''' <summary>
''' Holds the shared state of the analysis and post-processing forms, as public fields that one step
''' fills and the next reads: the material curves, the structure data, the results and the file
''' names. Data files are comma-separated lines whose first field is a 1-based number used as the
''' array row. The structure file must be read before a result file, since result arrays are sized
''' from NN, NE and NB. The file names carry over between runs through a temporary file in DirOpen.
''' </summary>
Public Module CFEM3NLCom
    '   共通変数と共通処理（材料データ、構造データ、解析結果、ファイル名、オプション）

    '*****  材料データ
    Public TitleM As String = ""        '   タイトル
    Public NmatC As Integer             '   材料数
    Public NMdiv() As Integer           '   材料別の区分数 (1..NmatC)
    Public NMdivMax As Integer          '   区分数の最大値
    ''' <summary>
    ''' Rows are materials 1..NmatC and columns points 0..NMdiv(k), so n segments mean n+1
    ''' strain–stress points, which the calculation interpolates.
    ''' </summary>
    Public EpsMat(,) As Single          '   歪み (材料, 区分端 0..NMdiv)
    Public SigmaMat(,) As Single        '   応力 (材料, 区分端 0..NMdiv)

    '*****  構造データ（番号で格納）
    Public TitleS As String = ""        '   タイトル
    Public NN, NE, NB As Integer        '   節点数、立体要素数、部材要素数
    Public XYZ(,) As Double             '   節点座標 (節点, 1..3)
    Public MatE() As Integer            '   立体要素の材料番号
    Public PoisE() As Double            '   立体要素のポアソン比
    Public NodeE(,) As Integer          '   立体要素の節点 (要素, 1..8)
    Public MatB() As Integer            '   部材要素の材料番号
    Public AreaB() As Double            '   部材要素の断面積
    Public NodeB(,) As Integer          '   部材要素の節点 (部材, 1..2)
    Public IFix(,) As Integer           '   拘束 (節点, 1..3) 1:固定
    Public PLoad(,) As Double           '   節点荷重 (節点, 1..3)

    '*****  解析結果
    Public Disp(,) As Double            '   変位 (節点, 1..3)
    Public SigE(,) As Double            '   立体要素の応力 (要素, 1..7) σx,σy,σz,τxy,τyz,τzx,相当応力
    Public ResB(,) As Double            '   部材要素 (部材, 1..3) 軸歪み、軸応力、軸力
    Public Niter As Integer             '   反復回数
    Public Kconv As Integer             '   1:収束

    '*****  ファイル名
    Public Fmat As String = ""          '   材料データファイル
    Public Fstruct As String = ""       '   構造データファイル
    Public Fy As String = ""            '   解析結果ファイル

    '*****  フラグ、状態
    Public KdataChange As Integer       '   材料データの変更あり
    Public KdataBackup As Integer       '   バックアップファイル作成
    Public KfileOK As Integer           '   ファイル選択の確定
    Public InOut As Integer             '   0:読み込み 1:保存
    Public KStage As Integer            '   材料データ入力の段階
    Public KindPost As Integer          '   後処理の種類
    Public KnewUFileA As Integer        '   最近使用したファイルの変更あり
    Public UFileA(6) As String          '   1..6 最近使用したファイル、0 追加するファイル
    Public DirOpen As String = ""       '   プログラムのファイルのフォルダ
    Public Cr As String = ControlChars.CrLf

    Private Function DirFile(ByVal name As String) As String
        Return System.IO.Path.Combine(DirOpen, name)
    End Function

    '*****  オプションファイル
    Public Sub OptFileIn()
        If System.IO.File.Exists(DirFile("CFEM3NLOpt.txt")) Then
            ' Val reads the leading number, so an empty or non-numeric file gives 0.
            KdataBackup = CInt(Val(System.IO.File.ReadAllText(DirFile("CFEM3NLOpt.txt"))))
        End If
    End Sub

    Public Sub OptFileOut()
        System.IO.File.WriteAllText(DirFile("CFEM3NLOpt.txt"), KdataBackup & Cr)
    End Sub

    '*****  最近使用したファイルの一覧
    Public Sub UseFileAIn()
        ' With fewer than six stored lines, the remaining slots are set to empty.
        Dim L() As String = {}
        If System.IO.File.Exists(DirFile("CFEM3NLUse.txt")) Then
            L = System.IO.File.ReadAllLines(DirFile("CFEM3NLUse.txt"))
        End If
        For i As Integer = 1 To 6
            UFileA(i) = If(i <= L.Length, L(i - 1), "")
        Next i
    End Sub

    '  UFileA(0) を先頭に加え、同じファイルの古い記録と 6 を超えた分を除く
    Public Sub UFileAddA()
        ' k is the last slot already holding the new name, or 6 if none holds it. Shifting slots
        ' k−1..0 down puts UFileA(0) first and drops slot k. Example: {a,b,c,d,e,f} plus c gives
        ' {c,a,b,d,e,f}, and plus g gives {g,a,b,c,d,e}.
        Dim k As Integer = 6
        For i As Integer = 1 To 6
            If UFileA(i) = UFileA(0) Then k = i
        Next i
        For i As Integer = k To 1 Step -1
            UFileA(i) = UFileA(i - 1)
        Next i
        System.IO.File.WriteAllLines(DirFile("CFEM3NLUse.txt"), New String() _
            {UFileA(1), UFileA(2), UFileA(3), UFileA(4), UFileA(5), UFileA(6)})
    End Sub

    '*****  一時ファイル（構造データ、材料データ、解析結果のファイル名）
    Public Sub TmpFileIn()
        If System.IO.File.Exists(DirFile("CFEM3NLTmp.txt")) Then
            Dim L() As String = System.IO.File.ReadAllLines(DirFile("CFEM3NLTmp.txt"))
            ' A file with fewer than three lines leaves the current names as they are.
            If L.Length >= 3 Then
                Fstruct = L(0)
                Fmat = L(1)
                Fy = L(2)
            End If
        End If
    End Sub

    Public Sub TmpFileOut()
        System.IO.File.WriteAllLines(DirFile("CFEM3NLTmp.txt"), New String() {Fstruct, Fmat, Fy})
    End Sub

    '*****  拡張子を除いたファイル名
    Public Sub FileName(ByVal f As String, ByRef name As String)
        ' ChangeExtension with Nothing removes the extension: s.dat → s.
        name = System.IO.Path.ChangeExtension(f, Nothing)
    End Sub

    '*****  変更した材料データの保存の確認；No で中止
    Public Sub DataStoreCheck(ByRef code As Integer)
        ' code stays 0 when nothing is unsaved; otherwise it holds the MsgBoxResult of Yes or No
        ' for the caller to test.
        code = 0
        If KdataChange > 0 Then
            code = MsgBox("材料データが保存されていません。保存せずに続けますか？", MsgBoxStyle.YesNo, "データ保存の確認")
        End If
    End Sub

    '*****  コンマ区切りの 1 行
    Public Function Fields(ByVal SR As System.IO.StreamReader) As String()
        Dim s As String = SR.ReadLine()
        ' Reaching the end throws instead of returning Nothing, so a truncated file fails inside
        ' the reader's Try.
        If s Is Nothing Then Throw New System.IO.EndOfStreamException()
        Return s.Split(","c)
    End Function

    '*****  n 行を読み、各行の先頭の番号の A(番号, 1..) に続く値を格納
    Public Sub RowsIn(ByVal SR As System.IO.StreamReader, ByVal n As Integer, ByVal A(,) As Double)
        ' The first field, not the line order, picks the row, so rows may come in any order. Rows
        ' not listed keep their values, which are zero after a ReDim, and a line with too few
        ' fields throws.
        For i As Integer = 1 To n
            Dim fs() As String = Fields(SR)
            For j As Integer = 1 To A.GetUpperBound(1)
                A(CInt(fs(0)), j) = Val(fs(j))
            Next j
        Next i
    End Sub

    '*****  A(i, 1..) の n 行を「番号,値,...」の形で書き出す
    Public Sub RowsOut(ByVal W As System.IO.TextWriter, ByVal n As Integer, ByVal A(,) As Double, ByVal fm As Func(Of Double, String))
        ' Writes the index, then columns 1..upper bound, the layout RowsIn reads back.
        For i As Integer = 1 To n
            W.Write(i)
            For j As Integer = 1 To A.GetUpperBound(1)
                W.Write("," & fm(A(i, j)))
            Next j
            W.WriteLine()
        Next i
    End Sub

    '*****  材料データファイルの読み込み
    Public Sub DfileInput2U(ByVal f As String)
        Dim title As String
        Dim a() As String
        Dim P As New List(Of Single(,))     '   材料別の区分端の歪みと応力

        '  すべて読めてから材料データを置き換える
        Using SR As New System.IO.StreamReader(f)
            ' The layout is title, material count, then per material "k,ndiv" and ndiv+1 lines
            ' "i,strain,stress". Parsing into P first means a failure leaves the current material
            ' data untouched.
            title = SR.ReadLine()
            For k As Integer = 1 To CInt(Fields(SR)(0))
                Dim pts(CInt(Fields(SR)(1)), 1) As Single
                For i As Integer = 0 To pts.GetUpperBound(0)
                    a = Fields(SR)
                    pts(i, 0) = CSng(Val(a(1)))
                    pts(i, 1) = CSng(Val(a(2)))
                Next i
                P.Add(pts)
            Next k
        End Using

        TitleM = title
        NmatC = P.Count
        NMdivMax = 1
        For Each pts In P
            ' Starting at 1 keeps at least two point columns in the shared arrays.
            NMdivMax = Math.Max(NMdivMax, pts.GetUpperBound(0))
        Next pts
        ReDim NMdiv(NmatC), EpsMat(NmatC, NMdivMax), SigmaMat(NmatC, NMdivMax)
        For k As Integer = 1 To NmatC
            NMdiv(k) = P(k - 1).GetUpperBound(0)
            For i As Integer = 0 To NMdiv(k)
                EpsMat(k, i) = P(k - 1)(i, 0)
                SigmaMat(k, i) = P(k - 1)(i, 1)
            Next i
        Next k
    End Sub

    '*****  材料データファイルの書き出し
    Public Sub DfileOut2U(ByVal f As String)
        ' Writes the same layout DfileInput2U reads.
        Using SW As New System.IO.StreamWriter(f)
            SW.WriteLine(TitleM)
            SW.WriteLine(NmatC)
            For k As Integer = 1 To NmatC
                SW.WriteLine(k & "," & NMdiv(k))
                For i As Integer = 0 To NMdiv(k)
                    SW.WriteLine(i & "," & Str(EpsMat(k, i)) & "," & Str(SigmaMat(k, i)))
                Next i
            Next k
        End Using
    End Sub

    '*****  構造データファイルの読み込み（解析計算と後処理）
    Public Sub StructFileIn(ByVal f As String)
        Dim a() As String
        Dim i, j, n, NS, NL As Integer

        Using SR As New System.IO.StreamReader(f)
            ' The header gives the counts of nodes, solids, bars, support lines and load lines.
            ' Rows follow in that order: "n,x,y,z", "n,material,Poisson,8 nodes",
            ' "n,material,area,node1,node2", "node,fx,fy,fz" with 1 for fixed, and
            ' "node,Px,Py,Pz". The ReDims clear earlier data, so unlisted nodes are free and
            ' unloaded.
            TitleS = SR.ReadLine()
            a = Fields(SR)
            NN = CInt(a(0)) : NE = CInt(a(1)) : NB = CInt(a(2)) : NS = CInt(a(3)) : NL = CInt(a(4))
            ReDim XYZ(NN, 3), IFix(NN, 3), PLoad(NN, 3)
            ReDim MatE(NE), PoisE(NE), NodeE(NE, 8)
            ReDim MatB(NB), AreaB(NB), NodeB(NB, 2)

            Call RowsIn(SR, NN, XYZ)
            For i = 1 To NE
                a = Fields(SR)
                n = CInt(a(0))
                MatE(n) = CInt(a(1))
                PoisE(n) = Val(a(2))
                For j = 1 To 8
                    NodeE(n, j) = CInt(a(j + 2))
                Next j
            Next i
            For i = 1 To NB
                a = Fields(SR)
                n = CInt(a(0))
                MatB(n) = CInt(a(1))
                AreaB(n) = Val(a(2))
                NodeB(n, 1) = CInt(a(3))
                NodeB(n, 2) = CInt(a(4))
            Next i
            For i = 1 To NS
                a = Fields(SR)
                For j = 1 To 3
                    IFix(CInt(a(0)), j) = CInt(a(j))
                Next j
            Next i
            Call RowsIn(SR, NL, PLoad)
        End Using
    End Sub

End Module 'CFEM3NLCom
