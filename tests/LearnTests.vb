Option Strict Off

Public Class LearnTests
    Inherits TestBase
    Implements IDisposable

    ''' <summary>The windows the learning run leaves open are closed for the next test.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        fmLOG.Instance.Close() : FrmAssistAI.Instance.Close()
        frmTenall2.Instance.Timer1.Enabled = False
    End Sub

    ''' <summary>
    ''' Runs the learning placement: frmLearnGo gets the passes, the kind and the time limit in its
    ''' controls and OK, the closing message OK.
    ''' </summary>
    Private Shared Sub Learn(ByVal passes As Integer, ByVal kind As Integer, ByVal seconds As Integer)
        Define.GintOptLearns = 1 : Define.GintOptLearnType = If(kind = 1, 2, 1) : AIgogo.gintSEIGEN = 5
        Define.gintSINTYOK = 0 : LimitSettings.GintLearnedSave = 0
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   If Not f.Modal Then Continue For
                                   Dim g = TryCast(f, frmLearnGo)
                                   If g IsNot Nothing Then
                                       g.numLearns.Value = passes : g.optType(kind).Checked = True : g.numSeigen.Value = seconds
                                   Else
                                       t.Stop()
                                   End If
                                   f.DialogResult = DialogResult.OK : f.Close()
                                   Exit For
                               Next
                           End Sub
        t.Start()
        TENAOSINEXT.MenuLearnClick()
        Assert.Equal({passes, kind, seconds}, {Define.GintOptLearns, Define.GintOptLearnType, AIgogo.gintSEIGEN})
    End Sub

    Private Shared Sub NoDoubleBooking()
        For Each g In {InClass2020, InRoom2020, InTeach2020}
            For i As Integer = 1 To Define.gintClass
                For d As Integer = 1 To Define.gintDay
                    For h As Integer = 1 To Define.gintHour
                        Assert.True(g(i).DDHH(d, h).IntNumZero <= 1, $"{i} at {d},{h}")
                    Next
                Next
            Next
        Next
    End Sub

    ' 3 days × 2 periods, both classes need all six cells: a group in both classes, a two-period
    ' run, a fixed lesson, teachers shared between the classes.
    <Fact>
    Public Sub MenuLearnClickPlacesEveryLessonWhenThereIsRoom()
        TT.Week(3, 2, 5)
        TT.Jyu(1, 1, 1, 1, 1, 1)                        ' A: class 1, teacher 1
        TT.Jyu(1, 1, 2, 2, 1, 1)                        ' B: class 1, teacher 2
        TT.Jyu(2, 2, 3, 1, 1, 1)                        ' C: class 2, teacher 1
        TT.Jyu(2, 2, 4, 3, 1)                           ' D: class 2, teacher 3
        TT.Jyu(2, 2, 5, 2, 2)                           ' E: class 2, teacher 2, two periods
        Dim F = TT.Jyu(1, 1, 4, 3, 1) : TT.Put(F, 1, 3, 2, True)
        TT.Sen(New Integer(,) {{1, 3, 5, 4}, {2, 4, 5, 5}}, 1)
        MainAndSub.sJSSETALL(False)
        Assert.Equal(9, Define.gintNOKORI)

        Learn(3, 1, 60)
        Assert.Equal(0, Define.gintNOKORI)
        NoDoubleBooking()
        Assert.Equal({3, 2, 20}, {Define.ClassSlots(F).intDnum(1), Define.ClassSlots(F).intHnum(1), Define.ClassSlots(F).intNKJH(1).intHOPT})
        Assert.Equal(2, Define.ClassSlots(5).intHnum(2) - Define.ClassSlots(5).intHnum(1) + 1)
        Assert.Equal(Define.ClassSlots(5).intDnum(1), Define.ClassSlots(5).intDnum(2))
    End Sub

    ' 2 days × 2 periods and five periods of one lesson: with no time nothing is placed; else one
    ' stays, and is reported in the log and in the counts FrmAssistAI shows.
    <Fact>
    Public Sub MenuLearnClickReportsWhatIsLeftWhenThereIsNoRoom()
        TT.Week(2, 2, 2)
        Dim A = TT.Jyu(1, 1, 1, 1, 1, 1, 1, 1, 1)
        Define2.GintLearnAnNOKORI = 1
        fmLOG.Instance.Text1.Text = ""
        Learn(2, 3, 0)                                                       ' no time: nothing placed
        Assert.Equal({5, 0}, {Define.gintNOKORI, AIgogo.gintLIMIT})
        Assert.Contains("中断されたため", fmLOG.Instance.Text1.Text)
        Dim goOn As Boolean = True
        Define.gintShiteFLG = 0 : TENAOSI.TenaTBLMake()
        Assert.Equal(5, TENAOSI.TenaTBLs.Length)
        Assert.Equal(0, LimitSettings.fTuduki2020(0, False, goOn))             ' a pass with no time left
        Assert.False(goOn)
        Learn(2, 3, 60)
        Assert.Equal(1, Define.gintNOKORI)
        NoDoubleBooking()
        Assert.Contains("残り駒が、1駒あります", fmLOG.Instance.Text1.Text)
        Assert.Equal(2, LimitSettings.AnCountOfClass(1))                     ' one left in each of 2 passes
        Assert.Equal(2, LimitSettings.AnCountOfJUGYO(A))
        Assert.Equal(2, LimitSettings.AnCountOfTeach(1))
        Assert.False(LimitSettings.AnCountOfYohbi.Any)
    End Sub

    <Fact>
    Public Sub HomeroomTypeLessonsArePlacedFirst()
        TT.Week(2, 2, 3)
        Define.Lesson(2).strName = "道徳" : Define.Lesson(3).strName = "自習" : MainAndSub.GSTRLHRname = "自習"
        Dim A = TT.Jyu(1, 1, 1, 1, 1)
        Dim B = TT.Jyu(1, 1, 2, 2, 1, 1)
        Dim C = TT.Jyu(2, 2, 3, 1, 1)
        Dim D = TT.Jyu(2, 2, 3, 3, 1) : TT.Put(D, 1, 1, 1)
        MainAndSub.sJSSETALL(False)
        AIgogo.sJSLHRsetALL()
        Assert.Equal({0, 1, 1, 1, 2}, {Define.ClassSlots(A).intDnum(1), Define.ClassSlots(B).intDnum(1), Define.ClassSlots(B).intHnum(1), Define.ClassSlots(B).intDnum(2), Define.ClassSlots(C).intHnum(1)})
        Assert.Equal(1, Define.gintNOKORI)
        MainAndSub.GSTRLHRname = ""
    End Sub

    ' The best placement of a run is kept (and saved); a worse pass is replaced by it.
    <Fact>
    Public Sub AlwaysThisKeepsTheBestPlacement()
        TT.Week(2, 2, 2)
        Dim A = TT.Jyu(1, 1, 1, 1, 1, 1, 1) : TT.Put(A, 1, 1, 1) : TT.Put(A, 2, 2, 2)
        MainAndSub.sJSSETALL(False)
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "learned-issue9.idex")
        LimitSettings.GintLearnedSave = 1 : LimitSettings.LearnedSavePath = path : LimitSettings.BolLearnSaved = False
        LimitSettings.AnDictionaryClear()
        LimitSettings.AlwaysThis(0)
        Assert.True(LimitSettings.BolLearnSaved)
        Define.ClassSlots(A).intDnum(2) = 0
        Assert.Equal(0, MainAndSub.funGetIdeFile(path))                       ' a timetable file
        Assert.Equal(2, Define.ClassSlots(A).intDnum(2))
        TENAOSINEXT.AllOut(False, True, False) : MainAndSub.sJSSETALL(False)   ' a worse pass
        LimitSettings.AlwaysThis(0)
        Assert.Equal({1, 1, 2, 2, 1}, {Define.ClassSlots(A).intDnum(1), Define.ClassSlots(A).intHnum(1), Define.ClassSlots(A).intDnum(2), Define.ClassSlots(A).intHnum(2), Define.gintNOKORI})
        Assert.Equal(2, InClass2020(1).DDHH(2, 2).IntNumZero + InClass2020(1).DDHH(1, 1).IntNumZero)
        LimitSettings.GintLearnedSave = 0 : IO.File.Delete(path)
    End Sub

    <Fact>
    Public Sub AllOutKeepsMaskedFixedAndInTypeThreeTheRuns()
        TT.Week(3, 3, 3)
        Dim A = TT.Jyu(1, 1, 1, 1, 1) : TT.Put(A, 1, 1, 1)                   ' ordinary: cleared
        Dim B = TT.Jyu(1, 1, 1, 1, 1) : TT.Put(B, 1, 1, 2, True)             ' fixed: kept
        Dim C = TT.Jyu(2, 2, 2, 2, 1) : TT.Put(C, 1, 2, 1)                   ' under the mask: kept
        Dim D = TT.Jyu(2, 2, 2, 2, 2) : TT.Put(D, 1, 3, 1)                   ' a run: kept by type 3 only
        Dim E = TT.Jyu(3, 3, 3, 3, 1) : TT.Put(E, 1, 1, 1)                   ' masked teacher: kept
        Dim S = TT.Sen(New Integer(,) {{1, 1, 1, 1}}, 1, 1)
        Define.Sentaku(S).intDnum(1) = 1 : Define.Sentaku(S).intHnum(1) = 3   ' group: cleared
        Define.Sentaku(S).intDnum(2) = 3 : Define.Sentaku(S).intHnum(2) = 3 : Define.Sentaku(S).intNKJH(2).intHOPT = 40
        Define.gintMASK.iNM(0, 0) = 1 : Define.gintMASK.iNM(2, 1) = 1
        Define.gintTeachMASK = 1 : Define.Teach(3).optMASK = 1

        TENAOSINEXT.AllOut(False, True, True)
        Assert.Equal({0, 1, 2, 3, 1}, {A, B, C, D, E}.Select(Function(n) Define.ClassSlots(n).intDnum(1)).ToArray)
        Assert.Equal(1, Define.Sentaku(S).intDnum(1))
        TENAOSINEXT.AllOut(True, True, False)
        Assert.Equal({0, 1, 2, 0, 1}, {A, B, C, D, E}.Select(Function(n) Define.ClassSlots(n).intDnum(1)).ToArray)
        Assert.Equal(0, Define.ClassSlots(D).intDnum(2))
        Assert.Equal({0, 3}, {Define.Sentaku(S).intDnum(1), Define.Sentaku(S).intDnum(2)})
    End Sub
End Class
