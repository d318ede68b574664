''' <summary>
''' A form that edits a title and a material count held in shared state, then opens the next form.
''' On load it copies the current count into Nmatb. SpecSet writes the edited values back and sets
''' KdataChange when either one changed. If the count grew, it enlarges the per-material arrays and
''' keeps the rows that already exist. Button1 opens MatNLDat2 and Button3 opens MatNLDat6 (after
''' confirmation), and each closes this form.
''' </summary>
Public Class MatNLDat1
    ''' <summary>
    ''' Material count as it was before this edit, compared against NmatC.
    ''' </summary>
    Dim Nmatb As Integer

    Private Sub MDatSet()
        Dim i, j As Integer
        Dim NMdivP(Nmatb) As Integer       'NMdivの一時配列
        Dim NMdivMaxP As Integer
        'EpsMat(*,*)の一時配列
        Dim EpsMatP(,) As Single
        'SigmaMat(*,*)の一時配列
        Dim SigmaMatP(,) As Single

        ' Starting at 1 keeps the second dimension at least 1.
        NMdivMaxP = 1
        For i = 1 To Nmatb
            NMdivP(i) = NMdiv(i)
            If NMdiv(i) > NMdivMaxP Then
                NMdivMaxP = NMdiv(i)
            End If
        Next i

        ' ReDim without Preserve clears arrays, so rows 1 to Nmatb are copied out first.
        ReDim EpsMatP(Nmatb, NMdivMaxP)
        ReDim SigmaMatP(Nmatb, NMdivMaxP)
        For i = 1 To Nmatb
            For j = 0 To NMdiv(i)
                EpsMatP(i, j) = EpsMat(i, j)
                SigmaMatP(i, j) = SigmaMat(i, j)
            Next j
        Next i

        ' Rows above Nmatb stay zero after this resize.
        ReDim NMdiv(NmatC)
        NMdivMax = NMdivMaxP
        ReDim EpsMat(NmatC, NMdivMax)
        ReDim SigmaMat(NmatC, NMdivMax)

        For i = 1 To Nmatb
            NMdiv(i) = NMdivP(i)
            For j = 0 To NMdiv(i)
                EpsMat(i, j) = EpsMatP(i, j)
                SigmaMat(i, j) = SigmaMatP(i, j)
            Next j
        Next i
    End Sub

    Private Sub SpecSet()
        Dim Title1 As String

        Title1 = TitleM
        TitleM = TextBox1.Text
        If Title1 <> TitleM Then
            KdataChange = 1
        End If

        ' Non-numeric text gives Val 0, which is raised to 1.
        NmatC = CInt(Val(TextBox2.Text))
        If NmatC < 1 Then
            NmatC = 1
        End If
        If Nmatb <> NmatC Then
            KdataChange = 1
        End If
        ' Arrays are rebuilt only when the count grows; a smaller count leaves them as they are.
        If NmatC > Nmatb Then
            MDatSet()
        End If

        Nmatb = NmatC
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        SpecSet()

        KStage = 0
        Dim InputForm2 As New MatNLDat2()
        InputForm2.Show()
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        SpecSet()
        If MsgBox("ファイルへ保存しますか？", MsgBoxStyle.YesNo, "ファイル保存") = MsgBoxResult.Yes Then
            InOut = 1
            Dim FileIoForm As New MatNLDat6()
            FileIoForm.Show()
            Me.Close()
        End If
    End Sub

    Private Sub MatNLDat1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox1.Text = TitleM
        ' LTrim removes the leading space Str adds to positive numbers.
        TextBox2.Text = LTrim(Str(NmatC))
        Nmatb = NmatC
    End Sub
End Class
