Option Strict Off

Public Class LearnTests
    Inherits TestBase
    Implements IDisposable

    ''' <summary>The windows the learning run leaves open are closed for the next test.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        fmLOG.Instance.Close() : FrmAssistAI.Instance.Close() : frmTenall2.Instance.Close()
        frmTenall2.Instance.Timer1.Enabled = False
        MainForm.Instance.Hide()
    End Sub

    ''' <summary>The messages the last run showed (caption | text).</summary>
    Private Shared ReadOnly Shown As New List(Of String)

    ''' <summary>
    ''' Runs the learning placement through the menu: frmLearnGo gets the passes, the kind, the time
    ''' limit and the two check boxes in its controls and answer (OK or Cancel), each message OK.
    ''' </summary>
    Private Shared Sub Learn(ByVal passes As Integer, ByVal kind As Integer, ByVal seconds As Integer, Optional ByVal answer As DialogResult = DialogResult.OK,
                             Optional ByVal analyse As Boolean = False, Optional ByVal save As Boolean = False, Optional ByVal progress As Integer = 0)
        Define.GintOptLearns = 1 : Define.GintOptLearnType = If(kind = 1, 2, 1) : AIgogo.gintSEIGEN = 5
        Define.gintSINTYOK = progress : Shown.Clear()
        MainForm.Instance.Show()
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   If Not f.Modal Then Continue For
                                   Dim g = TryCast(f, frmLearnGo)
                                   If g IsNot Nothing Then
                                       g.numLearns.Value = passes : g.optType(kind).Checked = True : g.numSeigen.Value = seconds
                                       g.chkAnNOKORI.Checked = analyse : g.chkSave.Checked = save
                                       f.DialogResult = answer
                                   Else
                                       Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       Shown.Add(f.Text & "|" & If(fld Is Nothing, "", fld.GetValue(f))) : f.DialogResult = DialogResult.OK
                                   End If
                                   f.Close()
                                   Exit For
                               Next
                           End Sub
        t.Start()
        TENAOSINEXT.MenuLearnClick()
        t.Stop()
        If answer = DialogResult.OK Then Assert.Equal({passes, kind, seconds}, {Define.GintOptLearns, Define.GintOptLearnType, AIgogo.gintSEIGEN})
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
        Dim dir As String = IO.Path.GetTempPath()
        MainAndSub.gstrDataPathName = dir : MainAndSub.gstrDataFileName = "school.idex"

        Learn(3, 1, 60, save:=True, progress:=1)
        Assert.Equal(0, Define.gintNOKORI)
        NoDoubleBooking()
        Assert.Equal({3, 2, 20}, {Define.ClassSlots(F).intDnum(1), Define.ClassSlots(F).intHnum(1), Define.ClassSlots(F).intNKJH(1).intHOPT})
        Assert.Equal(2, Define.ClassSlots(5).intHnum(2) - Define.ClassSlots(5).intHnum(1) + 1)
        Assert.Equal(Define.ClassSlots(5).intDnum(1), Define.ClassSlots(5).intDnum(2))
        Assert.Equal(dir & "school学習結果.idex", LimitSettings.LearnedSavePath)   ' the best result, beside the timetable
        Assert.True(IO.File.Exists(LimitSettings.LearnedSavePath))
        IO.File.Delete(LimitSettings.LearnedSavePath)
        ' frmTenall2 shows where each run of the pass now stands; after the run its timer leaves the rows as they are
        Dim g As DataGridView = frmTenall2.Instance.grd
        Assert.Equal(TENAOSI.TenaTBLs.Length, g.Rows.Count)
        Assert.All(g.Rows.Cast(Of DataGridViewRow), Sub(r) Assert.NotEqual("", CStr(r.Cells(4).Value)))
        Assert.True(frmTenall2.Instance.Timer1.Enabled)
        g.Rows(0).Cells(4).Value = "選んだ行"
        Dim sw = Diagnostics.Stopwatch.StartNew()
        Do While sw.ElapsedMilliseconds < 1500
            Application.DoEvents()
        Loop
        Assert.Equal("選んだ行", g.Rows(0).Cells(4).Value)

        ' Cancel after a run: the timetable stays as it is (one run lifted by hand)
        AIgogo.sJOutTujyo(1, 1, 1, Define.ClassSlots(1).intDnum(1), Define.ClassSlots(1).intHnum(1))
        MainAndSub.sJSSETALL(False)
        Learn(3, 1, 60, DialogResult.Cancel)
        Assert.Equal({1, 0, 0}, {Define.gintNOKORI, Define.ClassSlots(1).intDnum(1), AIgogo.gintLIMIT})
        MainAndSub.gstrDataPathName = "" : MainAndSub.gstrDataFileName = ""
    End Sub

    ' 3 days × 2 periods, teacher 1 closed on day 1; lesson A of two runs and A2 split off it
    ' (same class, subject and teacher): 同TCL禁止 allows one of them a day, so one stays; as a
    ' double (intSpecialP 1) A may share a day.
    <Fact>
    Public Sub MenuLearnClickKeepsOptionsAndOneRunADay()
        TT.Week(3, 2, 2)
        Define.Teach(1).iOPT.iNM(1, 1) = 0 : Define.Teach(1).iOPT.iNM(1, 2) = 0
        Dim A = TT.Jyu(1, 1, 1, 1, 1, 1)
        Dim A2 = TT.Jyu(1, 1, 1, 1, 1)
        MainAndSub.sJSSETALL(False)
        Learn(1, 3, 60)
        Assert.Equal(1, Define.gintNOKORI)
        Dim days = {A, A, A2}.Select(Function(n, i) Define.ClassSlots(n).intDnum(If(i = 1, 2, 1))).Where(Function(d) d > 0).ToArray
        Assert.Equal(days.Distinct.Count, days.Length)
        Assert.DoesNotContain(1, days)
        Define.ClassSlots(A).intSpecialP = 1
        Learn(1, 3, 60)
        Assert.Equal(0, Define.gintNOKORI)
        Assert.Equal(0, InTeach2020(1).DDHH(1, 1).IntNumZero + InTeach2020(1).DDHH(1, 2).IntNumZero)
    End Sub

    ' 2 days × 2 periods and five periods of one lesson: the check's message comes first; with no
    ' time nothing is placed; else one stays, and is reported in the log and in the counts
    ' FrmAssistAI shows (per pass).
    <Fact>
    Public Sub MenuLearnClickReportsWhatIsLeftWhenThereIsNoRoom()
        TT.Week(2, 2, 2)
        Dim A = TT.Jyu(1, 1, 1, 1, 1, 1, 1, 1, 1)
        gintONAJI = 0                                                        ' 同TCL禁止 off: more than one a day
        fmLOG.Instance.Text1.Text = ""
        Learn(2, 3, 0, analyse:=True)                                        ' no time: nothing placed
        Assert.Equal({5, 0}, {Define.gintNOKORI, AIgogo.gintLIMIT})
        Assert.Equal({"残り駒のチェック|クラス「N1」は、残り駒(5)が空き時間(4)より多いため、全部は配置できません" & vbCrLf,
                      "残り駒のチェック|先生「N1」は、残り駒(5)が空き時間(4)より多いため、全部は配置できません" & vbCrLf}, Shown.Take(2))
        Assert.Contains("中断されたため", fmLOG.Instance.Text1.Text)
        Dim goOn As Boolean = True
        Define.gintShiteFLG = 0 : TENAOSI.TenaTBLMake()
        Assert.Equal(5, TENAOSI.TenaTBLs.Length)
        Assert.Equal(0, LimitSettings.fTuduki2020(0, False, goOn))             ' a pass with no time left
        Assert.False(goOn)
        Learn(2, 3, 60, analyse:=True)
        Assert.Equal(1, Define.gintNOKORI)
        NoDoubleBooking()
        Assert.Contains("残り駒が、1駒あります", fmLOG.Instance.Text1.Text)
        Assert.Equal(2, LimitSettings.AnCountOfClass(1))                     ' one left in each of 2 passes
        Assert.Equal(2, LimitSettings.AnCountOfJUGYO(A))
        Assert.Equal(2, LimitSettings.AnCountOfTeach(1))
        Assert.False(LimitSettings.AnCountOfYohbi.Any)
        Assert.True(FrmAssistAI.Instance.Visible)
        Assert.Contains("N1：1" & vbCrLf, FrmAssistAI.Instance.Text1.Text)               ' per pass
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
        Assert.Equal({0, 1, 1, 2, 2}, {Define.ClassSlots(A).intDnum(1), Define.ClassSlots(B).intDnum(1), Define.ClassSlots(B).intHnum(1), Define.ClassSlots(B).intDnum(2), Define.ClassSlots(C).intHnum(1)})   ' B one run a day (同TCL禁止)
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
