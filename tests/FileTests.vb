Option Strict Off
Imports System.IO
Imports System.Reflection

''' <summary>
''' Round-trips a small timetable through the program's file routines. It checks that the tables,
''' the rebuilt grids, the window title and the recent-file list come out as expected, and that bad
''' input leaves the tables alone.
''' </summary>
Public Class FileTests
    Inherits TestBase

    ''' <summary>
    ''' A fresh folder under the system temp path. xUnit builds a new instance for each test, so
    ''' every test writes into its own folder. The trailing "/" lets the tests join names by plain
    ''' concatenation, as in Dir &amp; "t.idex", and lets the folder go straight into
    ''' gstrDataPathName.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "ideafile-" & Guid.NewGuid.ToString("N")) & "/"

    Public Sub New()
        ' The folder must exist before any test saves into it.
        Directory.CreateDirectory(Dir)
        NewMainWindow()
    End Sub

    ''' <summary>5 days × 6 periods, 2 classes/rooms/subjects/teachers, 2 lessons and a group, placed.</summary>
    Private Shared Sub MakeTimetable()
        ' The day and period counts come first; the loops below fill days 1 to 5 and periods 1 to
        ' 6 to match them.
        gintDay = 5 : gintHour = 6
        gintKihon.Initialize()
        For d = 1 To 5
            ' Day d takes the d-th character of the string, so day 3 is "水", the same name the idd
            ' test expects from its header line.
            gstrDay(d) = "月火水木金".Substring(d - 1, 1)
            ' Every cell of the base grid gets 1; the class, lesson and group grids below are
            ' clones of it.
            For h = 1 To 6 : gintKihon.iNM(d, h) = 1 : gstrHour(h) = CStr(h) : Next
        Next
        ' Each array is sized past the counts set below (2 of each table, 1 group) and is filled
        ' from index 1.
        ReDim Class_Renamed(3), Room(3), Lesson(3), Teach(3), ClassSlots(3), Sentaku(2)
        InitTbClass(Class_Renamed) : InitTbClass(Room) : InitTbClass(Lesson) : InitTbClass(Teach)
        InitTbJYUGYO(ClassSlots) : InitTbJYUGYO(Sentaku)
        gintClass = 2 : gintRoom = 2 : gintLesson = 2 : gintTeach = 2 : gintJyugyo = 2 : gintSJyugyo = 1
        For i = 1 To 2
            ' Class names come out "1A" and "1B", and class i is tied to room i.
            Class_Renamed(i).strName = "1" & "AB"(i - 1) : Class_Renamed(i).strZoku1 = gstrNEN(1) : Class_Renamed(i).intRoom = i
            Room(i).strName = "R" & i : Lesson(i).strName = {"国語", "数学"}(i - 1) : Teach(i).strName = {"山田", "田中"}(i - 1)
            ' Clone gives each class its own grid, so a change to one class's grid does not reach
            ' gintKihon or the other class. Teacher colours 255 and 510 keep the two teachers
            ' distinct in the compare.
            Class_Renamed(i).iOPT.iNM = gintKihon.iNM.Clone : Teach(i).lngColor = 255 * i
            ' Lesson i joins the class, room, subject and teacher all numbered i in its slot 0.
            ClassSlots(i).CRLT(0) = New ClassRoomSlot With {.intC = i, .intR = i, .intL = i, .intT = i}
            ClassSlots(i).iOPT = gintKihon.iNM.Clone
        Next
        ' Lesson 1: two single periods (1,1) and (2,3); lesson 2: one fixed period (3,2).
        ClassSlots(1).numMAX = 2
        ' Entries 1 and 2 get intJnum and intKnum 1 and 2, and intHOPT 10. Lesson 2's single entry
        ' gets 20 and the group's gets 30, the same three values the idd test reads back for
        ' ordinary, fixed and group periods.
        For e = 1 To 2 : ClassSlots(1).intNKJH(e) = New tblNKJH With {.intJnum = e, .intKnum = e, .intHOPT = 10} : Next
        ClassSlots(1).intDnum(1) = 1 : ClassSlots(1).intHnum(1) = 1 : ClassSlots(1).intDnum(2) = 2 : ClassSlots(1).intHnum(2) = 3
        ClassSlots(2).numMAX = 1 : ClassSlots(2).intNKJH(1) = New tblNKJH With {.intJnum = 1, .intKnum = 1, .intHOPT = 20}
        ClassSlots(2).intDnum(1) = 3 : ClassSlots(2).intHnum(1) = 2
        ' Group 1: class 1 takes subject 2, class 2 subject 1, at (4,4).
        Sentaku(1).strName = "選択" : Sentaku(1).intCRLTMAX = 2 : Sentaku(1).numMAX = 1
        ' The group's two rows swap subjects and teachers between the classes, so a read that
        ' mixed up the rows would fail the compare.
        Sentaku(1).CRLT(1) = New ClassRoomSlot With {.intC = 1, .intR = 1, .intL = 2, .intT = 2, .jFlg = "○".ToCharArray}
        Sentaku(1).CRLT(2) = New ClassRoomSlot With {.intC = 2, .intR = 2, .intL = 1, .intT = 1, .jFlg = "○".ToCharArray}
        Sentaku(1).intNKJH(1) = New tblNKJH With {.intJnum = 1, .intKnum = 1, .intHOPT = 30}
        Sentaku(1).intDnum(1) = 4 : Sentaku(1).intHnum(1) = 4 : Sentaku(1).iOPT = gintKihon.iNM.Clone
        gintOPTKamMAX = 1 : gintOPTKam(1, 1) = 1 : gintOPTKam(2, 1) = 2
        ' Runs last, once every table is filled.
        sJSSETALL(True)
    End Sub

    ''' <summary>
    ''' Integers are boxed by value when the array is built, and the three cloned arrays are copies.
    ''' Resetting the globals later therefore cannot change this snapshot. The other entries are
    ''' taken as they stand.
    ''' </summary>
    Private Shared Function Tables() As Object()
        Return {gintDay, gintHour, gstrDay.Clone, gstrHour.Clone, gintKihon, gintOPTKamMAX, gintOPTKam.Clone, gintClass, gintRoom, gintLesson,
                gintTeach, gintJyugyo, gintSJyugyo, Class_Renamed, Room, Lesson, Teach, ClassSlots, Sentaku, GintFileState}
    End Function

    ''' <summary>Field by field, element by element.</summary>
    Private Shared Sub AssertSame(ByVal a As Object, ByVal b As Object, ByVal where As String)
        ' Nothing matches only Nothing. Arrays must agree in every dimension's length, then
        ' element by element in enumeration order, with the index appended to where, giving paths
        ' such as "tables(13)(1).strName". Primitives and strings use Equals, so an Integer 1 and
        ' a Long 1 differ. Anything else is compared through its public instance fields,
        ' recursively; properties and private fields are not compared.
        If a Is Nothing OrElse b Is Nothing Then
            Assert.True(a Is Nothing AndAlso b Is Nothing, where)
        ElseIf TypeOf a Is Array Then
            Dim x As Array = a, y As Array = b
            ' With equal lengths in every dimension, both enumerators run out together.
            For d = 0 To x.Rank - 1 : Assert.Equal(x.GetLength(d), y.GetLength(d)) : Next
            Dim ex = x.GetEnumerator, ey = y.GetEnumerator, i = 0
            While ex.MoveNext And ey.MoveNext
                AssertSame(ex.Current, ey.Current, where & "(" & i & ")") : i += 1
            End While
        ElseIf a.GetType.IsPrimitive OrElse TypeOf a Is String Then
            Assert.True(a.Equals(b), where & ": " & a.ToString & " <> " & b.ToString)
        Else
            For Each f In a.GetType.GetFields(BindingFlags.Public Or BindingFlags.Instance)
                AssertSame(f.GetValue(a), f.GetValue(b), where & "." & f.Name)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Presses a button of the next modal dialog (Mono's file dialogs answer only through them),
    ''' after typing name into its file name box when one is given.
    ''' </summary>
    Private Shared Sub PressOnModal(ByVal text As String, Optional ByVal name As String = Nothing)
        ' The handler is registered before the dialog opens, because the dialog blocks the calling
        ' line. The name box is the first DropDown-style combo box. The button text must match
        ' exactly, and First throws if no control matches.
        OnModal(1, Sub(f)
                       If name IsNot Nothing Then f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = name
                       f.Controls.OfType(Of Button).First(Function(b) b.Text = text).PerformClick()
                   End Sub)
    End Sub

    <Fact>
    Public Sub SaveAsThenOpenGivesTheSameTablesAndRebuiltGrids()
        MakeTimetable()
        ' The save dialog starts from this folder and name.
        gstrDataPathName = Dir : gstrDataFileName = "cancel.idex"
        PressOnModal("Cancel")
        MainForm.Instance.menuSaveAs_Click(MainForm.Instance, EventArgs.Empty)
        ' Cancelling the dialog writes nothing.
        Assert.False(File.Exists(Dir & "cancel.idex"))
        gstrDataFileName = "t.idex"
        PressOnModal("Save")
        MainForm.Instance.menuSaveAs_Click(MainForm.Instance, EventArgs.Empty)
        Assert.True(File.Exists(Dir & "t.idex"))
        ' Taken after the save, so it holds the tables as they were written, GintFileState
        ' included.
        Dim before = Tables()
        ' The title ends with a full-width space and the file name.
        Assert.EndsWith("　t.idex", MainForm.Instance.Text)
        ' Slot 1 of the recent list holds the full path just saved.
        Assert.Equal(Dir & "t.idex", GetSetting("ideaAI2025T", "Recent", "1", ""))

        ' 開く from the start dialog, cancelled: nothing is read. Then a file picked in the dialog.
        subInitTBL() : gintDay = 0 : GintFileState = 0
        frmKidou.Instance.Show(MainForm.Instance)
        PressOnModal("Cancel")
        ' The start window's button opens the same dialog, which the handler registered just above
        ' cancels.
        frmKidou.Instance.Controls.OfType(Of Button).First(Function(b) b.Text = "開く").PerformClick()
        Assert.Equal({0, 0}, {gintDay, gintClass})
        ' The full path goes into the name box, so the dialog's start folder does not matter.
        PressOnModal("Open", Dir & "t.idex")
        MainForm.Instance.menuOpen.PerformClick()
        ' The read restores every table in the snapshot.
        AssertSame(before, Tables(), "tables")
        ' Grids: lesson 1 at (2,3) for class 1, the group at (4,4) for class 2 and teacher 1.
        Assert.Equal(1, InClass2020(1).DDHH(2, 3).IntNumZero)
        Assert.Equal(1, InClass2020(1).DDHH(2, 3).IntNKJH_AR(1).intNum)
        ' The group's entry is told from lessons by intHOPT, which MakeTimetable set to 30.
        Assert.True(InClass2020(2).DDHH(4, 4).IntNKJH_AR(1).intHOPT > 29)
        Assert.Equal(1, InTeach2020(1).DDHH(4, 4).IntNumZero)
        Assert.Equal({4, 3, 1}, TenatblV_Kanren)
    End Sub

    <Fact>
    Public Sub DamagedOrEmptyFileIsRefusedAndNothingChanges()
        MakeTimetable()
        ' 0 means the write succeeded.
        Assert.Equal(0, funPutIdeFile(Dir & "a.idex"))
        Dim bytes = File.ReadAllBytes(Dir & "a.idex")
        File.WriteAllBytes(Dir & "empty.idex", New Byte() {})
        ' The first half of a good file, cut at bytes.Length \ 2.
        File.WriteAllBytes(Dir & "short.idex", bytes.Take(bytes.Length \ 2).ToArray)
        subInitTBL()
        ' References to the arrays in place after the reset, kept for the checks below.
        Dim classes = Class_Renamed, lessons = ClassSlots
        ' none.idex is never written, so the third case is a missing file.
        For Each name In {"empty.idex", "short.idex", "none.idex"}
            Assert.NotEqual(0, funGetIdeFile(Dir & name))
            Assert.Equal(0, gintClass)
            ' A refused read replaces neither array and leaves gintClass at 0.
            Assert.Same(classes, Class_Renamed)
            Assert.Same(lessons, ClassSlots)
        Next
    End Sub

    <Fact>
    Public Sub HandWrittenIddFileIsRead()
        ' opt is 96 characters, read in rows of 8. Row 1 is "K1111100", row 2 "F1111100", row 3
        ' "SSSSSS00", rows 4 and 5 are six 1s and "00", and rows 6 to 12 are zeros.
        Dim opt = "K" & New String("1"c, 5) & "00" & "F" & New String("1"c, 5) & "00" & New String("S"c, 6) & "00" & New String("1"c, 6) & "00" & New String("1"c, 6) & "00" & New String("0"c, 56)
        ' The J line's string, also 96 long, has 1 at row 1 column 2 and F at row 3 column 3. The
        ' S line's string has S at character 33, the first of row 5, which gives the group the day
        ' 5, period 1 checked below.
        File.WriteAllLines(Dir & "old.idd", {
            "H,5,6,月 火 水 木 金,1 2 3 4 5 6," & opt,
            "C,1A,1A,1-A,１年," & opt, "C,2A,2A,2-A,２年," & New String("1"c, 96),
            "L,国語,国,国語," & opt, "T,山田,山,山田," & opt,
            "J,1,1,1,1,2,01000000" & "00000000" & "00F00000" & New String("0"c, 72),
            "S,選択,1," & New String("0"c, 32) & "S" & New String("0"c, 63), "E,1,1,1,1,○", "E,2,2,1,1,○"}, Text.Encoding.UTF8)
        ' The second argument lists the kinds of line to take; 0 means the file was read.
        Assert.Equal(0, subGetiddFILE(Dir & "old.idd", "HCLTSJ"))
        Assert.Equal({5, 6, 2, 2, 1, 1, 1, 1}, {gintDay, gintHour, gintClass, gintRoom, gintLesson, gintTeach, gintJyugyo, gintSJyugyo})
        Assert.Equal({"水", "6"}, {gstrDay(3), gstrHour(6)})
        ' Row 1 of the option string: K (90), then 1s, then 0s; F and S count as 1 outside lessons.
        Assert.Equal({90, 1, 0, 1, 1, 0}, {gintKihon.iNM(1, 1), gintKihon.iNM(1, 6), gintKihon.iNM(1, 7), gintKihon.iNM(2, 1), gintKihon.iNM(3, 1), gintKihon.iNM(6, 1)})
        Assert.Equal({"2A", "２年", "2A"}, {Class_Renamed(2).strName, Class_Renamed(2).strZoku1, Room(2).strName})
        Assert.Equal(90, Teach(1).iOPT.iNM(1, 1))
        ' A lesson sits where its string has 1-9 (ordinary) or F (fixed); a group where it has S.
        Assert.Equal({1, 2, 10, 3, 3, 20, 2}, {ClassSlots(1).intDnum(1), ClassSlots(1).intHnum(1), ClassSlots(1).intNKJH(1).intHOPT,
                      ClassSlots(1).intDnum(2), ClassSlots(1).intHnum(2), ClassSlots(1).intNKJH(2).intHOPT, ClassSlots(1).numMAX})
        Assert.Equal({5, 1, 30, 2}, {Sentaku(1).intDnum(1), Sentaku(1).intHnum(1), Sentaku(1).intNKJH(1).intHOPT, Sentaku(1).intCRLTMAX})
        Assert.Equal("○", New String(Sentaku(1).CRLT(2).jFlg))
        ' The class grid is filled during the read: lesson 1's ordinary period at (1,2) is there.
        Assert.Equal(1, InClass2020(1).DDHH(1, 2).IntNumZero)
        ' A lesson naming a teacher that does not exist, or no line of the parts asked for: refused, nothing read.
        File.WriteAllLines(Dir & "bad.idd", {"C,X,X,X,,0", "J,1,1,1,9,1,0"})
        Assert.Equal(1, subGetiddFILE(Dir & "bad.idd", "CJ"))
        Assert.Equal(1, subGetiddFILE(Dir & "bad.idd", "HLT"))
        ' The tables from the earlier read are still in place after both refusals.
        Assert.Equal({"1A", "5"}, {Class_Renamed(1).strName, CStr(gintDay)})
        ' 20 days: the grids are sized by the file's days, and the check runs over them.
        File.WriteAllLines(Dir & "long.idd", {"H,20,6,,," & opt, "C,1A,1A,1-A,１年," & opt})
        Assert.Equal(0, subGetiddFILE(Dir & "long.idd", "HC"))
        ' Both the base grid and the class grid read from the C line get upper bound 20 in their
        ' first dimension.
        Assert.Equal({20, 20}, {gintKihon.iNM.GetUpperBound(0), Class_Renamed(1).iOPT.iNM.GetUpperBound(0)})
        Assert.Equal(0, fiLCCheck())
    End Sub

    <Fact>
    Public Sub RecentFilesListAndMenu()
        MakeTimetable()
        Dim items = MainForm.Instance.menuFile.DropDownItems
        ' Only A.idex is written; B and C exist only as names in the list.
        funPutIdeFile(Dir & "A.idex")
        ' B is added twice.
        For Each n In {"C", "B", "A", "B"}
            subPutRecentFiles(Dir & n & ".idex")
        Next
        RegSort(0)
        ' The list starts at item 12 of the File menu, newest first. The second B moves to the
        ' front instead of appearing twice, and the exit item follows the last entry.
        Assert.Equal({"B", "A", "C", "終了"}, Enumerable.Range(12, 4).Select(Function(i) Path.GetFileNameWithoutExtension(items(i).Text)).ToArray)
        ' Delete on the selected entry A (asks first), then RegSort on slot 1 (B).
        items(13).Select()
        AnswerModal(DialogResult.Yes)
        ' Item 13 is A. The Yes answer is queued before the key press because the question is
        ' modal.
        MainForm.Instance.MRecent_Keydown(Nothing, New KeyEventArgs(Keys.Delete))
        Assert.Equal({"B", "C", "終了"}, Enumerable.Range(12, 3).Select(Function(i) Path.GetFileNameWithoutExtension(items(i).Text)).ToArray)
        RegSort(1)
        ' Afterwards the count setting is "1", and the one entry left, C, is shown as its full
        ' path.
        Assert.Equal({"1", Dir & "C.idex", "終了"}, {GetSetting("ideaAI2025T", "Recent", "Num"), items(12).Text, items(13).Text})
        ' Clicking an entry opens it like a file argument.
        subInitTBL()
        ' A is put back at the top of the list.
        subPutRecentFiles(Dir & "A.idex") : RegSort(0)
        items(12).PerformClick()
        ' The two lessons come from the timetable saved into A.idex.
        Assert.Equal(2, gintJyugyo)
        Assert.EndsWith("　A.idex", MainForm.Instance.Text)
    End Sub

    <Fact>
    Public Sub StartWithASavedFileBehindTheLicenceCheck()
        MakeTimetable()
        funPutIdeFile(Dir & "s.idex")
        ' k.ide is saved with no lessons and no groups, and under the other extension.
        gintJyugyo = 0 : gintSJyugyo = 0 : funPutIdeFile(Dir & "k.ide")
        MainForm.Instance.Show()
        ' What Main does after fiRegCheck for a file argument.
        For Each name In {"s.idex", "k.ide"}
            ' Each start begins from reset tables with gintAIRENDO 1.
            subInitTBL() : gintAIRENDO = 1
            ' Splits the path into gstrDataPathName and gstrDataFileName before the read.
            SeparatePathAndFile(Dir & name, gstrDataPathName, gstrDataFileName)
            Assert.Equal(0, funGetIdeFile(Dir & name))
            SetREPandTena()
            Assert.Equal("サンプルのＡＩ時間割 2025 Pro 体験版　" & name, MainForm.Instance.Text)
        Next
        ' After both starts, all three windows are showing.
        Assert.True(frmAutoReport.Instance.Visible And frmTenall2.Instance.Visible And frmTestV.Instance.Visible)
        ' Pending messages run before the grid is read.
        Application.DoEvents()
        Assert.Equal({"１年", "1A、1B"}, {frmTestV.Instance.grd.Rows(0).Cells(0).Value, frmTestV.Instance.grd.Rows(0).Cells(2).Value})
        Assert.Equal(2, gintModeFLG)
        ' Without lessons the simple set-up opens on the grades: １年 with classes 1 and 2.
        Assert.Equal({1, 1, 1, 2}, {JKantan.tNenMAX, JKantan.tNen(1).intNen, JKantan.tNen(1).intCls(1), JKantan.tNen(1).intCls(2)})
    End Sub
End Class
