Option Strict Off

Public Class UndoTests
    Inherits TestBase

    ' Classes 1, 2 and 4 (3 was deleted), a lesson of class 4, a teacher whose room is class 4.
    Private Shared Sub Build()
        ' Five days of six hours give the DDHH grid its bounds.
        Define.gintDay = 5 : Define.gintHour = 6
        Define.gintClass = 3 : Define.gintTeach = 1 : Define.gintJyugyo = 1 : Define.gintSJyugyo = 0
        ' Arrays are sized to the counts, with slot 0 left out of the data filled below.
        ReDim Define.Class_Renamed(3) : Define.InitTbClass(Define.Class_Renamed)
        ReDim MainAndSub.InClass2020(3) : Define.InitTbINand2(MainAndSub.InClass2020)
        ReDim Define.Teach(1) : Define.InitTbTeach(Define.Teach)
        ReDim MainAndSub.InTeach2020(1) : Define.InitTbINand2(MainAndSub.InTeach2020)
        ReDim Define.ClassSlots(2) : Define.InitTbJYUGYO(Define.ClassSlots)
        ' Slot 0 is unused; classes 1 to 3 get numbers 1, 2 and 4, which leaves the gap at 3 for
        ' ReNumClass to close.
        Dim nums() As Integer = {0, 1, 2, 4}
        For c As Integer = 1 To 3
            Define.Class_Renamed(c).intNum = nums(c) : Define.Class_Renamed(c).strName = "1-" & nums(c)
        Next
        Define.ClassSlots(1).CRLT(0).intC = 4
        Define.Teach(1).intNum = 1 : Define.Teach(1).intRoom = 4
        ' This mark in class 3's input table shows later whether the record copied that table.
        MainAndSub.InClass2020(3).DDHH(1, 1).IntNumZero = 1
    End Sub

    <Fact>
    Public Sub ReNumClassRecordsTheRowsAsTheyWereOnlyWhileTheHistoryIsOn()
        Build()
        ' History is on and no step is being taken back, so the record should carry move count 7.
        ItteModosi.gintItteFLG = 1 : Define.BackFLG = 0 : ItteModosi.TesuCNT = 7
        MainAndSub.ReNumClass(True)
        Assert.Equal(3, Define.ClassSlots(1).CRLT(0).intC)
        ' The homeroom teacher of old class 4 follows it to 3.
        Assert.Equal(3, Define.Teach(1).intRoom)

        ' The first record keeps the whole class table as it was before renumbering: four slots,
        ' with old number 4 in slot 3.
        Dim c = ItteModosi.ItteC(1)
        Assert.True(c.blnUse) : Assert.False(ItteModosi.ItteC(2).blnUse)
        Assert.Equal(7, c.intTesu) : Assert.Equal(0, c.intIndex) : Assert.Equal(4, c.Tbl.Length)
        Assert.Equal(4, c.Tbl(3).intNum)
        Assert.Equal(1, ItteModosi.ItteC1(1).Inp(3).DDHH(1, 1).IntNumZero)
        Assert.Equal(4, ItteModosi.ItteJ(1).Jyu(1).CRLT(0).intC)
        ' The whole teacher table.
        Assert.Equal(0, ItteModosi.ItteT(1).intIndex) : Assert.Equal(4, ItteModosi.ItteT(1).Tbl(1).intRoom)
        Assert.False(ItteModosi.ItteS(1).blnUse)

        ' Copies: changing the tables afterwards leaves the record as it was.
        Define.Class_Renamed(3).iOPT.iNM(1, 1) = 9
        ' These tables are changed only after the record was taken, so the asserts below read the
        ' record's own copies.
        MainAndSub.InClass2020(3).DDHH(1, 1).IntNKJH_AR(1).intNum = 5
        Define.ClassSlots(1).CRLT(0).intC = 99
        Assert.Equal(0, c.Tbl(3).iOPT.iNM(1, 1))
        Assert.Equal(0, ItteModosi.ItteC1(1).Inp(3).DDHH(1, 1).IntNKJH_AR(1).intNum)
        Assert.Equal(4, ItteModosi.ItteJ(1).Jyu(1).CRLT(0).intC)

        ' Past the cap the oldest entries give way; the array grows beyond its first 10 slots.
        MainAndSub.ItteTMAX = 12
        ' The record from move 7 plus moves 8 to 20 makes 14 entries; a cap of 12 keeps moves 9 to
        ' 20 in slots 1 to 12.
        For k As Integer = 8 To 20
            ItteModosi.TesuCNT = k : ItteModosi.sItteT(1)
        Next
        Assert.Equal(12, ItteModosi.ItteT.GetUpperBound(0))
        Assert.Equal(9, ItteModosi.ItteT(1).intTesu) : Assert.Equal(20, ItteModosi.ItteT(12).intTesu)

        ' History off, or a step being taken back: nothing is recorded.
        MainAndSub.subInitTBL()
        Build()
        ' With the history off, ReNumClass still renumbers but leaves every record unused.
        ItteModosi.gintItteFLG = 0
        MainAndSub.ReNumClass(True)
        Assert.Equal(3, Define.ClassSlots(1).CRLT(0).intC)
        Assert.False(ItteModosi.ItteC(1).blnUse) : Assert.False(ItteModosi.ItteJ(1).blnUse) : Assert.False(ItteModosi.ItteT(1).blnUse)
        ' BackFLG = 1 means a step is being taken back, so these recording calls store nothing.
        ItteModosi.gintItteFLG = 1 : Define.BackFLG = 1
        ItteModosi.sItteT(1) : ItteModosi.sItteO()
        Define.BackFLG = 0
        Assert.False(ItteModosi.ItteT(1).blnUse) : Assert.False(ItteModosi.ItteO(1).blnUse)
    End Sub
End Class
