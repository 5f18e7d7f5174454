Option Strict Off

''' <summary>
''' The placement grids on a small timetable: 5 days × 6 periods, classes 1-1/1-2, rooms, subjects
''' 国語/数学/ＬＨＲ, teachers 1/2; lesson 1 a two-period run at (1,1)-(1,2), lesson 2 an
''' unplaced ＬＨＲ of class 1, lesson 3 fixed at (2,3) in class 2; group 1 (class 1 with
''' teacher 2 in both periods, class 2 with teacher 1 in the first) placed at (3,1), second
''' period unplaced.
''' </summary>
Public Class GridTests
    Inherits TestBase

    ''' <summary>
    ''' Builds a one-based lookup table. The upper bound is names.Length + 1, so index 0 and one
    ''' slot past the last name stay as Define.InitTbClass leaves them. Names fill 1..n, with intNum
    ''' equal to the index; Tbl("1-1", "1-2") gives four slots with names at 1 and 2.
    ''' </summary>
    Private Shared Function Tbl(ParamArray names() As String) As tblClass()
        Dim t(names.Length + 1) As tblClass
        Define.InitTbClass(t)
        For i As Integer = 1 To names.Length
            t(i).intNum = i : t(i).strName = names(i - 1)
        Next
        Return t
    End Function

    ''' <summary>
    ''' Writes entry e of a lesson or group and raises numMAX to at least e, so entries may be
    ''' written in any order without lowering the count. intKnum is always e. Day 0 and hour 0, as
    ''' passed for lesson 2 and the group's second period, leave the entry where the assertions
    ''' later expect it among the unplaced.
    ''' </summary>
    Private Shared Sub Entry(ByRef j As Define2.TblAllJYUGYO, ByVal e As Integer, ByVal jnum As Integer, ByVal hopt As Integer, ByVal d As Integer, ByVal h As Integer)
        j.numMAX = Math.Max(j.numMAX, e)
        j.intNKJH(e).intJnum = jnum : j.intNKJH(e).intKnum = e : j.intNKJH(e).intHOPT = hopt
        j.intDnum(e) = d : j.intHnum(e) = h
    End Sub

    ''' <summary>
    ''' Fills CRLT slot n: slot 0 for an ordinary lesson, 1..intCRLTMAX for a group's entries. The
    ''' flag string becomes one character per period of the group, so "○○" puts the entry in both
    ''' periods and "○" only in the first. That is why the group's second period later shows class 1
    ''' alone.
    ''' </summary>
    Private Shared Sub Crlt(ByRef j As Define2.TblAllJYUGYO, ByVal n As Integer, c As Integer, r As Integer, l As Integer, t As Integer, Optional flg As String = "")
        j.CRLT(n).intC = c : j.CRLT(n).intR = r : j.CRLT(n).intL = l : j.CRLT(n).intT = t : j.CRLT(n).jFlg = flg.ToCharArray
    End Sub

    ''' <summary>
    ''' Rebuilds every shared table from scratch. Each test calls it first because the grids,
    ''' counters and NOKORI list live in shared modules and would otherwise carry over from the
    ''' previous test.
    ''' </summary>
    Private Shared Sub MakeTimetable()
        TT.OpenWeek(5, 6)
        ' Zeroes the switches the placement code reads, so the NOKORI order starts from type 0;
        ' NokoriOrderAndPeriodCounts sets type 3 itself afterwards.
        MainAndSub.gSPFlg = 0 : MainAndSub.gSPFlg2 = 0 : MainAndSub.GIntSortTypeOfNokori = 0
        Define.Class_Renamed = Tbl("1-1", "1-2") : Define.gintClass = 2
        Define.Room = Tbl("R1", "R2") : Define.gintRoom = 2
        Define.Lesson = Tbl("国語", "数学", "ＬＨＲ") : Define.gintLesson = 3
        Define.Teach = Tbl("T1", "T2") : Define.gintTeach = 2
        ' Upper bound 4 keeps one slot past the three lessons;
        ' HomeroomTeacherChangeMovesHomeroomLessonsAndTheirGrids writes a fourth lesson into it
        ' after a ReDim Preserve.
        ReDim Define.ClassSlots(4) : Define.InitTbJYUGYO(Define.ClassSlots) : Define.gintJyugyo = 3
        For i As Integer = 1 To 3
            Define.ClassSlots(i).intNum = i
        Next
        ' Lesson 1 uses class, room, subject and teacher 1, with entries 1 and 2 sharing run
        ' number 1 at (1,1) and (1,2). Lesson 2 is class 1, subject 3 (ＬＨＲ), unplaced. Lesson 3
        ' uses class, room, subject and teacher 2 at (2,3).
        Crlt(Define.ClassSlots(1), 0, 1, 1, 1, 1) : Entry(Define.ClassSlots(1), 1, 1, 11, 1, 1) : Entry(Define.ClassSlots(1), 2, 1, 13, 1, 2)
        Crlt(Define.ClassSlots(2), 0, 1, 1, 3, 1) : Entry(Define.ClassSlots(2), 1, 1, 10, 0, 0)
        Crlt(Define.ClassSlots(3), 0, 2, 2, 2, 2) : Entry(Define.ClassSlots(3), 1, 1, 20, 2, 3)
        ' Upper bound 2 gives group 1 and one spare slot; gintSJyugyo counts only group 1.
        ReDim Define.Sentaku(2) : Define.InitTbGOUDO(Define.Sentaku) : Define.gintSJyugyo = 1
        Define.Sentaku(1).intNum = 1 : Define.Sentaku(1).intCRLTMAX = 2 : Define.Sentaku(1).strName = "選択A"
        ' Entry 1 is class 1, room 2, subject 2, teacher 2 in both periods; entry 2 is class 2,
        ' room 1, subject 1, teacher 1 in the first only.
        Crlt(Define.Sentaku(1), 1, 1, 2, 2, 2, "○○") : Crlt(Define.Sentaku(1), 2, 2, 1, 1, 1, "○")
        ' Run numbers 1 and 2 make the two periods separate single runs: the first at (3,1), the
        ' second unplaced.
        Entry(Define.Sentaku(1), 1, 1, 30, 3, 1) : Entry(Define.Sentaku(1), 2, 2, 30, 0, 0)
    End Sub

    ''' <summary>Cell (d, h) of a grid as "num:knum:hopt" items.</summary>
    Private Shared Function Cell(ByVal g() As InputRecord, ByVal n As Integer, ByVal d As Integer, ByVal h As Integer) As String
        ' Reads cell (d, h) of row n and joins its first IntNumZero items. An empty cell gives "",
        ' and a cell holding lesson 1's first entry gives "1:1:11". Items past IntNumZero are not
        ' read.
        Dim c = g(n).DDHH(d, h)
        Return String.Join(",", Enumerable.Range(1, c.IntNumZero).Select(Function(i) c.IntNKJH_AR(i).intNum & ":" & c.IntNKJH_AR(i).intKnum & ":" & c.IntNKJH_AR(i).intHOPT))
    End Function

    ''' <summary>
    ''' Takes a text snapshot of all four grids, one line per grid, with every cell of every row
    ''' followed by "|". Comparing two snapshots checks that a sequence of edits leaves exactly the
    ''' grids a full rebuild gives.
    ''' </summary>
    Private Shared Function AllGrids() As String
        Dim s As New System.Text.StringBuilder
        For Each g In {MainAndSub.InClass2020, MainAndSub.InRoom2020, MainAndSub.InLesson2020, MainAndSub.InTeach2020}
            ' Row 0 is skipped, and days 1..5 by periods 1..6 match the week TT.OpenWeek(5, 6)
            ' opens.
            For n As Integer = 1 To g.Length - 1
                For d As Integer = 1 To 5
                    For h As Integer = 1 To 6
                        s.Append(Cell(g, n, d, h)).Append("|")
                    Next
                Next
            Next
            s.AppendLine()
        Next
        Return s.ToString
    End Function

    <Fact>
    Public Sub SetAllPlacesLessonsInAllFourGridsAndListsTheUnplaced()
        MakeTimetable()
        ' With False the NOKORI list stays in the order built; NokoriOrderAndPeriodCounts shows
        ' that True applies the sort type.
        MainAndSub.sJSSETALL(False)
        ' lesson 1's run in class 1, room 1, 国語 and teacher 1; the fixed lesson 3 in class 2
        For Each g In {MainAndSub.InClass2020, MainAndSub.InRoom2020, MainAndSub.InLesson2020, MainAndSub.InTeach2020}
            ' The same cell is read in all four grids because lesson 1 uses number 1 for class,
            ' room, subject and teacher alike.
            Assert.Equal("1:1:11", Cell(g, 1, 1, 1))
            Assert.Equal("1:2:13", Cell(g, 1, 1, 2))
        Next
        Assert.Equal("3:1:20", Cell(MainAndSub.InClass2020, 2, 2, 3))
        Assert.Equal("3:1:20", Cell(MainAndSub.InTeach2020, 2, 2, 3))
        ' the group's first period: class 1 with teacher 2 and class 2 with teacher 1
        Assert.Equal("1:1:30", Cell(MainAndSub.InClass2020, 1, 3, 1))
        ' Both entries take the first period, so classes 1 and 2 each hold group 1. The item reads
        ' 1:1:30 because the grid stores the group number and period, not which entry put it
        ' there.
        Assert.Equal("1:1:30", Cell(MainAndSub.InClass2020, 2, 3, 1))
        Assert.Equal("1:1:30", Cell(MainAndSub.InTeach2020, 1, 3, 1))
        ' Room row 2 comes from entry 1 (class 1, room 2); teacher row 1 from entry 2.
        Assert.Equal("1:1:30", Cell(MainAndSub.InRoom2020, 2, 3, 1))
        ' Lesson 3 is in class 2 only, so class 1's (2,3) stays empty.
        Assert.Equal("", Cell(MainAndSub.InClass2020, 1, 2, 3))
        ' counts and the unplaced runs: lesson 2, then the group's second period (class 1 only)
        Assert.Equal(5, MainAndSub.gintKOMA)
        Assert.Equal(2, Define.gintNOKORI)
        ' NOKORI(0).intNum carries the number of listed items, matching gintNOKORI.
        Assert.Equal(2, AIgogo.NOKORI(0).intNum)
        Assert.Equal(1, Define.gintNOKORIJugyo) : Assert.Equal(1, Define.gintNOKORISentaku)
        ' Item 1 is lesson 2 (intSJ 1): class 1, subject 3, teacher 1, length 1.
        Assert.Equal({1, 2, 1, 3, 1, 1}, {AIgogo.NOKORI(1).intSJ, AIgogo.NOKORI(1).intNum, AIgogo.NOKORI(1).intC, AIgogo.NOKORI(1).intL, AIgogo.NOKORI(1).intT, AIgogo.NOKORI(1).intLEN})
        ' Item 2 is group 1 (intSJ 2) run 2, with class 1 and teacher 2 taken from the only entry
        ' flagged for that period.
        Assert.Equal({2, 1, 2, 1, 2}, {AIgogo.NOKORI(2).intSJ, AIgogo.NOKORI(2).intNum, AIgogo.NOKORI(2).intJnum, AIgogo.NOKORI(2).intC, AIgogo.NOKORI(2).intT})
    End Sub

    <Fact>
    Public Sub NokoriOrderAndPeriodCounts()
        MakeTimetable()
        MainAndSub.GIntSortTypeOfNokori = 3
        MainAndSub.sJSSETALL(False)
        ' With False the type-3 setting has no effect, so lesson 2 still comes before the group.
        Assert.Equal({1, 2}, {AIgogo.NOKORI(1).intSJ, AIgogo.NOKORI(2).intSJ})
        ' flag True: ordered as NOKORITYPE asks (3 = by subject): the group (数学) before ＬＨＲ
        Dim before = AllGrids()
        MainAndSub.sJSSETALL(True)
        Assert.Equal({2, 1}, {AIgogo.NOKORI(1).intSJ, AIgogo.NOKORI(2).intSJ})
        Assert.Equal(2, AIgogo.NOKORI(0).intNum)
        ' Sorting with True changes only the list; the grids match the snapshot taken before.
        Assert.Equal(before, AllGrids())
        ' sCountKOMA counts the same from the lessons alone
        MainAndSub.gintKOMA = 0 : Define.gintNOKORI = 0
        MainAndSub.sCountKOMA()
        Assert.Equal(5, MainAndSub.gintKOMA) : Assert.Equal(2, Define.gintNOKORI)
        ' SsortNokori by teacher (4), then by class (1)
        MainAndSub.SsortNokori(4)
        ' In teacher order, lesson 2 (teacher 1) comes before the group's second period (teacher
        ' 2).
        Assert.Equal({1, 2}, {AIgogo.NOKORI(1).intT, AIgogo.NOKORI(2).intT})
        MainAndSub.SsortNokori(1)
        ' Both items are in class 1; after this call the group stands first and the count in
        ' NOKORI(0) is unchanged.
        Assert.Equal({2, 2, 1}, {AIgogo.NOKORI(0).intNum, AIgogo.NOKORI(1).intSJ, AIgogo.NOKORI(2).intSJ})
    End Sub

    <Fact>
    Public Sub LiftingAndPlacingRunsKeepsEntriesAndGridsTogether()
        MakeTimetable()
        MainAndSub.sJSSETALL(False)
        ' Snapshot of the grids as built, compared after lesson 1 is lifted and placed again.
        Dim start = AllGrids()
        ' lift lesson 1's run: entries back to 0, gone from every grid; placing it again restores all
        AIgogo.sJOutTujyo(1, 1, 2, 1, 1)
        ' Lifting zeroes the day and hour of both entries of the run, which is what marks them
        ' unplaced for the next rebuild.
        Assert.Equal({0, 0, 0, 0}, {Define.ClassSlots(1).intDnum(1), Define.ClassSlots(1).intHnum(1), Define.ClassSlots(1).intDnum(2), Define.ClassSlots(1).intHnum(2)})
        Assert.Equal("", Cell(MainAndSub.InTeach2020, 1, 1, 1))
        Assert.Equal("", Cell(MainAndSub.InLesson2020, 1, 1, 2))
        AIgogo.sJSetTujyo(1, 1, 2, 1, 1, 1)
        ' Placing rewrites every grid item in the same order, so the full snapshot matches, not
        ' just the cells checked.
        Assert.Equal(start, AllGrids())
        ' lift the group's first period, place it (and the unplaced second) elsewhere: as a rebuild gives
        SchedulerCore2024.sJOutTujyo2024(1, 1, 1, 3, 1)
        ' The lifted period disappears from class 2's row too, since entry 2 held only that
        ' period.
        Assert.Equal("", Cell(MainAndSub.InClass2020, 2, 3, 1))
        SchedulerCore2024.sJSetTujyo2024(1, 1, 1, 5, 6)
        AIgogo.sJSetTujyo2(1, 2, 1, 1, 1)
        SchedulerCore2024.sJSetTujyo0000(2, 1, 1, 4, 2, 1)
        ' The group's first period is now at (5,6) and its second at (1,1).
        Assert.Equal({5, 6, 1, 1}, {Define.Sentaku(1).intDnum(1), Define.Sentaku(1).intHnum(1), Define.Sentaku(1).intDnum(2), Define.Sentaku(1).intHnum(2)})
        ' Class 1's (1,1) lists lesson 1's entry first and the group's second period after it, in
        ' the order placed; a cell can hold more than one item.
        Assert.Equal("1:1:11,1:2:30", Cell(MainAndSub.InClass2020, 1, 1, 1))
        ' Entry 2 is flagged for the first period only, so class 2 gets nothing at (1,1).
        Assert.Equal("", Cell(MainAndSub.InClass2020, 2, 1, 1))
        Dim moved = AllGrids()
        MainAndSub.sJSSETALL(False)
        ' A full rebuild from the entries gives the same text as the step-by-step edits, so the
        ' set and lift calls keep grids and entries in step.
        Assert.Equal(moved, AllGrids())
        ' Every run now has a day and hour, so nothing is left.
        Assert.Equal(0, Define.gintNOKORI)
        ' placing over a still-placed run moves it rather than leaving it twice
        AIgogo.sJSetTujyo(1, 1, 2, 2, 5, 1)
        Assert.Equal("", Cell(MainAndSub.InClass2020, 1, 1, 2))
        ' The run's second entry follows at (2,6), one period after the start.
        Assert.Equal("1:2:13", Cell(MainAndSub.InClass2020, 1, 2, 6))
    End Sub

    <Fact>
    Public Sub TeacherHoursByCategoryFollowTheSwitches()
        MakeTimetable()
        ' Writes lesson 2's placement straight into the entry; the rebuild that follows puts it
        ' into the grids.
        Define.ClassSlots(2).intDnum(1) = 4 : Define.ClassSlots(2).intHnum(1) = 1   ' ＬＨＲ at (4,1)
        Define.Class_Renamed(2).intSpecialP = 1                                          ' 1-2 a 休暇設定用クラス
        MainAndSub.sJSSETALL(False)
        ' fintLjikanT reads one teacher cell: teacher 2's (2,3) holds lesson 3, while its empty
        ' (1,1) gives 0.
        Assert.Equal(3, MainAndSub.fintLjikanT(MainAndSub.InTeach2020(2).DDHH(2, 3), 2))
        Assert.Equal(0, MainAndSub.fintLjikanT(MainAndSub.InTeach2020(2).DDHH(1, 1), 2))
        ' Both switches are off for the first count. The second count turns them on, and the
        ' totals drop: teacher 1's from 4 to 2 and teacher 2's from 2 to 1.
        MainAndSub.gintLCNT = 0 : MainAndSub.gintLSPCNT = 0
        MainAndSub.CountTjikan()
        ' teacher 1: 国語 ×2 and the group in 1-2 (3 in all, 1 of them special), ＬＨＲ ×1
        Assert.Equal({4, 3, 1}, {MainAndSub.Tjikan(1, 0), MainAndSub.Tjikan(1, 1), MainAndSub.Tjikan(1, 2)})
        Assert.Equal({2, 2, 0}, {MainAndSub.Tjikan(2, 0), MainAndSub.Tjikan(2, 1), MainAndSub.Tjikan(2, 2)})
        ' Marking class 1 as well changes what teacher 1's (4,1) cell counts as. The flag is reset
        ' at once so the next CountTjikan sees class 1 as before.
        Define.Class_Renamed(1).intSpecialP = 1
        Assert.Equal(4, MainAndSub.fintLjikanT(MainAndSub.InTeach2020(1).DDHH(4, 1), 1))
        Define.Class_Renamed(1).intSpecialP = 0
        MainAndSub.gintLCNT = 1 : MainAndSub.gintLSPCNT = 1
        MainAndSub.CountTjikan()
        Assert.Equal({2, 2, 0}, {MainAndSub.Tjikan(1, 0), MainAndSub.Tjikan(1, 1), MainAndSub.Tjikan(1, 2)})
        Assert.Equal(1, MainAndSub.Tjikan(2, 0))
    End Sub

    <Fact>
    Public Sub OutAllLogsABlankTeacherAndClearsItsPlacement()
        MakeTimetable()
        ' Lesson 2 gets no teacher and a placement at (4,1), so sJSoutALL has both a blank teacher
        ' to log and a placement to clear.
        Define.ClassSlots(2).CRLT(0).intT = 0 : Define.ClassSlots(2).intDnum(1) = 4 : Define.ClassSlots(2).intHnum(1) = 1
        ' The log box is cleared so the Contains check sees only this run's messages.
        fmLOG.Instance.Text1.Text = ""
        MainAndSub.sJSoutALL()
        Assert.Contains("先生が未設定(空白)の授業があります（2行目： クラス=1-1：教室=R1：科目=ＬＨＲ）", fmLOG.Instance.Text1.Text)
        ' The blank-teacher lesson loses its day and hour, but its entry and HOPT of 10 remain.
        Assert.Equal({0, 0, 10}, {Define.ClassSlots(2).intDnum(1), Define.ClassSlots(2).intHnum(1), Define.ClassSlots(2).intNKJH(1).intHOPT})
        ' ordinary placements are cleared, the fixed lesson 3 stays (and is written by sJSetKakutei)
        Assert.Equal({0, 2, 3}, {Define.ClassSlots(1).intDnum(1), Define.ClassSlots(3).intDnum(1), Define.ClassSlots(3).intHnum(1)})
        Assert.Equal(0, Define.Sentaku(1).intDnum(1))
        ' sJSoutALL sets gintKOMA and gintNOKORI itself, with no sJSSETALL call in between.
        Assert.Equal({4, 3}, {MainAndSub.gintKOMA, Define.gintNOKORI})
        MainAndSub.sJSSETALL(False)
        Assert.Equal("3:1:20", Cell(MainAndSub.InLesson2020, 2, 2, 3))
        ' After the rebuild, lesson 1 is no longer in class 1's (1,1).
        Assert.Equal("", Cell(MainAndSub.InClass2020, 1, 1, 1))
        MainAndSub.sJSoutAllZ()
        ' sJSoutAllZ goes further than sJSoutALL: the fixed lesson's entries and the group's are
        ' removed too (numMAX 0).
        Assert.Equal({0, 0, 0, 0}, {Define.ClassSlots(3).numMAX, Define.ClassSlots(3).intDnum(1), Define.ClassSlots(3).intNKJH(1).intHOPT, Define.Sentaku(1).numMAX})
        MainAndSub.sJSSETALL(False)
        ' With no entries left, the rebuild counts nothing to place and lists nothing.
        Assert.Equal({0, 0}, {MainAndSub.gintKOMA, AIgogo.NOKORI(0).intNum})
    End Sub

    <Fact>
    Public Sub RenumberingAfterDeletesRewritesReferencesAndGrids()
        MakeTimetable()
        ' class 1, room 1, teacher 1 and 国語 deleted: the second of each moves up
        Define.Class_Renamed(1) = Define.Class_Renamed(2) : Define.gintClass = 1
        Define.Room(1) = Define.Room(2) : Define.gintRoom = 1
        Define.Teach(1) = Define.Teach(2) : Define.gintTeach = 1
        Define.Lesson(1) = Define.Lesson(2) : Define.Lesson(2) = Define.Lesson(3) : Define.gintLesson = 2
        ' Both still name the old room 2, which ReNumRoom has to turn into 1.
        Define.Class_Renamed(1).intRoom = 2 : Define.Lesson(1).intRoom = 2
        ' Column 1 of gintOPTKam holds three subject references: -3, 1 and 9.
        MainAndSub.gintOPTKamMAX = 1 : MainAndSub.gintOPTKam(1, 1) = -3 : MainAndSub.gintOPTKam(2, 1) = 1 : MainAndSub.gintOPTKam(3, 1) = 9
        MainAndSub.ReNumClass() : MainAndSub.ReNumRoom() : MainAndSub.ReNumTeach()
        MainAndSub.VerifyOPTs_Lessons()
        ' VerifyOPTs_Lessons zeroes 9, which lies past gintLesson (2), and leaves -3 and 1 for
        ' ReNumLesson.
        Assert.Equal({-3, 1, 0}, {MainAndSub.gintOPTKam(1, 1), MainAndSub.gintOPTKam(2, 1), MainAndSub.gintOPTKam(3, 1)})
        MainAndSub.ReNumLesson()
        ' Lesson 3 was 2,2,2,2, and every number 2 becomes 1 after the deletes.
        Assert.Equal({1, 1, 1, 1}, {Define.ClassSlots(3).CRLT(0).intC, Define.ClassSlots(3).CRLT(0).intR, Define.ClassSlots(3).CRLT(0).intL, Define.ClassSlots(3).CRLT(0).intT})
        ' Lesson 2 named class, room and teacher 1, all deleted, so they become 0; its subject 3
        ' becomes 2.
        Assert.Equal({0, 0, 2, 0}, {Define.ClassSlots(2).CRLT(0).intC, Define.ClassSlots(2).CRLT(0).intR, Define.ClassSlots(2).CRLT(0).intL, Define.ClassSlots(2).CRLT(0).intT})
        ' Group entry 1 (class 1) loses its class, and entry 2's class 2 becomes 1. Entry 1's
        ' subject 2 and teacher 2 become 1.
        Assert.Equal({0, 1, 1, 1}, {Define.Sentaku(1).CRLT(1).intC, Define.Sentaku(1).CRLT(2).intC, Define.Sentaku(1).CRLT(1).intL, Define.Sentaku(1).CRLT(1).intT})
        ' Worked through: -3 names subject 3, which becomes 2 and keeps its sign, giving -2. The
        ' value 1 named the deleted subject and becomes 0.
        Assert.Equal({-2, 0, 0}, {MainAndSub.gintOPTKam(1, 1), MainAndSub.gintOPTKam(2, 1), MainAndSub.gintOPTKam(3, 1)})
        ' The copied class still carried intNum 2; renumbering sets it to its new index.
        Assert.Equal(1, Define.Class_Renamed(1).intNum)
        ' The homeroom and the subject's room follow room 2 to 1.
        Assert.Equal({1, 1}, {Define.Class_Renamed(1).intRoom, Define.Lesson(1).intRoom})
        ' The grids are rebuilt under the new numbers, so lesson 3 now sits in class row 1.
        Assert.Equal("3:1:20", Cell(MainAndSub.InClass2020, 1, 2, 3))
        Assert.Equal("3:1:20", Cell(MainAndSub.InTeach2020, 1, 2, 3))
        Assert.Equal("", Cell(MainAndSub.InClass2020, 1, 1, 1))
        Assert.Equal(3, MainAndSub.InClass2020.Length)

        ' lesson 2 and the group numbered 5 before: lessons 1, 3 and group 5 become 1, 2 and 1
        MakeTimetable()
        MainAndSub.sJSSETALL(False)
        ' Lesson 3 is copied over lesson 2, deleting it. Group 1 is given number 5 so both
        ' renumber calls have work.
        Define.ClassSlots(2) = Define.ClassSlots(3) : Define.gintJyugyo = 2
        Define.Sentaku(1).intNum = 5
        MainAndSub.ReNumJyugyo()
        ' ReNumSJyugyo takes the group count; it renumbers group 5 to 1 and rewrites the grid
        ' items.
        MainAndSub.ReNumSJyugyo(Define.gintSJyugyo)
        Assert.Equal({1, 2, 1}, {Define.ClassSlots(1).intNum, Define.ClassSlots(2).intNum, Define.Sentaku(1).intNum})
        ' The grid item now names lesson 2, the new number of old lesson 3.
        Assert.Equal("2:1:20", Cell(MainAndSub.InClass2020, 2, 2, 3))
        Assert.Equal("1:1:30", Cell(MainAndSub.InClass2020, 2, 3, 1))
        ' a grid still holding group 3, deleted with group 2: the reference is dropped
        MainAndSub.InClass2020(2).DDHH(3, 1).IntNKJH_AR(1).intNum = 3
        MainAndSub.ReNumSJyugyo(Define.gintSJyugyo)
        Assert.Equal("1:1:30", Cell(MainAndSub.InClass2020, 2, 3, 1))
    End Sub

    <Fact>
    Public Sub HomeroomTeacherChangeMovesHomeroomLessonsAndTheirGrids()
        MakeTimetable()
        ' 1-2 gets an ＬＨＲ taught by teacher 2 at (5,1); in the group, 1-2's entry becomes ＬＨＲ
        Define.gintJyugyo = 4 : ReDim Preserve Define.ClassSlots(5) : Define.ClassSlots(5).Initialize()
        ' Lesson 4 is class 2, room 2, subject 3 (ＬＨＲ), teacher 2, at (5,1).
        Crlt(Define.ClassSlots(4), 0, 2, 2, 3, 2) : Entry(Define.ClassSlots(4), 1, 1, 10, 5, 1)
        Define.Sentaku(1).CRLT(2).intL = 3 : Define.Sentaku(1).CRLT(2).intT = 2
        MainAndSub.sJSSETALL(False)
        ' teacher 1 leaves 1-1 for 1-2
        MainAndSub.sSJTanninCHG(1, 1, 2)
        ' Only subject-3 entries change teacher. Lesson 2 (class 1) drops teacher 1, while lesson
        ' 4 and group entry 2 (class 2) get teacher 1. Group entry 1, subject 2, keeps teacher 2.
        Assert.Equal({0, 1, 1, 2}, {Define.ClassSlots(2).CRLT(0).intT, Define.ClassSlots(4).CRLT(0).intT, Define.Sentaku(1).CRLT(2).intT, Define.Sentaku(1).CRLT(1).intT})
        Assert.Equal("4:1:10", Cell(MainAndSub.InTeach2020, 1, 5, 1))
        ' The teacher grid follows: row 1 gains (5,1), row 2 loses it.
        Assert.Equal("", Cell(MainAndSub.InTeach2020, 2, 5, 1))
        Assert.Equal("1:1:30", Cell(MainAndSub.InTeach2020, 1, 3, 1))
        ' Group 1 stays in both teacher rows at (3,1): teacher 2 from entry 1, teacher 1 now from
        ' entry 2.
        Assert.Equal("1:1:30", Cell(MainAndSub.InTeach2020, 2, 3, 1))
        ' the same change of kind 1..3 (class, room, subject) through sJchange and sSchange
        MainAndSub.sJchange(3, 2, 2, 1)
        ' Lesson 3 moves from room row 2 to room row 1 of the room grid.
        Assert.Equal("3:1:20", Cell(MainAndSub.InRoom2020, 1, 2, 3))
        Assert.Equal("", Cell(MainAndSub.InRoom2020, 2, 2, 3))
        MainAndSub.sSchange(1, 1, 2, 1, 2)
        ' Class 2 leaves group 1's (3,1) cell in the class grid.
        Assert.Equal("", Cell(MainAndSub.InClass2020, 2, 3, 1))
        Dim moved = AllGrids()
        MainAndSub.sJSSETALL(False)
        ' A full rebuild matches the grids these changes left.
        Assert.Equal(moved, AllGrids())
    End Sub

    <Fact>
    Public Sub LearningChecksReportWhoHasMorePeriodsThanFreeCells()
        MakeTimetable()
        ' Each entry gets its own run number, so lesson 2 becomes 28 separate unplaced single
        ' periods.
        For e As Integer = 1 To 28
            Entry(Define.ClassSlots(2), e, e, 10, 0, 0)          ' 28 ＬＨＲ periods for 1-1 and teacher 1
        Next
        MainAndSub.sJSSETALL(False)
        fmLOG.Instance.Text1.Text = ""
        AnswerModal(DialogResult.OK, 2)                          ' the message of each check that finds one
        ' 1-1: 29 to place (28 + the group's second period), 30 - 3 cells free
        Assert.Equal(1, komaCHK.fiLCCheck())
        Assert.Contains("クラス「1-1」は、残り駒(29)が空き時間(27)より多いため", fmLOG.Instance.Text1.Text)
        Assert.Equal(1, komaCHK.fiLTCCheck())
        ' Teacher 1 also holds three cells: (1,1), (1,2) and the group's (3,1) through entry 2.
        ' The group's second period belongs to teacher 2, so 28 remain.
        Assert.Contains("先生「T1」は、残り駒(28)が空き時間(27)より多いため", fmLOG.Instance.Text1.Text)
        ' With numMAX 27 the teacher has 27 left against 27 free, which is not more, so the check
        ' returns 0.
        Define.ClassSlots(2).numMAX = 27
        Assert.Equal(0, komaCHK.fiLTCCheck())
    End Sub
End Class
