' Edits the nonlinear material curves kept in CFEM3NLCom in two stages driven by KStage. In stage
' 0 the grid lists each material with its segment count, and Button1 saves the counts, enlarging
' the shared strain and stress arrays when needed. In stage 1 the grid shows one material's end
' points, and each Button1 press stores them and shows the next material, opening MatNLDat1 after
' the last. Paste and undo share DataBuf, Inum, Jnum and KSmatP, so undo applies only to the
' material last pasted into.
Imports System.Math
Imports Microsoft.VisualBasic

Public Class MatNLDat2
    '   分割数の入力
    '                           09/11/15 ～ 09/11/15          by Ver.7.1.1
    '  　　                   10/11/23  材料バグFIX            by Ver.7.1.3
    '          共通変数のCLASS   COMMOM     CFEM3NLCom.vb

    Dim DataBuf(,) As String    '   コピー用の文字列データ型
    ''' <summary>
    ''' Start cell of the last paste; undo returns there, and MDatDisp scrolls to it, with Button1
    ''' resetting both to 0 for each new material.
    ''' </summary>
    Dim Inum As Integer     '   貼り付け開始時の対象の行番号
    Dim Jnum As Integer     '   貼り付け開始時の対象の列番号
    Dim KSmat As Integer    '   対象の材料タイプ番号
    ''' <summary>
    ''' Starts at 0, which no material in stage 1 has, so undo is refused until a paste is made on
    ''' the material on screen.
    ''' </summary>
    Dim KSmatP As Integer   '   貼り付け許容の材料タイプ番号

    Dim Dtx As New DataTable

    '*****  ボタンの表示
    Private Sub ButtonDisp(ByVal kind As Integer)

        If kind = 0 Then
            Button3.Visible = False
            Button3.Enabled = False
            Button4.Visible = False
            Button4.Enabled = False
            Button5.Visible = False
            Button5.Enabled = False
        Else
            Button3.Visible = True
            Button3.Enabled = True
            Button4.Visible = True
            Button4.Enabled = True
            Button5.Visible = True
            Button5.Enabled = True
        End If

    End Sub

    '*****  取り消し処理
    Private Sub CancelTreat()
        Dim imax As Integer
        Dim i, j As Integer           '対象行、列;データグリッドのインデックスは０から始まる
        Dim Kmax As Integer = 2       '対象項目数

        '  貼り付け材料のチェック
        If KSmat <> KSmatP Then
            MsgBox("貼り付けた材料番号が異なります！", MsgBoxStyle.OkOnly, "操作エラー")
            Exit Sub
        End If

        ' Rows 0 to NMdiv and columns 1 (strain) and 2 (stress) match what PasteTreat saved;
        ' column 0, the index, is not touched.
        imax = CFEM3NLCom.NMdiv(KSmat)
        For i = 0 To imax    '   行の操作
            For j = 1 To Kmax    '   列の操作
                DataGrid1.Item(j, i).Value = DataBuf(j, i)
            Next j
        Next i

        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)

    End Sub

    '*****  材料歪み応力の区分数を読み込む
    Private Sub MDatDisp(ByVal k As Integer)
        Dim i As Integer
        Dim x As New DataTable

        Label1.Text = "材料別の歪み・応力データの入力"
        Label2.Text = "材料番号" & Str(k)
        Call ButtonDisp(1)

        ' NMdiv(k) segments have NMdiv(k) + 1 end points, so NMdiv(k) = 3 gives rows 0 to 3.
        x.MinimumCapacity = CFEM3NLCom.NMdiv(k) + 1
        x.Columns.Add("区分端番号", GetType(System.String))
        x.Columns.Add("歪み", GetType(System.String))
        x.Columns.Add("応力", GetType(System.String))

        For i = 0 To CFEM3NLCom.NMdiv(k)
            Dim xr As DataRow = x.NewRow
            xr.Item(0) = Str(i)
            xr.Item(1) = Str(CFEM3NLCom.EpsMat(k, i))
            xr.Item(2) = Str(CFEM3NLCom.SigmaMat(k, i))
            x.Rows.Add(xr)
        Next i

        Dtx.Columns.Clear()

        Dtx = x
        DataGrid1.DataSource = Dtx

        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    '*****  材料歪み応力データの格納
    Private Sub MDatStore(ByVal k As Integer)

        ' Row i of Dtx is point i; Val reads the leading number of each cell, so a cell without
        ' one is stored as 0 instead of raising an error.
        For i As Integer = 0 To CFEM3NLCom.NMdiv(k)
            CFEM3NLCom.EpsMat(k, i) = Val(Dtx.Rows(i).Item(1))
            CFEM3NLCom.SigmaMat(k, i) = Val(Dtx.Rows(i).Item(2))
        Next i

    End Sub

    '*****  物性区分ごとの分割数を読み込む
    Private Sub MdivStore()
        Dim i, j As Integer
        ' x(i) is the new count of material i from row i - 1 (index 0 unused), and MDmax the
        ' largest of them.
        Dim x(CFEM3NLCom.NmatC) As Integer
        Dim MDmax As Integer

        '  材料別分割数の格納
        MDmax = 0
        For i = 1 To CFEM3NLCom.NmatC
            x(i) = CInt(Val(Dtx.Rows(i - 1).Item(1)))
            If x(i) > MDmax Then MDmax = x(i)
        Next i

        '  歪み、応力区分数の再定義
        If MDmax > CFEM3NLCom.NMdivMax Then
            ' Arrays only grow here. ReDim without Preserve clears them, so the points are saved
            ' and copied back; NMdivMax = 4 with counts 3 and 5 gives MDmax = 5 and new entries of
            ' 0.
            Dim NMdivMaxU As Integer = CFEM3NLCom.NMdivMax
            Dim Eps0(,) As Single = New Single(CFEM3NLCom.NmatC, NMdivMaxU) {}
            Dim Sig0(,) As Single = New Single(CFEM3NLCom.NmatC, NMdivMaxU) {}

            '  退避
            For i = 1 To CFEM3NLCom.NmatC
                For j = 0 To CFEM3NLCom.NMdiv(i)
                    Eps0(i, j) = CFEM3NLCom.EpsMat(i, j)
                    Sig0(i, j) = CFEM3NLCom.SigmaMat(i, j)
                Next j
            Next i

            '  再定義
            ReDim CFEM3NLCom.EpsMat(CFEM3NLCom.NmatC, MDmax)
            ReDim CFEM3NLCom.SigmaMat(CFEM3NLCom.NmatC, MDmax)

            '  データに戻す
            For i = 1 To CFEM3NLCom.NmatC
                For j = 0 To CFEM3NLCom.NMdiv(i)
                    CFEM3NLCom.EpsMat(i, j) = Eps0(i, j)
                    CFEM3NLCom.SigmaMat(i, j) = Sig0(i, j)
                Next j
            Next i
        End If

        ' Counts change only after the copy back, since both loops use the old ones; NMdivMax
        ' takes MDmax even when smaller, while the arrays keep their size.
        For i = 1 To CFEM3NLCom.NmatC
            CFEM3NLCom.NMdiv(i) = x(i)
        Next i
        CFEM3NLCom.NMdivMax = MDmax

    End Sub

    '******  貼り付け部分の値の反映
    Private Sub PasteTreat()
        Dim i, k, ie, je As Integer
        Dim ix As Integer
        Dim iymax As Integer    '   貼り付け対象の行数
        Dim jxmax As Integer    '   貼り付け対象の列数
        Dim j As Integer        '   貼り付け開始行のインデックス
        Dim imax As Integer     '   対象の最大の行番号
        Dim Kmax As Integer     '   対象の列番号
        Dim row() As String
        Dim column() As String
        Dim RowDiv() As Char = {ControlChars.Cr}
        Dim DataDiv() As Char = {ControlChars.Tab, ","c}

        '   貼り付けデータの抽出
        If Not System.Windows.Forms.Clipboard.GetDataObject().GetDataPresent _
        (System.Windows.Forms.DataFormats.Text) Then

            MsgBox("クリップボードのデータ形式が違います！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If

        ' Line feeds are removed and the text split on carriage returns, so CR LF line ends give
        ' one entry per row.
        row = System.Windows.Forms.Clipboard.GetText.Replace(ControlChars.Lf, "").Split(RowDiv)
        iymax = row.Length
        ' A final line break leaves an empty last entry, not counted: two lines ending in CR LF
        ' give iymax = 2, and empty text gives 0, pasting nothing.
        If row(iymax - 1) = "" Then iymax = iymax - 1
        ix = DataGrid1.CurrentCell.ColumnIndex      '  現在のデータビューの列番号
        j = DataGrid1.CurrentCell.RowIndex          '  現在のデータビューの行番号
        Inum = j
        Jnum = ix
        KSmatP = KSmat

        '  値の格納
        Call MDatStore(KSmat)

        '  対象の行番号と列番号の最大値
        imax = CFEM3NLCom.NMdiv(KSmat)
        Kmax = 2
        ' The grid is first written to the shared arrays, then copied to DataBuf, so undo restores
        ' the state before this paste; pasted values reach the arrays only when Button1 stores the
        ' material.
        ReDim DataBuf(Kmax, imax)
        For i = 0 To imax    '   行の操作
            For k = 1 To Kmax    '   列の操作
                DataBuf(k, i) = CStr(DataGrid1.Item(k, i).Value)
            Next k
        Next i

        '   データビューへの貼り付け処理;i,jは行番号、列番号
        For i = 0 To iymax - 1
            ' Clipboard row i goes to grid row j + i; rows past the last point are dropped.
            je = j + i
            If je > imax Then Exit For  '   行番号のチェック   
            column = row(i).Split(DataDiv)
            jxmax = column.Length - 1   '   列の数
            For k = 0 To jxmax
                ie = ix + k
                ' Cell k goes to column ix + k only if that is 1 or 2: from column 2, 0.1,200 sets
                ' stress to 0.1 and drops 200; from column 0, 200 becomes strain.
                If ie <= Kmax And ie > 0 Then
                    DataGrid1.Item(ie, je).Value = column(k)
                End If
            Next k
        Next i

        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)

    End Sub

    '******  設定処理
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Select Case CFEM3NLCom.KStage
            Case 0
                Call MdivStore()
            Case 1
                Call MDatStore(KSmat)
        End Select

        '   次のステージへの処理
        If CFEM3NLCom.KStage = 0 Then
            CFEM3NLCom.KStage = 1
            KSmat = 1
        Else
            ' After the last material the stage becomes 2, which opens MatNLDat1 and closes this
            ' form.
            If KSmat = CFEM3NLCom.NmatC Then
                CFEM3NLCom.KStage = 2
            Else
                KSmat = KSmat + 1
            End If
        End If

        '   次のフォームへの移行
        Select Case CFEM3NLCom.KStage
            Case 1
                Inum = 0
                Jnum = 0
                Call MDatDisp(KSmat)

            Case 2
                Dim newDialog As New MatNLDat1
                newDialog.Show()
                Me.Close()
        End Select

    End Sub

    '******  戻る
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Leaves without storing the grid, so edits on screen are lost; counts and materials
        ' already passed with Button1 stay in the shared arrays.
        Dim newDialog As New MatNLDat1
        newDialog.Show()

        Me.Close()
    End Sub

    '******  初期画面の表示
    Private Sub MatNLDat2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim x As New DataTable

        Label1.Text = "材料の歪み・応力の物性区分数の入力"
        Label2.Text = "各区分で線形変化"
        Call ButtonDisp(0)

        x.MinimumCapacity = CFEM3NLCom.NmatC
        x.Columns.Add("材料番号", GetType(System.String))
        x.Columns.Add("物性区分数", GetType(System.String))

        For i = 1 To CFEM3NLCom.NmatC
            Dim xr As DataRow = x.NewRow
            xr.Item(0) = Str(i)
            xr.Item(1) = Str(CFEM3NLCom.NMdiv(i))
            x.Rows.Add(xr)
        Next i

        Dtx = x
        DataGrid1.DataSource = Dtx

    End Sub

    '******  データグリッドKeyDown
    Private Sub DataGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown

        ' Ctrl+V pastes like Button4, so only in KStage 1, where Button4 is shown. Any key, not
        ' only an edit, marks the data as changed.
        If (e.Modifiers And Keys.Control) = Keys.Control Then
            If e.KeyCode = Keys.V And CFEM3NLCom.KStage = 1 Then
                '   貼り付け処理
                Call PasteTreat()
                ' Mono's grid has also begun editing the current cell with this keystroke.
                DataGrid1.CancelEdit()
            End If
        End If

        '   データの変更の要求
        CFEM3NLCom.KdataChange = 1

    End Sub

    '******  マウス割り込み
    Private Sub DataGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp

        '   データの変更の要求
        CFEM3NLCom.KdataChange = 1

    End Sub

    '   クリップボードコピー
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim myDataObject As DataObject = Me.DataGrid1.GetClipboardContent
        System.Windows.Forms.Clipboard.SetDataObject(myDataObject)
    End Sub

    '   貼り付け
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Call PasteTreat()
    End Sub

    '   取り消し
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        Call CancelTreat()

    End Sub

End Class 'MatNLDat2
