Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>
''' Cell checks for the chain search, the limited day/hour settings and the learning run's
''' bookkeeping.
''' </summary>
Public Module LimitSettings
    Public F_CRLT_LimitDHCRLT As Define2.ClassRoomSlot
    Public F_Bol_LimitAll, F_Bol_LimitDH As Boolean
    Public F_Int_LimitDHType, F_Int_LimitAlwaysViewUI, GInt_DoNotShowRedYellow As Integer
    ''' <summary>Passes asked for in this learning run (FrmAssistAI divides the counts by it).</summary>
    Public AnIntOptLearns As Integer
    ''' <summary>Above 0: AlwaysThis writes each better result to LearnedSavePath.</summary>
    Public GintLearnedSave As Integer
    Public LearnedSavePath As String = ""
    Public BolLearnSaved As Boolean
    ''' <summary>Remaining runs summed over the passes, by class, group entry (group * 100 + entry), grade (gstrNEN index), lesson, group, teacher and day closed to them.</summary>
    Public AnCountOfClass As New Dictionary(Of Integer, Integer)
    Public AnCountOfCRLT As New Dictionary(Of Integer, Integer)
    Public AnCountOfGakunen As New Dictionary(Of Integer, Integer)
    Public AnCountOfJUGYO As New Dictionary(Of Integer, Integer)
    Public AnCountOfSentaku As New Dictionary(Of Integer, Integer)
    Public AnCountOfTeach As New Dictionary(Of Integer, Integer)
    Public AnCountOfYohbi As New Dictionary(Of Integer, Integer)
    ''' <summary>Class-lesson runs / group runs placed in the current pass.</summary>
    Public JyuDoSTK As New Stack(Of TENAOSI.tblTEIAN)
    Public SenDoSTK As New Stack(Of TENAOSI.tblTEIAN)

    ' 不可の理由（INMSet.BolAR の添字）。51 制限曜日時限、62 元の位置は呼出し側が立てる
    Public Const NG_KIHON As Integer = 1   ' 基本時間外、または連続が日の終わりを越える
    Public Const NG_OPT As Integer = 2     ' 授業自身、またはそのクラス・教室・科目・先生のオプション(iOPT)
    Public Const NG_MASK As Integer = 3    ' マスクで固定された駒
    Public Const NG_KOTEI As Integer = 4   ' 確定（固定）駒
    Public Const NG_CHAIN As Integer = 5   ' 連鎖中・スタック上の駒を動かすことになる
    Public Const NG_ONAJI As Integer = 6   ' 同TCL禁止：同じ日に同じクラス・科目・先生の別の駒がある

    ' 学習中の最良の配置（AlwaysThis）
    Private BestNOKORI As Integer = -1
    Private BestJD()(), BestJH()(), BestSD()(), BestSH()() As Integer

    ''' <summary>
    ''' One candidate cell. Nothing is a free cell; RType 0 free, 1 blocked only by runs that may
    ''' be moved (listed in Goteians), -1 not possible.
    ''' </summary>
    Public Structure INMSet
        Public RType As Integer
        Public Goteians() As TENAOSI.tblTEIAN
        Public BolAR() As Boolean
        Public Bol62 As Boolean

        Public Sub New(ByVal init As Boolean)
            RType = 0
            Goteians = Nothing
            Bol62 = False
            If init Then BolAR = New Boolean(62) {}
        End Sub

        ''' <summary>
        ''' The cell's code in anAri: 0 free; 20 blocked by movable class lessons, 22 when a group is
        ''' among them; for a cell not possible the first reason flagged in BolAR (1..5, 51, 62),
        ''' else 99.
        ''' </summary>
        Public Function ToIntegerAI() As Integer
            Select Case RType
                Case 0
                    Return 0
                Case 1
                    If Goteians IsNot Nothing Then
                        For Each g As TENAOSI.tblTEIAN In Goteians
                            If g.intSJ = 2 Then Return 22
                        Next
                    End If
                    Return 20
                Case Else
                    If BolAR IsNot Nothing Then
                        For i As Integer = 1 To UBound(BolAR)
                            If BolAR(i) Then Return i
                        Next
                    End If
                    If Bol62 Then Return 62
                    Return 99
            End Select
        End Function
    End Structure

    ''' <summary>Top-level check for a class-lesson run: fills ttARNOT, returns the free cells.</summary>
    Public Function fChkJ2020Next(ByRef wkTJ As TENAOSI.tblTEIAN, ByRef ttARNOT As INMSet()()) As Integer
        Return fChk2020(wkTJ, ttARNOT, False)
    End Function

    ''' <summary>Top-level check for an elective-group run.</summary>
    Public Function fChkS2020Next(ByRef wkTJ As TENAOSI.tblTEIAN, ByRef ttARNOT As INMSet()()) As Integer
        Return fChk2020(wkTJ, ttARNOT, False)
    End Function

    ''' <summary>Check inside the chain search: also refuses lifting a run of the chain or stack.</summary>
    Public Function fChkJ2020Auto(ByRef wkTJ As TENAOSI.tblTEIAN, ByRef ttARNOT As INMSet()()) As Integer
        Return fChk2020(wkTJ, ttARNOT, True)
    End Function

    Public Function fChkS2020AutoNext(ByRef wkTJ As TENAOSI.tblTEIAN, ByRef ttARNOT As INMSet()()) As Integer
        Return fChk2020(wkTJ, ttARNOT, True)
    End Function

    ''' <summary>
    ''' Every day/hour where the whole run (intLEN periods from that hour) fits: -1 where the base
    ''' grid, the options of the lesson and of its classes/rooms/subjects/teachers, 同TCL禁止, the
    ''' mask or a fixed lesson forbids it (or, in the chain, it
    ''' would lift a run of the chain or the stack); 0 where class, room and teacher are free; 1
    ''' with the blocking runs in Goteians otherwise. A cell already -1 stays -1.
    ''' </summary>
    Private Function fChk2020(ByRef wkTJ As TENAOSI.tblTEIAN, ByRef ttARNOT As INMSet()(), ByVal bolAuto As Boolean) As Integer
        Dim intFree As Integer = 0
        Dim d As Integer, h As Integer, k As Integer, intNG As Integer
        Dim intLEN As Integer = Math.Max(wkTJ.intLEN, 1)
        Dim lst As New List(Of TENAOSI.tblTEIAN)
        For d = 1 To Define.gintDay
            For h = 1 To Define.gintHour
                If ttARNOT(d)(h).RType = -1 Then Continue For
                lst.Clear()
                intNG = 0
                If h + intLEN - 1 > Define.gintHour Then intNG = NG_KIHON
                For k = 0 To intLEN - 1
                    If intNG <> 0 Then Exit For
                    intNG = fCellNG(wkTJ, wkTJ.intJnum + k, d, h + k, lst, bolAuto)
                Next
                If intNG <> 0 Then
                    ttARNOT(d)(h).RType = -1
                    ttARNOT(d)(h).Goteians = Nothing
                    If ttARNOT(d)(h).BolAR Is Nothing Then ttARNOT(d)(h).BolAR = New Boolean(62) {}
                    ttARNOT(d)(h).BolAR(intNG) = True
                ElseIf lst.Count = 0 Then
                    ttARNOT(d)(h).RType = 0
                    ttARNOT(d)(h).Goteians = Nothing
                    intFree += 1
                Else
                    ttARNOT(d)(h).RType = 1
                    ttARNOT(d)(h).Goteians = lst.ToArray()
                End If
            Next
        Next
        Return intFree
    End Function

    ''' <summary>
    ''' One period (entry e of the run at day d, hour hh): the reason it is not possible, or 0 with
    ''' the runs holding its class, room or teacher added to lst.
    ''' </summary>
    Private Function fCellNG(ByRef wkTJ As TENAOSI.tblTEIAN, ByVal e As Integer, ByVal d As Integer, ByVal hh As Integer,
                             ByVal lst As List(Of TENAOSI.tblTEIAN), ByVal bolAuto As Boolean) As Integer
        If gintKihon.iNM(d, hh) <= 0 Then Return NG_KIHON
        Dim wkJ As Define2.TblAllJYUGYO = If(wkTJ.intSJ = 1, Define.ClassSlots(wkTJ.intNum), Define.Sentaku(wkTJ.intNum))
        If wkJ.iOPT IsNot Nothing AndAlso d <= UBound(wkJ.iOPT, 1) AndAlso hh <= UBound(wkJ.iOPT, 2) Then
            If wkJ.iOPT(d, hh) <= 0 Then Return NG_OPT
        End If
        Dim intNG As Integer
        For Each c As Define2.ClassRoomSlot In fCRLTsOf(wkTJ.intSJ, wkTJ.intNum, e)
            If fOptNG(Define.Class_Renamed, c.intC, d, hh) OrElse fOptNG(Define.Room, c.intR, d, hh) OrElse
                fOptNG(Define.Lesson, c.intL, d, hh) OrElse fOptNG(Define.Teach, c.intT, d, hh) Then Return NG_OPT
            If wkTJ.intSJ = 1 AndAlso gintONAJI > 0 AndAlso wkJ.intSpecialP <> 1 AndAlso fBolOnajiDay(wkTJ, c, d) Then Return NG_ONAJI
            intNG = fGridNG(wkTJ, InClass2020, c.intC, d, hh, lst, bolAuto)
            If intNG = 0 Then intNG = fGridNG(wkTJ, InRoom2020, c.intR, d, hh, lst, bolAuto)
            If intNG = 0 Then intNG = fGridNG(wkTJ, InTeach2020, c.intT, d, hh, lst, bolAuto)
            If intNG <> 0 Then Return intNG
        Next
        Return 0
    End Function

    ''' <summary>The cell is closed (0 or less) in the option grid of row idx (0 = none) of a class/room/subject/teacher table.</summary>
    Private Function fOptNG(ByVal tbl() As tblClass, ByVal idx As Integer, ByVal d As Integer, ByVal hh As Integer) As Boolean
        If idx <= 0 OrElse idx > UBound(tbl) OrElse tbl(idx).iOPT.iNM Is Nothing Then Return False
        Return tbl(idx).iOPT.iNM(d, hh) <= 0
    End Function

    ''' <summary>
    ''' 同TCL禁止: day d of the class already holds another run of a lesson with the same class,
    ''' subject and teacher (the lesson itself, or a row split off it by fJSplit).
    ''' </summary>
    Private Function fBolOnajiDay(ByRef wkTJ As TENAOSI.tblTEIAN, ByVal c As Define2.ClassRoomSlot, ByVal d As Integer) As Boolean
        If c.intC <= 0 OrElse c.intC > UBound(InClass2020) OrElse InClass2020(c.intC).DDHH Is Nothing Then Return False
        For h As Integer = 1 To Define.gintHour
            Dim cell As Define2.tblINDH2020 = InClass2020(c.intC).DDHH(d, h)
            For w As Integer = 1 To cell.IntNumZero
                Dim x As Define2.tblNKJH = cell.IntNKJH_AR(w)
                If x.intNum <= 0 OrElse x.intHOPT > 29 OrElse (x.intNum = wkTJ.intNum AndAlso x.intJnum = wkTJ.intJnum) Then Continue For
                If Define.ClassSlots(x.intNum).CRLT(0).intL = c.intL AndAlso Define.ClassSlots(x.intNum).CRLT(0).intT = c.intT Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>The class/room/subject/teacher rows taking part in entry e of a lesson or group.</summary>
    Friend Function fCRLTsOf(ByVal sj As Integer, ByVal num As Integer, ByVal e As Integer) As List(Of Define2.ClassRoomSlot)
        Dim lst As New List(Of Define2.ClassRoomSlot)
        If sj = 1 Then
            lst.Add(Define.ClassSlots(num).CRLT(0))
        Else
            For m As Integer = 1 To Define.Sentaku(num).intCRLTMAX
                Dim f() As Char = Define.Sentaku(num).CRLT(m).jFlg
                If f IsNot Nothing AndAlso e >= 1 AndAlso e <= f.Length AndAlso f(e - 1) = "○"c Then lst.Add(Define.Sentaku(num).CRLT(m))
            Next
        End If
        Return lst
    End Function

    Private Function fGridNG(ByRef wkTJ As TENAOSI.tblTEIAN, ByVal grid() As InputRecord, ByVal idx As Integer, ByVal d As Integer, ByVal hh As Integer,
                             ByVal lst As List(Of TENAOSI.tblTEIAN), ByVal bolAuto As Boolean) As Integer
        If grid Is Nothing OrElse idx <= 0 OrElse idx > UBound(grid) OrElse grid(idx).DDHH Is Nothing Then Return 0
        Dim cell As Define2.tblINDH2020 = grid(idx).DDHH(d, hh)
        Dim w As Integer, tb As TENAOSI.tblTEIAN
        For w = 1 To cell.IntNumZero
            Dim x As Define2.tblNKJH = cell.IntNKJH_AR(w)
            If x.intNum <= 0 Then Continue For
            tb.intSJ = If(x.intHOPT > 29, 2, 1)
            tb.intNum = x.intNum
            tb.intJnum = x.intJnum
            If tb = wkTJ Then Continue For
            If (x.intHOPT >= 20 AndAlso x.intHOPT < 30) OrElse x.intHOPT >= 40 Then Return NG_KOTEI
            tb.intKnum = x.intJnum
            tb.intLEN = fRunLen(tb.intSJ, tb.intNum, tb.intJnum)
            tb.intSDD = d
            tb.intSHH = If(tb.intSJ = 1, Define.ClassSlots(tb.intNum), Define.Sentaku(tb.intNum)).intHnum(tb.intJnum)
            If tb.intSHH <= 0 Then tb.intSHH = hh - (x.intKnum - x.intJnum)
            If fBolHeld(tb) Then Return NG_MASK
            If bolAuto AndAlso fBolInChain(tb) Then Return NG_CHAIN
            If Not lst.Exists(Function(g) g = tb) Then lst.Add(tb)
        Next
        Return 0
    End Function

    ''' <summary>A lesson / group with the keys sJSSETALL needs to place it (as NOKORI lists it).</summary>
    Friend Function fBolCanPlace(ByVal sj As Integer, ByVal i As Integer) As Boolean
        If sj = 1 Then
            With Define.ClassSlots(i).CRLT(0)
                Return Not (.intC = 0 OrElse (.intR = 0 AndAlso gSPFlg2 < 5) OrElse .intL = 0 OrElse (.intT = 0 AndAlso gSPFlg < 5))
            End With
        End If
        If Define.Sentaku(i).intCRLTMAX <= 0 Then Return False
        For m As Integer = 1 To Define.Sentaku(i).intCRLTMAX
            With Define.Sentaku(i).CRLT(m)
                If .intC = 0 OrElse (.intR = 0 AndAlso gSPFlg2 = 0) OrElse .intL = 0 OrElse (.intT = 0 AndAlso gSPFlg = 0) Then Return False
            End With
        Next
        Return True
    End Function

    ''' <summary>Entries of a lesson or group sharing the run number jnum.</summary>
    Friend Function fRunLen(ByVal sj As Integer, ByVal num As Integer, ByVal jnum As Integer) As Integer
        Dim wkJ As Define2.TblAllJYUGYO = If(sj = 1, Define.ClassSlots(num), Define.Sentaku(num))
        Dim n As Integer = 0
        For e As Integer = 1 To wkJ.numMAX
            If wkJ.intNKJH(e).intJnum = jnum Then n += 1
        Next
        Return Math.Max(n, 1)
    End Function

    ''' <summary>A placed run the mask holds (as AllOut keeps it): its cells, or its class/teacher/subject.</summary>
    Private Function fBolHeld(ByRef tb As TENAOSI.tblTEIAN) As Boolean
        Dim k As Integer
        For k = 0 To tb.intLEN - 1
            If Define.gintMASK.iNM IsNot Nothing AndAlso Define.gintMASK.iNM(0, 0) <> 0 AndAlso Define.gintMASK.iNM(tb.intSDD, tb.intSHH + k) > 0 Then Return True
            For Each c As Define2.ClassRoomSlot In fCRLTsOf(tb.intSJ, tb.intNum, tb.intJnum + k)
                If Define.gintTeachMASK = 1 AndAlso c.intT > 0 AndAlso Define.Teach(c.intT).optMASK = 1 Then Return True
                If Define.gintClassMASK = 1 AndAlso c.intC > 0 AndAlso Define.Class_Renamed(c.intC).optMASK = 1 Then Return True
                If Define.gintLessonMASK = 1 AndAlso c.intL > 0 AndAlso Define.Lesson(c.intL).optMASK = 1 Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>The run is already moved in the current chain (TELVL 1..TenaLEVEL-1) or waits on the stack.</summary>
    Private Function fBolInChain(ByRef tb As TENAOSI.tblTEIAN) As Boolean
        Dim i As Integer
        For i = 1 To Math.Min(TENAOSI.TenaLEVEL - 1, UBound(TENAOSI.TELVL))
            If TENAOSI.TELVL(i) = tb Then Return True
        Next
        For i = 1 To Math.Min(TENAOSINEXT.StackCount, UBound(TENAOSINEXT.STKTEIAN))
            If TENAOSINEXT.STKTEIAN(i) = tb Then Return True
        Next
        Return False
    End Function

    ''' <summary>True when the run's class, room and teacher hold nothing else at (dd, hh..).</summary>
    Friend Function fRunFreeAt(ByVal run As TENAOSI.tblTEIAN, ByVal dd As Integer, ByVal hh As Integer) As Boolean
        Dim lst As New List(Of TENAOSI.tblTEIAN)
        If dd < 1 OrElse hh < 1 OrElse hh + Math.Max(run.intLEN, 1) - 1 > Define.gintHour Then Return False
        For k As Integer = 0 To Math.Max(run.intLEN, 1) - 1
            For Each c As Define2.ClassRoomSlot In fCRLTsOf(run.intSJ, run.intNum, run.intJnum + k)
                If fGridNG(run, InClass2020, c.intC, dd, hh + k, lst, False) <> 0 Then Return False
                If fGridNG(run, InRoom2020, c.intR, dd, hh + k, lst, False) <> 0 Then Return False
                If fGridNG(run, InTeach2020, c.intT, dd, hh + k, lst, False) <> 0 Then Return False
            Next
        Next
        Return lst.Count = 0
    End Function

    ''' <summary>A fresh cell grid for one check: column 0 of each day is never a candidate.</summary>
    Private Function fNewGrid() As INMSet()()
        Dim g(Define.gintDay)() As INMSet
        For d As Integer = 0 To Define.gintDay
            g(d) = New INMSet(Define.gintHour) {}
            For h As Integer = 0 To Define.gintHour
                g(d)(h) = New INMSet(True)
            Next
            g(d)(0).RType = -1
        Next
        Return g
    End Function

    ''' <summary>
    ''' Places the runs of TenaTBLs: into the first free cell when there is one, otherwise by the
    ''' chain search, carrying out the moves of its shortest complete proposal. Stops at gintCHUDAN
    ''' or when gintLIMIT reaches 0 (goOn then becomes False, and a later pass does nothing). mode is
    ''' the TeachTeNaMode of the pass's searches. Returns how many runs it placed.
    ''' </summary>
    Public Function fTuduki2020(ByVal mode As Integer, ByVal secondPass As Boolean, ByRef goOn As Boolean) As Integer
        Dim intPlaced As Integer = 0
        If Not goOn Then Return 0
        Dim intModeBAK As Integer = TENAOSI.TeachTeNaMode
        TENAOSI.TeachTeNaMode = mode
        Try
            For Each t As TENAOSI.TenaTBL In TENAOSI.TenaTBLs
                If Define.gintCHUDAN <> 0 OrElse AIgogo.gintLIMIT <= 0 Then
                    goOn = False
                    Exit For
                End If
                Application.DoEvents()
                Dim run As TENAOSI.tblTEIAN = t.Teian
                If If(run.intSJ = 1, Define.ClassSlots(run.intNum), Define.Sentaku(run.intNum)).intDnum(run.intJnum) > 0 Then Continue For
                Dim grid As INMSet()() = fNewGrid()
                Dim bolDone As Boolean = False
                If If(run.intSJ = 1, fChkJ2020Next(run, grid), fChkS2020Next(run, grid)) > 0 Then
                    For d As Integer = 1 To Define.gintDay
                        For h As Integer = 1 To Define.gintHour
                            If Not bolDone AndAlso grid(d)(h).RType = 0 Then
                                TENAOSI.sTeiIN_Next(run, d, h)
                                bolDone = True
                            End If
                        Next
                    Next
                Else
                    Dim anAri As New Define.AssignmentGrid(True)
                    Dim ANN As Integer, ANN2 As Integer
                    TENAOSINEXT.STeianGONext(run, anAri, ANN, ANN2, True)
                    If ANN > 0 Then bolDone = fDoProposal()
                End If
                If bolDone Then
                    intPlaced += 1
                    If run.intSJ = 1 Then JyuDoSTK.Push(run) Else SenDoSTK.Push(run)
                End If
            Next
        Finally
            TENAOSI.TeachTeNaMode = intModeBAK
        End Try
        fmLOG.Instance.Text1.Text &= If(Define.gintShiteFLG = 3, "選択授業", "授業") & If(secondPass, "（2回目）", "") & "：" &
            intPlaced & "駒を配置しました（" & TENAOSI.TenaTBLs.Length & "駒中）" & vbCrLf
        Return intPlaced
    End Function

    ''' <summary>
    ''' Carries out the shortest complete proposal in TeNA: its chain is the nearest earlier node
    ''' of each lower level. Every run of the chain is lifted, then each goes to its new cell.
    ''' </summary>
    Private Function fDoProposal() As Boolean
        Dim i As Integer, iBest As Integer = 0
        For i = 1 To TENAOSI.TeNAMAX
            If TENAOSI.TeNA(i).BolEnd AndAlso (iBest = 0 OrElse TENAOSI.TeNA(i).intLEVEL < TENAOSI.TeNA(iBest).intLEVEL) Then iBest = i
        Next
        If iBest = 0 Then Return False
        Dim chain As New List(Of TENAOSI.tblTeNA)
        Dim lv As Integer = TENAOSI.TeNA(iBest).intLEVEL
        chain.Add(TENAOSI.TeNA(iBest))
        For i = iBest - 1 To 1 Step -1
            If TENAOSI.TeNA(i).intLEVEL = lv - 1 Then
                chain.Add(TENAOSI.TeNA(i))
                lv -= 1
            End If
        Next
        If lv > 1 Then Return False
        For Each n As TENAOSI.tblTeNA In chain
            Dim wkJ As Define2.TblAllJYUGYO = If(n.Teian.intSJ = 1, Define.ClassSlots(n.Teian.intNum), Define.Sentaku(n.Teian.intNum))
            Dim d As Integer = wkJ.intDnum(n.Teian.intJnum), h As Integer = wkJ.intHnum(n.Teian.intJnum)
            If d > 0 AndAlso h > 0 Then
                If n.Teian.intSJ = 1 Then AIgogo.sJOutTujyo(n.Teian.intNum, n.Teian.intJnum, n.Teian.intLEN, d, h) Else AIgogo.sJOutTujyo2(n.Teian.intNum, n.Teian.intJnum, n.Teian.intLEN, d, h)
            End If
        Next
        For Each n As TENAOSI.tblTeNA In chain
            TENAOSI.sTeiIN_Next(n.Teian, n.intDD, n.intHH)
        Next
        Return True
    End Function

    ''' <summary>
    ''' After SentakuEditAt: what the chain search learnt about the groups (difficulty, the run it
    ''' marked, remembered positions) belongs to their old make-up, so the next run starts afresh.
    ''' </summary>
    Public Sub AllSJ_PrepareAI()
        On Error Resume Next
        For i As Integer = 1 To Define.gintSJyugyo
            Define.Sentaku(i).intDifficulty2 = 0
            Define.Sentaku(i).intPRjnum = 0
            If Define.Sentaku(i).WK_Dnum IsNot Nothing Then Array.Clear(Define.Sentaku(i).WK_Dnum, 0, Define.Sentaku(i).WK_Dnum.Length)
            If Define.Sentaku(i).WK_Hnum IsNot Nothing Then Array.Clear(Define.Sentaku(i).WK_Hnum, 0, Define.Sentaku(i).WK_Hnum.Length)
        Next
    End Sub

    ''' <summary>Starts a learning run's analysis: empty counts and no best placement kept yet.</summary>
    Public Sub AnDictionaryClear()
        For Each dic As Dictionary(Of Integer, Integer) In {AnCountOfClass, AnCountOfCRLT, AnCountOfGakunen, AnCountOfJUGYO, AnCountOfSentaku, AnCountOfTeach, AnCountOfYohbi}
            dic.Clear()
        Next
        BestNOKORI = -1
    End Sub

    ''' <summary>Empties the chain search's stack of lifted runs.</summary>
    Public Sub StackClear()
        Array.Clear(TENAOSINEXT.STKTEIAN, 0, TENAOSINEXT.STKTEIAN.Length)
        TENAOSINEXT.StackCount = 0
        TENAOSINEXT.STKTEIAN(0).intNum = 0
    End Sub

    Private Sub sAnAdd(ByVal dic As Dictionary(Of Integer, Integer), ByVal key As Integer)
        If dic.ContainsKey(key) Then dic(key) += 1 Else dic.Add(key, 1)
    End Sub

    ''' <summary>
    ''' Recounts what is left (gintNOKORI, gintNOKORISentaku, gintNOKORIJugyo) and adds the runs
    ''' left of the pass's kind (groups when shiteFLG is 3, class lessons when 0) to the counts by
    ''' class, group entry, grade, lesson, group, teacher, and the days where no cell is possible.
    ''' </summary>
    Public Sub NokoriExamine(ByVal shiteFLG As Integer)
        Dim i As Integer, e As Integer, m As Integer
        Define.gintNOKORIJugyo = 0 : Define.gintNOKORISentaku = 0
        For i = 1 To Define.gintJyugyo
            If Not fBolCanPlace(1, i) Then Continue For
            For e = 1 To Define.ClassSlots(i).numMAX
                If Define.ClassSlots(i).intNKJH(e).intKnum = Define.ClassSlots(i).intNKJH(e).intJnum AndAlso Define.ClassSlots(i).intDnum(e) = 0 Then
                    Define.gintNOKORIJugyo += 1
                    If shiteFLG = 0 Then sAnRun(1, i, e)
                End If
            Next
        Next
        For i = 1 To Define.gintSJyugyo
            If Not fBolCanPlace(2, i) Then Continue For
            For e = 1 To Define.Sentaku(i).numMAX
                If Define.Sentaku(i).intNKJH(e).intKnum = Define.Sentaku(i).intNKJH(e).intJnum AndAlso Define.Sentaku(i).intDnum(e) = 0 Then
                    Define.gintNOKORISentaku += 1
                    If shiteFLG = 3 Then
                        sAnRun(2, i, e)
                        For m = 1 To Define.Sentaku(i).intCRLTMAX
                            If fCRLTsOf(2, i, e).Contains(Define.Sentaku(i).CRLT(m)) Then sAnAdd(AnCountOfCRLT, i * 100 + m)
                        Next
                    End If
                End If
            Next
        Next
        Define.gintNOKORI = Define.gintNOKORIJugyo + Define.gintNOKORISentaku
    End Sub

    Private Sub sAnRun(ByVal sj As Integer, ByVal num As Integer, ByVal e As Integer)
        Dim run As TENAOSI.tblTEIAN
        run.intSJ = sj : run.intNum = num
        run.intJnum = If(sj = 1, Define.ClassSlots(num), Define.Sentaku(num)).intNKJH(e).intJnum
        run.intKnum = run.intJnum
        run.intLEN = fRunLen(sj, num, run.intJnum)
        If sj = 1 Then sAnAdd(AnCountOfJUGYO, num) Else sAnAdd(AnCountOfSentaku, num)
        For Each c As Define2.ClassRoomSlot In fCRLTsOf(sj, num, run.intJnum)
            If c.intC > 0 Then
                sAnAdd(AnCountOfClass, c.intC)
                For g As Integer = 1 To 19
                    If Trim(Define.Class_Renamed(c.intC).strZoku1) <> "" AndAlso Trim(Define.Class_Renamed(c.intC).strZoku1) = MainAndSub.gstrNEN(g) Then sAnAdd(AnCountOfGakunen, g) : Exit For
                Next
            End If
            If c.intT > 0 Then sAnAdd(AnCountOfTeach, c.intT)
        Next
        Dim grid As INMSet()() = fNewGrid()
        fChk2020(run, grid, False)
        For d As Integer = 1 To Define.gintDay
            If Array.TrueForAll(grid(d), Function(x) x.RType = -1) Then sAnAdd(AnCountOfYohbi, d)
        Next
    End Sub

    ''' <summary>
    ''' Keeps the best placement of the learning run so far (fewest runs left: groups when
    ''' shiteFLG is 3, all otherwise). A better result is remembered and, when GintLearnedSave is
    ''' on, written to LearnedSavePath (BolLearnSaved); a worse one is replaced by the best.
    ''' </summary>
    Public Sub AlwaysThis(ByVal shiteFLG As Short)
        Dim n As Integer = If(shiteFLG = 3, Define.gintNOKORISentaku, Define.gintNOKORI)
        If BestNOKORI < 0 OrElse n < BestNOKORI Then
            BestNOKORI = n
            BestJD = fTake(Define.ClassSlots, Define.gintJyugyo, True) : BestJH = fTake(Define.ClassSlots, Define.gintJyugyo, False)
            BestSD = fTake(Define.Sentaku, Define.gintSJyugyo, True) : BestSH = fTake(Define.Sentaku, Define.gintSJyugyo, False)
            If GintLearnedSave > 0 AndAlso LearnedSavePath <> "" Then
                If MainAndSub.funPutIdeFile(LearnedSavePath) = 0 Then
                    BolLearnSaved = True
                Else
                    fmLOG.Instance.Text1.Text &= "学習結果を保存できませんでした（" & LearnedSavePath & "）" & vbCrLf
                End If
            End If
        ElseIf n > BestNOKORI AndAlso BestJD.Length = Define.gintJyugyo + 1 AndAlso BestSD.Length = Define.gintSJyugyo + 1 Then
            For i As Integer = 1 To Define.gintJyugyo
                Define.ClassSlots(i).intDnum = CType(BestJD(i).Clone, Integer()) : Define.ClassSlots(i).intHnum = CType(BestJH(i).Clone, Integer())
            Next
            For i As Integer = 1 To Define.gintSJyugyo
                Define.Sentaku(i).intDnum = CType(BestSD(i).Clone, Integer()) : Define.Sentaku(i).intHnum = CType(BestSH(i).Clone, Integer())
            Next
            MainAndSub.sJSSETALL(False)
            NokoriExamine(-1)
        End If
    End Sub

    Private Function fTake(ByVal arr() As Define2.TblAllJYUGYO, ByVal n As Integer, ByVal bolDay As Boolean) As Integer()()
        Dim r(n)() As Integer
        For i As Integer = 1 To n
            r(i) = CType(If(bolDay, arr(i).intDnum, arr(i).intHnum).Clone, Integer())
        Next
        Return r
    End Function
End Module
End Namespace
