Option Strict Off
Option Explicit On

''' <summary>
''' The data model's own behaviour and the editing jobs that rest on it, on a small week made here:
''' 5 days × 6 periods, 3 classes, rooms, subjects and teachers, 4 lessons and 2 elective groups.
''' </summary>
Public Class ModelTests
    Inherits TestBase

    ''' <summary>
    ''' Builds a one-based table with upper bound names.Length. Index 0 stays as InitTbClass leaves
    ''' it, and names fill 1..n with intNum equal to the index.
    ''' </summary>
    Private Shared Function Tbl(ParamArray names() As String) As tblClass()
        Dim a(names.Length) As tblClass
        InitTbClass(a)
        For i As Integer = 1 To names.Length
            a(i).intNum = i : a(i).strName = names(i - 1)
        Next
        Return a
    End Function

    ''' <summary>
    ''' Builds a CRLT slot. The flag string becomes one character per group period, as in group 1
    ''' below, where "○○" marks both periods and "○" only the first.
    ''' </summary>
    Private Shared Function Slot(c As Integer, r As Integer, l As Integer, t As Integer, Optional flg As String = "") As ClassRoomSlot
        Return New ClassRoomSlot With {.intC = c, .intR = r, .intL = l, .intT = t, .jFlg = flg.ToCharArray}
    End Function

    ''' <summary>
    ''' Text form "c,r,l,t", so a whole slot can be compared in one assertion.
    ''' </summary>
    Private Shared Function CRLTOf(s As ClassRoomSlot) As String
        Return s.intC & "," & s.intR & "," & s.intL & "," & s.intT
    End Function

    ''' <summary>A lesson whose entries 1..n have the given run numbers (intJnum), all unplaced.</summary>
    Private Shared Function Lsn(s As ClassRoomSlot, ParamArray runs() As Integer) As TblAllJYUGYO
        ' numMAX is the number of runs given. Each entry e gets intKnum e and HOPT 10 but no day
        ' or hour, so it is unplaced. Entries sharing a run number form one run: Lsn(s, 1, 2, 2)
        ' is a single period followed by a two-period run.
        Dim j As New TblAllJYUGYO
        j.Initialize() : j.CRLT(0) = s : j.numMAX = runs.Length
        For e As Integer = 1 To runs.Length
            j.intNKJH(e).intJnum = runs(e - 1) : j.intNKJH(e).intKnum = e : j.intNKJH(e).intHOPT = 10
        Next
        Return j
    End Function

    ''' <summary>A group of n single periods with the given entries.</summary>
    Private Shared Function Grp(n As Integer, ParamArray s() As ClassRoomSlot) As TblAllJYUGYO
        ' Run numbers 1..n make every period its own run. CRLT(0) stays empty, the entries go to
        ' CRLT(1..), and intCRLTMAX is set to their count, so Grp(0) is a group with no entries.
        Dim j As TblAllJYUGYO = Lsn(New ClassRoomSlot, Enumerable.Range(1, n).ToArray)
        For i As Integer = 1 To s.Length
            j.CRLT(i) = s(i - 1)
        Next
        j.intCRLTMAX = s.Length
        Return j
    End Function

    ''' <summary>
    ''' Sets every cell of the 5 × 6 week to 1 in gintKihon and replaces all shared tables, so each
    ''' test that calls it starts from the same data.
    ''' </summary>
    Private Shared Sub Week()
        gintDay = 5 : gintHour = 6
        For d As Integer = 1 To 5
            For h As Integer = 1 To 6
                MainAndSub.gintKihon.iNM(d, h) = 1
            Next
        Next
        Class_Renamed = Tbl("1-1", "1-2", "2-1") : gintClass = 3
        Room = Tbl("R1", "R2", "理科室") : gintRoom = 3
        Lesson = Tbl("国語", "数学", "英語") : gintLesson = 3
        Teach = Tbl("佐藤", "鈴木", "田中") : gintTeach = 3
        ReDim MainAndSub.InClass2020(3) : InitTbINand2(MainAndSub.InClass2020)
        ' Index 0 and index 5 are fillers around lessons 1..4. Lesson 1 is class 1 with a single
        ' and a two-period run, and lesson 2 is class 2 with two singles. Lesson 3 is class 3;
        ' lesson 4 is class 1 in room 3 with subject 2 and teacher 3.
        ClassSlots = {Lsn(Slot(0, 0, 0, 0)), Lsn(Slot(1, 1, 1, 1), 1, 2, 2), Lsn(Slot(2, 2, 2, 2), 1, 2),
                      Lsn(Slot(3, 3, 3, 3), 1), Lsn(Slot(1, 3, 2, 3), 1), Lsn(Slot(0, 0, 0, 0))}
        gintJyugyo = 4
        ' Group 1: run 1 takes classes 1 and 2, run 2 only class 1.
        Sentaku = {Grp(0), Grp(2, Slot(1, 1, 3, 1, "○○"), Slot(2, 2, 3, 2, "○")), Grp(1, Slot(3, 3, 2, 3, "○")), Grp(0)}
        gintSJyugyo = 2
    End Sub

    <Fact>
    Public Sub StartTablesAndAWeekPast14DaysAnd16Periods()
        ' Before Week runs, the tables are already sized: 32 entries per lesson and a 16 × 16 cell
        ' grid with 10 item slots.
        Assert.Equal(32, ClassSlots(1).intNKJH.GetUpperBound(0))
        Assert.Equal(10, MainAndSub.InTeach2020(1).DDHH(16, 16).IntNKJH_AR.GetUpperBound(0))
        Assert.NotNull(Sentaku(1).CRLT)
        Assert.Equal(16, Teach(1).iOPT.iNM.GetUpperBound(1))
        ' gstrDay(3) is set first to show that the resize keeps existing names.
        gintDay = 20 : gintHour = 18 : MainAndSub.gstrDay(3) = "水"
        ' InitDayAndHour returns False for a 20-day, 18-period week, yet the arrays below are
        ' resized.
        Assert.False(MainAndSub.InitDayAndHour())
        Assert.Equal({20, 21}, {MainAndSub.gintobiNum.GetUpperBound(0), MainAndSub.gintobiNum.GetUpperBound(1)})
        Assert.Equal({20, 20, 18}, {MainAndSub.gstrDay.GetUpperBound(0), MainAndSub.gstrCSVDATE.GetUpperBound(0), MainAndSub.gstrHour.GetUpperBound(0)})
        Assert.Equal("水", MainAndSub.gstrDay(3))
        Assert.Equal({20, 18}, {gintMASK.iNM.GetUpperBound(0), gintMASK.iNM.GetUpperBound(1)})
        ' Shrinks the arrays back to 14 days and 16 periods so the size change does not reach
        ' other tests.
        ReDim Preserve MainAndSub.gstrDay(14) : ReDim Preserve MainAndSub.gstrPrintDATE(14) : ReDim Preserve MainAndSub.gstrCSVDATE(14)
        ReDim Preserve MainAndSub.gstrHour(16) : ReDim MainAndSub.gintobiNum(16, 17)
    End Sub

    <Fact>
    Public Sub MakingClassesAndRoomsKeepsThoseBuiltAndColoursThem()
        MainAndSub.GintGakkoFLG = 1
        ' Makes two grades of two classes each with separator "-". This gives names such as "2-1",
        ' strName2 "21", grade attributes "１年" and "２年", and one room per class.
        MainAndSub.subMakeClassRoom(2, 2, "-", 1, 1, False)
        Assert.Equal({4, 4}, {gintClass, gintRoom})
        Assert.Equal({"2-1", "21", "１年", "２年"}, {Class_Renamed(3).strName, Class_Renamed(3).strName2, Class_Renamed(1).strZoku1, Class_Renamed(3).strZoku1})
        Assert.Equal("2-2", Room(4).strName) : Assert.Equal(1, Room(4).intSchool)
        ' An item is marked in class 1's grid to show that the following calls keep the entries of
        ' existing classes.
        MainAndSub.InClass2020(1).DDHH(1, 1).IntNumZero = 1
        ' This call adds one class with no room (class 5 has intRoom 0); subMakeClassRoomTK then
        ' adds classes 6..11 with rooms 5..10.
        MainAndSub.subMakeClassRoom(1, 1, "年", 2, 4, False, False)
        MainAndSub.subMakeClassRoomTK(0, 1, "", 1, 1, False)
        Assert.Equal({11, 10}, {gintClass, gintRoom})
        ' Earlier classes keep their entries; each class has the room added with it, or none.
        Assert.Equal({1, 0, 5, 10}, {MainAndSub.InClass2020(1).DDHH(1, 1).IntNumZero, Class_Renamed(5).intRoom, Class_Renamed(6).intRoom, Class_Renamed(11).intRoom})
        Assert.Equal({"1-1", "一年A", "M11", "31"}, {Class_Renamed(1).strName, Class_Renamed(5).strName, Class_Renamed(6).strName, Class_Renamed(11).strName})
        Assert.Equal({2, 3}, {Class_Renamed(6).intSchool, Class_Renamed(11).intSchool})
        Assert.Equal("中１年", Class_Renamed(6).strZoku1)

        MainAndSub.subColCRset()
        ' subColCRset takes colours from glngNENColor: class 1 gets entry 1, class 6 entry 7, room
        ' 3 entry 2.
        Assert.Equal({MainAndSub.glngNENColor(1), MainAndSub.glngNENColor(7), MainAndSub.glngNENColor(2)},
                     {Class_Renamed(1).lngColor, Class_Renamed(6).lngColor, Room(3).lngColor})
        ' Blanking these attributes moves the class and room colours to glngColorTBL entries.
        Class_Renamed(2).strZoku1 = "" : Class_Renamed(4).strZoku1 = "" : Room(1).strZoku1 = ""
        MainAndSub.subColCset() : MainAndSub.subColRset()
        Assert.Equal({MainAndSub.glngColorTBL(1), MainAndSub.glngColorTBL(2), MainAndSub.glngColorTBL(1)},
                     {Class_Renamed(2).lngColor, Class_Renamed(4).lngColor, Room(1).lngColor})
        Lesson = Tbl("国語", "数学", "音楽") : gintLesson = 3 : Lesson(1).strZoku2 = "文系" : Lesson(2).strZoku2 = "文系"
        Teach = Tbl("佐藤", "鈴木") : gintTeach = 2 : Teach(2).strZoku2 = "理科"
        MainAndSub.subColLset() : MainAndSub.subColTset()
        ' Lessons sharing "文系" share colour entry 1, and the blank-attribute lesson gets entry 2.
        Assert.Equal({MainAndSub.glngColorTBL(1), MainAndSub.glngColorTBL(1), MainAndSub.glngColorTBL(2)},
                     {Lesson(1).lngColor, Lesson(2).lngColor, Lesson(3).lngColor})
        ' For teachers, the blank attribute gets entry 2 and "理科" entry 1.
        Assert.Equal({MainAndSub.glngColorTBL(2), MainAndSub.glngColorTBL(1)}, {Teach(1).lngColor, Teach(2).lngColor})
    End Sub

    <Fact>
    Public Sub CopyAndDeleteAClassLeaveNoSharedTables()
        Week()
        MainAndSub.popCINDEX = 1
        ' False copies class popCINDEX into popClass and popInClass.
        MainAndSub.CopyClass(False)
        Assert.Equal("1-1", MainAndSub.popClass.strName)
        MainAndSub.popClass.iOPT.iNM(1, 1) = 7
        MainAndSub.popInClass.DDHH(1, 1).IntNKJH_AR(1).intNum = 9
        ' Edits to the copy leave class 1's option table and grid untouched, so the copy holds its
        ' own arrays.
        Assert.Equal(0, Class_Renamed(1).iOPT.iNM(1, 1))
        Assert.Equal(0, MainAndSub.InClass2020(1).DDHH(1, 1).IntNKJH_AR(1).intNum)

        MainAndSub.popCINDEX = 2 : MainAndSub.gcurPoint = 1
        ' Deleting class 2 moves class 3 up to index 2 with intNum 2.
        MainAndSub.DELClass()
        Assert.Equal(2, gintClass)
        Assert.Equal({"2-1", "2"}, {Class_Renamed(2).strName, CStr(Class_Renamed(2).intNum)})
        ' The moved class and the slot it left behind hold separate arrays, so editing one cannot
        ' change the other.
        Assert.NotSame(Class_Renamed(2).iOPT.iNM, Class_Renamed(3).iOPT.iNM)
        Assert.NotSame(MainAndSub.InClass2020(2).DDHH, MainAndSub.InClass2020(3).DDHH)
        ' Lessons of the deleted class lose it; those of class 3 now name class 2.
        Assert.Equal({1, 0, 2, 1}, {ClassSlots(1).CRLT(0).intC, ClassSlots(2).CRLT(0).intC, ClassSlots(3).CRLT(0).intC, ClassSlots(4).CRLT(0).intC})
        Assert.Equal({1, 0, 2}, {Sentaku(1).CRLT(1).intC, Sentaku(1).CRLT(2).intC, Sentaku(2).CRLT(1).intC})
    End Sub

    <Fact>
    Public Sub RemovingWhatNamesAClassRoomSubjectOrTeacher()
        Week()
        ' Group 1 holds only class 2 and is dropped; the next group loses its class-2 entry; a
        ' group without a CRLT table is re-initialised.
        Sentaku = {Grp(0), Grp(1, Slot(2, 2, 1, 2, "○")), Sentaku(1), Sentaku(2), New TblAllJYUGYO, Grp(0)}
        gintSJyugyo = 4
        MainAndSub.SentakuEditAt(Slot(2, 0, 0, 0))
        ' Dropping group 1 leaves three groups. The old group 1 moves to 1 with only its class-1
        ' entry and keeps both periods (numMAX 2).
        Assert.Equal(3, gintSJyugyo)
        ' The former table-less group, now at 3, has a CRLT table again.
        Assert.NotNull(Sentaku(3).CRLT)
        Assert.Equal({1, 2}, {Sentaku(1).intCRLTMAX, Sentaku(1).numMAX})
        Assert.Equal("1,1,3,1", CRLTOf(Sentaku(1).CRLT(1)))
        Assert.Equal("3,3,2,3", CRLTOf(Sentaku(2).CRLT(1)))

        ' Teacher 3 (a zero class never matches): lessons 3 and 4 go.
        MainAndSub.JyugyoEditAt(Slot(0, 0, 0, 3))
        Assert.Equal(2, gintJyugyo)
        ' Only lessons 1 and 2 remain, unchanged.
        Assert.Equal({"1,1,1,1", "2,2,2,2"}, {CRLTOf(ClassSlots(1).CRLT(0)), CRLTOf(ClassSlots(2).CRLT(0))})

        ' Placements are written so the erase can be seen to clear them.
        ClassSlots(1).intDnum(1) = 2 : ClassSlots(1).intHnum(1) = 3
        Sentaku(1).intDnum(1) = 1 : Sentaku(1).intHnum(1) = 1
        ' NOKORI(0) is a blank first item; item 1 names class, room, subject and teacher 2.
        AIgogo.NOKORI = {New AIgogo.tblNOKORI, New AIgogo.tblNOKORI With {.intC = 2, .intR = 2, .intL = 2, .intT = 2}}
        ' The four flags pick class, room, subject and teacher in that order, so True, False,
        ' False, True erases classes and teachers everywhere.
        MainAndSub.ERASE_BY_CRLT(True, False, False, True)
        Assert.Equal({"0,1,1,0", "0,1,3,0"}, {CRLTOf(ClassSlots(1).CRLT(0)), CRLTOf(Sentaku(1).CRLT(1))})
        ' Entries whose class or teacher was erased lose their placement too.
        Assert.Equal({0, 0, 0}, {ClassSlots(1).intDnum(1), ClassSlots(1).intHnum(1), Sentaku(1).intDnum(1)})
        ' The NOKORI item loses class and teacher but keeps room and subject 2.
        Assert.Equal({0, 2, 2, 0}, {AIgogo.NOKORI(1).intC, AIgogo.NOKORI(1).intR, AIgogo.NOKORI(1).intL, AIgogo.NOKORI(1).intT})
        ' Erasing the rest leaves the groups without entries, and then their placements stay.
        Sentaku(1).intDnum(1) = 4
        ' Room and subject are erased now, so every group entry is empty and the groups end with
        ' no entries.
        MainAndSub.ERASE_BY_CRLT(False, True, True, False)
        Assert.Equal({0, 0, 4}, {Sentaku(1).intCRLTMAX, Sentaku(2).intCRLTMAX, Sentaku(1).intDnum(1)})
    End Sub

    <Fact>
    Public Sub RelatedLessonsShareAClassRoomSubjectOrTeacherOfTheRun()
        Week()
        ' Lesson 2 (class 2) and group 1's run 1, which includes class 2, are related through
        ' class alone.
        Assert.True(ClassSlots(2).HasCRLTRelationships(1, Sentaku(1), 1, 1, 2, True, False, False, False))
        ' Only group 1's class-1 entry takes part in its run 2.
        Assert.False(ClassSlots(2).HasCRLTRelationships(1, Sentaku(1), 2, 1, 2, True, True, True, True))
        ' Group 1's run 2 and lesson 1 share teacher 1 through the group's class-1 entry.
        Assert.True(Sentaku(1).HasCRLTRelationships(2, ClassSlots(1), 1, 2, 1, False, False, False, True))
        ' Lessons 4 (1,3,2,3) and 3 (3,3,3,3) share room and teacher only.
        Assert.False(ClassSlots(4).HasCRLTRelationships(1, ClassSlots(3), 1, 1, 1, True, False, True, False))
        Assert.True(ClassSlots(4).HasCRLTRelationships(1, ClassSlots(3), 1, 1, 1, False, True, False, False))
        ' Group 2 (3,3,2,3) and group 1's run 2 (1,1,3,1) share nothing, so all four flags still
        ' give False.
        Assert.False(Sentaku(2).HasCRLTRelationships(1, Sentaku(1), 1, 2, 2, True, True, True, True))
    End Sub

    <Fact>
    Public Sub SplittingAddingAndNumberingLessons()
        Week()
        For e As Integer = 1 To 3
            ' Lesson 1's entries are placed at (1,2), (2,3) and (2,4); entries 2 and 3 form run 2.
            ClassSlots(1).intDnum(e) = {1, 2, 2}(e - 1) : ClassSlots(1).intHnum(e) = e + 1
        Next
        ClassSlots(1).intNKJH(2).intHOPT = 11 : ClassSlots(1).intNKJH(3).intHOPT = 13
        Dim JJ As Integer = 1, Jn As Integer = 2
        ' fJSplit moves run 2 of lesson 1 into a new lesson 5 and returns 0. JJ and Jn are
        ' rewritten to the new lesson and its run number 1.
        Assert.Equal(0, MainAndSub.fJSplit(JJ, Jn))
        Assert.Equal({5, 1, 5}, {JJ, Jn, gintJyugyo})
        ' Lesson 5 keeps the moved entries' placements and HOPT values: two entries, the second at
        ' hour 4 with HOPT 13 and intKnum 2.
        Assert.Equal({2, 4, 13, 2}, {ClassSlots(5).numMAX, ClassSlots(5).intHnum(2), ClassSlots(5).intNKJH(2).intHOPT, ClassSlots(5).intNKJH(2).intKnum})
        Assert.Equal({1, 2}, {ClassSlots(1).numMAX, ClassSlots(1).intHnum(1)})
        ClassSlots(5).CRLT(0).intT = 2
        ' Lesson 5's CRLT is its own copy, so changing its teacher leaves lesson 1's alone.
        Assert.Equal(1, ClassSlots(1).CRLT(0).intT)
        JJ = 3 : Jn = 1
        ' Lesson 3 has a single run, and the call returns 1.
        Assert.Equal(1, MainAndSub.fJSplit(JJ, Jn))

        ClassSlots(2).intDnum(1) = 3 : ClassSlots(2).intDnum(2) = 4
        Dim KN As Integer = 2 : JJ = 2
        ' fJSplit2 moves entry KN = 2 of lesson 2 out into new lesson 6. JJ becomes 6, which keeps
        ' the day-4 placement, and lesson 2 keeps entry 1 at day 3.
        Assert.Equal(0, MainAndSub.fJSplit2(JJ, KN))
        Assert.Equal({6, 4, 1, 3, 1}, {JJ, ClassSlots(6).intDnum(1), ClassSlots(2).numMAX, ClassSlots(2).intDnum(1), ClassSlots(2).intNKJH(1).intJnum})
        ' A single, a 2-period run placed at (2,1)-(2,2), a single: after the first leaves, the
        ' last single is a run of its own at entry 3 and stays in the remaining list.
        ClassSlots(3) = Lsn(Slot(3, 3, 3, 3), 1, 2, 2, 4)
        ClassSlots(3).intDnum(2) = 2 : ClassSlots(3).intHnum(2) = 1 : ClassSlots(3).intDnum(3) = 2 : ClassSlots(3).intHnum(3) = 2
        KN = 1 : JJ = 3
        Assert.Equal(0, MainAndSub.fJSplit2(JJ, KN))
        ' Run numbers 1, 2, 2, 4 lose the first entry and are renumbered 1, 1, 3: the former run 2
        ' becomes run 1, and the last single becomes run 3 at entry 3.
        Assert.Equal({1, 1, 3}, {ClassSlots(3).intNKJH(1).intJnum, ClassSlots(3).intNKJH(2).intJnum, ClassSlots(3).intNKJH(3).intJnum})
        MainAndSub.sJSSETALL(False)
        ' The rebuild lists the unplaced single as lesson 3, run 3.
        Assert.Contains(AIgogo.NOKORI, Function(n) n.intSJ = 1 AndAlso n.intNum = 3 AndAlso n.intJnum = 3)

        ' The three splits made lessons 5, 6 and 7, so gintJyugyo + 1 is 8 and the two new lessons
        ' land at 8 and 9.
        MainAndSub.AddJyuGyoRange({Lsn(Slot(3, 1, 1, 2), 1), Lsn(Slot(2, 1, 1, 2), 1)}, gintJyugyo + 1)
        Assert.Equal({3, 2}, {ClassSlots(8).CRLT(0).intC, ClassSlots(9).CRLT(0).intC})
        ' The array's last slot, past the added lessons, has an option table too.
        Assert.NotNull(ClassSlots(ClassSlots.Length - 1).iOPT)

        Week()
        ' intSQ numbers the entries that share a subject 1, 2, 3 in order, with lessons before
        ' group entries. Subject 2 covers lesson 2, lesson 4 and group 2's entry; subject 3 covers
        ' lesson 3, then group 1's two entries.
        MainAndSub.sLessonSQSet()
        Assert.Equal({1, 2, 3}, {ClassSlots(2).CRLT(0).intSQ, ClassSlots(4).CRLT(0).intSQ, Sentaku(2).CRLT(1).intSQ})
        Assert.Equal({1, 2, 3}, {ClassSlots(3).CRLT(0).intSQ, Sentaku(1).CRLT(1).intSQ, Sentaku(1).CRLT(2).intSQ})
    End Sub

    <Fact>
    Public Sub LabelsAndTooltips()
        Week()
        Class_Renamed(1).intSchool = 3 : Class_Renamed(1).strZoku1 = "１年"
        Teach(1).intRoom = 1 : Teach(3).intRoom = 1
        ' Teachers whose intRoom is 1 are joined with "、" as class 1's homeroom teachers.
        MainAndSub.sTanninSet(1)
        Assert.Equal("佐藤、田中", Class_Renamed(1).strZoku3)
        Assert.Equal("ｸﾗｽ:1-1" & vbCrLf & "担任 佐藤、田中" & vbCrLf & "学校区分 高等学校" & vbCrLf & "１年", MainAndSub.fstrCCOpt(1))
        ' Class 2 has no homeroom teacher, and class 4 lies past gintClass, so it gives an empty
        ' tooltip.
        Assert.Equal({"ｸﾗｽ:1-2" & vbCrLf & "担任設定なし", ""}, {MainAndSub.fstrCCOpt(2), MainAndSub.fstrCCOpt(4)})
        Room(3).intLEN = 2
        Assert.Equal("教室:理科室、同時収容数 2", MainAndSub.fstrRROpt(3))
        Teach(2).optRENBRK = 1 : Teach(2).optMAX = 4 : Teach(2).strZoku4 = "教務"
        ' The teacher tooltip lists the name, strZoku4 and the optMAX limit per day.
        Assert.Equal("先生:鈴木" & vbCrLf & "教務" & vbCrLf & "上限 4時間/日", MainAndSub.fstrTTOpt(2))

        MainAndSub.gintSSName = 1 : Sentaku(1).strName = "選択A"
        Assert.Equal({"英語", "選択A", "英語"}, {MainAndSub.fstrSSName(1, 1, 2, 0, 0), MainAndSub.fstrSSName(1, 2, 2, 0, 0), MainAndSub.fstrSSName(1, 2, 1, 0, 0)})
        Assert.Equal({3, 2}, {MainAndSub.intLLgetin(1, 30, 1, 0, 1, 2), MainAndSub.intLLgetin(2, 10, 1, 0, 1, 0)})
        Assert.Equal({2, 0, 1}, {MainAndSub.intCCgetin(1, 30, 1, 0, 4, 2), MainAndSub.intCCgetin(1, 30, 2, 0, 4, 2), MainAndSub.intCCgetin(4, 10, 1, 0, 4, 0)})
        ' funSComp is not symmetric: group 1 against group 2 gives 0, the reverse gives 1.
        Assert.Equal({0, 1}, {MainAndSub.funSComp(Sentaku(1), Sentaku(2), 1), MainAndSub.funSComp(Sentaku(2), Sentaku(1), 1)})

        ' A cell holding lesson 4 and group 1's run 1: the class of the last one read (lesson 4) is
        ' returned, and the recent list holds classes 1 and 2.
        Dim cell As New tblINDH2020
        cell.Initialize() : cell.IntNumZero = 2
        cell.IntNKJH_AR(1) = New tblNKJH With {.intNum = 4, .intHOPT = 10}
        cell.IntNKJH_AR(2) = New tblNKJH With {.intNum = 1, .intKnum = 1, .intHOPT = 30}
        Dim iCTN(8) As Integer, C, R, L, J, S As Integer, T As Integer = 2
        ' T goes in as 2 and comes back as 3, lesson 4's teacher; J becomes 4 and the return value
        ' is 1.
        Assert.Equal(1, MainAndSub.subiCTNSet(cell, Nothing, 1, C, R, L, T, J, S, iCTN))
        Assert.Equal({4, 3, 1, 2, 0}, {J, T, iCTN(1), iCTN(2), iCTN(3)})

        Dim f As Object = New Integer() {0, 3, 5, 3, 0}
        ' Worked: {0,3,5,3,0} keeps 3 and 5 once each, packs them from index 1 and puts their
        ' count, 2, in index 0.
        MainAndSub.sDBLCheck(f)
        Assert.Equal(New Integer() {2, 3, 5, 0, 0}, f)
        ' Half-width and full-width spaces are both removed.
        Assert.Equal("国語A", MainAndSub.fsMTrim(" 国　語 A"))
        ' Converts to full-width characters and pads with full-width spaces to 4 characters.
        Assert.Equal("ＡＢ　　", MainAndSub.fSTRNW("AB", 4))
    End Sub

    <Fact>
    Public Sub FillingLists()
        Week()
        ' Two teachers share "理科" in strZoku2 and two share "教務" in strZoku4, so each list must
        ' show each text once.
        Teach(2).strZoku2 = "理科" : Teach(3).strZoku2 = "理科"
        Teach(1).strZoku4 = "教務" : Teach(2).strZoku4 = "生徒指導" : Teach(3).strZoku4 = "教務"
        Dim cb As New ComboBox, tip As New Label With {.Name = "ToolTip1"}, tb As New REMOVEcrlfTextBox
        Dim frm As New Form
        frm.Controls.AddRange(New Control() {cb, tip, tb})
        MainAndSub.sComb1Set(cb, "")
        ' Index 2 is the "理科" item, which is the one selected.
        Assert.Equal({"", "", "理科"}, cb.Items.Cast(Of String)) : Assert.Equal(2, cb.SelectedIndex)
        Assert.Equal("登録されている科コメントにチェックをつけます", tip.Text)
        MainAndSub.sComb1LSNSet(cb, "")
        ' Lessons carry no strZoku2, so the box has only two items and the label named ToolTip1
        ' shows the none-registered message.
        Assert.Equal(2, cb.Items.Count) : Assert.Equal("科コメントの登録がありませんでした", tip.Text)
        MainAndSub.sComb3Set(cb, "")
        Assert.Equal({"", "教務", "生徒指導"}, cb.Items.Cast(Of String))
        MainAndSub.SCombSetTCR(cb, 1, 2)
        Assert.Equal("2-1", cb.SelectedItem)
        MainAndSub.SCombSetTCR(cb, 2, 5)
        ' Index 5 is past the three items listed, so nothing is selected (-1).
        Assert.Equal({3, -1}, {cb.Items.Count, cb.SelectedIndex})
        For i As Integer = 0 To MainAndSub.gstrDay.GetUpperBound(0)
            ' Days 1..5 get 月 to 金 and the rest stay blank, so SCombSetDays lists five and "水" is
            ' item 2.
            MainAndSub.gstrDay(i) = If(i >= 1 AndAlso i <= 5, "月火水木金".Substring(i - 1, 1), "")
        Next
        MainAndSub.SCombSetDays(cb, "水")
        Assert.Equal({5, 2}, {cb.Items.Count, cb.SelectedIndex})
        MainAndSub.sComb2Set(cb, "高２年")
        Assert.Equal(11, cb.SelectedIndex)
        MainAndSub.sComb2Set(cb, "X")
        ' A text not in the list selects item 1.
        Assert.Equal(1, cb.SelectedIndex)
        Dim col As New DataGridViewComboBoxColumn
        MainAndSub.sComb2Set(col, "")
        ' The grid column gets the same list: 20 items, with item 17 being "７年".
        Assert.Equal({"20", "７年"}, {CStr(col.Items.Count), CStr(col.Items(17))})

        ' With nothing registered each list is left enabled.
        gintTeach = 0 : gintLesson = 0
        For Each fill As Action In {Sub() MainAndSub.sComb1Set(cb, ""), Sub() MainAndSub.sComb1LSNSet(cb, ""), Sub() MainAndSub.sComb3Set(cb, "")}
            fill() : Assert.True(cb.Enabled)
        Next
        tb.Text = "国語" & vbCrLf & "A"
        ' Text_Sel strips the line break and selects all the remaining text, three characters.
        MainAndSub.Text_Sel(tb)
        Assert.Equal({"国語A", "3"}, {tb.Text, CStr(tb.SelectionLength)})
        ' Disposing the form disposes the controls added to it.
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub OldOptionStringsAndGridText()
        Week()
        Dim g As New AssignmentGrid(True)
        g.iNM(2, 1) = 5
        ' Mode 0 reads one character per period of row 1: "0"→0, "1"→1, "K"→90, space→0, "F"→1,
        ' "S"→1. Periods past the string get 0.
        MainAndSub.subiddOptSet(g, "01K F S", 0)
        Assert.Equal({0, 1, 90, 0, 1, 0, 1, 0}, Enumerable.Range(1, 8).Select(Function(h) g.iNM(1, h)))
        ' Row 2's earlier 5 is cleared, so the call writes more than row 1.
        Assert.Equal(0, g.iNM(2, 1))
        MainAndSub.subiddOptSet(g, "FS", 1)
        ' Mode 1 reads "F" as 50 and "S" as 52.
        Assert.Equal({50, 52}, {g.iNM(1, 1), g.iNM(1, 2)})
        Dim a(16, 16) As Integer
        a(1, 2) = 7
        MainAndSub.subiddOptSetS(a, "S0S", 1)
        ' The array form writes 52 for each "S" in mode 1 but leaves the 7 in a(1,2) for "0".
        Assert.Equal({52, 7, 52}, {a(1, 1), a(1, 2), a(1, 3)})

        g = New AssignmentGrid(True)
        g.iNM(0, 16) = 12 : g.iNM(5, 6) = 99 : g.iNM(3, 2) = 7
        Dim s As String = MainAndSub.fstriNMComp(g)
        ' For this grid the text has a fixed length of 6 × 15 + 36 characters.
        Assert.Equal(6 * 15 + 36, s.Length)
        Dim back As AssignmentGrid = MainAndSub.fstriNMExpand(s)
        Assert.Equal({99, 7, 12}, {back.iNM(5, 6), back.iNM(3, 2), back.iNM(0, 16)})
        ' Expanding and compressing again reproduces the same text, and fstriNMComp accepts the
        ' bare iNM array as well as the grid.
        Assert.Equal(s, MainAndSub.fstriNMComp(back.iNM))
    End Sub
End Class
