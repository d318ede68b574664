Imports System.IO
Imports System.Reflection

Public Class MaterialTests
    ' What MatNLDat6 does after its read dialog.
    Private Sub ReadAsMatNLDat6(ByVal f As String)
        ' DfileIn takes no arguments, so the path to read is handed over through the shared Fmat
        ' field, which has to be set before the call.
        CFEM3NLCom.Fmat = f
        Using form As New MatNLDat6
            ' DfileIn is a private instance method, so reflection is used to reach it. An
            ' exception raised inside it comes back wrapped in a TargetInvocationException.
            GetType(MatNLDat6).GetMethod("DfileIn", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, Nothing)
        End Using
    End Sub

    <Fact>
    Public Sub SaveThenRead_KeepsTheData_AndBackupFollowsTheOption()
        Dim d As String = NewDir()
        ' The fixture material is loaded and then written to out.dat, so the checks below test a
        ' save-then-read round trip.
        CFEM3NLCom.DfileInput2U(WriteFile(d, "in.dat", Mat))
        Dim f As String = Path.Combine(d, "out.dat")
        CFEM3NLCom.DfileOut2U(f)

        ' Clearing these first means the values asserted below can only have come from reading
        ' out.dat back in.
        CFEM3NLCom.TitleM = "" : CFEM3NLCom.NmatC = 0
        CFEM3NLCom.KdataBackup = 0
        ReadAsMatNLDat6(f)
        ' When KdataBackup is 0, reading the file does not create out.bak beside it.
        Assert.False(File.Exists(Path.Combine(d, "out.bak")))
        Assert.Equal("steel", CFEM3NLCom.TitleM)
        Assert.Equal(1, CFEM3NLCom.NmatC)
        Assert.Equal(2, CFEM3NLCom.NMdiv(1))
        ' Index (1, 2) is the second point of material 1, which is the ".011,400" line of Mat.
        Assert.Equal(0.011F, CFEM3NLCom.EpsMat(1, 2))
        Assert.Equal(400.0F, CFEM3NLCom.SigmaMat(1, 2))

        CFEM3NLCom.KdataBackup = 1
        ReadAsMatNLDat6(f)
        ' When KdataBackup is 1, reading the file leaves an out.bak whose text is the same as the
        ' file that was read.
        Assert.Equal(File.ReadAllText(f), File.ReadAllText(Path.Combine(d, "out.bak")))
    End Sub

    <Fact>
    Public Sub UnreadableFile_Throws_AndLeavesTheData()
        Dim d As String = NewDir()
        CFEM3NLCom.DfileInput2U(WriteFile(d, "in.dat", Mat))
        ' A count line of "two" is not a number. The second file declares 3 points with "1,3" but
        ' gives only one point line, and that line has no stress value.
        Assert.ThrowsAny(Of Exception)(Sub() CFEM3NLCom.DfileInput2U(WriteFile(d, "bad.dat", "title" & vbLf & "two" & vbLf)))
        Assert.ThrowsAny(Of Exception)(Sub() CFEM3NLCom.DfileInput2U(WriteFile(d, "short.dat", "title" & vbLf & "1" & vbLf & "1,3" & vbLf & "0,0,0" & vbLf & "1,.001" & vbLf)))
        ' Both failed reads left the values loaded from in.dat unchanged.
        Assert.Equal("steel", CFEM3NLCom.TitleM)
        Assert.Equal(2, CFEM3NLCom.NMdiv(1))
    End Sub

    <Fact>
    Public Sub EntryForms_TakeTitleCountsAndPoints_WithPasteAndUndo()
        NewDir()
        CFEM3NLCom.TitleM = "" : CFEM3NLCom.NmatC = 0 : CFEM3NLCom.NMdivMax = 0
        ' The arrays are set to Nothing, so the entry forms have to allocate them from the counts
        ' that are typed in.
        CFEM3NLCom.NMdiv = Nothing : CFEM3NLCom.EpsMat = Nothing : CFEM3NLCom.SigmaMat = Nothing

        Dim f1 As New MatNLDat1
        f1.Show()
        f1.TextBox1.Text = "steel"
        f1.TextBox2.Text = "1"
        f1.Button1.PerformClick()
        ' Clicking Button1 on the first form opens MatNLDat2, which is then the last one in the
        ' open-forms list.
        Dim f2 As MatNLDat2 = Application.OpenForms.OfType(Of MatNLDat2).Last()

        Dim ctrlV = Sub() GetType(MatNLDat2).GetMethod("DataGrid1_KeyDown", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(f2, {f2.DataGrid1, New KeyEventArgs(Keys.Control Or Keys.V)})

        ' Ctrl+V pastes nothing into the counts.
        Clipboard.SetText("0.001" & vbTab & "200" & vbCrLf & "0.011" & vbTab & "400" & vbCrLf)
        f2.DataGrid1.Item(1, 0).Value = "2"
        ctrlV()
        ' At the count stage, Ctrl+V leaves the typed count of 2 unchanged.
        Assert.Equal("2", f2.DataGrid1.Item(1, 0).Value)
        f2.Button1.PerformClick()
        ' For a count of 2, the grid holds 3 rows once it moves on to the point stage.
        Assert.Equal(3, f2.DataGrid1.RowCount)

        ' Paste two rows at point 1, undo, then paste again with Ctrl+V.
        f2.DataGrid1.CurrentCell = f2.DataGrid1.Item(1, 1)
        ' Button4 pastes at the current row 1, so the second clipboard line lands in row 2, and
        ' its stress "400" goes to column 2.
        f2.Button4.PerformClick()
        Assert.Equal("400", f2.DataGrid1.Item(2, 2).Value)
        ' Button5 undoes the paste and puts the stress cell back to zero.
        f2.Button5.PerformClick()
        Assert.Equal(0.0, Val(f2.DataGrid1.Item(2, 2).Value))
        ctrlV()
        ' The Ctrl+V paste at the point stage marks the data as changed.
        Assert.Equal(1, CFEM3NLCom.KdataChange)

        f2.Button1.PerformClick()
        Assert.Equal(2, CFEM3NLCom.KStage)
        Assert.Equal("steel", CFEM3NLCom.TitleM)
        Assert.Equal(0.001F, CFEM3NLCom.EpsMat(1, 1))
        Assert.Equal(200.0F, CFEM3NLCom.SigmaMat(1, 1))
        Assert.Equal(400.0F, CFEM3NLCom.SigmaMat(1, 2))
        ' Finishing the point stage stores the points and opens a fresh MatNLDat1.
        Assert.True(Application.OpenForms.OfType(Of MatNLDat1).Any(Function(f) f IsNot f1))
        ' Every form is closed, so later tests that search OpenForms do not find these ones.
        For Each f In Application.OpenForms.Cast(Of Form).ToArray()
            f.Close()
        Next f
    End Sub
End Class
