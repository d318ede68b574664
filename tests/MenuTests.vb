Imports System.IO

Public Class MenuTests
    <Fact>
    Public Sub StartReadsOptionAndRecentList_AndToggleKeepsOption()
        ' The menu reads its files from the start folder.
        CFEM3NLCom.DirOpen = Application.StartupPath
        CFEM3NLCom.KdataBackup = 0
        ' The option file is written with KdataBackup set to 0, so the menu starts with MenuItem2
        ' unchecked.
        CFEM3NLCom.OptFileOut()
        ' Slot 0 holds the name being added, and slots 1 to 6 hold the recent list, which is why
        ' the list is compared with Skip(1).
        For i As Integer = 0 To 6
            CFEM3NLCom.UFileA(i) = ""
        Next i
        CFEM3NLCom.UFileA(0) = "/data/a.dat"
        CFEM3NLCom.UFileAddA()
        Try
            Using m As New CFEM3NLMenu
                m.Show()
                Assert.False(m.MenuItem2.Checked)
                Assert.Equal("1: /data/a.dat", m.UseFileA1.Text)
                Assert.False(m.UseFileA2.Enabled)

                ' Clicking the item toggles the check and saves the option. It is reset to 0 and
                ' read back to prove that 1 was written.
                m.MenuItem2.PerformClick()
                Assert.True(m.MenuItem2.Checked)
                CFEM3NLCom.KdataBackup = 0
                CFEM3NLCom.OptFileIn()
                Assert.Equal(1, CFEM3NLCom.KdataBackup)
            End Using
        Finally
            ' These two files are written into the startup folder, so they are deleted to leave
            ' later runs starting from nothing.
            File.Delete(Path.Combine(Application.StartupPath, "CFEM3NLOpt.txt"))
            File.Delete(Path.Combine(Application.StartupPath, "CFEM3NLUse.txt"))
        End Try
    End Sub

    <Fact>
    Public Sub RecentList_NewestFirst_NoDuplicates_AtMostSix_RebuiltOnPopup()
        Dim d As String = NewDir()
        Using m As New CFEM3NLMenu
            m.Show()
            CFEM3NLCom.DirOpen = d
            ' Eight names go in, with "3" repeated. The repeat moves to the front, and the oldest
            ' name, "1", drops out of the six slots.
            For Each f In {"1", "2", "3", "4", "5", "6", "7", "3"}
                CFEM3NLCom.UFileA(0) = f & ".dat"
                CFEM3NLCom.UFileAddA()
            Next f
            ' The list is read back from its file, so the order asserted below is the order that
            ' was saved.
            CFEM3NLCom.UseFileAIn()
            Assert.Equal({"3.dat", "7.dat", "6.dat", "5.dat", "4.dat", "2.dat"}, CFEM3NLCom.UFileA.Skip(1))

            ' The submenu follows the list when it is marked as changed.
            CFEM3NLCom.KnewUFileA = 1
            ' The popup handler is private, so it is invoked through reflection. After it rebuilds
            ' the submenu, KnewUFileA is back to 0.
            GetType(CFEM3NLMenu).GetMethod("UseFileA_Popup", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(m, {m.UseFileA, EventArgs.Empty})
            Assert.Equal("1: 3.dat", m.UseFileA1.Text)
            Assert.Equal("6: 2.dat", m.UseFileA6.Text)
            Assert.Equal(0, CFEM3NLCom.KnewUFileA)
        End Using
    End Sub
End Class
