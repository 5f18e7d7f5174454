Option Strict Off

''' <summary>A small timetable of our own: days × hours, numbered classes/rooms/subjects/teachers and lessons.</summary>
Friend Module TT
    ''' <summary>days × hours, every cell of the base grid open.</summary>
    Sub OpenWeek(ByVal days As Integer, ByVal hours As Integer)
        Define.gintDay = days : Define.gintHour = hours
        gintKihon.Initialize()
        For d As Integer = 1 To days
            For h As Integer = 1 To hours
                gintKihon.iNM(d, h) = 1
            Next
        Next
    End Sub

    Sub Week(ByVal days As Integer, ByVal hours As Integer, ByVal n As Integer)
        OpenWeek(days, hours) : Define.gintMASK.Initialize()
        Define.gintClass = n : Define.gintRoom = n : Define.gintLesson = n : Define.gintTeach = n
        ReDim Define.Class_Renamed(n), Define.Room(n), Define.Lesson(n), Define.Teach(n)
        For Each a In {Define.Class_Renamed, Define.Room, Define.Lesson, Define.Teach}
            Define.InitTbClass(a)
            For i As Integer = 1 To n
                a(i).intNum = i : a(i).strName = "N" & i : a(i).iOPT.iNM = CType(gintKihon.iNM.Clone, Integer(,))
            Next
        Next
        ReDim InClass2020(n), InRoom2020(n), InLesson2020(n), InTeach2020(n)
        Define.gintJyugyo = 0 : ReDim Define.ClassSlots(0) : Define.ClassSlots(0).Initialize()
        Define.gintSJyugyo = 0 : ReDim Define.Sentaku(0) : Define.Sentaku(0).Initialize()
        Define.gintCHUDAN = 0 : Define.gintSIKO = 4 : TENAOSI.TeachTeNaMode = 0 : TENAOSINEXT.PhaseOfTeian = 0
        Define.gintTeachMASK = 0 : Define.gintClassMASK = 0 : Define.gintLessonMASK = 0 : gintONAJI = 1
    End Sub

    ''' <summary>Lesson with class/room/subject/teacher and runs of the given lengths (unplaced); returns its number.</summary>
    Function Jyu(ByVal c As Integer, ByVal r As Integer, ByVal l As Integer, ByVal t As Integer, ByVal ParamArray lens() As Integer) As Integer
        Define.gintJyugyo += 1
        Dim n As Integer = Define.gintJyugyo
        ReDim Preserve Define.ClassSlots(n)
        Define.ClassSlots(n).Initialize()
        Define.ClassSlots(n).intNum = n
        Define.ClassSlots(n).CRLT(0) = New Define2.ClassRoomSlot With {.intC = c, .intR = r, .intL = l, .intT = t}
        Runs(Define.ClassSlots(n), n, 10, lens)
        Return n
    End Function

    ''' <summary>Group whose entries (class, room, subject, teacher) all take part in every period.</summary>
    Function Sen(ByVal crlt(,) As Integer, ByVal ParamArray lens() As Integer) As Integer
        Define.gintSJyugyo += 1
        Dim n As Integer = Define.gintSJyugyo
        ReDim Preserve Define.Sentaku(n)
        Define.Sentaku(n).Initialize()
        Define.Sentaku(n).intNum = n
        Define.Sentaku(n).intCRLTMAX = crlt.GetLength(0)
        For m As Integer = 1 To crlt.GetLength(0)
            Define.Sentaku(n).CRLT(m) = New Define2.ClassRoomSlot With {.intC = crlt(m - 1, 0), .intR = crlt(m - 1, 1), .intL = crlt(m - 1, 2), .intT = crlt(m - 1, 3), .jFlg = New String("○"c, 32).ToCharArray}
        Next
        Runs(Define.Sentaku(n), n, 30, lens)
        Return n
    End Function

    Private Sub Runs(ByRef j As Define2.TblAllJYUGYO, ByVal n As Integer, ByVal hopt As Integer, ByVal lens() As Integer)
        Dim e As Integer = 0
        For Each ln As Integer In lens
            Dim first As Integer = e + 1
            For k As Integer = 0 To ln - 1
                e += 1
                j.intNKJH(e) = New Define2.tblNKJH With {.intNum = n, .intJnum = first, .intKnum = e,
                    .intHOPT = hopt + If(ln = 1, 0, If(k = 0, 1, If(k = ln - 1, 3, 2)))}
            Next
        Next
        j.numMAX = e
    End Sub

    ''' <summary>Puts the run starting at entry e of lesson n at (d, h); fixed adds 10 to its codes.</summary>
    Sub Put(ByVal n As Integer, ByVal e As Integer, ByVal d As Integer, ByVal h As Integer, Optional ByVal fixed As Boolean = False)
        Dim k As Integer = 0
        For x As Integer = 1 To Define.ClassSlots(n).numMAX
            If Define.ClassSlots(n).intNKJH(x).intJnum = e Then
                Define.ClassSlots(n).intDnum(x) = d : Define.ClassSlots(n).intHnum(x) = h + k : k += 1
                If fixed Then Define.ClassSlots(n).intNKJH(x).intHOPT += 10
            End If
        Next
    End Sub

    Function Run(ByVal sj As Integer, ByVal n As Integer, ByVal j As Integer) As TENAOSI.tblTEIAN
        Return New TENAOSI.tblTEIAN With {.intSJ = sj, .intNum = n, .intJnum = j, .intKnum = j, .intLEN = LimitSettings.fRunLen(sj, n, j)}
    End Function

    ''' <summary>Every placement and every grid cell as text, to see that nothing changed.</summary>
    Function State() As String
        Dim sb As New System.Text.StringBuilder
        For Each a In {Define.ClassSlots, Define.Sentaku}
            For i As Integer = 1 To a.Length - 1
                For e As Integer = 1 To a(i).numMAX
                    sb.Append(a(i).intDnum(e) & "," & a(i).intHnum(e) & "," & a(i).intNKJH(e).intHOPT & ";")
                Next
            Next
        Next
        For Each g In {InClass2020, InRoom2020, InLesson2020, InTeach2020}
            For i As Integer = 1 To Define.gintClass
                For d As Integer = 1 To Define.gintDay
                    For h As Integer = 1 To Define.gintHour
                        With g(i).DDHH(d, h)
                            sb.Append("|" & .IntNumZero)
                            For w As Integer = 1 To .IntNumZero
                                sb.Append(":" & .IntNKJH_AR(w).intNum & "." & .IntNKJH_AR(w).intJnum & "." & .IntNKJH_AR(w).intHOPT)
                            Next
                        End With
                    Next
                Next
            Next
        Next
        Return sb.ToString
    End Function

    Function Grid() As LimitSettings.INMSet()()
        Dim g(Define.gintDay)() As LimitSettings.INMSet
        For d As Integer = 0 To Define.gintDay
            g(d) = New LimitSettings.INMSet(Define.gintHour) {}
            For h As Integer = 0 To Define.gintHour
                g(d)(h) = New LimitSettings.INMSet(True)
            Next
            g(d)(0).RType = -1
        Next
        Return g
    End Function
