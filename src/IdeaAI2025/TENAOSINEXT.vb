' Searches the day/hour cells that one piece could move to, either directly or by lifting out the
' pieces blocking a cell and relocating each of them in turn by recursion, and also drives the
' learning run that repeats placement passes. STeianGONext is the entry point. It resets the
' TENAOSI proposal tables, TenaLEVEL and the blocker stack, sizes WKtariAR, and then calls
' STeianGoNext2 for each blocked cell. STeianGoNext2 goes one TenaLEVEL deeper for each relocated
' piece and reads the grid of its own level from WKtariAR, so STeianGONext has to run first. All
' routines share the module fields and the TENAOSI and Define globals, and each undoes its grid
' changes before moving to the next cell.
Namespace IdeaAI2025
Module TENAOSINEXT
    '================================================================================================
    '講師モードで学習していて、教師の駒を移動した時、その教師の移動で他の教師の動かしが可能である時、動かすモジュール
    '教師用に使用する
    '================================================================================================
    Friend StackCount As Integer
    ''' <summary>
    ''' Caps how many blockers a cell may have before it is expanded. At the root, a single-length
    ''' class piece may lift at most this many and a selection or multi-length piece twice this
    ''' many; zero or less removes the cap. MenuLearnClick sets it to 1 before the first placement
    ''' phase.
    ''' </summary>
    Friend PhaseOfTeian As Integer
    ''' <summary>
    ''' Scratch grids, one per recursion level, indexed by TenaLEVEL and then by day and hour.
    ''' STeianGONext allocates gintSIKO + 5 levels, so each STeianGoNext2 depth reuses its own grid
    ''' instead of allocating one per call.
    ''' </summary>
    Private WKtariAR As LimitSettings.INMSet()()()
    ''' <summary>
    ''' Blocker-count cap in effect at the current depth: 1 once TenaLEVEL passes 7, otherwise
    ''' PhaseOfTeian. STeianGoNext2 sets it just before its fChk call.
    ''' </summary>
    Friend CurPhase As Integer
    Private notforthisDD As Integer
    Private notforthisHH As Integer
    ''' <summary>
    ''' Stack of blockers still waiting to be relocated, used from index 1 up to StackCount; the
    ''' intNum of entry 0 mirrors StackCount. When a cell has several blockers, the first is
    ''' recursed on directly and the rest are pushed here, to be taken off when the moving piece
    ''' next lands on a usable cell.
    ''' </summary>
    Friend STKTEIAN(100) As TENAOSI.tblTEIAN
    ''' <summary>
    ''' Reset to True for each root cell. STeianGoNext2 sets it False when a chain ends on a usable
    ''' cell with an empty stack. While it stays True, each unwinding level overwrites its child's
    ''' TELVL entry.
    ''' </summary>
    Public SwitchTeNA As Boolean = True
    ''' <summary>
    ''' True while STeianGoNext2 has raised gintSIKO by 3 for a drained stack; reset when that raise
    ''' is undone.
    ''' </summary>
    Friend IsStackTry As Boolean = False

    Friend Function TryCleanThisDDHH(ByVal DD As Integer, ByVal CC As Integer, ByVal RR As Integer, ByVal TT As Integer, ByVal strictLL As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Clears the day and hour of each placed piece that no mask protects, so that a learning pass
    ''' can place it again. intsentaku handles selection pieces, intjyugyo handles class pieces, and
    ''' Three narrows the class pieces to those whose intHOPT equals 10. A piece is kept (o = 1)
    ''' when its day/hour is masked or when a masked teacher, class or lesson belongs to it.
    ''' </summary>
    Friend Sub AllOut(ByVal intsentaku As Boolean, ByVal intjyugyo As Boolean, ByVal Three As Boolean)
        Try
            Dim e As Integer, i As Integer, j As Integer, m As Integer, o As Integer
            If intsentaku Then
                For j = 0 To Define.gintSJyugyo
                    For e = 1 To Define.Sentaku(j).numMAX
                        o = 0
                        ' The mask grid counts as switched on when its (0,0) entry is nonzero; a
                        ' piece whose own cell then holds a positive value is kept. Because And
                        ' does not short-circuit, the cell lookup runs even when the switch is
                        ' off, and for an unplaced piece it reads (0,0).
                        If Define.gintMASK.iNM(0, 0) <> 0 And Define.gintMASK.iNM(Define.Sentaku(j).intDnum(e), Define.Sentaku(j).intHnum(e)) > 0 Then o = 1
                        For m = 1 To Define.Sentaku(j).intCRLTMAX
                            ' For selection pieces every CRLT member is checked. A member protects
                            ' the piece only if its teacher, class or lesson is masked and its
                            ' jFlg has the mark ○ at position e, so members not taking part in
                            ' occurrence e don't keep it.
                            If Define.gintTeachMASK = 1 Then If Define.Teach(Define.Sentaku(j).CRLT(m).intT).optMASK = 1 And Mid(New String(Define.Sentaku(j).CRLT(m).jFlg), e, 1) = "○" Then o = 1
                            If Define.gintClassMASK = 1 Then If Define.Class_Renamed(Define.Sentaku(j).CRLT(m).intC).optMASK = 1 And Mid(New String(Define.Sentaku(j).CRLT(m).jFlg), e, 1) = "○" Then o = 1
                            If Define.gintLessonMASK = 1 Then If Define.Lesson(Define.Sentaku(j).CRLT(m).intL).optMASK = 1 And Mid(New String(Define.Sentaku(j).CRLT(m).jFlg), e, 1) = "○" Then o = 1
                        Next
                        If o = 0 Then
                            ' Only pieces with intHOPT below 39 are freed; the others keep their
                            ' cell even when unmasked. An exception anywhere ends both loops, and
                            ' pieces already cleared stay cleared.
                            If Define.Sentaku(j).intNKJH(e).intHOPT < 39 Then
                                Define.Sentaku(j).intDnum(e) = 0
                                Define.Sentaku(j).intHnum(e) = 0
                            End If
                        End If
                    Next
                Next
            End If
            If intjyugyo Then
                For i = 0 To Define.gintJyugyo
                    For e = 1 To Define.ClassSlots(i).numMAX
                        o = 0
                        ' Class pieces use the same day/hour mask test as the selection pieces
                        ' above.
                        If Define.gintMASK.iNM(0, 0) <> 0 And Define.gintMASK.iNM(Define.ClassSlots(i).intDnum(e), Define.ClassSlots(i).intHnum(e)) > 0 Then o = 1
                        ' Only CRLT(0), the slot's first member, is checked here, and without the
                        ' jFlg position test.
                        If Define.gintTeachMASK = 1 Then If Define.Teach(Define.ClassSlots(i).CRLT(0).intT).optMASK = 1 Then o = 1
                        If Define.gintClassMASK = 1 Then If Define.Class_Renamed(Define.ClassSlots(i).CRLT(0).intC).optMASK = 1 Then o = 1
                        If Define.gintLessonMASK = 1 Then If Define.Lesson(Define.ClassSlots(i).CRLT(0).intL).optMASK = 1 Then o = 1
                        If o = 0 Then
                            If Define.ClassSlots(i).intNKJH(e).intHOPT < 19 Then
                                ' With Three false, every unmasked piece below intHOPT 19 is
                                ' freed; with Three true, only those with intHOPT exactly 10 are
                                ' freed.
                                If Not Three OrElse Define.ClassSlots(i).intNKJH(e).intHOPT = 10 Then
                                    Define.ClassSlots(i).intDnum(e) = 0
                                    Define.ClassSlots(i).intHnum(e) = 0
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs the learning placement. After the settings dialog it clears unmasked pieces and repeats
    ''' placement passes through fTuduki2020. It stops when the learn count, the remaining-piece
    ''' count for the chosen learn type, the time limit or a zero result ends it, then restores the
    ''' saved settings and reports. GintOptLearnType 1 runs both phases in each pass, 2 runs only
    ''' the first phase and 3 only the second.
    ''' </summary>
    Friend Sub MenuLearnClick()
        ' gintSIKO and gintCheckCHK change during the passes (gintSIKO among others through
        ' STeianGoNext2), so both are saved here and restored after the loop.
        Dim intSIKOBAK As Integer = Define.gintSIKO
        Dim intCheckBAK As Integer = AIgogo.gintCheckCHK
        Dim bolTuduki As Boolean = True
        ' Cancel stops the TimerP of frmTenall2 but returns only when no time limit remains; with
        ' gintLIMIT above zero the run goes on.
        If frmLearnGo.Instance.ShowDialog(MainForm.Instance) = DialogResult.Cancel Then
            frmTenall2.Instance.TimerP = False
            If AIgogo.gintLIMIT = 0 Then Exit Sub
        End If
        ' While learning, a positive red/yellow setting is switched to 3, which makes the search
        ' routines below use the SchedulerCore2024 set/out calls; it is set back to 1 at the end.
        If LimitSettings.GInt_DoNotShowRedYellow > 0 Then LimitSettings.GInt_DoNotShowRedYellow = 3
        If Define.gintSINTYOK > 0 Then
            MainAndSub.subUNLoadAllWithOutAI()
        Else
            MainAndSub.subUNLoadAll()
        End If
        Define.wkOptLearns = Define.GintOptLearns
        Define.GBolLearning = True
        ' Counts the run as one step in the ItteModosi counters before any piece is cleared.
        ItteModosi.TesuCNT = ItteModosi.TesuCNT + 1
        ItteModosi.ItteCount = ItteModosi.ItteCount + 1
        Define.gintUpdateFlg = 1
        ItteModosi.sItteS(0)
        ItteModosi.sItteJ(0)
        Dim intRet As Integer = 1
        frmMsg.Instance.Show()
        fmLOG.Instance.Show()
        komaCHK.fiLCCheck()
        komaCHK.fiLTCCheck()
        fmLOG.Instance.WindowState = FormWindowState.Normal
        fmLOG.Instance.Top = frmMsg.Instance.Bottom + 6
        frmMsg.Instance.Text = "時間割作成（学習）"
        fmLOG.Instance.Text = "時間割作成処理のログ"
        frmMsg.Instance.lblMessage.Text = "時間割の作成を続けます（準備中）"
        fmLOG.Instance.Text1.Text = "時間割の作成（続き）を始めました" & vbCrLf
        frmMsg.Instance.comCHUDAN.Visible = True
        fmLOG.Instance.BringToFront()
        frmMsg.Instance.BringToFront()
        frmMsg.Instance.lblMessage.Text = "授業の評価をしています"
        fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "授業の評価をしています" & vbCrLf
        ' Timer2 ticks every 1000 ms and Timer1 every 2000 ms. After the loop, finding Timer2
        ' already off is read as a time-up.
        frmMsg.Instance.Timer2.Interval = 1000
        frmMsg.Instance.Timer1.Interval = 2000
        ' The loop runs only while gintLIMIT stays above zero, so it is reloaded from gintSEIGEN
        ' at each start.
        AIgogo.gintLIMIT = AIgogo.gintSEIGEN
        frmMsg.Instance.Timer2.Enabled = True
        frmMsg.Instance.Timer1.Enabled = True
        frmMsg.Instance.picBox.Visible = True
        ' With gintSINTYOK 1 the second option of frmTenall2 is checked; any other positive value
        ' checks the first.
        If Define.gintSINTYOK > 0 Then
            frmTenall2.Instance.Show()
            If Define.gintSINTYOK = 1 Then
                frmTenall2.Instance.Option1(1).Checked = True
            Else
                frmTenall2.Instance.Option1(0).Checked = True
            End If
            frmTenall2.Instance.Timer1.Enabled = True
        End If
        fmLOG.Instance.BringToFront()
        frmMsg.Instance.BringToFront()
        frmMsg.Instance.Timer2.Enabled = True
        frmMsg.Instance.Timer1.Enabled = True
        ' Learn types 1 and 2 clear both selection and class pieces; type 3 clears only class
        ' pieces with intHOPT 10.
        AllOut(Define.GintOptLearnType = 1 OrElse Define.GintOptLearnType = 2, Define.GintOptLearnType = 1 OrElse Define.GintOptLearnType = 2 OrElse Define.GintOptLearnType = 3, Define.GintOptLearnType = 3)
        MainAndSub.sJSSETALL(False)
        AIgogo.sJSLHRsetALL()
        ' With nothing left to place, gintCHUDAN becomes 10; for type 1 the loop condition below
        ' also fails at once.
        If Define.gintNOKORI = 0 Then
            frmMsg.Instance.lblMessage.Text = "残り駒がありません。駒入れを終了します"
            fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "残り駒がありません。駒入れを終了します" & vbCrLf
            Define.gintCHUDAN = 10
        Else
            frmMsg.Instance.lblMessage.Text = "駒の再評価と残り駒の再試行を繰り返しています"
            fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "駒の再評価と残り駒の再試行を繰り返しています" & vbCrLf
        End If
        LimitSettings.AnIntOptLearns = Define.GintOptLearns
        LimitSettings.AnDictionaryClear()
        ' BolLearnSaved starts False, so the save folder is opened at the end only if this run
        ' sets it.
        LimitSettings.BolLearnSaved = False
        ' Each pass needs a positive last result, learn passes left, time left and, for the chosen
        ' type, pieces still unplaced: type 1 watches gintNOKORI, type 2 gintNOKORISentaku and
        ' type 3 gintNOKORIJugyo. Example: type 2 with wkOptLearns 3 stops after three passes
        ' unless a count reaches zero first.
        Do While intRet > 0 AndAlso Define.wkOptLearns > 0 AndAlso
            (Define.gintNOKORI <> 0 OrElse Define.GintOptLearnType <> 1) AndAlso
            (Define.gintNOKORISentaku <> 0 OrElse Define.GintOptLearnType <> 2) AndAlso
            (Define.gintNOKORIJugyo <> 0 OrElse Define.GintOptLearnType <> 3) AndAlso
            AIgogo.gintLIMIT > 0
            ' Every pass restarts from the masked state: unmasked pieces are cleared again and the
            ' stack is emptied before placing.
            AllOut(Define.GintOptLearnType = 1 OrElse Define.GintOptLearnType = 2, Define.GintOptLearnType = 1 OrElse Define.GintOptLearnType = 2 OrElse Define.GintOptLearnType = 3, Define.GintOptLearnType = 3)
            LimitSettings.StackClear()
            MainAndSub.sJSSETALL(False)
            ' The first phase, for types 1 and 2, uses gintShiteFLG 3 and the blocker cap
            ' PhaseOfTeian 1.
            If Define.GintOptLearnType = 1 OrElse Define.GintOptLearnType = 2 Then
                Define.gintShiteFLG = 3
                TENAOSI.TenaTBLMake()
                Define.gintCHUDAN = 0
                PhaseOfTeian = 1
                intRet = LimitSettings.fTuduki2020(0, False, bolTuduki)
                MainAndSub.sJSSETALL(True)
                ' Type 2 spends one learn pass here and type 1 spends it in the second phase, so
                ' each pass costs exactly one for every type.
                If Define.GintOptLearnType = 2 Then Define.wkOptLearns = Define.wkOptLearns - 1
                ' A zero limit after fTuduki2020 leaves the loop without NokoriExamine and without
                ' the second phase.
                If AIgogo.gintLIMIT <> 0 Then
                    LimitSettings.NokoriExamine(Define.gintShiteFLG)
                Else
                    Exit Do
                End If
            End If
            ' After the first pass gintCheckCHK is cleared; it is restored from intCheckBAK after
            ' the loop.
            If Not Define.wkOptLearns = Define.GintOptLearns Then AIgogo.gintCheckCHK = 0
            ' The second phase, for types 3 and 1, runs with gintShiteFLG 0, and its second
            ' fTuduki2020 argument is True only for type 1.
            If Define.GintOptLearnType = 3 OrElse Define.GintOptLearnType = 1 Then
                Define.gintShiteFLG = 0
                TENAOSI.TenaTBLMake()
                Define.gintCHUDAN = 0
                frmTenall2.Instance.TimerP = False
                intRet = LimitSettings.fTuduki2020(0, Define.GintOptLearnType = 1, bolTuduki)
                MainAndSub.sJSSETALL(True)
                Define.wkOptLearns = Define.wkOptLearns - 1
                If AIgogo.gintLIMIT <> 0 Then LimitSettings.NokoriExamine(Define.gintShiteFLG)
            End If
            ' AlwaysThis runs only while time is left; otherwise the loop ends here.
            If AIgogo.gintLIMIT > 0 Then
                LimitSettings.AlwaysThis(CShort(Define.gintShiteFLG))
            Else
                Exit Do
            End If
            AIgogo.gintCheckCHK = 0
            LimitSettings.JyuDoSTK.Clear()
            LimitSettings.SenDoSTK.Clear()
        Loop
        AIgogo.gintCheckCHK = intCheckBAK
        Define.gintSIKO = intSIKOBAK
        frmMsg.Instance.Timer1.Enabled = False
        Define.gintDAME = 0
        Define.gintCHUDAN = 1
        If frmTenall2.Instance.Timer1.Enabled Then frmTenall2.Instance.Timer1.Enabled = False
        ' If Timer2 is already disabled at this point, gTimeUp is recorded as 1; if it is still
        ' running, gTimeUp is 0.
        If Not frmMsg.Instance.Timer2.Enabled Then
            AIgogo.gTimeUp = 1
        Else
            AIgogo.gTimeUp = 0
        End If
        frmMsg.Instance.Timer2.Enabled = False
        MainAndSub.sJSSETALL(False)
        frmTenall2.Instance.Timer1.Enabled = True
        frmMsg.Instance.Close()
        MainAndSub.sfrmPaintALL()
        MainAndSub.subEnabledAll(True)
        If Define.gintNOKORI > 0 Then fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & vbCrLf & "残り駒が、" & Define.gintNOKORI & "駒あります" & vbCrLf
        MainAndSub.sJSSETALL(False)
        MessageBox.Show(MainForm.Instance, "駒入れを終了しました。", "ＡＩ時間割 2025 Pro 体験版　")
        MainAndSub.subEnabledAll(True)
        Define.gintCHUDAN = 0
        Define.GBolLearning = False
        ' The assistant window opens only when GintLearnAnNOKORI is 1, time is left, pieces remain
        ' and at least one An analysis collection is nonempty. When the time ran out, a log line
        ' is written instead.
        If Define2.GintLearnAnNOKORI = 1 AndAlso AIgogo.gintLIMIT > 0 AndAlso Define.gintNOKORI > 0 AndAlso
            (Not (LimitSettings.AnCountOfClass.Count = 0 AndAlso LimitSettings.AnCountOfCRLT.Count = 0 AndAlso LimitSettings.AnCountOfGakunen.Count = 0 AndAlso LimitSettings.AnCountOfJUGYO.Count = 0 AndAlso LimitSettings.AnCountOfSentaku.Count = 0 AndAlso LimitSettings.AnCountOfTeach.Count = 0) OrElse LimitSettings.AnCountOfYohbi.Count <> 0) Then
            FrmAssistAI.Instance.Show()
        ElseIf Not AIgogo.gintLIMIT > 0 Then
            fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & vbCrLf & "中断されたため、残り駒の解析は行われませんでした。" & vbCrLf
        End If
        Try
            MainForm.Instance.MainMenuStrip.Enabled = True
            ' With saving enabled, the folder of LearnedSavePath is opened in the shell only when
            ' the file exists and this run set BolLearnSaved; otherwise a log line explains why.
            ' Any exception in this block is ignored, so the run still finishes.
            If LimitSettings.GintLearnedSave > 0 Then
                If System.IO.File.Exists(LimitSettings.LearnedSavePath) Then
                    If LimitSettings.BolLearnSaved Then
                        Process.Start(System.IO.Path.GetDirectoryName(LimitSettings.LearnedSavePath))
                    Else
                        fmLOG.Instance.Text1.Text &= vbCrLf & "今回の学習駒入れでは、よりよい駒入れ結果が得られませんでした。"
                    End If
                Else
                    fmLOG.Instance.Text1.Text &= vbCrLf & "保存先のフォルダが見つかりませんでした。"
                End If
            End If
        Catch ex As Exception
        End Try
        ' Sets a red/yellow setting that was raised to 3 at the start back to 1.
        If LimitSettings.GInt_DoNotShowRedYellow > 0 Then LimitSettings.GInt_DoNotShowRedYellow = 1
        MainAndSub.sfrmPaintALL()
    End Sub

    ''' <summary>
    ''' Entry point of the move search for piece Tteian. It fills a grid of day/hour cells where the
    ''' piece could go and expands each blocked cell through STeianGoNext2. It then writes a code
    ''' for each cell to anAri, counts cells coded 0 into ANN and, in modes 2 and 5, counts cells
    ''' coded 20, 22 or 27 (27 only with gintOSIDASI 0) into ANN2. In TeachTeNaMode 1 the piece is
    ''' lifted out first and put back at the end, and Tteian is restored to its entry value before
    ''' returning.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)>
    Friend Sub STeianGONext(ByRef Tteian As TENAOSI.tblTEIAN,
                         ByRef anAri As Define.AssignmentGrid,
                         ByRef ANN As Integer,
                         ByRef ANN2 As Integer, Optional ByVal AutoMode As Boolean = False)
        '移動した教師事案                                     教師事案の移動元
        Dim wkTJ As TENAOSI.tblTEIAN = Tteian
        Dim intTeianCNT As Integer

        Dim i As Integer
        Dim im As Integer
        Dim chNH As TENAOSI.tblTEIAN

        ' One grid per recursion level: gintSIKO + 5 entries, each with gintDay + 1 rows of
        ' gintHour + 1 cells. Only when gintOBIFLG is above zero are the cells built with
        ' INMSet(True); cell 0 of each row gets RType -1.
        Array.Resize(WKtariAR, Define.gintSIKO + 5)
        WKtariAR = Array.ConvertAll(WKtariAR, Function(wkinside)
                                                  wkinside = New LimitSettings.INMSet(Define.gintDay)() {}
                                                  wkinside = Array.ConvertAll(wkinside, Function(wkAR)
                                                                                            Array.Resize(wkAR, Define.gintHour + 1)
                                                                                            If PrintSettings.gintOBIFLG > 0 Then wkAR = Array.ConvertAll(wkAR, Function(wkCell) New LimitSettings.INMSet(True))
                                                                                            wkAR(0).RType = -1
                                                                                            Return wkAR
                                                                                        End Function)
                                                  Return wkinside
                                              End Function)

        ' Grid for the root piece, indexed (day)(hour) from 1. Every cell starts as INMSet(True)
        ' with column 0 marked RType -1, and fChkJ2020Next or fChkS2020Next later fills in RType
        ' and Goteians.
        Dim ttARNOT(Define.gintDay)() As LimitSettings.INMSet
        Dim wkSJY As Define2.TblAllJYUGYO, intTNA As Integer
        ReDim Preserve ttARNOT(Define.gintDay)
        For i = 0 To Define.gintDay
            ReDim ttARNOT(i)(Define.gintHour)
            For im = 0 To Define.gintHour
                ttARNOT(i)(im) = New LimitSettings.INMSet(True)
            Next
            ttARNOT(i)(0).RType = -1
        Next


        '----INT--------
        Dim intKCNT As Integer, intUcnt As Integer, ii As Integer
        Dim intDD As Integer, KK As Integer
        Dim ANN3 As Integer
        Dim Sum1 As Integer
        Dim asASet As Boolean
        '---------------
        Dim intSIKO3 As Integer
        Dim intCVs As Integer
        Dim chCNT As Short = 0

        ' Resets the proposal tables and counters, sets the root to level 1 and empties the
        ' blocker stack, so proposals from an earlier call don't mix in.
        System.Array.Clear(TENAOSI.TeNA, 0, TENAOSI.TeNA.Length)
        System.Array.Clear(TENAOSI.TELVL, 0, TENAOSI.TELVL.Length)
        TENAOSI.TeNAMAX = 0
        TENAOSI.TeAnnMAX = 0
        TENAOSI.TenaLEVEL = 1
        StackCount = 0
        STKTEIAN(0).intNum = 0
        '-----------------------初期設定---------------------
        intSIKO3 = Define.gintSIKO
        ' giSikoBAK is the depth baseline that STeianGoNext2 compares against when it raises or
        ' restores gintSIKO.
        TENAOSI.giSikoBAK = Define.gintSIKO

        ' TELVL(1) holds the root piece; STeianGoNext2 reads it for the day/hour limit test.
        TENAOSI.TELVL(TENAOSI.TenaLEVEL) = wkTJ

        'ＤＤＨＨに制限がある時、遅い時間より以降に配置することを除外
        If LimitSettings.F_Bol_LimitDH = True Then
            ' Marks the root's current cell. With limit type 1 only that cell is excluded;
            ' otherwise every hour of that day is excluded.
            ttARNOT(TENAOSI.TELVL(1).intSDD)(TENAOSI.TELVL(1).intSHH).BolAR(62) = True
            ttARNOT(TENAOSI.TELVL(1).intSDD)(TENAOSI.TELVL(1).intSHH).Bol62 = True
            If LimitSettings.F_Int_LimitDHType = 1 Then
                ttARNOT(TENAOSI.TELVL(1).intSDD)(TENAOSI.TELVL(1).intSHH).RType = -1
                ttARNOT(TENAOSI.TELVL(1).intSDD)(TENAOSI.TELVL(1).intSHH).BolAR(51) = True
            Else
                For im = 1 To Define.gintHour
                    ttARNOT(TENAOSI.TELVL(1).intSDD)(im).RType = -1
                    ttARNOT(TENAOSI.TELVL(1).intSDD)(im).BolAR(51) = True
                Next
            End If
        End If


        '＊＊＊講師モードの場合、選択した講師の配置でいけない場合、動かしてみる
        If TENAOSI.TeachTeNaMode = 1 Then
            ' A class-slot piece (intSJ 1): the slot is cloned, every occurrence with this intJnum
            ' gets day/hour 0, and the piece is taken out at its current day and hour, so the
            ' check below runs without the piece in place.
            If Tteian.intSJ = 1 Then
                wkSJY = Define.tJYUGYOClones(Define.ClassSlots(Tteian.intNum))
                intTNA = Define.ClassSlots(Tteian.intNum).numMAX
                For i = 1 To intTNA
                    If Define.ClassSlots(Tteian.intNum).intNKJH(i).intJnum = Tteian.intJnum Then
                        Define.ClassSlots(Tteian.intNum).intDnum(i) = 0 : Define.ClassSlots(Tteian.intNum).intHnum(i) = 0
                    End If
                Next
                ' A local copy of the hour is passed so that, if the callee writes to that
                ' argument, Tteian.intSHH keeps its value for the re-set at the end.
                Dim bakHH As Integer = Tteian.intSHH
                AIgogo.sJOutTujyo(Tteian.intNum, Tteian.intJnum, Tteian.intLEN, Tteian.intSDD, bakHH)
            ElseIf Tteian.intSJ = 2 Then
                ' Same steps for a selection piece (intSJ 2), cloned with tblGoudoClones.
                wkSJY = Define2.tblGoudoClones(Define.Sentaku(Tteian.intNum))
                intTNA = Define.Sentaku(Tteian.intNum).numMAX
                For i = 1 To intTNA
                    If Define.Sentaku(Tteian.intNum).intNKJH(i).intJnum = Tteian.intJnum Then
                        Define.Sentaku(Tteian.intNum).intDnum(i) = 0 : Define.Sentaku(Tteian.intNum).intHnum(i) = 0
                    End If
                Next
                Dim bakHH As Integer = Tteian.intSHH
                AIgogo.sJOutTujyo2(Tteian.intNum, Tteian.intJnum, Tteian.intLEN, Tteian.intSDD, bakHH)
            End If
        End If


        '教師事案が可能なら実行に移る
        If wkTJ.intSJ = 1 Then
            ' The check fills each cell's RType. In the loop below, RType 0 cells become proposals
            ' directly, RType 1 cells are expanded through their Goteians, and other values are
            ' skipped. Its result in ANN is later replaced by the count of cells coded 0.
            ANN = LimitSettings.fChkJ2020Next(wkTJ, ttARNOT)
        Else
            ANN = LimitSettings.fChkS2020Next(wkTJ, ttARNOT)
        End If
        ' During this call TeiNow holds the root piece; its keys are cleared at the end.
        If TENAOSI.TenaLEVEL <= 1 Then AIgogo.TeiNow = wkTJ


        '==================事案数の取得ルーチン======================================================================================
        intUcnt = 0 '減数を入れる。
        ' In the cell loop, the per-cell counters, the stack, the TELVL levels above 1 and
        ' gintSIKO are reset for every day and hour. Each cell's search therefore starts with the
        ' same budget, whatever the previous cell's recursion changed.
        TENAOSI.gintTeianCNT2 = 0
        TENAOSI.wkTeianCNT = 0
        For intDD = 1 To Define.gintDay
            TENAOSI.gintDD = intDD
            For KK = 1 To Define.gintHour
                TENAOSI.iTeianCNT = 0
                TENAOSI.gintTeianCNT = 0
                StackCount = 0
                Array.Clear(TENAOSI.TELVL, 2, TENAOSI.TELVL.Length - 2)
                Define.gintSIKO = intSIKO3

                SwitchTeNA = True
                ' A directly usable cell is recorded as a proposal without any recursion and
                ' counts toward intUcnt.
                If ttARNOT(intDD)(KK).RType = 0 Then
                    TENAOSI.iTeianCNT = TENAOSI.iTeianCNT + 1
                    TENAOSI.wkTeianCNT = TENAOSI.wkTeianCNT + 1
                    TENAOSI.TeAnnMAX += 1
                    TENAOSI.TeAnnEDA = 0
                    TENAOSI.sTeianINC(wkTJ, intDD, KK)
                    chCNT = chCNT + 1
                    intUcnt = intUcnt + 1
                ElseIf ttARNOT(intDD)(KK).RType = 1 Then
                    '-----------------------------
                    If TENAOSI.TeNAMAX < 32000 AndAlso
                        (TENAOSI.TeachTeNaMode <> 5 OrElse ANN <= 0 OrElse Not AutoMode) AndAlso
                        Not (TENAOSI.TeachTeNaMode = 2 AndAlso intDD = wkTJ.intSDD AndAlso KK = wkTJ.intSHH) Then

                        ' Reached only when fewer than 32000 proposals exist, when mode 5 in
                        ' AutoMode has found no direct cell (ANN at most 0), and, in mode 2, when
                        ' the cell is not the piece's own original cell. The cell is recorded
                        ' first and taken back below if nothing follows from it.
                        TENAOSI.TeAnnMAX += 1
                        TENAOSI.TeAnnEDA = 0
                        TENAOSI.sTeianINC(wkTJ, intDD, KK)

                        '-------------------本体　2015-02-09--------------------
                        intKCNT = TENAOSI.TeNAMAX : Sum1 = TENAOSI.TeAnnMAX : intTeianCNT = 0
                        ' intKCNT and Sum1 capture the counters just after this cell was recorded;
                        ' expansion starts only while TeNAMAX is below 22000.
                        If TENAOSI.TeNAMAX < 22000 Then

                            Dim allmt0() As TENAOSI.tblTEIAN = ttARNOT(intDD)(KK).Goteians
                            ' intCVs is the number of pieces that would have to leave the cell;
                            ' more than one means they have to be sorted and partly stacked.
                            intCVs = allmt0.Length

                            asASet = intCVs > 1
                            ' With PhaseOfTeian at most 0, any count passes. Otherwise a
                            ' single-length class piece allows up to PhaseOfTeian blockers, a
                            ' selection or multi-length piece up to twice that, and the count may
                            ' not exceed gintSIKO. Example: PhaseOfTeian 1 lets a one-hour class
                            ' piece lift one blocker and a selection piece two.
                            If allmt0 IsNot Nothing AndAlso intCVs > 0 AndAlso
                               (PhaseOfTeian <= 0 OrElse
                                (Not (wkTJ.intSJ = 1 AndAlso wkTJ.intLEN = 1) OrElse Not intCVs > PhaseOfTeian) AndAlso
                                (Not (wkTJ.intSJ = 2 OrElse wkTJ.intLEN > 1) OrElse Not intCVs > PhaseOfTeian * 2) AndAlso
                                Not intCVs > Define.gintSIKO) Then

                                If intCVs > 0 Then
                                    If asASet Then
                                        ' Sorts the blockers by intDifficulty2, highest first,
                                        ' reading it from Sentaku or ClassSlots according to each
                                        ' side's intSJ. Example: difficulties 3 and 7 compare as 7
                                        ' - 3 = 4, so the 7 goes first and becomes chNH.
                                        Array.Sort(allmt0, Function(left As TENAOSI.tblTEIAN, right As TENAOSI.tblTEIAN) As Short
                                                               If left.intSJ = 2 Then
                                                                   If right.intSJ = 2 Then
                                                                       Return (Define.Sentaku(right.intNum).intDifficulty2 - Define.Sentaku(left.intNum).intDifficulty2)
                                                                   Else
                                                                       Return (Define.ClassSlots(right.intNum).intDifficulty2 - Define.Sentaku(left.intNum).intDifficulty2)
                                                                   End If
                                                               ElseIf right.intSJ = 2 Then
                                                                   Return (Define.Sentaku(right.intNum).intDifficulty2 - Define.ClassSlots(left.intNum).intDifficulty2)
                                                               Else
                                                                   Return (Define.ClassSlots(right.intNum).intDifficulty2 - Define.ClassSlots(left.intNum).intDifficulty2)
                                                               End If
                                                           End Function)
                                    End If
                                    intUcnt = intUcnt + 1
                                    ' The first blocker becomes chNH and is relocated next by
                                    ' recursion; the rest go into STKTEIAN above StackCount. Every
                                    ' blocker is taken out at this day and at its own start hour,
                                    ' so that the moving piece can use the cell.
                                    For i = 0 To intCVs - 1
                                        If i = 0 Then
                                            '詰められない場合の診断です
                                            chNH = allmt0(i)
                                        Else
                                            STKTEIAN(StackCount + i) = allmt0(i)
                                        End If

                                        ii = allmt0(i).intSHH
                                        ' Setting 3, used during learning, selects the
                                        ' SchedulerCore2024 set/out calls; any other value selects
                                        ' the AIgogo ones.
                                        If LimitSettings.GInt_DoNotShowRedYellow = 3 Then
                                            If allmt0(i).intSJ = 1 Then
                                                SchedulerCore2024.sJOutTujyo0000(allmt0(i).intNum, allmt0(i).intJnum, allmt0(i).intLEN, intDD, ii)
                                            Else
                                                SchedulerCore2024.sJOutTujyo2024(allmt0(i).intNum, allmt0(i).intJnum, allmt0(i).intLEN, intDD, ii)
                                            End If
                                        Else
                                            If allmt0(i).intSJ = 1 Then
                                                AIgogo.sJOutTujyo(allmt0(i).intNum, allmt0(i).intJnum, allmt0(i).intLEN, intDD, ii)
                                            Else
                                                AIgogo.sJOutTujyo2(allmt0(i).intNum, allmt0(i).intJnum, allmt0(i).intLEN, intDD, ii)
                                            End If
                                        End If
                                    Next

                                    ' The stack grows by the blockers not taken as chNH. Example:
                                    ' 3 blockers on an empty stack fill STKTEIAN(1) and (2) and
                                    ' leave StackCount at 2.
                                    StackCount = StackCount + intCVs - 1
                                    STKTEIAN(0).intNum = StackCount

                                    ' sTeiIN_Next and sTeiOUT_Next bracket the recursion, and
                                    ' TenaLEVEL rises by one around it so that the child uses the
                                    ' next grid in WKtariAR.
                                    TENAOSI.sTeiIN_Next(wkTJ, intDD, KK)
                                    TENAOSI.TenaLEVEL = TENAOSI.TenaLEVEL + 1
                                    '------------------
                                    STeianGoNext2(chNH, ANN3, 0, AutoMode, False)
                                    '------------------
                                    TENAOSI.TenaLEVEL = TENAOSI.TenaLEVEL - 1
                                    TENAOSI.sTeiOUT_Next(wkTJ, chNH, intDD, KK)

                                    '＊－＊呼出しもとに戻す
                                    If asASet Then
                                        ' Re-places the blockers from index 1 at their original
                                        ' hours; index 0 is not set here but is passed to
                                        ' sTeiOUT_Next as chNH.
                                        For i = 1 To intCVs - 1
                                            ii = allmt0(i).intSHH

                                            If LimitSettings.GInt_DoNotShowRedYellow = 3 Then
                                                If allmt0(i).intSJ = 1 Then
                                                    SchedulerCore2024.sJSetTujyo0000(allmt0(i).intNum, allmt0(i).intJnum, allmt0(i).intLEN, intDD, ii, allmt0(i).intKnum)
                                                Else
                                                    SchedulerCore2024.sJSetTujyo2024(allmt0(i).intNum, allmt0(i).intJnum, allmt0(i).intLEN, intDD, ii)
                                                End If
                                            Else
                                                If allmt0(i).intSJ = 1 Then
                                                    AIgogo.sJSetTujyo(allmt0(i).intNum, allmt0(i).intJnum, allmt0(i).intLEN, intDD, ii, allmt0(i).intKnum)
                                                Else
                                                    AIgogo.sJSetTujyo2(allmt0(i).intNum, allmt0(i).intJnum, allmt0(i).intLEN, intDD, ii)
                                                End If
                                            End If
                                        Next
                                    End If


                                    '＊－＊スタック変数の中味を消す
                                    StackCount = 0
                                    STKTEIAN(0).intNum = StackCount
                                End If
                            End If
                        End If

                        ' If TeNAMAX is unchanged since just after this cell was recorded, the
                        ' recursion added nothing, so this cell's entry and its TeAnnMAX count are
                        ' taken back.
                        If TENAOSI.TeNAMAX = intKCNT Then
                            TENAOSI.TeNAMAX -= 1
                            TENAOSI.TeAnnMAX = Sum1 - 1
                        Else
                            If StackCount = 0 Then
                                ttARNOT(intDD)(KK) = Nothing
                                chCNT = chCNT + 1
                            End If
                        End If
                        '------------------------------------------------------------------------------------
                    End If
                End If

                '=============================================================================================================================
            Next
        Next
        '事案数の取得おわり==========================================================================================================
        '-----------------------------------------------------------------------------------------------

        Tteian = wkTJ


        '教師事案の優先順位低下をあらわす
        '=============================
        If Tteian.intSJ = 1 Then
            ' Copies the piece's current day and hour into WK_Dnum and WK_Hnum at index intJnum.
            Define.ClassSlots(Tteian.intNum).WK_Dnum(Tteian.intJnum) = Define.ClassSlots(Tteian.intNum).intDnum(Tteian.intJnum)
            Define.ClassSlots(Tteian.intNum).WK_Hnum(Tteian.intJnum) = Define.ClassSlots(Tteian.intNum).intHnum(Tteian.intJnum)
        Else
            Define.Sentaku(Tteian.intNum).WK_Dnum(Tteian.intJnum) = Define.Sentaku(Tteian.intNum).intDnum(Tteian.intJnum)
            Define.Sentaku(Tteian.intNum).WK_Hnum(Tteian.intJnum) = Define.Sentaku(Tteian.intNum).intHnum(Tteian.intJnum)
        End If
        '=============================================

        ANN = 0
        ' ANN and ANN2 are recomputed from the written codes; the earlier fChk result in ANN is
        ' discarded.
        ANN2 = 0

        For i = 1 To Define.gintDay
            For im = 1 To Define.gintHour
                ' In AutoMode an excluded cell (RType -1) is written as 99 instead of its own
                ' code.
                If AutoMode AndAlso Not ttARNOT(i)(im).RType <> -1 Then
                    anAri.iNM(i, im) = 99
                Else
                    anAri.iNM(i, im) = ttARNOT(i)(im).ToIntegerAI()
                End If
            Next
        Next


        For i = 1 To Define.gintDay
            For im = 1 To Define.gintHour
                If anAri.iNM(i, im) = 0 Then ANN = ANN + 1
                ' In modes 2 and 5, ANN2 also counts cells coded 20 or 22, and cells coded 27 only
                ' when gintOSIDASI is 0.
                If TENAOSI.TeachTeNaMode = 2 Or TENAOSI.TeachTeNaMode = 5 Then
                    If anAri.iNM(i, im) = 20 Or anAri.iNM(i, im) = 22 Then ANN2 = ANN2 + 1
                    If anAri.iNM(i, im) = 27 AndAlso Define.gintOSIDASI = 0 Then ANN2 = ANN2 + 1
                End If
            Next
        Next

        ' The piece's difficulty is updated only on an uninterrupted run with no cell coded 0.
        If Define.gintCHUDAN = 0 AndAlso ANN = 0 Then
            ' intUcnt becomes the count of cells that gave nothing to try. Example: 5 days × 6
            ' hours with 2 tried cells gives 28, which also reaches 30 - 2 and stores this intJnum
            ' in intPRjnum.
            intUcnt = Define.gintDay * Define.gintHour - intUcnt
            If Tteian.intSJ = 1 Then
                ' intDifficulty2 is only ever raised here, never lowered; the sorts above use it
                ' to order blockers.
                If intUcnt > Define.ClassSlots(Tteian.intNum).intDifficulty2 Then
                    Define.ClassSlots(Tteian.intNum).intDifficulty2 = intUcnt
                End If
                If intUcnt >= Define.gintDay * Define.gintHour - 2 Then
                    Define.ClassSlots(Tteian.intNum).intPRjnum = Tteian.intJnum
                End If
            ElseIf Tteian.intSJ = 2 Then
                If intUcnt > Define.Sentaku(Tteian.intNum).intDifficulty2 Then
                    Define.Sentaku(Tteian.intNum).intDifficulty2 = intUcnt
                End If
                If intUcnt >= Define.gintDay * Define.gintHour - 2 Then
                    Define.Sentaku(Tteian.intNum).intPRjnum = Tteian.intJnum
                End If
            End If
        End If


        '-------------------------------------
        If TENAOSI.TeachTeNaMode = 1 Then
            ' Mode 1 puts back the slot clone taken at the start and re-sets the piece at its
            ' original day and hour, undoing the lift-out.
            If Tteian.intSJ = 1 Then
                Define.ClassSlots(Tteian.intNum) = Define.tJYUGYOClones(wkSJY)
                Dim bakHH As Integer = Tteian.intSHH
                AIgogo.sJSetTujyo(Tteian.intNum, Tteian.intJnum, Tteian.intLEN, Tteian.intSDD, bakHH, Tteian.intKnum)
            ElseIf Tteian.intSJ = 2 Then
                Define.Sentaku(Tteian.intNum) = Define2.tblGoudoClones(wkSJY)
                Dim bakHH As Integer = Tteian.intSHH
                AIgogo.sJSetTujyo2(Tteian.intNum, Tteian.intJnum, Tteian.intLEN, Tteian.intSDD, bakHH)
            End If
        End If
        '＊＊＊講師モードの場合、選択した講師の配置でいけない場合、動かしてみる
        '-----------------------------------------------------------
        Define.gintSIKO = intSIKO3

        ' gintSIKO has just been restored to intSIKO3, which undoes any raise made by
        ' STeianGoNext2; TeiNow is then cleared for the root level.
        If TENAOSI.TenaLEVEL <= 1 Then
            AIgogo.TeiNow.intNum = 0
            AIgogo.TeiNow.intJnum = 0
            AIgogo.TeiNow.intKnum = 0
        End If

    End Sub

    ''' <summary>
    ''' Recursive step for one displaced piece Tteian at depth TenaLEVEL. After depth and count
    ''' pruning it fills this level's grid, then for each cell it does one of three things. It lands
    ''' the piece and continues with the top stacked blocker, records a finished chain when the
    ''' stack is empty, or lifts out the cell's blockers and recurses on the hardest one. Every grid
    ''' change is undone before the next cell. Every return gives False; results live in the TENAOSI
    ''' tables and counters and in ANN, which is 0 after any early exit. The day equal to WithOutDD
    ''' is skipped.
    ''' </summary>
    Friend Function STeianGoNext2(ByRef Tteian As TENAOSI.tblTEIAN,
                                  ByRef ANN As Integer,
                                  ByVal WithOutDD As Integer,
                                  ByVal Automode As Boolean,
                                  Optional IsItSTK As Boolean = False) As Boolean
        Dim wkTJ As TENAOSI.tblTEIAN = Tteian, chNH As TENAOSI.tblTEIAN
        Dim Tteian2 As TENAOSI.tblTEIAN
        Dim ANN2 As Integer, intEDA As Integer, IntOut As Integer
        Dim intKs As Integer = 0, intCVs As Integer = 0
        Dim allmt0() As TENAOSI.tblTEIAN
        Dim intKCNT As Integer, intSTKBAK As Integer, BACKHH As Integer
        Dim intDD As Integer, KK As Integer, i As Integer, k As Integer, ii As Integer
        Dim intPhases As Integer

        ' At level 2, except in mode 2, the depth budget gintSIKO is adjusted to how much time is
        ' left for the pieces remaining.
        If TENAOSI.TenaLEVEL = 2 AndAlso Not TENAOSI.TeachTeNaMode = 2 Then
            If AIgogo.gintLIMIT < Define.gintNOKORI * 2 AndAlso AIgogo.gintLIMIT < 120 AndAlso Define.gintSIKO >= 6 AndAlso Define.gintNOKORI > 20 Then
                ' CShort(True) is -1 and gintSIKO is at least 6 here, so only the last term can
                ' count. Example: gintSIKO 9 becomes 6 and gintSIKO 6 becomes 5. With 4 to 9
                ' pieces remaining, gintSIKO is restored to giSikoBAK; with 1 to 3 remaining, it
                ' becomes giSikoBAK + 2.
                Define.gintSIKO = 6 + CShort(Define.gintSIKO <= 3) + CShort(Define.gintSIKO <= 4) + CShort(Define.gintSIKO <= 5) + CShort(Define.gintSIKO <= 6)
            ElseIf Define.gintNOKORI < 10 AndAlso Define.gintNOKORI > 3 Then
                Define.gintSIKO = TENAOSI.giSikoBAK
            ElseIf Define.gintNOKORI < 4 AndAlso Define.gintNOKORI > 0 Then
                Define.gintSIKO = TENAOSI.giSikoBAK + 2
            End If
        End If

        ' Depth pruning stops the branch when interrupted, or when level plus stack minus 1
        ' exceeds gintSIKO plus a correction. Each CShort(True) term is negative, so a high
        ' iTeianCNT and every found proposal (4 each via gintTeianCNT) tighten the limit. The
        ' correction is multiplied by 1 outside mode 5 and by 0 in mode 5. Example: gintSIKO 8,
        ' iTeianCNT 4, gintOPTCHO 0 and gintTeianCNT 0 give a correction of -3, so level 3 with
        ' stack 3 (depth 5) passes and a stack of 4 stops.
        If Define.gintCHUDAN = 1 OrElse
            TENAOSI.TenaLEVEL + StackCount - 1 > Define.gintSIKO + (CShort(TENAOSI.iTeianCNT > 3 AndAlso Not Define.gintOPTCHO > 0) * 3 + CShort(TENAOSI.iTeianCNT > 5) * 3 + CShort(TENAOSI.iTeianCNT > 10 AndAlso Define.gintTEIAN = 0) * 3 + CShort(TENAOSI.iTeianCNT > 20 AndAlso Define.gintTEIAN = 0) * 3 + CShort(TENAOSI.iTeianCNT > 30) * 2 + CShort(TENAOSI.iTeianCNT > 40) * 2 - TENAOSI.gintTeianCNT * 4 + TENAOSI.gintTeianCNT / 4 * CShort(TENAOSI.iTeianCNT < 3) + CShort(TENAOSI.gintTeianCNT > TENAOSI.gintDD) * 3) * -CShort(Not TENAOSI.TeachTeNaMode = 5) Then
            ANN = 0 : Return False
        End If


        ' More than 170 pending blockers stops this branch.
        If StackCount > 170 Then ANN = 0 : Return False


        'これだけあればＯＫくらいの数を決める

        If TENAOSI.TeachTeNaMode <> 5 AndAlso TENAOSI.TenaLEVEL > Define.gintSIKO Then ANN = 0 : Return False

        ' Outside mode 5, or in shuffle mode, the number of found proposals is capped. Example:
        ' gintSIKO 8 gives 8/16 + 1 = 1.5, so a second proposal stops further search unless
        ' gintOPTCHO is at least 1.
        If Not TENAOSI.TeachTeNaMode = 5 OrElse TENAOSI.BolShuffleMode Then
            If TENAOSI.gintTeianCNT >= Define.gintSIKO / 16 + 1 Then
                If Define.gintOPTCHO < 1 Then
                    ANN = 0 : Return False
                End If
            End If


            ' The search also stops once iTeianCNT × gintTeianCNT exceeds 10 + gintSIKO and
            ' gintTeianCNT exceeds 1 + gintOPTCHO. Example: 4 × 5 = 20 > 18 with gintSIKO 8 stops
            ' it.
            If (Not TENAOSI.TeachTeNaMode = 5 OrElse TENAOSI.BolShuffleMode) AndAlso
            TENAOSI.iTeianCNT * TENAOSI.gintTeianCNT > 10 + Define.gintSIKO And TENAOSI.gintTeianCNT > 1 + Define.gintOPTCHO Then
                ANN = 0 : Return False
            End If
        End If

        ' Cap on gintTeianCNT2: 10 + gintSIKO, raised by 30 when gintOPTCHO is 1, because
        ' CShort(True) is -1. Example: gintSIKO 8 gives 18, or 48 with gintOPTCHO 1.
        If (TENAOSI.wkTeianCNT > 0 OrElse TENAOSI.TeachTeNaMode <> 5 OrElse TENAOSI.BolShuffleMode) AndAlso TENAOSI.gintTeianCNT2 > 10 + Define.gintSIKO - CShort(Define.gintOPTCHO = 1) * 30 Then
            ANN = 0
            Return False
        End If

        ' Uses the preallocated grid of this level, so TenaLEVEL has to stay within the gintSIKO +
        ' 5 levels allocated in STeianGONext.
        Dim ttARNOT As LimitSettings.INMSet()() = WKtariAR(TENAOSI.TenaLEVEL)
        ' Without gintOBIFLG, the rows are cleared from index 1 and cell 0 is kept. With it, fresh
        ' INMSet(True) rows are built with cell 0 excluded, into a new array that is not stored
        ' back into WKtariAR.
        If PrintSettings.gintOBIFLG <= 0 Then
            For Each ttxc In ttARNOT
                Array.Clear(ttxc, 1, ttxc.Length - 1)
            Next
        Else
            ttARNOT = Array.ConvertAll(ttARNOT, Function(wkAR)
                                                    wkAR = Array.ConvertAll(wkAR, Function(wkCell) New LimitSettings.INMSet(True))
                                                    wkAR(0).RType = -1
                                                    Return wkAR
                                                End Function)
        End If

        ' Day/hour limit: if this piece relates to the root piece TELVL(1) through the CRLT parts
        ' selected in F_CRLT_LimitDHCRLT, or if F_Bol_LimitAll is set, the root's original cell is
        ' excluded for it. With a limit type other than 1, that whole day is excluded instead. The
        ' 1 and 2 arguments give the intSJ kind of each side.
        If LimitSettings.F_Bol_LimitDH = True Then
            Dim bolNG As Boolean = False
            If LimitSettings.F_Bol_LimitAll = False Then
                If TENAOSI.TELVL(1).intSJ = 1 Then

                    If wkTJ.intSJ = 1 Then
                        bolNG = Define.ClassSlots(wkTJ.intNum).HasCRLTRelationships(wkTJ.intJnum, Define.ClassSlots(TENAOSI.TELVL(1).intNum), TENAOSI.TELVL(1).intJnum, 1, 1, LimitSettings.F_CRLT_LimitDHCRLT.intC > 0, LimitSettings.F_CRLT_LimitDHCRLT.intR > 0, LimitSettings.F_CRLT_LimitDHCRLT.intL > 0, LimitSettings.F_CRLT_LimitDHCRLT.intT > 0)
                    Else
                        bolNG = Define.Sentaku(wkTJ.intNum).HasCRLTRelationships(wkTJ.intJnum, Define.ClassSlots(TENAOSI.TELVL(1).intNum), TENAOSI.TELVL(1).intJnum, 2, 1, LimitSettings.F_CRLT_LimitDHCRLT.intC > 0, LimitSettings.F_CRLT_LimitDHCRLT.intR > 0, LimitSettings.F_CRLT_LimitDHCRLT.intL > 0, LimitSettings.F_CRLT_LimitDHCRLT.intT > 0)
                    End If

                Else
                    If wkTJ.intSJ = 1 Then
                        bolNG = Define.ClassSlots(wkTJ.intNum).HasCRLTRelationships(wkTJ.intJnum, Define.Sentaku(TENAOSI.TELVL(1).intNum), TENAOSI.TELVL(1).intJnum, 1, 2, LimitSettings.F_CRLT_LimitDHCRLT.intC > 0, LimitSettings.F_CRLT_LimitDHCRLT.intR > 0, LimitSettings.F_CRLT_LimitDHCRLT.intL > 0, LimitSettings.F_CRLT_LimitDHCRLT.intT > 0)
                    Else
                        bolNG = Define.Sentaku(wkTJ.intNum).HasCRLTRelationships(wkTJ.intJnum, Define.Sentaku(TENAOSI.TELVL(1).intNum), TENAOSI.TELVL(1).intJnum, 2, 2, LimitSettings.F_CRLT_LimitDHCRLT.intC > 0, LimitSettings.F_CRLT_LimitDHCRLT.intR > 0, LimitSettings.F_CRLT_LimitDHCRLT.intL > 0, LimitSettings.F_CRLT_LimitDHCRLT.intT > 0)
                    End If

                End If
            Else
                bolNG = True
            End If
            If bolNG = True Then
                If LimitSettings.F_Int_LimitDHType = 1 Then
                    ttARNOT(TENAOSI.TELVL(1).intSDD)(TENAOSI.TELVL(1).intSHH).RType = -1
                Else
                    For k = 1 To Define.gintHour
                        ttARNOT(TENAOSI.TELVL(1).intSDD)(k).RType = -1
                    Next
                End If
            End If
        End If

        ' Beyond level 7 the blocker cap drops to 1, which narrows deep branches.
        If TENAOSI.TenaLEVEL > 7 Then
            CurPhase = 1
        Else
            CurPhase = PhaseOfTeian
        End If


        '	教師事案が可能なら実行に移る
        If wkTJ.intSJ = 1 Then
            ' Fills this level's grid for the piece and returns ANN; the depth check right after
            ' stops a full-budget branch that has no directly usable cell.
            ANN = LimitSettings.fChkJ2020Auto(wkTJ, ttARNOT)
        Else
            ANN = LimitSettings.fChkS2020AutoNext(wkTJ, ttARNOT)
        End If
        If TENAOSI.TenaLEVEL + StackCount >= Define.gintSIKO AndAlso ANN = 0 Then ANN = 0 : Return False
        ' DoEvents lets the timers and the interrupt button run during a long search; once
        ' gintCHUDAN is 1, each level ends at the top check.
        If Define.gintCHUDAN = 0 Then System.Windows.Forms.Application.DoEvents()

        ' Without interruption and with no direct cell, IntOut becomes the count of cells that are
        ' not RType 1, and the piece's difficulty rises to it. Example: 30 cells with 1 blocked
        ' cell give 29, and 29 ≥ 28 also stores this intJnum in intPRjnum.
        If Define.gintCHUDAN = 0 AndAlso ANN = 0 Then
            For i = 1 To Define.gintDay
                For k = 1 To Define.gintHour
                    If ttARNOT(i)(k).RType = 1 Then IntOut += 1
                Next
            Next
            IntOut = Define.gintDay * Define.gintHour - IntOut
            If wkTJ.intSJ = 1 Then
                If IntOut > Define.ClassSlots(wkTJ.intNum).intDifficulty2 Then
                    Define.ClassSlots(wkTJ.intNum).intDifficulty2 = IntOut
                End If
                If IntOut >= Define.gintDay * Define.gintHour - 2 Then
                    Define.ClassSlots(wkTJ.intNum).intPRjnum = wkTJ.intJnum
                End If
            ElseIf wkTJ.intSJ = 2 Then
                If IntOut > Define.Sentaku(wkTJ.intNum).intDifficulty2 Then     ' MAXの小クラス数
                    Define.Sentaku(wkTJ.intNum).intDifficulty2 = IntOut
                End If
                If IntOut >= Define.gintDay * Define.gintHour - 2 Then
                    Define.Sentaku(wkTJ.intNum).intPRjnum = wkTJ.intJnum
                End If
            End If
        End If
        ' No direct cell and no blocked cell means there is nothing to try. IntOut stays 0 when
        ' the difficulty step is skipped, so this test can only hold after that step has run.
        If ANN = 0 AndAlso IntOut = Define.gintDay * Define.gintHour Then ANN = 0 : Return False


        '========================================================================================
        'ここから移動
        If TENAOSI.TenaLEVEL > 7 Then
            intPhases = 1
        Else
            intPhases = PhaseOfTeian
        End If

        For intDD = 1 To Define.gintDay
            If Not intDD = WithOutDD Then
                For KK = 1 To Define.gintHour
                    ' At level 2, wkTeianCNT restarts for each cell.
                    If TENAOSI.TenaLEVEL = 2 Then TENAOSI.wkTeianCNT = 0
                    If ttARNOT(intDD)(KK).RType = 0 Then
                        ' On a usable cell with blockers still stacked, the piece lands here and
                        ' the top stacked blocker, chNH, is relocated next, unless chNH is the
                        ' piece itself.
                        If StackCount > 0 Then chNH = STKTEIAN(StackCount)
                        If StackCount > 0 AndAlso wkTJ <> chNH Then
                            TENAOSI.TeAnnEDA = TENAOSI.TeAnnEDA + 1
                            TENAOSI.sTeianINC(wkTJ, intDD, KK)
                            intKCNT = TENAOSI.TeNAMAX
                            intEDA = TENAOSI.TeAnnEDA
                            If LimitSettings.GInt_DoNotShowRedYellow = 3 Then
                                If wkTJ.intSJ = 1 Then
                                    SchedulerCore2024.sJSetTujyo0000(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK, wkTJ.intKnum)
                                Else
                                    SchedulerCore2024.sJSetTujyo2024(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK)
                                End If
                            Else
                                If wkTJ.intSJ = 1 Then
                                    AIgogo.sJSetTujyo(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK, wkTJ.intKnum)
                                Else
                                    AIgogo.sJSetTujyo2(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK)
                                End If
                            End If
                            ' The child consumes the stack top through StackCount - 1; intSTKBAK
                            ' brings the count back afterwards.
                            intSTKBAK = StackCount
                            TENAOSI.TenaLEVEL = TENAOSI.TenaLEVEL + 1
                            StackCount = StackCount - 1
                            ' When this uses up the last stacked blocker at full depth, gintSIKO
                            ' gets 3 extra levels, but only while it is still at giSikoBAK.
                            ' Example: 8 becomes 11, while a value of 10 stays 10.
                            If StackCount = 0 AndAlso Not TENAOSI.TenaLEVEL < Define.gintSIKO Then
                                IsStackTry = True
                                Define.gintSIKO = Define.gintSIKO - CShort(Define.gintSIKO = TENAOSI.giSikoBAK) * 3
                            End If
                            ' Recurses with IsItSTK True for the blocker taken off the stack.
                            STeianGoNext2(chNH, ANN2, 0, Automode, True)
                            ' Undoes the +3 above once the stack is empty again, only when it was
                            ' added. Example: 11 goes back to 8. gintSIKO must be back at baseline
                            ' before the next cell uses it.
                            If StackCount = 0 AndAlso TENAOSI.giSikoBAK + 3 = Define.gintSIKO Then
                                IsStackTry = False
                                Define.gintSIKO = Define.gintSIKO + CShort(Not Define.gintSIKO = TENAOSI.giSikoBAK) * 3
                            End If
                            StackCount = intSTKBAK
                            If SwitchTeNA Then TENAOSI.TELVL(TENAOSI.TenaLEVEL) = Tteian2
                            TENAOSI.TenaLEVEL = TENAOSI.TenaLEVEL - 1
                            If LimitSettings.GInt_DoNotShowRedYellow = 3 Then
                                If wkTJ.intSJ = 1 Then
                                    SchedulerCore2024.sJOutTujyo0000(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK)
                                Else
                                    SchedulerCore2024.sJOutTujyo2024(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK)
                                End If
                            Else
                                If wkTJ.intSJ = 1 Then
                                    AIgogo.sJOutTujyo(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK)
                                Else
                                    AIgogo.sJOutTujyo2(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK)
                                End If
                            End If
                            ' The child may overwrite STKTEIAN slots, so the blocker taken off the
                            ' stack is written back to its slot.
                            STKTEIAN(intSTKBAK) = chNH
                            ' Takes back this cell's entry when the child recorded nothing.
                            If TENAOSI.TeNAMAX = intKCNT Then
                                TENAOSI.TeNAMAX = TENAOSI.TeNAMAX - 1
                                TENAOSI.TeAnnEDA = intEDA - 1
                            End If
                        ElseIf StackCount = 0 Then
                            ' On a usable cell with an empty stack the chain is complete and is
                            ' recorded as a proposal; intKs counts completed branches at this
                            ' level, and SwitchTeNA turns False.
                            TENAOSI.iTeianCNT = TENAOSI.iTeianCNT + 1
                            TENAOSI.wkTeianCNT = TENAOSI.wkTeianCNT + 1
                            TENAOSI.TeAnnEDA = TENAOSI.TeAnnEDA + 1
                            TENAOSI.sTeianINC(wkTJ, intDD, KK)
                            intKs = intKs + 1
                            SwitchTeNA = False
                        Else
                            ' The stack is non-empty but its top does not differ from this piece,
                            ' so the branch ends.
                            ANN = 0 : Return False
                        End If
                    ElseIf ttARNOT(intDD)(KK).RType = 1 Then
                        ' A blocked cell is expanded only below 22000 proposals and, in Automode,
                        ' only while ANN is at most 0.
                        If TENAOSI.TeNAMAX < 22000 AndAlso (Not Automode OrElse Not ANN > 0) Then
                            TENAOSI.TeAnnEDA = TENAOSI.TeAnnEDA + 1
                            TENAOSI.sTeianINC(wkTJ, intDD, KK)
                            intKCNT = TENAOSI.TeNAMAX
                            intEDA = TENAOSI.TeAnnEDA
                            ' Branch cap per level: intKs may not exceed gintSIKO / TenaLEVEL².
                            ' Example: gintSIKO 8 at level 2 gives 2, so after the third completed
                            ' branch, further blocked cells are only recorded and taken back.
                            If Not intKs > Define.gintSIKO / (TENAOSI.TenaLEVEL * TENAOSI.TenaLEVEL) Then
                                allmt0 = ttARNOT(intDD)(KK).Goteians
                                If allmt0 IsNot Nothing Then
                                    intCVs = allmt0.Length
                                    ' Blockers, stack and level together have to fit in gintSIKO.
                                    ' intPhases caps a single-length piece at intPhases blockers
                                    ' and a longer one at twice that; there is no cap when
                                    ' intPhases is at most 0.
                                    If intCVs > 0 AndAlso intCVs + StackCount + TENAOSI.TenaLEVEL <= Define.gintSIKO AndAlso
                                       (intPhases <= 0 OrElse
                                        (wkTJ.intLEN <> 1 OrElse Not intCVs > intPhases) AndAlso
                                        (wkTJ.intLEN <= 1 OrElse Not intCVs > intPhases * 2)) Then
                                        If intCVs > 1 Then
                                            ' Same hardest-first ordering as in STeianGONext.
                                            Array.Sort(allmt0, Function(left As TENAOSI.tblTEIAN, right As TENAOSI.tblTEIAN)
                                                                   If left.intSJ = 2 Then
                                                                       If right.intSJ = 2 Then
                                                                           Return Define.Sentaku(right.intNum).intDifficulty2 - Define.Sentaku(left.intNum).intDifficulty2
                                                                       Else
                                                                           Return Define.ClassSlots(right.intNum).intDifficulty2 - Define.Sentaku(left.intNum).intDifficulty2
                                                                       End If
                                                                   ElseIf right.intSJ = 2 Then
                                                                       Return Define.Sentaku(right.intNum).intDifficulty2 - Define.ClassSlots(left.intNum).intDifficulty2
                                                                   Else
                                                                       Return Define.ClassSlots(right.intNum).intDifficulty2 - Define.ClassSlots(left.intNum).intDifficulty2
                                                                   End If
                                                               End Function)
                                        End If
                                        ' Same lift-out as at the root: the first blocker goes to
                                        ' chNH, the rest are stacked, and all are taken out at
                                        ' this day and at their own hours. The piece is then set
                                        ' on the freed cell before recursing.
                                        intSTKBAK = StackCount
                                        For i = 0 To intCVs - 1
                                            If i = 0 Then
                                                chNH = allmt0(i)
                                            Else
                                                STKTEIAN(StackCount + i) = allmt0(i)
                                            End If
                                            BACKHH = allmt0(i).intSHH
                                            If LimitSettings.GInt_DoNotShowRedYellow = 3 Then
                                                If allmt0(i).intSJ = 1 Then
                                                    SchedulerCore2024.sJOutTujyo0000(allmt0(i).intNum, allmt0(i).intJnum, allmt0(i).intLEN, intDD, BACKHH)
                                                Else
                                                    SchedulerCore2024.sJOutTujyo2024(allmt0(i).intNum, allmt0(i).intJnum, allmt0(i).intLEN, intDD, BACKHH)
                                                End If
                                            Else
                                                If allmt0(i).intSJ = 1 Then
                                                    AIgogo.sJOutTujyo(allmt0(i).intNum, allmt0(i).intJnum, allmt0(i).intLEN, intDD, BACKHH)
                                                Else
                                                    AIgogo.sJOutTujyo2(allmt0(i).intNum, allmt0(i).intJnum, allmt0(i).intLEN, intDD, BACKHH)
                                                End If
                                            End If
                                        Next
                                        StackCount = StackCount + intCVs - 1
                                        STKTEIAN(0).intNum = StackCount
                                        If LimitSettings.GInt_DoNotShowRedYellow = 3 Then
                                            If wkTJ.intSJ = 1 Then
                                                SchedulerCore2024.sJSetTujyo0000(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK, wkTJ.intKnum)
                                            Else
                                                SchedulerCore2024.sJSetTujyo2024(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK)
                                            End If
                                        Else
                                            If wkTJ.intSJ = 1 Then
                                                AIgogo.sJSetTujyo(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK, wkTJ.intKnum)
                                            Else
                                                AIgogo.sJSetTujyo2(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK)
                                            End If
                                        End If
                                        TENAOSI.TenaLEVEL = TENAOSI.TenaLEVEL + 1
                                        ' Recursion for chNH with IsItSTK False; afterwards the
                                        ' piece is taken out of the cell again.
                                        STeianGoNext2(chNH, ANN2, 0, Automode, False)
                                        If SwitchTeNA Then TENAOSI.TELVL(TENAOSI.TenaLEVEL) = Tteian2
                                        TENAOSI.TenaLEVEL = TENAOSI.TenaLEVEL - 1
                                        If LimitSettings.GInt_DoNotShowRedYellow = 3 Then
                                            If wkTJ.intSJ = 1 Then
                                                SchedulerCore2024.sJOutTujyo0000(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK)
                                            Else
                                                SchedulerCore2024.sJOutTujyo2024(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK)
                                            End If
                                        Else
                                            If wkTJ.intSJ = 1 Then
                                                AIgogo.sJOutTujyo(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK)
                                            Else
                                                AIgogo.sJOutTujyo2(wkTJ.intNum, wkTJ.intJnum, wkTJ.intLEN, intDD, KK)
                                            End If
                                        End If

                                        '＊－＊呼出しもとに戻す
                                        For ii = 0 To intCVs - 1
                                            ' Re-places every blocker of this cell, chNH included,
                                            ' at this day and at its original hour.
                                            BACKHH = allmt0(ii).intSHH
                                            If LimitSettings.GInt_DoNotShowRedYellow = 3 Then
                                                If allmt0(ii).intSJ = 1 Then
                                                    SchedulerCore2024.sJSetTujyo0000(allmt0(ii).intNum, allmt0(ii).intJnum, allmt0(ii).intLEN, intDD, BACKHH, allmt0(ii).intKnum)
                                                Else
                                                    SchedulerCore2024.sJSetTujyo2024(allmt0(ii).intNum, allmt0(ii).intJnum, allmt0(ii).intLEN, intDD, BACKHH)
                                                End If
                                            Else
                                                If allmt0(ii).intSJ = 1 Then
                                                    AIgogo.sJSetTujyo(allmt0(ii).intNum, allmt0(ii).intJnum, allmt0(ii).intLEN, intDD, BACKHH, allmt0(ii).intKnum)
                                                Else
                                                    AIgogo.sJSetTujyo2(allmt0(ii).intNum, allmt0(ii).intJnum, allmt0(ii).intLEN, intDD, BACKHH)
                                                End If
                                            End If
                                        Next
                                        ' The stack size returns to its value before this cell. A
                                        ' branch that recorded nothing is taken back; one that
                                        ' recorded something counts toward intKs.
                                        StackCount = intSTKBAK
                                        If TENAOSI.TeNAMAX = intKCNT Then
                                            TENAOSI.TeNAMAX = TENAOSI.TeNAMAX - 1
                                            TENAOSI.TeAnnEDA = intEDA - 1
                                        Else
                                            intKs = intKs + 1
                                        End If
                                    Else
                                        ' Cells rejected by the cap check, by an empty Goteians or
                                        ' by the intKs cap have their recorded entry taken back.
                                        TENAOSI.TeNAMAX = TENAOSI.TeNAMAX - 1
                                        TENAOSI.TeAnnEDA = intEDA - 1
                                    End If
                                Else
                                    TENAOSI.TeNAMAX = TENAOSI.TeNAMAX - 1
                                    TENAOSI.TeAnnEDA = intEDA - 1
                                End If
                            Else
                                TENAOSI.TeNAMAX = TENAOSI.TeNAMAX - 1
                                TENAOSI.TeAnnEDA = intEDA - 1
                            End If
                        End If
                    End If
                Next
            End If
        Next

        Return False
    End Function

End Module
End Namespace
