' Main menu form that starts the program, loads the saved options and the recent-file list at
' startup, and sends each menu choice to another form. Most actions first call
' CFEM3NLCom.DataStoreCheck and stop when the answer is No. They then set shared fields on
' CFEM3NLCom (InOut, Fmat, KindPost) before creating and showing the target form, so those values
' are in place when it opens. The six recent-file items mirror UFileA(1) to UFileA(6). They are
' rebuilt at load, and again when the menu pops up if KnewUFileA has been raised. The backup
' option is held both in MenuItem2's check mark and in KdataBackup.
Option Explicit On

Imports System

Public Class CFEM3NLMenu
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    ''' <summary>
    ''' Runs the message loop on the default form instance; STAThread is needed for Windows Forms
    ''' dialogs and the clipboard.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.Run(My.Forms.CFEM3NLMenu)
    End Sub
    Public Sub New()
        MyBase.New()

        '---- この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        '----- InitializeComponent() 呼び出しの後で初期化を追加します
    End Sub

#End Region

    ''' <summary>
    ''' Joins abuf(1) to abuf(num) with CrLf after each line and ignores abuf(0); with num = 2 and
    ''' lines "a" and "b" the text is "a", CrLf, "b", CrLf. When kind &gt; 0 the notice that the
    ''' check was stopped is added. Num of 0 shows only that notice, or an empty box.
    ''' </summary>
    Private Sub ErrorDisp(ByVal kind As Integer, ByVal num As Integer, ByRef abuf() As String)

        Dim aout As String
        Dim Cr As String = ControlChars.CrLf
        Dim i As Integer

        aout = ""
        For i = 1 To num
            aout = aout + abuf(i) + Cr
        Next
        If kind > 0 Then
            aout = aout + "データチェックを打切りました！！"
        End If
        MsgBox(aout, MsgBoxStyle.OkOnly, "データエラー")
    End Sub

    Private Sub UFileAOpen(ByVal i As Integer)

        Dim code As Integer

        ' Like the other loads, unsaved material data is checked first, and No cancels.
        CFEM3NLCom.DataStoreCheck(code)
        If code = MsgBoxResult.No Then Exit Sub

        ' Fmat must be set before MatNLDat6 is created so the form reads this recent file.
        ' Slots run from 1 to 6, matching UseFileA1 to UseFileA6.
        CFEM3NLCom.Fmat = CFEM3NLCom.UFileA(i)
        ' InOut 0 is the same mode MenuFile0 uses, so a recent file opens the way the default
        ' model load does, while MenuFile2 uses 1.
        CFEM3NLCom.InOut = 0
        Dim Fform As New MatNLDat6            '---- モデルデータ読込み（デフォルト）
        Fform.Show()

    End Sub
    ''' <summary>
    ''' For each slot k from 1 to 6, a non-empty path enables the item and labels it "k: path", and
    ''' an empty path disables the item and blanks its text.
    ''' </summary>
    Private Sub UFileAtreat()

        If CFEM3NLCom.UFileA(1) <> "" Then
            UseFileA1.Enabled = True
            UseFileA1.Text = "1: " & CFEM3NLCom.UFileA(1)
        Else
            UseFileA1.Enabled = False
            UseFileA1.Text = ""
        End If
        If CFEM3NLCom.UFileA(2) <> "" Then
            UseFileA2.Enabled = True
            UseFileA2.Text = "2: " & CFEM3NLCom.UFileA(2)
        Else
            UseFileA2.Enabled = False
            UseFileA2.Text = ""
        End If
        If CFEM3NLCom.UFileA(3) <> "" Then
            UseFileA3.Enabled = True
            UseFileA3.Text = "3: " & CFEM3NLCom.UFileA(3)
        Else
            UseFileA3.Enabled = False
            UseFileA3.Text = ""
        End If
        If CFEM3NLCom.UFileA(4) <> "" Then
            UseFileA4.Enabled = True
            UseFileA4.Text = "4: " & CFEM3NLCom.UFileA(4)
        Else
            UseFileA4.Enabled = False
            UseFileA4.Text = ""
        End If
        If CFEM3NLCom.UFileA(5) <> "" Then
            UseFileA5.Enabled = True
            UseFileA5.Text = "5: " & CFEM3NLCom.UFileA(5)
        Else
            UseFileA5.Enabled = False
            UseFileA5.Text = ""
        End If
        If CFEM3NLCom.UFileA(6) <> "" Then
            UseFileA6.Enabled = True
            UseFileA6.Text = "6: " & CFEM3NLCom.UFileA(6)
        Else
            UseFileA6.Enabled = False
            UseFileA6.Text = ""
        End If

        ' Clearing the flag makes the popup handler skip the rebuild until KnewUFileA is raised
        ' again.
        CFEM3NLCom.KnewUFileA = 0

    End Sub
    Private Sub CFEM3NLMenu_Load( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles MyBase.Load

        ' DirOpen and Cr are set first, before the option and recent-file reads that follow.
        CFEM3NLCom.DirOpen = System.Windows.Forms.Application.StartupPath

        CFEM3NLCom.Cr = ControlChars.CrLf

        ' Preset to 1 so this value stands unless OptFileIn changes it. The check mark is only
        ' ever turned on here, never off.
        CFEM3NLCom.KdataBackup = 1
        CFEM3NLCom.OptFileIn()
        If CFEM3NLCom.KdataBackup > 0 Then
            MenuItem2.Checked = True
        End If

        ' UFileA must be filled before UFileAtreat reads it to build the menu.
        CFEM3NLCom.UseFileAIn()
        UFileAtreat()

    End Sub
    Private Sub menuCal0_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles menuCal0.Click

        Dim code As Integer

        ' DataStoreCheck returns the answer, and No cancels the action, so nothing is opened or ended.
        CFEM3NLCom.DataStoreCheck(code)
        If code = MsgBoxResult.No Then Exit Sub

        Dim form As New CFEM3NLCalc
        form.Show()

    End Sub
    Private Sub menuContour_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles menuContour.Click

        Dim code As Integer

        CFEM3NLCom.DataStoreCheck(code)
        If code = MsgBoxResult.No Then Exit Sub

        ' KindPost picks the view for CFEM3NLPost: 1 from menuContour, 2 from menuDisp, 3 from
        ' MenuStDraw, 4 from MenuPostM and 5 from MenuPostKD.
        CFEM3NLCom.KindPost = 1
        Dim form As New CFEM3NLPost
        form.Show()

    End Sub
    Private Sub menuDisp_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles menuDisp.Click

        Dim code As Integer

        CFEM3NLCom.DataStoreCheck(code)
        If code = MsgBoxResult.No Then Exit Sub

        CFEM3NLCom.KindPost = 2
        Dim form As New CFEM3NLPost
        form.Show()

    End Sub
    Private Sub MenuStDraw_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles MenuStDraw.Click

        Dim code As Integer

        CFEM3NLCom.DataStoreCheck(code)
        If code = MsgBoxResult.No Then Exit Sub

        CFEM3NLCom.KindPost = 3
        Dim form As New CFEM3NLPost
        form.Show()

    End Sub
    Private Sub MenuPostM_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles MenuPostM.Click

        Dim code As Integer

        CFEM3NLCom.DataStoreCheck(code)
        If code = MsgBoxResult.No Then Exit Sub

        CFEM3NLCom.KindPost = 4
        Dim form As New CFEM3NLPost
        form.Show()

    End Sub
    Private Sub menuEnd_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles menuEnd.Click

        Dim code As Integer

        CFEM3NLCom.DataStoreCheck(code)
        ' On any answer but No, End stops the whole process at once, so other open forms get no
        ' closing events.
        If code = MsgBoxResult.No Then Exit Sub

        End

    End Sub
    Private Sub MenuFile0_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles MenuFile0.Click

        Dim code As Integer

        CFEM3NLCom.DataStoreCheck(code)
        If code = MsgBoxResult.No Then Exit Sub

        CFEM3NLCom.InOut = 0
        Dim Fform As New MatNLDat6
        Fform.Show()

    End Sub
    Private Sub MenuFile1_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles MenuFile1.Click

        ' Unlike the load and post menus, this opens MatNLDat1 without the DataStoreCheck prompt.
        Dim form As New MatNLDat1
        form.Show()

    End Sub
    Private Sub MenuFile2_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles MenuFile2.Click

        ' InOut 1 sets a different mode for MatNLDat6 than the 0 used by MenuFile0 and the recent
        ' files, and no DataStoreCheck is made first.
        CFEM3NLCom.InOut = 1
        Dim Fform As New MatNLDat6
        Fform.Show()

    End Sub
    Private Sub OpenFileDialog1_FileOk( _
    ByVal sender As System.Object, _
    ByVal e As System.ComponentModel.CancelEventArgs)

        ' Raises KfileOK to mark that a file was accepted in the dialog.
        CFEM3NLCom.KfileOK = 1

    End Sub
    Private Sub UseFileA1_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles UseFileA1.Click

        ' Each UseFileA item passes its own slot number, so item k opens UFileA(k).
        UFileAOpen(1)

    End Sub
    Private Sub UseFileA2_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles UseFileA2.Click

        UFileAOpen(2)

    End Sub
    Private Sub UseFileA3_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles UseFileA3.Click

        UFileAOpen(3)

    End Sub
    Private Sub UseFileA4_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles UseFileA4.Click

        UFileAOpen(4)

    End Sub
    Private Sub UseFileA5_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles UseFileA5.Click

        UFileAOpen(5)

    End Sub
    Private Sub UseFileA6_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles UseFileA6.Click

        UFileAOpen(6)

    End Sub
    Private Sub UseFileA_Popup( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles UseFileA.Popup

        ' The rebuild runs only when KnewUFileA is above zero, so an unchanged list is not redrawn
        ' on every popup.
        If CFEM3NLCom.KnewUFileA > 0 Then
            UFileAtreat()
        End If

    End Sub
    Private Sub MenuItem2_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles MenuItem2.Click

        ' The check mark and KdataBackup are flipped together so they always agree, and the
        ' options are written out right after each toggle.
        If MenuItem2.Checked = True Then
            MenuItem2.Checked = False
            CFEM3NLCom.KdataBackup = 0
        Else
            MenuItem2.Checked = True
            CFEM3NLCom.KdataBackup = 1
        End If

        CFEM3NLCom.OptFileOut()

    End Sub
    Private Sub MenuPostKD_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles MenuPostKD.Click

        Dim code As Integer

        CFEM3NLCom.DataStoreCheck(code)
        If code = MsgBoxResult.No Then Exit Sub

        CFEM3NLCom.KindPost = 5
        Dim form As New CFEM3NLPost
        form.Show()

    End Sub
End Class
