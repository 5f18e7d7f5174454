Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>
''' Move proposals: the run being moved (tblTEIAN), the chain of moves (TELVL), the proposals
''' recorded (TeNA) and the runs to place in a learning pass (TenaTBL).
''' </summary>
Public Module TENAOSI
    ''' <summary>One run: intSJ 1 lesson / 2 group, its number, run and entry, length, day and hour.</summary>
    Public Structure tblTEIAN
        Public intSJ, intNum, intJnum, intKnum, intLEN, intSDD, intSHH As Integer

        ''' <summary>The same run (kind, number and run), wherever it stands.</summary>
        Public Shared Operator =(ByVal a As tblTEIAN, ByVal b As tblTEIAN) As Boolean
            Return a.intSJ = b.intSJ AndAlso a.intNum = b.intNum AndAlso a.intJnum = b.intJnum
        End Operator

        Public Shared Operator <>(ByVal a As tblTEIAN, ByVal b As tblTEIAN) As Boolean
            Return Not a = b
        End Operator
    End Structure

    ''' <summary>One run to place in a learning pass.</summary>
    Public Structure TenaTBL
        Public Teian As tblTEIAN
    End Structure

    ''' <summary>
    ''' One proposal node: the run (with the day and hour it stood at when lifted) moves to
    ''' intDD/intHH at chain depth intLEVEL. Nodes are kept in search order, so the chain of a node
    ''' is the nearest earlier node of each lower level. BolEnd marks a node that ends a complete
    ''' proposal (its cell was free and nothing waits on the stack).
    ''' </summary>
    Public Structure tblTeNA
        Public Teian As tblTEIAN
        Public intDD, intHH, intLEVEL, intANN, intEDA As Integer
        Public BolEnd As Boolean
    End Structure

    ''' <summary>Runs of the coming learning pass, made by TenaTBLMake.</summary>
    Public TenaTBLs() As TenaTBL = New TenaTBL() {}
    ''' <summary>Proposal nodes 1..TeNAMAX (grown as needed).</summary>
    Public TeNA(1023) As tblTeNA
    ''' <summary>The chain: TELVL(1) the root with its own day and hour, TELVL(n) the run moved at depth n.</summary>
    Public TELVL(100) As tblTEIAN
    Public TeNAMAX, TenaLEVEL, TeAnnMAX, TeAnnEDA As Integer
    ''' <summary>
    ''' iTeianCNT / wkTeianCNT complete proposals counted by the search per top cell; gintTeianCNT
    ''' complete proposals recorded for the current top cell, gintTeianCNT2 for the whole search.
    ''' </summary>
    Public iTeianCNT, wkTeianCNT, gintTeianCNT, gintTeianCNT2, gintDD, giSikoBAK As Integer
    Public TeachTeNaMode As Integer
    Public BolShuffleMode As Boolean

    ''' <summary>
    ''' Records that run moves to (dd, hh) at the current depth: the run becomes TELVL(TenaLEVEL)
    ''' and a node is added to TeNA. A node whose cell is free with nothing left on the stack
    ''' completes a proposal and is counted in gintTeianCNT and gintTeianCNT2.
    ''' </summary>
    Public Sub sTeianINC(ByVal run As tblTEIAN, ByVal dd As Integer, ByVal hh As Integer)
        If TenaLEVEL >= 0 AndAlso TenaLEVEL <= UBound(TELVL) Then TELVL(TenaLEVEL) = run
        TeNAMAX += 1
        If TeNAMAX > UBound(TeNA) Then ReDim Preserve TeNA(TeNAMAX * 2)
        TeNA(TeNAMAX).Teian = run
        TeNA(TeNAMAX).intDD = dd
        TeNA(TeNAMAX).intHH = hh
        TeNA(TeNAMAX).intLEVEL = TenaLEVEL
        TeNA(TeNAMAX).intANN = TeAnnMAX
        TeNA(TeNAMAX).intEDA = TeAnnEDA
        TeNA(TeNAMAX).BolEnd = TENAOSINEXT.StackCount = 0 AndAlso LimitSettings.fRunFreeAt(run, dd, hh)
        If TeNA(TeNAMAX).BolEnd Then
            gintTeianCNT += 1
            gintTeianCNT2 += 1
        End If
    End Sub

    ''' <summary>Puts the moving run into (dd, hh) before the deeper search.</summary>
    Public Sub sTeiIN_Next(ByVal run As tblTEIAN, ByVal dd As Integer, ByVal hh As Integer)
        If run.intSJ = 1 Then
            AIgogo.sJSetTujyo(run.intNum, run.intJnum, run.intLEN, dd, hh, run.intKnum)
        Else
            AIgogo.sJSetTujyo2(run.intNum, run.intJnum, run.intLEN, dd, hh)
        End If
    End Sub

    ''' <summary>
    ''' Takes the moving run out of (dd, hh) again and puts the first lifted blocker back where it
    ''' stood (day dd, its own hour); the other blockers are put back by the caller.
    ''' </summary>
    Public Sub sTeiOUT_Next(ByVal run As tblTEIAN, ByVal firstBlocker As tblTEIAN, ByVal dd As Integer, ByVal hh As Integer)
        If run.intSJ = 1 Then
            AIgogo.sJOutTujyo(run.intNum, run.intJnum, run.intLEN, dd, hh)
        Else
            AIgogo.sJOutTujyo2(run.intNum, run.intJnum, run.intLEN, dd, hh)
        End If
        Dim bakHH As Integer = firstBlocker.intSHH
        If firstBlocker.intSJ = 1 Then
            AIgogo.sJSetTujyo(firstBlocker.intNum, firstBlocker.intJnum, firstBlocker.intLEN, dd, bakHH, firstBlocker.intKnum)
        ElseIf firstBlocker.intSJ = 2 Then
            AIgogo.sJSetTujyo2(firstBlocker.intNum, firstBlocker.intJnum, firstBlocker.intLEN, dd, bakHH)
        End If
    End Sub

    ''' <summary>
    ''' The runs to place in the coming pass, from the unplaced ones: elective groups when
    ''' gintShiteFLG is 3, class lessons when it is 0. The hardest (intDifficulty2, learnt in
    ''' earlier passes) and the longest come first.
    ''' </summary>
    Public Sub TenaTBLMake()
        Dim lst As New List(Of TenaTBL)
        Dim i As Integer, e As Integer
        If Define.gintShiteFLG = 3 OrElse Define.gintShiteFLG = 0 Then
            Dim sj As Integer = If(Define.gintShiteFLG = 3, 2, 1)
            Dim jyu() As Define2.TblAllJYUGYO = If(sj = 2, Define.Sentaku, Define.ClassSlots)
            For i = 1 To If(sj = 2, Define.gintSJyugyo, Define.gintJyugyo)
                If LimitSettings.fBolCanPlace(sj, i) Then
                    For e = 1 To jyu(i).numMAX
                        If jyu(i).intNKJH(e).intKnum = jyu(i).intNKJH(e).intJnum AndAlso jyu(i).intDnum(e) = 0 Then
                            lst.Add(fTenaOf(sj, i, e))
                        End If
                    Next
                End If
            Next
        End If
        TenaTBLs = lst.OrderByDescending(Function(t) If(t.Teian.intSJ = 1, Define.ClassSlots(t.Teian.intNum), Define.Sentaku(t.Teian.intNum)).intDifficulty2) _
                      .ThenByDescending(Function(t) t.Teian.intLEN).ToArray()
    End Sub

    Private Function fTenaOf(ByVal sj As Integer, ByVal num As Integer, ByVal e As Integer) As TenaTBL
        Dim t As TenaTBL
        Dim j As Integer = If(sj = 1, Define.ClassSlots(num), Define.Sentaku(num)).intNKJH(e).intJnum
        t.Teian.intSJ = sj
        t.Teian.intNum = num
        t.Teian.intJnum = j
        t.Teian.intKnum = j
        t.Teian.intLEN = LimitSettings.fRunLen(sj, num, j)
        Return t
    End Function
End Module
End Namespace
