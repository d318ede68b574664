' Opens or saves the material data file: on load it shows the open or save dialog according to
' InOut, reads or writes Fmat through CFEM3NLCom, then closes. KfileOK, cleared first and set only
' by the FileOk handlers, gates all file work, so a cancelled dialog skips it. After success the
' change flag is cleared, a new name joins the history and a temporary file is written.
Imports System.Math
Imports Microsoft.VisualBasic

Public Class MatNLDat6
    '   材料データファイルのオープンと保存

    Private Sub DfileIn()
        Dim Bfile As String     '   バックアップファイル
        Dim IEC As Integer

        '*****  バックアップ
        Bfile = ""
        ' An existing backup is deleted first because File.Copy fails when the target exists.
        If CFEM3NLCom.KdataBackup > 0 Then
            '  データファイル名称の作成
            Call CFEM3NLCom.FileName(CFEM3NLCom.Fmat, Bfile)
            Bfile = Bfile & ".bak"
            '***** 既存のファイルの削除
            If System.IO.File.Exists(Bfile) Then
                System.IO.File.Delete(Bfile)
            End If
            '***** コピーファイルの作成(ファイル名,新規ファイル名)
            System.IO.File.Copy(CFEM3NLCom.Fmat, Bfile)
        End If

        '*****  データ入力のエラーチェック
        IEC = 0
        ' A failed read clears KfileOK, which the caller checks to skip the remaining steps.
        Try
            Call CFEM3NLCom.DfileInput2U(CFEM3NLCom.Fmat)
            CFEM3NLCom.KdataChange = 0
        Catch ex As Exception
            IEC = -1
        End Try

        If IEC < 0 Then
            CFEM3NLCom.KfileOK = 0
            MsgBox("材料データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Me.Close()
        End If
        
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        CFEM3NLCom.KfileOK = 1
    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        CFEM3NLCom.KfileOK = 1
    End Sub

    Private Sub MatNLDat6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim fstr As String

        '*****  既存ファイルの確認
        If CFEM3NLCom.Fmat = "" Then Call CFEM3NLCom.TmpFileIn()

        ' Reset so a dialog that is cancelled, firing no FileOk, leaves it 0.
        CFEM3NLCom.KfileOK = 0

        '*****	ファイル選択
        If CFEM3NLCom.InOut = 0 Then
            fstr = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
            OpenFileDialog1.Filter = fstr
            ' FilterIndex is one-based, so 2 selects the .dat filter.
            OpenFileDialog1.FilterIndex = 2
            OpenFileDialog1.FileName = CFEM3NLCom.Fmat
            OpenFileDialog1.ShowDialog()

            If CFEM3NLCom.KfileOK > 0 Then
                CFEM3NLCom.Fmat = OpenFileDialog1.FileName
                '*****   既存のファイルであることの確認
                Try
                    ' Opening and closing a reader checks that the chosen file can be read before
                    ' DfileIn runs.
                    Dim SR As New System.IO.StreamReader(CFEM3NLCom.Fmat)
                    SR.Close()
                Catch
                    CFEM3NLCom.KfileOK = 0
                    MsgBox("指定されたデータファイルが開けません！", MsgBoxStyle.OkOnly, "オープンエラー")
                    Me.Close()
                End Try
            End If
        Else
            fstr = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
            SaveFileDialog1.Filter = fstr
            SaveFileDialog1.FilterIndex = 2
            SaveFileDialog1.FileName = CFEM3NLCom.Fmat
            SaveFileDialog1.CreatePrompt = True     '   存在しない場合はメッセージ
            SaveFileDialog1.OverwritePrompt = True      '   既存の場合はプロンプト
            SaveFileDialog1.ShowDialog()
            If CFEM3NLCom.KfileOK > 0 Then
                CFEM3NLCom.Fmat = SaveFileDialog1.FileName
            End If
        End If

        If CFEM3NLCom.KfileOK > 0 Then
            '*****	データの読み込み、または書き出し
            If CFEM3NLCom.InOut = 0 Then
                Call DfileIn()
                ' A failed read has closed the form and keeps the change flag, history and names.
                If CFEM3NLCom.KfileOK = 0 Then Exit Sub
            Else
                Call CFEM3NLCom.DfileOut2U(CFEM3NLCom.Fmat)
            End If
            CFEM3NLCom.KdataChange = 0

            '*****  ヒストリーの書き込み&一時ファイルに記録
            If CFEM3NLCom.Fmat <> CFEM3NLCom.UFileA(1) Then
                CFEM3NLCom.UFileA(0) = CFEM3NLCom.Fmat
                Call CFEM3NLCom.UFileAddA()
                CFEM3NLCom.KnewUFileA = 1
            End If

            '*****	一時ファイルの作成
            CFEM3NLCom.Fy = ""
            Call CFEM3NLCom.TmpFileOut()
        End If

        ' Closes in every case; all work is done during Load.
        Me.Close()

    End Sub

End Class 'MatNLDat6
