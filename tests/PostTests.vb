Imports System.IO

Public Class PostTests
    ' Analyses the example, then opens the post-processing form from the menu item, as the user does.
    Private Function OpenPost(ByVal item As Func(Of CFEM3NLMenu, MenuItem)) As CFEM3NLPost
        Dim d As String = NewDir()
        ' Each test runs the analysis in a new folder, so the menu and post form work on fresh
        ' results.
        Analyse(d, Struct)
        Dim m As New CFEM3NLMenu
        m.Show()
        item(m).PerformClick()
        ' The menu item opens a new post form, and that form is the last one in the open-forms
        ' list.
        Return Application.OpenForms.OfType(Of CFEM3NLPost).Last()
    End Function

    ''' <summary>
    ''' The distinct ARGB values in the drawn image are gathered, so the tests check which colours
    ''' appear, not where they appear.
    ''' </summary>
    Private Function Colours(ByVal p As CFEM3NLPost) As HashSet(Of Integer)
        Dim bmp As Bitmap = p.PictureBox1.Image
        Dim c As New HashSet(Of Integer)
        For x As Integer = 0 To bmp.Width - 1
            For y As Integer = 0 To bmp.Height - 1
                c.Add(bmp.GetPixel(x, y).ToArgb())
            Next y
        Next x
        Return c
    End Function

    Private Sub CloseAll()
        For Each f In Application.OpenForms.Cast(Of Form).ToArray()
            f.Close()
        Next f
    End Sub

    <Fact>
    Public Sub Contour_FillsTheSolidsByBand()
        Dim p = OpenPost(Function(m) m.menuContour)
        ' The title is set according to which menu item opened the form.
        Assert.Equal("等高線図の作画（立体要素）", p.Text)
        ' The lower block is in the lowest band (blue), the higher one in the highest (red).
        Dim c = Colours(p)
        Assert.Contains(Color.FromArgb(0, 0, 255).ToArgb(), c)
        Assert.Contains(Color.FromArgb(255, 0, 0).ToArgb(), c)
        CloseAll()
    End Sub

    <Fact>
    Public Sub Displacement_DrawsBothShapes()
        Dim p = OpenPost(Function(m) m.menuDisp)
        Dim c = Colours(p)
        ' Gray and red are used for the two shapes in the drawing.
        Assert.Contains(Color.Gray.ToArgb(), c)
        Assert.Contains(Color.Red.ToArgb(), c)
        CloseAll()
    End Sub

    <Fact>
    Public Sub Stress_ColoursTensionAndCompression()
        Dim p = OpenPost(Function(m) m.MenuStDraw)
        Dim c = Colours(p)
        ' Red and blue both appear, one for the bar in tension and one for the bar in compression.
        Assert.Contains(Color.Red.ToArgb(), c)
        Assert.Contains(Color.Blue.ToArgb(), c)
        CloseAll()
    End Sub

    <Fact>
    Public Sub Rounding_ListsAndWritesTheRoundedResults()
        Dim p = OpenPost(Function(m) m.MenuPostM)
        ' Member 1 carries 600 over a section of 2, giving a stress of 300. By Mat, this is 0.001
        ' + (300 - 200) / 20000 = 0.006 strain.
        Assert.Contains("1, 0.006, 300.000, 600.000", p.TextBox2.Text)
        p.TextBox1.Text = "1"
        ' With 1 typed in TextBox1, the results are listed again rounded to one decimal place.
        p.Button1.PerformClick()
        Assert.Contains(", -100.0, -200.0", p.TextBox2.Text)
        Assert.Contains("14, 0.0, 0.0, 0.0", p.TextBox2.Text)
        ' The rounded list is also written next to the result file, under its name without the
        ' extension plus "_R.txt".
        Assert.Equal(p.TextBox2.Text, File.ReadAllText(Path.ChangeExtension(CFEM3NLCom.Fy, Nothing) & "_R.txt"))
        CloseAll()
    End Sub

    <Fact>
    Public Sub KeyValues_ShowTheLargestAndWhere()
        Dim p = OpenPost(Function(m) m.MenuPostKD)
        Dim t As String = p.TextBox2.Text
        ' Each largest value is listed together with the node, element or member where it occurs.
        Assert.Contains("(節点 14)", t)
        Assert.Contains("110.852  (要素 2)", t)
        Assert.Contains("最大引張応力 = 300  (部材 1)", t)
        Assert.Contains("最大圧縮応力 = -100  (部材 2)", t)
        Assert.Contains("収束しました", t)
        CloseAll()
    End Sub
End Class