End Module

Public Class ChainTests
    Inherits TestBase

    ' 2 days × 3 periods. X (class 1, teacher 1) is unplaced; teacher 1 teaches P in class 2 at
    ' (1,1) and (1,3) and a fixed Q at (1,2); class 1 holds Z at (1,3) and a fixed F all of day 2.
    <Fact>
    Public Sub STeianGONextFindsCellsByMovingBlockersAndLeavesAllAsItWas()
        TT.Week(2, 3, 4)
        Dim X = TT.Jyu(1, 1, 1, 1, 1)
        Dim P = TT.Jyu(2, 2, 2, 1, 1, 1) : TT.Put(P, 1, 1, 1) : TT.Put(P, 2, 1, 3)
        Dim Q = TT.Jyu(2, 2, 3, 1, 1) : TT.Put(Q, 1, 1, 2, True)
        Dim Z = TT.Jyu(1, 3, 4, 3, 1) : TT.Put(Z, 1, 1, 3)
        Dim F = TT.Jyu(1, 3, 4, 2, 1, 1, 1) : TT.Put(F, 1, 2, 1, True) : TT.Put(F, 2, 2, 2, True) : TT.Put(F, 3, 2, 3, True)
        Dim Y = TT.Jyu(2, 1, 1, 4, 1)
        MainAndSub.sJSSETALL(False)
        Dim before As String = TT.State()

        Dim run = TT.Run(1, X, 1), anAri As New Define.AssignmentGrid(True), ANN, ANN2 As Integer
        TENAOSINEXT.STeianGONext(run, anAri, ANN, ANN2)
        Assert.Equal(before, TT.State())
        Assert.Equal(2, ANN)
        Assert.Equal(0, anAri.iNM(1, 1))                      ' P moves to day 2
        Assert.Equal(0, anAri.iNM(1, 3))                      ' Z and P's second run both move
        Assert.Equal(LimitSettings.NG_KOTEI, anAri.iNM(1, 2)) ' only the fixed Q blocks it
        Assert.Equal(LimitSettings.NG_KOTEI, anAri.iNM(2, 1))
        Dim nodes = TENAOSI.TeNA.Skip(1).Take(TENAOSI.TeNAMAX).ToList()
        Assert.Contains(nodes, Function(n) n.intLEVEL = 1 AndAlso n.Teian = run AndAlso n.intDD = 1 AndAlso n.intHH = 1)
        Assert.Contains(nodes, Function(n) n.intLEVEL = 1 AndAlso n.Teian = run AndAlso n.intDD = 1 AndAlso n.intHH = 3)
        Assert.DoesNotContain(nodes, Function(n) n.intDD = 1 AndAlso n.intHH = 2 AndAlso n.intLEVEL = 1)
        Assert.Contains(nodes, Function(n) n.BolEnd AndAlso n.intLEVEL = 3 AndAlso n.intDD = 2)  ' X, then Z/P, then the other

        run = TT.Run(1, Y, 1)
        TENAOSINEXT.STeianGONext(run, anAri, ANN, ANN2)
        Assert.Equal(before, TT.State())
        Assert.Equal(0, anAri.iNM(2, 2))
        Assert.Contains(TENAOSI.TeNA.Take(TENAOSI.TeNAMAX + 1), Function(n) n.BolEnd AndAlso n.intLEVEL = 1 AndAlso n.intDD = 2 AndAlso n.intHH = 2)

        ' With one lesson left the search may go two levels deeper than gintSIKO (4), and stays so after
        ' trying a chain that lifted two lessons at once: X to (2,2) moves five lessons in turn.
        TT.Week(2, 4, 6)
        X = TT.Jyu(1, 1, 1, 1, 1)
        For Each s In "5113 6122 2114 2313 1221 3413 5124 2521 1111 2522 5421 3112".Split(" "c)  ' class, teacher, day, hour
            TT.Put(TT.Jyu(Val(s(0)), Val(s(0)), Val(s(1)), Val(s(1)), 1), 1, Val(s(2)), Val(s(3)))
        Next
        MainAndSub.sJSSETALL(False)
        TENAOSINEXT.STeianGONext(TT.Run(1, X, 1), anAri, ANN, ANN2)
        Assert.Contains(TENAOSI.TeNA.Skip(1).Take(TENAOSI.TeNAMAX), Function(n) n.intLEVEL = 6 AndAlso n.BolEnd)

        ' 講師モード with the day/hour limit on all lessons: X leaves (1,1) for P's cell, and P may not
        ' take X's old cell, in band mode too.
        TT.Week(1, 2, 2)
        X = TT.Jyu(1, 1, 1, 1, 1) : TT.Put(X, 1, 1, 1)
        P = TT.Jyu(2, 2, 2, 1, 1) : TT.Put(P, 1, 1, 2)
        MainAndSub.sJSSETALL(False)
        TENAOSI.TeachTeNaMode = 1 : PrintSettings.gintOBIFLG = 1
        LimitSettings.F_Bol_LimitDH = True : LimitSettings.F_Bol_LimitAll = True
        run = TT.Run(1, X, 1) : run.intSDD = 1 : run.intSHH = 1
        TENAOSINEXT.STeianGONext(run, anAri, ANN, ANN2)
        Assert.DoesNotContain(TENAOSI.TeNA.Skip(1).Take(TENAOSI.TeNAMAX), Function(n) n.intLEVEL = 2 AndAlso n.intDD = 1 AndAlso n.intHH = 1)
    End Sub

    ' The rules of one cell: whole run must fit, lesson options, mask, group entries, chain refusal,
    ' and a cell the caller set to -1.
    <Fact>
    Public Sub CellChecksFollowTheRules()
        TT.Week(2, 3, 4)
        Dim A = TT.Jyu(1, 1, 1, 1, 2)                 ' a two-period run
        Dim B = TT.Jyu(2, 2, 2, 2, 1, 1) : TT.Put(B, 1, 1, 1) : TT.Put(B, 2, 2, 1)
        Dim G = TT.Sen(New Integer(,) {{1, 3, 3, 3}, {2, 4, 4, 4}}, 1)
        MainAndSub.sJSSETALL(False)
        gintKihon.iNM(2, 3) = 0

        Dim g1 = TT.Grid()
        g1(1)(2).RType = -1
        Assert.Equal(2, LimitSettings.fChkJ2020Next(TT.Run(1, A, 1), g1))     ' (1,1) and (2,1)
        Assert.Equal(-1, g1(1)(2).RType)                                      ' kept
        Assert.Equal(LimitSettings.NG_KIHON, g1(1)(3).ToIntegerAI())           ' runs past the day
        Assert.Equal(LimitSettings.NG_KIHON, g1(2)(2).ToIntegerAI())           ' (2,3) not in the week

        Dim gs = TT.Grid()                                                     ' group: classes 1 and 2
        Assert.Equal(3, LimitSettings.fChkS2020Next(TT.Run(2, G, 1), gs))
        Assert.Equal(1, gs(1)(1).RType)
        Assert.True(TT.Run(1, B, 1) = gs(1)(1).Goteians.Single())
        Assert.Equal(1, gs(1)(1).Goteians(0).intSDD)
        Assert.Equal(20, gs(1)(1).ToIntegerAI())

        Define.ClassSlots(A).iOPT(1, 1) = 0                                    ' lesson's own option
        Define.gintMASK.iNM(0, 0) = 1 : Define.gintMASK.iNM(2, 1) = 1          ' B's second run held
        Dim g2 = TT.Grid()
        LimitSettings.fChkJ2020Next(TT.Run(1, A, 1), g2)
        Assert.Equal(LimitSettings.NG_OPT, g2(1)(1).ToIntegerAI())
        Dim g3 = TT.Grid()
        LimitSettings.fChkS2020Next(TT.Run(2, G, 1), g3)
        Assert.Equal(LimitSettings.NG_MASK, g3(2)(1).ToIntegerAI())
        Assert.Equal(20, g3(1)(1).ToIntegerAI())

        TENAOSI.TELVL(1) = TT.Run(1, B, 1) : TENAOSI.TenaLEVEL = 2            ' B's run is in the chain
        Dim g4 = TT.Grid()
        LimitSettings.fChkS2020AutoNext(TT.Run(2, G, 1), g4)
        Assert.Equal(LimitSettings.NG_CHAIN, g4(1)(1).ToIntegerAI())
        TENAOSI.TenaLEVEL = 1
    End Sub
End Class
