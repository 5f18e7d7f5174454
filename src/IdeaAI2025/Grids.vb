Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace IdeaAI2025
''' <summary>
''' Writing lessons into the four grids (InClass2020, InRoom2020, InLesson2020, InTeach2020) and
''' rebuilding them with the counts and the list of unplaced lessons.
''' </summary>
Partial Module MainAndSub
    ''' <summary>
    ''' Rebuilds the four grids, gintKOMA / gintNOKORI (through SETAllJUGYOSub and SETAllSJYUSub)
    ''' and NOKORI, the unplaced runs that can be placed (NOKORI(0).intNum = their count).
    ''' flag = True also orders NOKORI as the NOKORITYPE option asks (SsortNokori); the learning
    ''' run passes False where it works through NOKORI in table order.
    ''' </summary>
    Public Sub sJSSETALL(ByVal flag As Boolean)
        Dim I, J, K, N, M As Integer
        Call sGridClear(InClass2020, gintClass)
        Call sGridClear(InRoom2020, gintRoom)
        Call sGridClear(InLesson2020, gintLesson)
        Call sGridClear(InTeach2020, gintTeach)
        gintKOMA = 0 : gintNOKORI = 0
        Call SETAllJUGYOSub()
        Call SETAllSJYUSub()

        '*** 残り駒（未配置の連続駒）の一覧を作り直す ***
        N = 0
        For I = 1 To gintJyugyo : N += ClassSlots(I).numMAX : Next
        For I = 1 To gintSJyugyo : N += Sentaku(I).numMAX : Next
        ReDim NOKORI(N + 1)
        N = 0 : gintNOKORIJugyo = 0 : gintNOKORISentaku = 0
        For I = 1 To gintJyugyo
            With ClassSlots(I).CRLT(0)
                ' A lesson missing a key SETAllJUGYOSub needs cannot be placed: not listed.
                If .intC = 0 Or (.intR = 0 And gSPFlg2 < 5) Or .intL = 0 Or (.intT = 0 And gSPFlg < 5) Then Continue For
            End With
            For J = 1 To ClassSlots(I).numMAX
                If ClassSlots(I).intNKJH(J).intKnum = ClassSlots(I).intNKJH(J).intJnum And ClassSlots(I).intDnum(J) = 0 And ClassSlots(I).intHnum(J) = 0 Then
                    N += 1 : gintNOKORIJugyo += 1
                    NOKORI(N) = fNokoriOf(ClassSlots(I), I, J, 0)
                    NOKORI(N).intSJ = 1
                End If
            Next
        Next
        For I = 1 To gintSJyugyo
            If Sentaku(I).intCRLTMAX <= 0 Then Continue For
            M = 0
            For K = 1 To Sentaku(I).intCRLTMAX
                With Sentaku(I).CRLT(K)
                    If .intC = 0 Or (.intR = 0 And gSPFlg2 = 0) Or .intL = 0 Or (.intT = 0 And gSPFlg = 0) Then M = 1
                End With
            Next
            If M = 1 Then Continue For
            For J = 1 To Sentaku(I).numMAX
                If Sentaku(I).intNKJH(J).intKnum = Sentaku(I).intNKJH(J).intJnum And Sentaku(I).intDnum(J) = 0 And Sentaku(I).intHnum(J) = 0 Then
                    ' The group's class/room/subject/teacher are those of its first entry taking
                    ' part in this period.
                    M = 1
                    For K = Sentaku(I).intCRLTMAX To 1 Step -1
                        If fbolSMaru(I, K, J) Then M = K
                    Next
                    N += 1 : gintNOKORISentaku += 1
                    NOKORI(N) = fNokoriOf(Sentaku(I), I, J, M)
                    NOKORI(N).intSJ = 2
                End If
            Next
        Next
        ReDim Preserve NOKORI(N + 1)
        NOKORI(0).intNum = N
        If flag Then Call SsortNokori(GIntSortTypeOfNokori)
    End Sub

    Private Function fNokoriOf(ByRef jyu As Define2.TblAllJYUGYO, ByVal I As Integer, ByVal J As Integer, ByVal M As Integer) As AIgogo.tblNOKORI
        Dim E As Integer
        fNokoriOf.intNum = I
        fNokoriOf.intC = jyu.CRLT(M).intC : fNokoriOf.intR = jyu.CRLT(M).intR
        fNokoriOf.intL = jyu.CRLT(M).intL : fNokoriOf.intT = jyu.CRLT(M).intT
        fNokoriOf.intJnum = jyu.intNKJH(J).intJnum
        fNokoriOf.intKnum = jyu.intNKJH(J).intKnum
        For E = 1 To jyu.numMAX
            If jyu.intNKJH(E).intJnum = jyu.intNKJH(J).intJnum Then fNokoriOf.intLEN += 1
        Next
    End Function

    ''' <summary>Sizes a grid for 1..cnt (one spare) and empties every cell.</summary>
    Private Sub sGridClear(ByRef grid() As InputRecord, ByVal cnt As Integer)
        Dim i, d, h As Integer
        If grid Is Nothing Then ReDim grid(cnt + 1) Else ReDim Preserve grid(cnt + 1)
        For i = 0 To cnt + 1
            If grid(i).DDHH Is Nothing OrElse grid(i).DDHH.GetUpperBound(0) <> GridDays() OrElse grid(i).DDHH.GetUpperBound(1) <> GridHours() Then
                grid(i).Initialize()
            Else
                For d = 0 To GridDays()
                    For h = 0 To GridHours()
                        With grid(i).DDHH(d, h)
                            If .IntNKJH_AR Is Nothing Then .Initialize() Else .IntNumZero = 0 : System.Array.Clear(.IntNKJH_AR, 0, .IntNKJH_AR.Length)
                        End With
                    Next
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Puts one period entry into (bolIN) or takes it out of cell (D, H) of grid(No). Entries are
    ''' kept in the order a rebuild writes them (lessons, then groups, by number and entry), and a
    ''' group is held once in a cell even when several of its entries share the class or room.
    ''' </summary>
    Private Sub sGridIO(ByRef grid() As InputRecord, ByVal No As Integer, ByVal D As Integer, ByVal H As Integer, ByVal nk As Define2.tblNKJH, ByVal bolIN As Boolean)
        Dim i, P, c As Integer
        Dim bolHit As Boolean = False
        If grid Is Nothing OrElse No <= 0 OrElse No > grid.GetUpperBound(0) OrElse grid(No).DDHH Is Nothing Then Exit Sub
        If D <= 0 OrElse H <= 0 OrElse D > grid(No).DDHH.GetUpperBound(0) OrElse H > grid(No).DDHH.GetUpperBound(1) Then Exit Sub
        With grid(No).DDHH(D, H)
            If .IntNKJH_AR Is Nothing Then .Initialize()
            P = .IntNumZero + 1
            For i = 1 To .IntNumZero
                c = fiKomaComp(.IntNKJH_AR(i), nk)
                If c >= 0 Then P = i : bolHit = (c = 0) : Exit For
            Next
            If bolIN Then
                If bolHit Then Exit Sub       '同じ駒が既にある
                If .IntNumZero + 1 > .IntNKJH_AR.GetUpperBound(0) Then ReDim Preserve .IntNKJH_AR(.IntNumZero + 1)
                For i = .IntNumZero To P Step -1
                    .IntNKJH_AR(i + 1) = .IntNKJH_AR(i)
                Next
                .IntNKJH_AR(P) = nk
                .IntNumZero += 1
            Else
                If Not bolHit Then Exit Sub   'この駒はない
                For i = P To .IntNumZero - 1
                    .IntNKJH_AR(i) = .IntNKJH_AR(i + 1)
                Next
                .IntNKJH_AR(.IntNumZero) = Nothing
                .IntNumZero -= 1
            End If
        End With
    End Sub

    ''' <summary>0 when a and b are the same entry, 1 when a comes after b, -1 before.</summary>
    Private Function fiKomaComp(ByRef a As Define2.tblNKJH, ByRef b As Define2.tblNKJH) As Integer
        Dim ga As Integer = -(a.intHOPT > 29), gb As Integer = -(b.intHOPT > 29)
        If ga <> gb Then Return Math.Sign(ga - gb)
        If a.intNum <> b.intNum Then Return Math.Sign(a.intNum - b.intNum)
        Return Math.Sign(a.intKnum - b.intKnum)
    End Function

    ''' <summary>Entry E of lesson I at (D, H) into / out of the grids of its class, room, subject, teacher.</summary>
    Friend Sub sJKomaIO(ByVal I As Integer, ByVal E As Integer, ByVal D As Integer, ByVal H As Integer, ByVal bolIN As Boolean)
        Dim nk As Define2.tblNKJH = ClassSlots(I).intNKJH(E)
        nk.intNum = I
        Call sCRLTIO(ClassSlots(I).CRLT(0), D, H, nk, bolIN)
    End Sub

    ''' <summary>One entry at (D, H) into / out of the grids of the slot's class, room, subject and teacher.</summary>
    Private Sub sCRLTIO(ByVal slot As Define2.ClassRoomSlot, ByVal D As Integer, ByVal H As Integer, ByVal nk As Define2.tblNKJH, ByVal bolIN As Boolean)
        Call sGridIO(InClass2020, slot.intC, D, H, nk, bolIN)
        Call sGridIO(InRoom2020, slot.intR, D, H, nk, bolIN)
        Call sGridIO(InLesson2020, slot.intL, D, H, nk, bolIN)
        Call sGridIO(InTeach2020, slot.intT, D, H, nk, bolIN)
    End Sub

    ''' <summary>Entry E of group I at (D, H) into / out of the grids of every CRLT entry marked ○ at E.</summary>
    Friend Sub sSKomaIO(ByVal I As Integer, ByVal E As Integer, ByVal D As Integer, ByVal H As Integer, ByVal bolIN As Boolean)
        Dim m As Integer
        Dim nk As Define2.tblNKJH = Sentaku(I).intNKJH(E)
        nk.intNum = I
        For m = 1 To Sentaku(I).intCRLTMAX
            If fbolSMaru(I, m, E) Then Call sCRLTIO(Sentaku(I).CRLT(m), D, H, nk, bolIN)
        Next
    End Sub

    ''' <summary>True when entry m of group I takes part in the group's E-th period (○ in jFlg).</summary>
    Friend Function fbolSMaru(ByVal I As Integer, ByVal m As Integer, ByVal E As Integer) As Boolean
        Return Mid(New String(Sentaku(I).CRLT(m).jFlg), E, 1) = "○"
    End Function

    ''' <summary>
    ''' Writes the run of lesson I that starts at entry J (KOMAflg entries; 0 = count them) into the
    ''' grids, each entry at its own day and period. D = 0 or H = 0: not placed, nothing written.
    ''' </summary>
    Public Sub sJSetKakutei(ByVal I As Integer, ByVal J As Integer, ByVal KOMAflg As Integer, ByVal D As Integer, ByVal H As Integer)
        Call sJSetRun(I, J, KOMAflg, D, H, False)
    End Sub

    Public Sub sJSetTujyo(ByVal I As Integer, ByVal J As Integer, ByVal KOMAflg As Integer, ByVal D As Integer, ByVal H As Integer, ByVal Knum As Integer)
        Call sJSetRun(I, J, KOMAflg, D, H, False)
    End Sub

    Public Sub sJSetKakutei2(ByVal I As Integer, ByVal J As Integer, ByVal KOMAflg As Integer, ByVal D As Integer, ByVal H As Integer)
        Call sJSetRun(I, J, KOMAflg, D, H, True)
    End Sub

    Public Sub sJSetTujyo2(ByVal I As Integer, ByVal J As Integer, ByVal KOMAflg As Integer, ByVal D As Integer, ByVal H As Integer)
        Call sJSetRun(I, J, KOMAflg, D, H, True)
    End Sub

    ''' <summary>
    ''' The run is the entries from J on that share J's intJnum and follow each other, so entries
    ''' of one lesson that are not adjacent (each block set by its own call) are written once.
    ''' </summary>
    Private Sub sJSetRun(ByVal I As Integer, ByVal J As Integer, ByVal KOMAflg As Integer, ByVal D As Integer, ByVal H As Integer, ByVal bolS As Boolean)
        Dim E, K As Integer
        If D <= 0 Or H <= 0 Then Exit Sub
        Dim jyu As Define2.TblAllJYUGYO = If(bolS, Sentaku(I), ClassSlots(I))
        If KOMAflg <= 0 Then KOMAflg = jyu.numMAX
        K = 0
        For E = J To jyu.numMAX
            If K >= KOMAflg OrElse jyu.intNKJH(E).intJnum <> jyu.intNKJH(J).intJnum Then Exit For
            If jyu.intDnum(E) > 0 And jyu.intHnum(E) > 0 Then
                If bolS Then
                    Call sSKomaIO(I, E, jyu.intDnum(E), jyu.intHnum(E), True)
                Else
                    Call sJKomaIO(I, E, jyu.intDnum(E), jyu.intHnum(E), True)
                End If
            End If
            K += 1
        Next
    End Sub

    ''' <summary>
    ''' What teacher t holds in a cell of InTeach2020(t): 0 nothing, 1 an ordinary lesson, 2 a
    ''' homeroom-type lesson (names as in sSJTanninCHG, or GSTRLHRname); 3 and 4 the same in a
    ''' special class (intSpecialP ≥ 1, 休暇設定用クラス). The first entry of the cell decides.
    ''' </summary>
    Public Function fintLjikanT(ByVal cell As Define2.tblINDH2020, ByVal t As Integer) As Integer
        Dim i, m, C, L As Integer
        Dim X2 As String
        fintLjikanT = 0
        For i = 1 To cell.IntNumZero
            C = 0 : L = 0
            With cell.IntNKJH_AR(i)
                If .intHOPT < 29 Then
                    If .intNum > 0 And .intNum <= gintJyugyo Then
                        If ClassSlots(.intNum).CRLT(0).intT = t Then C = ClassSlots(.intNum).CRLT(0).intC : L = ClassSlots(.intNum).CRLT(0).intL
                    End If
                ElseIf .intNum > 0 And .intNum <= gintSJyugyo Then
                    For m = 1 To Sentaku(.intNum).intCRLTMAX
                        If Sentaku(.intNum).CRLT(m).intT = t AndAlso fbolSMaru(.intNum, m, .intKnum) Then
                            C = Sentaku(.intNum).CRLT(m).intC : L = Sentaku(.intNum).CRLT(m).intL
                            Exit For
                        End If
                    Next
                End If
            End With
            If L > 0 And L <= gintLesson Then
                fintLjikanT = 1
                X2 = VB.Trim(Lesson(L).strName)
                If Not (X2 <> "ＬＨＲ" AndAlso X2 <> "LHR" AndAlso X2 <> "学活" AndAlso X2 <> "学級活動" AndAlso X2 <> "がっかつ" AndAlso X2 <> "どうとく" AndAlso X2 <> "道徳" AndAlso X2 <> "総合" AndAlso X2 <> "総合的学習" AndAlso X2 <> "総合的探求" AndAlso X2 <> "課題研究") OrElse X2 = GSTRLHRname Then
                    fintLjikanT = 2
                End If
                If C > 0 And C <= gintClass Then
                    If Class_Renamed(C).intSpecialP >= 1 Then fintLjikanT += 2
                End If
                Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' Changes the class (kind 1), room (2), subject (3) or teacher (4) of lesson JJ from oldNo to
    ''' newNo; its placed periods move to the new one's grid.
    ''' </summary>
    Public Sub sJchange(ByRef JJ As Integer, ByRef kind As Integer, ByVal oldNo As Integer, ByVal newNo As Integer)
        Dim E As Integer
        If JJ < 1 Or JJ > gintJyugyo Then Exit Sub
        For E = 1 To ClassSlots(JJ).numMAX
            Call sJKomaIO(JJ, E, ClassSlots(JJ).intDnum(E), ClassSlots(JJ).intHnum(E), False)
        Next
        Call sCRLTchange(ClassSlots(JJ).CRLT(0), kind, oldNo, newNo)
        For E = 1 To ClassSlots(JJ).numMAX
            Call sJKomaIO(JJ, E, ClassSlots(JJ).intDnum(E), ClassSlots(JJ).intHnum(E), True)
        Next
    End Sub

    ''' <summary>The same for entry N of group KK.</summary>
    Public Sub sSchange(ByVal KK As Integer, ByVal kind As Integer, ByVal oldNo As Integer, ByVal newNo As Integer, ByVal N As Integer)
        Dim E As Integer
        If KK < 1 Or KK > gintSJyugyo Or N < 1 Or N > Sentaku(KK).intCRLTMAX Then Exit Sub
        For E = 1 To Sentaku(KK).numMAX
            Call sSKomaIO(KK, E, Sentaku(KK).intDnum(E), Sentaku(KK).intHnum(E), False)
        Next
        Call sCRLTchange(Sentaku(KK).CRLT(N), kind, oldNo, newNo)
        For E = 1 To Sentaku(KK).numMAX
            Call sSKomaIO(KK, E, Sentaku(KK).intDnum(E), Sentaku(KK).intHnum(E), True)
        Next
    End Sub

    Private Sub sCRLTchange(ByRef crlt As Define2.ClassRoomSlot, ByVal kind As Integer, ByVal oldNo As Integer, ByVal newNo As Integer)
        Select Case kind
            Case 1 : If crlt.intC = oldNo Then crlt.intC = newNo
            Case 2 : If crlt.intR = oldNo Then crlt.intR = newNo
            Case 3 : If crlt.intL = oldNo Then crlt.intL = newNo
            Case 4 : If crlt.intT = oldNo Then crlt.intT = newNo
        End Select
    End Sub
End Module
End Namespace
