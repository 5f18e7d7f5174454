Option Strict Off
Imports System.Drawing

''' <summary>The windows the code opens: closing, enabling and repainting them, menus, dialogs, guide and help.</summary>
Public Class FormTests
    Inherits TestBase
    Implements IDisposable

    ' 5 days × 6 periods. Classes 1A, 1B; one room; teachers 佐藤, 鈴木; subjects 国語, 数学, 英語.
    ' Lesson 1: 1A 国語 佐藤 on (1,1); lesson 2: 1B 数学 鈴木 on (2,3); group 1 選択A: 1A 英語 鈴木 on (3,2).
    Private Shared Sub MakeTimetable()
        TT.OpenWeek(5, 6)
        ' These counts match the ReDim sizes below; each table is filled from index 1.
        Define.gintClass = 2 : Define.gintTeach = 2 : Define.gintLesson = 3 : Define.gintRoom = 1
        ReDim Define.Class_Renamed(2), Define.Teach(2), Define.Lesson(3), Define.Room(1)
        Define.InitTbClass(Define.Class_Renamed) : Define.InitTbClass(Define.Teach) : Define.InitTbClass(Define.Lesson) : Define.InitTbClass(Define.Room)
        Define.Class_Renamed(1).strName = "1A" : Define.Class_Renamed(2).strName = "1B"
        Define.Teach(1).strName = "佐藤" : Define.Teach(2).strName = "鈴木"
        Define.Lesson(1).strName = "国語" : Define.Lesson(2).strName = "数学" : Define.Lesson(3).strName = "英語"
        Define.gintJyugyo = 2 : ReDim Define.ClassSlots(2) : Define.InitTbJYUGYO(Define.ClassSlots)
        Define.gintSJyugyo = 1 : ReDim Define.Sentaku(1) : Define.InitTbGOUDO(Define.Sentaku)
        ' Lesson 1 is slot 0, class 1, subject 1, teacher 1, day 1, period 1, intHOPT 10, which is
        ' 1A 国語 佐藤 on (1,1). Lesson 2 reads the same way: 1B 数学 鈴木 on (2,3).
        Lay(Define.ClassSlots(1), 0, 1, 1, 1, 1, 1, 10)
        Lay(Define.ClassSlots(2), 0, 2, 2, 2, 2, 3, 10)
        Define.Sentaku(1).strName = "選択A" : Define.Sentaku(1).intCRLTMAX = 1
        ' The group's row goes in slot 1, matching intCRLTMAX 1: class 1, subject 3, teacher 2 on
        ' (3,2), with intHOPT 30.
        Lay(Define.Sentaku(1), 1, 1, 3, 2, 3, 2, 30)
        Define.Sentaku(1).CRLT(1).jFlg = "○".ToCharArray
        ' The grids are sized to the counts. Only the class and teacher grids get entries; the
        ' room and subject grids stay empty.
        ReDim MainAndSub.InClass2020(2), MainAndSub.InTeach2020(2), MainAndSub.InRoom2020(1), MainAndSub.InLesson2020(3)
        For Each g In {MainAndSub.InClass2020, MainAndSub.InTeach2020, MainAndSub.InRoom2020, MainAndSub.InLesson2020}
            Define.InitTbINand2(g)
        Next
        ' Each placement goes into its class row and its teacher row at the same cell. n is the
        ' lesson or group number, so the group's entry n=1 differs from lesson 1's only by intHOPT
        ' 30 against 10.
        Cell(MainAndSub.InClass2020(1), 1, 1, 1, 10) : Cell(MainAndSub.InTeach2020(1), 1, 1, 1, 10)
        Cell(MainAndSub.InClass2020(2), 2, 3, 2, 10) : Cell(MainAndSub.InTeach2020(2), 2, 3, 2, 10)
        Cell(MainAndSub.InClass2020(1), 3, 2, 1, 30) : Cell(MainAndSub.InTeach2020(2), 3, 2, 1, 30)
    End Sub

    ''' <summary>
    ''' Each call places one period: numMAX 1 and entry 1 at (d,h), always in room 1. ByRef makes
    ''' the writes land in the array element passed in.
    ''' </summary>
    Private Shared Sub Lay(ByRef j As Define2.TblAllJYUGYO, ByVal k As Integer, ByVal c As Integer, ByVal l As Integer, ByVal t As Integer, ByVal d As Integer, ByVal h As Integer, ByVal hopt As Integer)
        j.CRLT(k) = New Define2.ClassRoomSlot With {.intC = c, .intR = 1, .intL = l, .intT = t}
        j.numMAX = 1 : j.intDnum(1) = d : j.intHnum(1) = h
        j.intNKJH(1) = New Define2.tblNKJH With {.intJnum = 1, .intKnum = 1, .intHOPT = hopt}
    End Sub

    Private Shared Sub Cell(ByVal rec As InputRecord, ByVal d As Integer, ByVal h As Integer, ByVal n As Integer, ByVal hopt As Integer)
        ' The counter is raised before the store, so a cell's first entry goes to index 1 and a
        ' second call on the same cell would add index 2.
        rec.DDHH(d, h).IntNumZero += 1
        rec.DDHH(d, h).IntNKJH_AR(rec.DDHH(d, h).IntNumZero) = New Define2.tblNKJH With {.intNum = n, .intJnum = 1, .intKnum = 1, .intHOPT = hopt}
    End Sub

    ''' <summary>
    ''' Five rounds of DoEvents let the closes, shows and repaints queued by the previous step run
    ''' before a check.
    ''' </summary>
    Private Shared Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub

    Private Shared Sub Open(ByVal ParamArray forms() As Form)
        ' The main window is shown first; the windows under test are read back through its
        ' MdiChildren.
        MainForm.Instance.Show()
        For Each f In forms
            f.Show()
        Next
        Pump()
    End Sub

    Private Shared Function Showing() As String()
        ' Only visible children, sorted by name, so the checks do not depend on the order the
        ' windows were opened.
        Return MainForm.Instance.MdiChildren.Where(Function(f) f.Visible).Select(Function(f) f.Name).OrderBy(Function(n) n).ToArray()
    End Function

    ''' <summary>Class (ofTeach False) or teacher row r's text at day d, period h of a 5×6 week.</summary>
    Private Shared Function Shown(ByVal ofTeach As Boolean, ByVal r As Integer, ByVal d As Integer, ByVal h As Integer) As String
        Dim g As DataGridView = If(ofTeach, frmTeachJA.Instance.grd, frmClassJA.Instance.grd)
        ' Columns run day by day with 6 periods each. Day 3, period 2 is column (3-1)*6+2-1 = 13,
        ' and row r sits at index r-1.
        Return g.Rows(r - 1).Cells((d - 1) * 6 + h - 1).Value
    End Function

    ' Windows other tests left open are closed before and after each test.
    Public Sub New()
        ' Calls Dispose so the same clean-up also runs before the test.
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' An answer no window took must not answer the next test's window.
        _answering.ForEach(Sub(t) t.Stop())
        _answering.Clear()
        For Each f In MainForm.Instance.MdiChildren
            ' Every MDI child is closed, whether or not this test opened it.
            f.Close()
        Next
        MainForm.Instance.Hide()
        ' Lets the closes finish before the next test starts.
        Pump()
    End Sub

    <Fact>
    Public Sub ClosingAndEnablingTheWindows()
        MakeTimetable()
        Open(frmAutoReport.Instance, frmTenall2.Instance, PrnSetT.Instance)
        ' subEnabledAll(False) returns one less than Application.OpenForms.Count.
        Assert.Equal(Application.OpenForms.Count - 1, MainAndSub.subEnabledAll(False))
        Assert.All(MainForm.Instance.MdiChildren, Sub(f) Assert.False(f.Enabled))
        MainAndSub.subEnabledAll(True)
        Assert.All(MainForm.Instance.MdiChildren, Sub(f) Assert.True(f.Enabled))
        ' Only the print settings window closes.
        MainAndSub.subUNLoadSetteiTOnly()
        Pump()
        Assert.Equal({"frmAutoReport", "frmTenall2"}, Showing())
        ' While the progress view is on, the proposals window stays, restored to normal size.
        Define.gintSINTYOK = 1
        ' Minimized first so the restore can be checked.
        frmTenall2.Instance.WindowState = FormWindowState.Minimized
        MainAndSub.subUNLoadAllWithOutAI()
        Pump()
        Assert.Equal({"frmTenall2"}, Showing())
        Assert.Equal(FormWindowState.Normal, frmTenall2.Instance.WindowState)
        ' The caller's own window stays.
        Open(frmAutoReport.Instance)
        MainAndSub.subUNLoadWithoutME("frmAutoReport")
        Pump()
        Assert.Equal({"frmAutoReport"}, Showing())
        Open(frmTenall2.Instance)
        ' subUNLoadAll returns 0 here and closes everything, and ForceCloseAll is still False
        ' afterwards.
        Assert.Equal(0, MainAndSub.subUNLoadAll())
        Assert.Empty(Showing())
        Assert.False(MainAndSub.ForceCloseAll)
        ' Reset so the next test starts with it off.
        Define.gintSINTYOK = 0
    End Sub

    <Fact>
    Public Sub RepaintingTheViews()
        MakeTimetable()
        MainAndSub.gintSSName = 1
        Open(frmClassJA.Instance, frmTeachJA.Instance, frmClassA.Instance, frmTenall2.Instance, FrmAssistAI.Instance, frmTestV.Instance, frmAutoReport.Instance)
        ' Both classes get the same grade name, so Set_tNen puts them in one grade.
        Define.Class_Renamed(1).strZoku1 = "１年" : Define.Class_Renamed(2).strZoku1 = "１年"
        JKantan.Set_tNen()
        ' All seven count tables are emptied so the assistant text shows only the entry set next.
        For Each dic In {LimitSettings.AnCountOfClass, LimitSettings.AnCountOfCRLT, LimitSettings.AnCountOfGakunen, LimitSettings.AnCountOfJUGYO, LimitSettings.AnCountOfSentaku, LimitSettings.AnCountOfTeach, LimitSettings.AnCountOfYohbi}
            dic.Clear()
        Next
        ' Teacher 2 is 鈴木, so a count of 5 shows as "鈴木：5".
        LimitSettings.AnCountOfTeach(2) = 5 : LimitSettings.AnIntOptLearns = 1
        TENAOSI.TenaTBLs = {}
        MainAndSub.sfrmPaintALL()
        ' The first row of the check view holds the grade, "2", and the class names joined with 、.
        Assert.Equal({"１年", "2", "1A、1B"}, frmTestV.Instance.grd.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)).ToArray())
        Assert.Contains("鈴木：5", FrmAssistAI.Instance.Text1.Text)
        Assert.Equal("国語", Shown(False, 1, 1, 1))
        ' The entry at (3,2) has number 1 and intHOPT 30. It shows 英語, the group's subject, not
        ' lesson 1's 国語.
        Assert.Equal("英語", Shown(False, 1, 3, 2))
        Assert.Equal("数学", Shown(False, 2, 2, 3))
        ' 1B has nothing at (1,1), so the cell is empty.
        Assert.Equal("", Shown(False, 2, 1, 1))
        Assert.Equal("数学", Shown(True, 2, 2, 3))
        ' Teacher 鈴木 has both lesson 2 and the group.
        Assert.Equal("英語", Shown(True, 2, 3, 2))
        Assert.Equal({"1A", "1B"}, frmClassJA.Instance.grd.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.HeaderCell.Value)).ToArray())
        Assert.True(frmClassA.Instance.Picture1(2).Visible)
        ' One window, then one type.
        Define.Lesson(2).strName = "算数"
        MainAndSub.sfrmPaintSpecific(frmClassJA.Instance)
        Assert.Equal("算数", Shown(False, 2, 2, 3))
        ' The teacher view was not repainted and keeps the old name.
        Assert.Equal("数学", Shown(True, 2, 2, 3))
        MainAndSub.sfrmPaintByType(GetType(frmTeachJA))
        Assert.Equal("算数", Shown(True, 2, 2, 3))
        ' Teacher views, then class views.
        Define.Lesson(2).strName = "数学"
        MainAndSub.UpdateTJAJS()
        Assert.Equal("数学", Shown(True, 2, 2, 3))
        Assert.Equal("算数", Shown(False, 2, 2, 3))
        MainAndSub.updateCJAJS()
        Assert.Equal("数学", Shown(False, 2, 2, 3))
        ' A lesson's change repaints both lists only while it is placed.
        Define.Lesson(1).strName = "古典"
        ' Day 0 marks lesson 1 as not placed.
        Define.ClassSlots(1).intDnum(1) = 0
        MainAndSub.sfrmPaintCRLT(Define.ClassSlots(1))
        ' Nothing was repainted while the lesson was unplaced, so the old name stays.
        Assert.Equal("国語", Shown(False, 1, 1, 1))
        Define.ClassSlots(1).intDnum(1) = 1
        MainAndSub.sfrmPaintCRLT(Define.ClassSlots(1))
        Assert.Equal("古典", Shown(False, 1, 1, 1))
        Assert.Equal("古典", Shown(True, 1, 1, 1))
        ' All but the caller.
        Define.Lesson(1).strName = "現文"
        ' The caller, frmClassJA, keeps 古典, while the teacher view takes 現文.
        MainAndSub.sfrmPaintALLnMe(frmClassJA.Instance)
        Assert.Equal("古典", Shown(False, 1, 1, 1))
        Assert.Equal("現文", Shown(True, 1, 1, 1))
        MainAndSub.sfrmEnableALLnMe(frmClassJA.Instance, False)
        ' The caller stays enabled.
        Assert.True(frmClassJA.Instance.Enabled)
        Assert.False(frmTeachJA.Instance.Enabled)
        MainAndSub.sfrmEnableALLnMe(frmClassJA.Instance, True)
        Assert.True(frmTeachJA.Instance.Enabled)
        ' 時間割の状況 shows the counts of now: lesson 2 lifted and counted again
        Define.ClassSlots(2).intDnum(1) = 0 : Define.ClassSlots(2).intHnum(1) = 0
        ' The counts are rebuilt from the tables with lesson 2 lifted.
        MainAndSub.sJSSETALL(False)
        MainAndSub.sfrmPaintALL()
        ' Three pieces in all: lessons 1 and 2 and group 1. Two are placed and one is left, and
        ' the one left is the single item in the list.
        Assert.Equal("全 3 駒：配置済み 2 駒、残り 1 駒", frmAutoReport.Instance.lblKoma.Text)
        Assert.Single(frmAutoReport.Instance.lstNokori.Items)
    End Sub

    <Fact>
    Public Sub FindingTheProposalWindow()
        MakeTimetable()
        ' a and b differ in intSJ; b also carries day 4, period 5.
        Dim a = New TENAOSI.TenaTBL With {.Teian = New TENAOSI.tblTEIAN With {.intSJ = 1, .intNum = 1, .intJnum = 1, .intLEN = 1}}
        Dim b = New TENAOSI.TenaTBL With {.Teian = New TENAOSI.tblTEIAN With {.intSJ = 2, .intNum = 1, .intJnum = 1, .intLEN = 1, .intSDD = 4, .intSHH = 5}}
        ' The window holds the two entries in the reverse of the order passed below.
        frmTenav3.Instance.Tenav3tblVI = {b, a}
        frmTenav3.Instance.IndexOfShitei = 2
        Open(frmTenav3.Instance)
        ' Against the window's index 2 and its two entries, index 3, the list {a} and Nothing each
        ' give 0.
        Assert.Equal(1, MainAndSub.Find_frmTenav3(2, {a, b}))
        Assert.Equal(0, MainAndSub.Find_frmTenav3(3, {a, b}))
        Assert.Equal(0, MainAndSub.Find_frmTenav3(2, {a}))
        Assert.Equal(0, MainAndSub.Find_frmTenav3(2, Nothing))
        frmTenav3.Instance.IndexOfShitei = 0
        ' With the window's index at 0, asking with 0 and both entries gives 2.
        Assert.Equal(2, MainAndSub.Find_frmTenav3(0, {a, b}))
        ' Repainted through FrmTHREAD: lessons first, the group with its day and period.
        MainAndSub.sfrmPaintALL()
        Dim g = frmTenav3.Instance.grd
        ' A lesson row reads class, subject and teacher separated by spaces.
        Assert.Equal("1A 国語 佐藤", g.Rows(0).Cells(1).Value)
        Assert.Equal("選択A", g.Rows(1).Cells(1).Value)
        ' b's intSDD 4 and intSHH 5 show as the fourth day name and period 5.
        Assert.Equal("木5", g.Rows(1).Cells(4).Value)
    End Sub

    <Fact>
    Public Sub MenusByMode()
        Dim m = MainForm.Instance
        ' gintUsers is shared with other tests, so it is set here and reset at the end.
        MainAndSub.gintUsers = 1
        ' Mode 0: only opening a file is offered.
        MainAndSub.gintModeFLG = 0 : MainAndSub.subMenuSET()
        Assert.True(m.menuOpen.Enabled) : Assert.False(m.menuSave.Enabled) : Assert.False(m.window.Enabled) : Assert.False(m.menuMake.Enabled)
        MainAndSub.gintModeFLG = 1 : MainAndSub.subMenuSET()
        ' Mode 1: the File and settings menus are off, and the window menu is on.
        Assert.False(m.menuFile.Enabled) : Assert.True(m.window.Enabled) : Assert.False(m.menuSettei.Enabled)
        ' Mode 2 with fewer than 5 users leaves the automatic-setting lists as they were.
        ItteModosi.gintItteFLG = 2 : ItteModosi.ItteCount = 1 : ItteModosi.gintItteView = 2
        MainAndSub.gintModeFLG = 2 : MainAndSub.subMenuSET()
        Assert.True(m.menuFile.Enabled) : Assert.True(m.menuSave.Enabled) : Assert.True(m.menuMake.Enabled)
        Assert.True(m.menuItteLittle.Checked) : Assert.False(m.menuItteNot.Checked) : Assert.True(m.menuItteModosi.Enabled)
        Assert.True(m.menuItteViewAll.Checked) : Assert.False(m.menuItteView.Checked)
        Assert.False(m.menuShiteiNo1.Enabled)
        ' With 5 users menuShiteiNo1 turns on. gintItteFLG 0 checks menuItteNot and turns
        ' menuItteModosi off.
        MainAndSub.gintUsers = 5 : ItteModosi.gintItteFLG = 0
        MainAndSub.subMenuSET()
        Assert.True(m.menuShiteiNo1.Enabled) : Assert.True(m.menuItteNot.Checked) : Assert.False(m.menuItteModosi.Enabled)
        ' Mode 3: the File menu and window menu are off, and Save is on.
        MainAndSub.gintModeFLG = 3 : MainAndSub.subMenuSET()
        Assert.False(m.menuFile.Enabled) : Assert.True(m.menuSave.Enabled) : Assert.False(m.menuShiteiNo1.Enabled) : Assert.False(m.window.Enabled)
        MainAndSub.gintUsers = 0
    End Sub

    <Fact>
    Public Sub AskingForAFileName()
        ' Not in text-file mode: a scratch file, kept while it exists.
        MainAndSub.GBolTextFile = False
        ' With GBolTextFile False, kind 0 creates a scratch file and returns its path.
        Dim n As String = "x.ide"
        Dim p1 As String = MainAndSub.fstrGetPathName(0, n)
        Assert.True(IO.File.Exists(p1))
        ' While the file exists, the same path comes back.
        Assert.Equal(p1, MainAndSub.fstrGetPathName(0, n))
        IO.File.Delete(p1)
        ' Once the file is deleted, a new path is given.
        Assert.NotEqual(p1, MainAndSub.fstrGetPathName(0, n))
        ' The open dialog, cancelled: nothing chosen, the preset name split into folder and file.
        MainAndSub.GBolTextFile = True
        n = "/tmp/dir/t.idex"
        ' The handler cancels and closes the dialog, and OnModal returns the list of modal windows
        ' seen.
        Dim seen = OnModal(1, Sub(f)
                                  f.DialogResult = DialogResult.Cancel
                                  f.Close()
                              End Sub)
        ' Cancelling gives "", yet the preset path is still split into gstrGetPath and
        ' gstrGetFile.
        Assert.Equal("", MainAndSub.fstrGetPathName(0, n))
        Assert.Single(seen)
        Assert.Equal("/tmp/dir/", MainAndSub.gstrGetPath)
        Assert.Equal("t.idex", MainAndSub.gstrGetFile)
        ' The join (13), link (14) and split-output (-12) dialogs, cancelled, give nothing too.
        AnswerModal(DialogResult.Cancel, 3)
        Assert.Equal({"", "", ""}, {MainAndSub.fstrGetPathName(13, n), MainAndSub.fstrGetPathName(14, n), MainAndSub.fstrGetPathName(-12, n)})
        Dim p As String = "", f2 As String = ""
        MainAndSub.SeparatePathAndFile("C:\a\b.txt", p, f2)
        ' The folder keeps its trailing backslash.
        Assert.Equal({"C:\a\", "b.txt"}, {p, f2})
        MainAndSub.SeparatePathAndFile("b.txt", p, f2)
        ' A bare name gets the current directory plus a backslash.
        Assert.Equal({CurDir() & "\", "b.txt"}, {p, f2})
        MainAndSub.GBolTextFile = False
    End Sub

    <Fact>
    Public Sub GuideMessagesInTurn()
        MainAndSub.gstrGuideMES(1) = "一つ目" : MainAndSub.gstrGuideMES(2) = "二つ目" : MainAndSub.gstrGuideMES(3) = ""
        ' Flag 2 with number 0 shows messages 1 and 2 in one call.
        MainAndSub.gintGuideFLG = 2 : MainAndSub.gintGuideNum = 0
        Dim seen = OnModal(2)
        MainAndSub.subGuideMES()
        Assert.Equal(2, seen.Count)
        ' Each seen entry is a title, "|", then the text. The first title carries (続きあり) because
        ' another message follows.
        Assert.StartsWith("ガイドメッセージ(続きあり)|一つ目", seen(0))
        Assert.StartsWith("ガイドメッセージ|二つ目", seen(1))
        ' After the last message the flag drops to 0.
        Assert.Equal(0, MainAndSub.gintGuideFLG)
        ' An empty message gives the general notice and keeps the series going.
        MainAndSub.gintGuideFLG = 3 : MainAndSub.gintGuideNum = 2
        seen = OnModal(1)
        MainAndSub.subGuideMES()
        Assert.Equal({"ガイドメッセージ|情報表示を確認して下さい"}, seen)
        ' The flag stays 3, so the series continues.
        Assert.Equal(3, MainAndSub.gintGuideFLG)
        MainAndSub.gintGuideFLG = 0
    End Sub

    <Fact>
    Public Sub OpeningTheGuide()
        ' A new empty folder serves as the application path, so no guide file is there.
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "guide" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(dir)
        MainAndSub.GstrAplPath = dir
        MainAndSub.GstrNameOfHelpP = ""
        ' Cleared so the check below shows whether the call set it.
        MainAndSub.PINFHelp = Nothing
        Dim seen = OnModal(1)
        MainAndSub.subHELPOpen("")
        Assert.Equal({"|ヘルプ用のファイルが見つかりません。再インストールにより復旧してください。"}, seen)
        ' With nothing to open, no start info is kept.
        Assert.Null(MainAndSub.PINFHelp)
        ' The guide placed: it is handed to the shell; without a viewer the failure is reported.
        Dim guide As String = dir & "\詳細ガイド.pdf"
        ' A minimal PDF header is enough, since only the hand-over is checked.
        IO.File.WriteAllText(guide, "%PDF-1.4")
        seen = OnModal(1)
        MainAndSub.subHELPOpen("")
        Assert.Equal(guide, MainAndSub.PINFHelp.FileName)
        ' PRCHelp is Nothing when no process started. In that case the error notice is the only
        ' message; otherwise no message appears.
        If MainAndSub.PRCHelp Is Nothing Then
            Assert.Equal({"|ヘルプを開けませんでした。実行中にエラーが発生しました。"}, seen)
        Else
            Assert.Empty(seen)
        End If
        IO.File.Delete(guide)
    End Sub

    <Fact>
    Public Sub LearningDialogAndProgressWindow()
        ' Cancel with no time left: MenuLearnClick ends at once, nothing changed.
        Define.GintOptLearns = 3 : Define.GintOptLearnType = 1 : AIgogo.gintSEIGEN = 300 : AIgogo.gintLIMIT = 0
        ' The count is changed to 9 before Cancel, so a cancel that kept the change would show.
        OnModal(1, Sub(f)
                       Dim g As frmLearnGo = f
                       g.numLearns.Value = 9
                       g.cmdCancel.PerformClick()
                   End Sub)
        TENAOSINEXT.MenuLearnClick()
        Assert.Equal({3, 1, 300}, {Define.GintOptLearns, Define.GintOptLearnType, AIgogo.gintSEIGEN})
        ' The progress window is not opened.
        Assert.False(frmMsg.Instance.Visible)
        ' OK takes the passes, the kind and the time limit.
        Dim seen = OnModal(1, Sub(f)
                                  Dim g As frmLearnGo = f
                                  Assert.Equal(3D, g.numLearns.Value)
                                  ' optType(2) selects kind 2.
                                  g.numLearns.Value = 7 : g.optType(2).Checked = True : g.numSeigen.Value = 45
                                  g.cmdOK.PerformClick()
                              End Sub)
        ' ShowDialog is called directly here, and the handler presses OK.
        Assert.Equal(DialogResult.OK, frmLearnGo.Instance.ShowDialog(MainForm.Instance))
        Assert.Equal({7, 2, 45}, {Define.GintOptLearns, Define.GintOptLearnType, AIgogo.gintSEIGEN})
        ' The progress window: Timer2 counts the limit down and stops at 0, Timer1 shows the remaining lessons.
        Dim m = frmMsg.Instance
        Open(m)
        AIgogo.gintLIMIT = 3 : Define.gintNOKORI = 4
        ' 50 ms intervals keep the wait short.
        m.Timer2.Interval = 50 : m.Timer1.Interval = 50
        m.Timer2.Enabled = True : m.Timer1.Enabled = True
        Dim until = Now.AddSeconds(5)
        ' Waits up to 5 seconds for Timer2 to switch itself off; DoEvents lets the ticks run.
        Do While m.Timer2.Enabled AndAlso Now < until
            Application.DoEvents() : Threading.Thread.Sleep(10)
        Loop
        ' Timer1 is stopped by hand before the checks.
        m.Timer1.Enabled = False
        Assert.False(m.Timer2.Enabled)
        Assert.Equal(0, AIgogo.gintLIMIT)
        ' The remaining count, 4, shows in the message.
        Assert.Contains("4", m.lblMessage.Text)
        ' Interrupt.
        AIgogo.gintLIMIT = 10 : Define.gintCHUDAN = 0
        m.comCHUDAN.PerformClick()
        ' Interrupting sets gintCHUDAN to 1 and clears the limit.
        Assert.Equal({1, 0}, {Define.gintCHUDAN, AIgogo.gintLIMIT})
        Define.gintCHUDAN = 0
    End Sub
End Class
