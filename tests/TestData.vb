Imports System.IO

' The common module is shared state, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module TestData
    ' Material 1: 200 up to strain 0.001 (E = 200000), then 400 at 0.011 (E = 20000).
    Public Const Mat As String = "steel" & vbLf & "1" & vbLf & "1,2" & vbLf & "0,0,0" & vbLf & "1,.001,200" & vbLf & "2,.011,400" & vbLf

    ' Two blocks side by side under unequal pulls, a bar in tension and a bar in compression.
    Public Const Struct As String = "Two blocks and two bars" & vbLf & "16,2,2,10,8" & vbLf &
        "1,0,0,0" & vbLf & "2,1,0,0" & vbLf & "3,2,0,0" & vbLf & "4,0,1,0" & vbLf & "5,1,1,0" & vbLf & "6,2,1,0" & vbLf &
        "7,0,0,1" & vbLf & "8,1,0,1" & vbLf & "9,2,0,1" & vbLf & "10,0,1,1" & vbLf & "11,1,1,1" & vbLf & "12,2,1,1" & vbLf &
        "13,0,0,2" & vbLf & "14,0,0,3" & vbLf & "15,2,0,2" & vbLf & "16,2,0,3" & vbLf &
        "1,1,0.3,1,2,5,4,7,8,11,10" & vbLf & "2,1,0.3,2,3,6,5,8,9,12,11" & vbLf &
        "1,1,2,13,14" & vbLf & "2,1,2,15,16" & vbLf &
        "1,1,1,1" & vbLf & "2,0,0,1" & vbLf & "3,0,1,1" & vbLf & "4,0,0,1" & vbLf & "5,0,0,1" & vbLf & "6,0,0,1" & vbLf &
        "13,1,1,1" & vbLf & "15,1,1,1" & vbLf & "14,1,1,0" & vbLf & "16,1,1,0" & vbLf &
        "7,0,0,10" & vbLf & "10,0,0,10" & vbLf & "8,0,0,20" & vbLf & "11,0,0,20" & vbLf & "9,0,0,40" & vbLf & "12,0,0,40" & vbLf &
        "14,0,0,600" & vbLf & "16,0,0,-200" & vbLf

    ' A new empty folder, made the folder of the program's own files.
    Public Function NewDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "cfem3nl-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        CFEM3NLCom.DirOpen = d
        CFEM3NLCom.KdataChange = 0
        Return d
    End Function

    Public Function WriteFile(ByVal d As String, ByVal name As String, ByVal text As String) As String
        File.WriteAllText(Path.Combine(d, name), text)
        Return Path.Combine(d, name)
    End Function

    ' Reads a material file and analyses a structure file with it, as the calculation form does after its dialog.
    Public Function Analyse(ByVal d As String, ByVal struct As String) As String
        CFEM3NLCom.DfileInput2U(WriteFile(d, "m.dat", Mat))
        CFEM3NLCom.Fstruct = WriteFile(d, "s.dat", struct)
        Return New CFEM3NLCalc().CalcRun()
    End Function

    ' The result file's lines, each split at its commas.
    Public Function Result() As String()()
        Return File.ReadAllLines(CFEM3NLCom.Fy).Select(Function(l) l.Split(","c)).ToArray()
    End Function
End Module
