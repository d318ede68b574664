Imports System.IO

Public Class CalcTests
    ' One bar along x from node 1 (fixed) to node 2 (free in x only), pulled by P.
    Private Function Bar(ByVal p As String, ByVal area As String) As String
        Return "bar" & vbLf & "2,0,1,2,1" & vbLf & "1,0,0,0" & vbLf & "2,1000,0,0" & vbLf & "1,1," & area & ",1,2" & vbLf &
            "1,1,1,1" & vbLf & "2,0,1,1" & vbLf & "2," & p & ",0,0" & vbLf
    End Function

    <Fact>
    Public Sub Analysis_WritesTheResultFile()
        Dim d As String = NewDir()
        Dim msg As String = Analyse(d, Struct)
        Assert.Equal(Path.Combine(d, "s.res"), CFEM3NLCom.Fy)
        Assert.Contains("収束しました", msg)
        Dim r = Result()
        Assert.Equal("Two blocks and two bars", r(0)(0))
        Assert.Equal({"16", "2", "2"}, r(1).Take(3))
        Assert.Equal("1", r(1)(4))
        Assert.Equal(1 + 1 + 16 + 2 + 2, r.Length)
        ' Bar 1: 600 / 2 = 300 past the knee; bar 2: -200 / 2 = -100 on the first segment.
        Assert.Equal(300.0, Val(r(20)(2)), 6)
        Assert.Equal(600.0, Val(r(20)(3)), 6)
        Assert.Equal(-100.0, Val(r(21)(2)), 6)
        Assert.Equal(-0.0005, Val(r(21)(1)), 8)
        ' The names are kept for the next start.
        CFEM3NLCom.Fy = ""
        CFEM3NLCom.TmpFileIn()
        Assert.Equal(Path.Combine(d, "s.res"), CFEM3NLCom.Fy)
    End Sub

    <Fact>
    Public Sub Bar_LinearAndPastTheKnee()
        Dim d As String = NewDir()
        ' Linear: sigma = P/A, elongation = PL/(EA).
        Analyse(d, Bar("1000", "10"))
        Dim r = Result()
        Assert.Equal(100.0, Val(r(4)(2)), 6)
        Assert.Equal(1000.0 * 1000 / (200000.0 * 10), Val(r(3)(1)), 6)

        ' Past the knee: sigma = 300 on the second segment, strain 0.001 + 100 / 20000.
        Analyse(d, Bar("3000", "10"))
        r = Result()
        Assert.Equal(300.0, Val(r(4)(2)), 6)
        Assert.Equal(0.006, Val(r(4)(1)), 5)
        Assert.Equal(6.0, Val(r(3)(1)), 2)
        Assert.Equal("1", r(1)(4))

        ' Beyond the last point the last segment goes on: 500 = 400 + 20000 (eps - 0.011).
        Analyse(d, Bar("5000", "10"))
        Assert.Equal(0.016, Val(Result()(4)(1)), 5)
    End Sub

    <Fact>
    Public Sub Hexahedron_UniformPull_FollowsTheCurve()
        Dim d As String = NewDir()
        Dim s As String = "hex" & vbLf & "8,1,0,4,4" & vbLf &
            "1,0,0,0" & vbLf & "2,1,0,0" & vbLf & "3,1,1,0" & vbLf & "4,0,1,0" & vbLf &
            "5,0,0,1" & vbLf & "6,1,0,1" & vbLf & "7,1,1,1" & vbLf & "8,0,1,1" & vbLf &
            "1,1,.3,1,2,3,4,5,6,7,8" & vbLf &
            "1,1,1,1" & vbLf & "2,0,1,1" & vbLf & "3,0,0,1" & vbLf & "4,1,0,1" & vbLf &
            "5,0,0,75" & vbLf & "6,0,0,75" & vbLf & "7,0,0,75" & vbLf & "8,0,0,75" & vbLf
        Analyse(d, s)
        Dim r = Result()
        Dim sig = r(10)
        Assert.Equal(300.0, Val(sig(3)), 6)
        Assert.Equal(0.0, Val(sig(1)), 6)
        Assert.Equal(300.0, Val(sig(7)), 6)
        ' uz of the top = strain from the curve (0.006) x height 1; ux = -0.3 x 0.006 at x = 1.
        Assert.Equal(0.006, Val(r(8)(3)), 5)
        Assert.Equal(-0.0018, Val(r(7)(1)), 5)
    End Sub

    <Fact>
    Public Sub Failures_Throw_AndWriteNoResultFile()
        Dim d As String = NewDir()
        CFEM3NLCom.Fy = ""
        ' Node 2 free in y: the stiffness cannot be solved.
        Dim ex = Assert.Throws(Of ApplicationException)(Function() Analyse(d, Bar("1000", "10").Replace("2,0,1,1", "2,0,0,1")))
        Assert.Contains("支点", ex.Message)
        ' Material 2 has no data.
        Assert.Throws(Of ApplicationException)(Function() Analyse(d, Bar("1000", "10").Replace("1,1,10,1,2", "1,2,10,1,2")))
        ' Not a structure file.
        Assert.Throws(Of ApplicationException)(Function() Analyse(d, "bar" & vbLf & "2,0,1" & vbLf))
        Assert.False(File.Exists(Path.Combine(d, "s.res")))
        Assert.Equal("", CFEM3NLCom.Fy)
    End Sub
End Class
