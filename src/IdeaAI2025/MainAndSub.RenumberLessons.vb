' Renumbers the items in ClassSlots, Sentaku and Lesson so their intNum values run 1..N in array
' order, then rewrites the references this code holds to the old numbers. Each ReNum routine saves
' gintDAME and sets it to 1, and calls its sItte routines unless BackFLG is nonzero. It then fills
' the shared TranTBL array so that TranTBL(old number) gives the new number and applies it.
' Finally it erases TranTBL, restores gintDAME and calls sJSSETALL(True) twice. TranTBL has
' meaning only between its ReDim and Erase inside one routine. VerifyOPTs_Lessons zeroes option
' entries above gintLesson, and fsMTrim removes spaces from a string.
Option Strict Off
Option Explicit On

Namespace IdeaAI2025
Partial Module MainAndSub



    ''' <summary>
    ''' Maps old ClassSlots numbers to their positions 1..gintJyugyo. It then walks every day C and
    ''' hour J of the class, room, lesson and teacher grids, rewriting entries whose intHOPT is
    ''' below 29 and packing each cell so the entries with a nonzero number come first. Entries with
    ''' intHOPT above 29 are rewritten by ReNumSJyugyo instead, and entries equal to 29 are
    ''' rewritten by neither.
    ''' </summary>
    Public Sub ReNumJyugyo()

        ' 授業を詰める

        Dim i, J, w, C, K, X As Integer
        ' ABCZAN(0) counts the surviving entries of one cell, and ABCZAN(1..10) hold their
        ' positions W. It is cleared before every cell, and only indexes 0 to 10 are ever written.
        Dim ABCZAN(20) As Integer

        ' gintDAME is held at 1 for the whole renumbering and set back to the saved value X at the
        ' end. An exception in between would leave it at 1.
        X = gintDAME : gintDAME = 1
        If BackFLG = 0 Then
            Call sItteJ(0)
        End If

        ' Worked example: gintJyugyo = 3 and the slots carry numbers 1, 3 and 4, with no slot 2.
        ' The loop sets TranTBL(1)=1, TranTBL(3)=2 and TranTBL(4)=3, and leaves TranTBL(2)=0. Any
        ' grid entry still pointing at 2 therefore becomes 0 and is dropped when its cell is
        ' packed.
        ReDim TranTBL(gintJyugyo + 1)

        ' TranMax is the top index the table has been sized for, and it only grows. An old number
        ' above it enlarges the table with ReDim Preserve, which keeps the mappings already
        ' stored.
        Dim TranMax As Integer = gintJyugyo + 1
        For I = 1 To gintJyugyo
            If ClassSlots(I).intNum > TranMax Then
                TranMax = ClassSlots(I).intNum
                ReDim Preserve TranTBL(TranMax + 1)
            End If
            TranTBL(ClassSlots(I).intNum) = I
            ' Overwriting intNum in place works because TranTBL has already taken the old value on
            ' the line above.
            ClassSlots(I).intNum = I
        Next

        For C = 1 To gintDay
            For J = 1 To gintHour

                For I = 1 To gintClass

                    Call System.Array.Clear(ABCZAN, 0, ABCZAN.Length)
                    ' Only the first IntNumZero entries of the cell are scanned and packed.
                    If InClass2020(I).DDHH(C, J).IntNumZero > 0 Then
                        For W = 1 To InClass2020(I).DDHH(C, J).IntNumZero
                            ' Entries with intHOPT of 29 or more keep their number here, yet still
                            ' take part in packing when that number is nonzero.
                            If InClass2020(I).DDHH(C, J).IntNKJH_AR(W).intHOPT < 29 Then
                                ' A number beyond TranTBL is set to 0 rather than looked up in
                                ' TranTBL.
                                If InClass2020(I).DDHH(C, J).IntNKJH_AR(W).intNum > UBound(TranTBL) Then
                                    InClass2020(I).DDHH(C, J).IntNKJH_AR(W).intNum = 0
                                Else
                                    InClass2020(I).DDHH(C, J).IntNKJH_AR(W).intNum = TranTBL(InClass2020(I).DDHH(C, J).IntNKJH_AR(W).intNum)
                                End If
                            End If
                            If InClass2020(I).DDHH(C, J).IntNKJH_AR(W).intNum > 0 Then
                                ' True converts to -1 in Visual Basic, so subtracting the
                                ' comparison adds 1 while the count is below 10 and adds 0 once it
                                ' reaches 10. From then on each further survivor overwrites
                                ' ABCZAN(10), so the last one wins.
                                ABCZAN(0) = ABCZAN(0) - (ABCZAN(0) < 10)
                                ABCZAN(ABCZAN(0)) = W
                            End If
                        Next W
                        If ABCZAN(0) > 0 Then
                            ' Packing copies survivor K's four fields into slot K. Positions
                            ' stored in ABCZAN rise with K and are never below K, so each source
                            ' slot is read before a later copy can overwrite it. Example: numbers
                            ' 2, 0, 3 after mapping give ABCZAN(0..2) = 2, 1, 3; slot 1 copies
                            ' onto itself and slot 3 moves to slot 2. Slots after the count, and
                            ' IntNumZero itself, are left as they were.
                            For K = 1 To ABCZAN(0)
                                InClass2020(I).DDHH(C, J).IntNKJH_AR(K).intNum = InClass2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intNum
                                InClass2020(I).DDHH(C, J).IntNKJH_AR(K).intKnum = InClass2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intKnum
                                InClass2020(I).DDHH(C, J).IntNKJH_AR(K).intJnum = InClass2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intJnum
                                InClass2020(I).DDHH(C, J).IntNKJH_AR(K).intHOPT = InClass2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intHOPT
                            Next
                        End If
                    End If
                Next I

                ' Rooms get the same translate-and-pack pass as classes, with the same intHOPT
                ' filter and the cap of 10 survivors.
                For I = 1 To gintRoom
                    Call System.Array.Clear(ABCZAN, 0, ABCZAN.Length)
                    If InRoom2020(I).DDHH(C, J).IntNumZero > 0 Then
                        For W = 1 To InRoom2020(I).DDHH(C, J).IntNumZero
                            If InRoom2020(I).DDHH(C, J).IntNKJH_AR(W).intHOPT < 29 Then
                                If InRoom2020(I).DDHH(C, J).IntNKJH_AR(W).intNum > UBound(TranTBL) Then
                                    InRoom2020(I).DDHH(C, J).IntNKJH_AR(W).intNum = 0
                                Else
                                    InRoom2020(I).DDHH(C, J).IntNKJH_AR(W).intNum = TranTBL(InRoom2020(I).DDHH(C, J).IntNKJH_AR(W).intNum)
                                End If
                            End If
                            If InRoom2020(I).DDHH(C, J).IntNKJH_AR(W).intNum > 0 Then
                                ABCZAN(0) = ABCZAN(0) - (ABCZAN(0) < 10)
                                ABCZAN(ABCZAN(0)) = W
                            End If
                        Next W
                        If ABCZAN(0) > 0 Then
                            For K = 1 To ABCZAN(0)
                                InRoom2020(I).DDHH(C, J).IntNKJH_AR(K).intNum = InRoom2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intNum
                                InRoom2020(I).DDHH(C, J).IntNKJH_AR(K).intKnum = InRoom2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intKnum
                                InRoom2020(I).DDHH(C, J).IntNKJH_AR(K).intJnum = InRoom2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intJnum
                                InRoom2020(I).DDHH(C, J).IntNKJH_AR(K).intHOPT = InRoom2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intHOPT
                            Next
                        End If
                    End If
                Next I

                ' The same pass runs for the lesson grid.
                For I = 1 To gintLesson
                    Call System.Array.Clear(ABCZAN, 0, ABCZAN.Length)
                    If InLesson2020(I).DDHH(C, J).IntNumZero > 0 Then
                        For W = 1 To InLesson2020(I).DDHH(C, J).IntNumZero
                            If InLesson2020(I).DDHH(C, J).IntNKJH_AR(W).intHOPT < 29 Then
                                If InLesson2020(I).DDHH(C, J).IntNKJH_AR(W).intNum > UBound(TranTBL) Then
                                    InLesson2020(I).DDHH(C, J).IntNKJH_AR(W).intNum = 0
                                Else
                                    InLesson2020(I).DDHH(C, J).IntNKJH_AR(W).intNum = TranTBL(InLesson2020(I).DDHH(C, J).IntNKJH_AR(W).intNum)
                                End If
                            End If
                            If InLesson2020(I).DDHH(C, J).IntNKJH_AR(W).intNum > 0 Then
                                ABCZAN(0) = ABCZAN(0) - (ABCZAN(0) < 10)
                                ABCZAN(ABCZAN(0)) = W
                            End If
                        Next W
                        If ABCZAN(0) > 0 Then
                            For K = 1 To ABCZAN(0)
                                InLesson2020(I).DDHH(C, J).IntNKJH_AR(K).intNum = InLesson2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intNum
                                InLesson2020(I).DDHH(C, J).IntNKJH_AR(K).intKnum = InLesson2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intKnum
                                InLesson2020(I).DDHH(C, J).IntNKJH_AR(K).intJnum = InLesson2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intJnum
                                InLesson2020(I).DDHH(C, J).IntNKJH_AR(K).intHOPT = InLesson2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intHOPT
                            Next
                        End If
                    End If
                Next I

                ' The same pass runs for the teacher grid, the last of the four kinds handled for
                ' each day and hour.
                For I = 1 To gintTeach
                    Call System.Array.Clear(ABCZAN, 0, ABCZAN.Length)
                    If InTeach2020(I).DDHH(C, J).IntNumZero > 0 Then
                        For W = 1 To InTeach2020(I).DDHH(C, J).IntNumZero
                            If InTeach2020(I).DDHH(C, J).IntNKJH_AR(W).intHOPT < 29 Then
                                If InTeach2020(I).DDHH(C, J).IntNKJH_AR(W).intNum > UBound(TranTBL) Then
                                    InTeach2020(I).DDHH(C, J).IntNKJH_AR(W).intNum = 0
                                Else
                                    InTeach2020(I).DDHH(C, J).IntNKJH_AR(W).intNum = TranTBL(InTeach2020(I).DDHH(C, J).IntNKJH_AR(W).intNum)
                                End If
                            End If
                            If InTeach2020(I).DDHH(C, J).IntNKJH_AR(W).intNum > 0 Then
                                ABCZAN(0) = ABCZAN(0) - (ABCZAN(0) < 10)
                                ABCZAN(ABCZAN(0)) = W
                            End If
                        Next W
                        If ABCZAN(0) > 0 Then
                            For K = 1 To ABCZAN(0)
                                InTeach2020(I).DDHH(C, J).IntNKJH_AR(K).intNum = InTeach2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intNum
                                InTeach2020(I).DDHH(C, J).IntNKJH_AR(K).intKnum = InTeach2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intKnum
                                InTeach2020(I).DDHH(C, J).IntNKJH_AR(K).intJnum = InTeach2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intJnum
                                InTeach2020(I).DDHH(C, J).IntNKJH_AR(K).intHOPT = InTeach2020(I).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intHOPT
                            Next
                        End If
                    End If
                Next I
            Next J
        Next C

        ' TranTBL is released here, so it cannot be read after the routine returns. The next
        ' renumbering rebuilds it from scratch.
        Erase TranTBL
        gintDAME = X

        ' sJSSETALL(True) runs only after the grids and gintDAME hold their final values.
        Call sJSSETALL(True)
        Call sJSSETALL(True)

    End Sub

    ''' <summary>
    ''' Works like ReNumJyugyo, but for the first BintSjyugyo items of Sentaku, and it rewrites only
    ''' grid entries whose intHOPT is above 29. BintSjyugyo is passed ByRef but is only read.
    ''' </summary>
    Public Sub ReNumSJyugyo(ByRef BintSjyugyo As Integer)

        ' 選択授業を詰める

        Dim i, J, w, C, K, X As Integer

        Dim ABCZAN(20) As Integer

        X = gintDAME : gintDAME = 1
        If BackFLG = 0 Then
            Call sItteS(0)
        End If

        ' The table starts with BintSjyugyo + 1 as its top index. When an old number exceeds
        ' gintSJyugyo + 1, ReDim Preserve sets the top index to that number plus one, whatever the
        ' current size. Numbers that no item holds map to 0.
        ReDim TranTBL(BintSjyugyo + 1)

        For i = 1 To BintSjyugyo
            If Sentaku(i).intNum > gintSJyugyo + 1 Then
                ReDim Preserve TranTBL(Sentaku(i).intNum + 1)
            End If
            TranTBL(Sentaku(i).intNum) = i
            Sentaku(i).intNum = i
        Next

        For C = 1 To gintDay
            For J = 1 To gintHour

                ' Class, room, lesson and teacher cells are translated and packed exactly as in
                ' ReNumJyugyo, so the same cap of 10 survivors and the same forward-copy order
                ' apply.
                For i = 1 To gintClass
                    Call System.Array.Clear(ABCZAN, 0, ABCZAN.Length)
                    If InClass2020(i).DDHH(C, J).IntNumZero > 0 Then
                        For W = 1 To InClass2020(i).DDHH(C, J).IntNumZero
                            ' Only entries with intHOPT above 29 are remapped. A number beyond
                            ' TranTBL becomes 0.
                            If InClass2020(i).DDHH(C, J).IntNKJH_AR(W).intHOPT > 29 Then
                                InClass2020(i).DDHH(C, J).IntNKJH_AR(W).intNum = If(InClass2020(i).DDHH(C, J).IntNKJH_AR(W).intNum > UBound(TranTBL), 0, TranTBL(InClass2020(i).DDHH(C, J).IntNKJH_AR(W).intNum))
                            End If
                            If InClass2020(i).DDHH(C, J).IntNKJH_AR(W).intNum > 0 Then
                                ABCZAN(0) = ABCZAN(0) - (ABCZAN(0) < 10)
                                ABCZAN(ABCZAN(0)) = W
                            End If
                        Next W
                        If ABCZAN(0) > 0 Then
                            For K = 1 To ABCZAN(0)
                                InClass2020(i).DDHH(C, J).IntNKJH_AR(K).intNum = InClass2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intNum
                                InClass2020(i).DDHH(C, J).IntNKJH_AR(K).intKnum = InClass2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intKnum
                                InClass2020(i).DDHH(C, J).IntNKJH_AR(K).intJnum = InClass2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intJnum
                                InClass2020(i).DDHH(C, J).IntNKJH_AR(K).intHOPT = InClass2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intHOPT
                            Next
                        End If
                    End If
                Next i

                For i = 1 To gintRoom
                    Call System.Array.Clear(ABCZAN, 0, ABCZAN.Length)
                    If InRoom2020(i).DDHH(C, J).IntNumZero > 0 Then
                        For W = 1 To InRoom2020(i).DDHH(C, J).IntNumZero
                            If InRoom2020(i).DDHH(C, J).IntNKJH_AR(W).intHOPT > 29 Then
                                InRoom2020(i).DDHH(C, J).IntNKJH_AR(W).intNum = If(InRoom2020(i).DDHH(C, J).IntNKJH_AR(W).intNum > UBound(TranTBL), 0, TranTBL(InRoom2020(i).DDHH(C, J).IntNKJH_AR(W).intNum))
                            End If
                            If InRoom2020(i).DDHH(C, J).IntNKJH_AR(W).intNum > 0 Then
                                ABCZAN(0) = ABCZAN(0) - (ABCZAN(0) < 10)
                                ABCZAN(ABCZAN(0)) = W
                            End If
                        Next W
                        If ABCZAN(0) > 0 Then
                            For K = 1 To ABCZAN(0)
                                InRoom2020(i).DDHH(C, J).IntNKJH_AR(K).intNum = InRoom2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intNum
                                InRoom2020(i).DDHH(C, J).IntNKJH_AR(K).intKnum = InRoom2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intKnum
                                InRoom2020(i).DDHH(C, J).IntNKJH_AR(K).intJnum = InRoom2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intJnum
                                InRoom2020(i).DDHH(C, J).IntNKJH_AR(K).intHOPT = InRoom2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intHOPT
                            Next
                        End If
                    End If
                Next i

                For i = 1 To gintLesson
                    Call System.Array.Clear(ABCZAN, 0, ABCZAN.Length)
                    If InLesson2020(i).DDHH(C, J).IntNumZero > 0 Then
                        For W = 1 To InLesson2020(i).DDHH(C, J).IntNumZero
                            If InLesson2020(i).DDHH(C, J).IntNKJH_AR(W).intHOPT > 29 Then
                                InLesson2020(i).DDHH(C, J).IntNKJH_AR(W).intNum = If(InLesson2020(i).DDHH(C, J).IntNKJH_AR(W).intNum > UBound(TranTBL), 0, TranTBL(InLesson2020(i).DDHH(C, J).IntNKJH_AR(W).intNum))
                            End If
                            If InLesson2020(i).DDHH(C, J).IntNKJH_AR(W).intNum > 0 Then
                                ABCZAN(0) = ABCZAN(0) - (ABCZAN(0) < 10)
                                ABCZAN(ABCZAN(0)) = W
                            End If
                        Next W
                        If ABCZAN(0) > 0 Then
                            For K = 1 To ABCZAN(0)
                                InLesson2020(i).DDHH(C, J).IntNKJH_AR(K).intNum = InLesson2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intNum
                                InLesson2020(i).DDHH(C, J).IntNKJH_AR(K).intKnum = InLesson2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intKnum
                                InLesson2020(i).DDHH(C, J).IntNKJH_AR(K).intJnum = InLesson2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intJnum
                                InLesson2020(i).DDHH(C, J).IntNKJH_AR(K).intHOPT = InLesson2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intHOPT
                            Next
                        End If
                    End If
                Next i

                ' Teacher cells come last. Entries with intHOPT of 29 or less keep their numbers
                ' but are still packed.
                For i = 1 To gintTeach
                    Call System.Array.Clear(ABCZAN, 0, ABCZAN.Length)
                    If InTeach2020(i).DDHH(C, J).IntNumZero > 0 Then
                        For W = 1 To InTeach2020(i).DDHH(C, J).IntNumZero
                            If InTeach2020(i).DDHH(C, J).IntNKJH_AR(W).intHOPT > 29 Then
                                InTeach2020(i).DDHH(C, J).IntNKJH_AR(W).intNum = If(InTeach2020(i).DDHH(C, J).IntNKJH_AR(W).intNum > UBound(TranTBL), 0, TranTBL(InTeach2020(i).DDHH(C, J).IntNKJH_AR(W).intNum))
                            End If
                            If InTeach2020(i).DDHH(C, J).IntNKJH_AR(W).intNum > 0 Then
                                ABCZAN(0) = ABCZAN(0) - (ABCZAN(0) < 10)
                                ABCZAN(ABCZAN(0)) = W
                            End If
                        Next W
                        If ABCZAN(0) > 0 Then
                            For K = 1 To ABCZAN(0)
                                InTeach2020(i).DDHH(C, J).IntNKJH_AR(K).intNum = InTeach2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intNum
                                InTeach2020(i).DDHH(C, J).IntNKJH_AR(K).intKnum = InTeach2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intKnum
                                InTeach2020(i).DDHH(C, J).IntNKJH_AR(K).intJnum = InTeach2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intJnum
                                InTeach2020(i).DDHH(C, J).IntNKJH_AR(K).intHOPT = InTeach2020(i).DDHH(C, J).IntNKJH_AR(ABCZAN(K)).intHOPT
                            Next
                        End If
                    End If
                Next i
            Next J
        Next C

        ' The cleanup matches ReNumJyugyo: the table is erased, gintDAME is restored, and then
        ' sJSSETALL(True) is called twice.
        Erase TranTBL
        gintDAME = X

        Call sJSSETALL(True)
        Call sJSSETALL(True)

    End Sub

    ''' <summary>
    ''' Renumbers the Lesson items to 1..gintLesson and translates the lesson references held
    ''' outside the day/hour grids. These are in ClassSlots, Sentaku, the three option tables,
    ''' wkAfterCLTEs and open frmLessonS windows. No grid cell is touched here.
    ''' </summary>
    Public Sub ReNumLesson()

        ' 講義を詰める

        Dim i, X As Integer
        Dim K, C As Integer
        Dim Y As Object

        X = gintDAME : gintDAME = 1
        ' When BackFLG is 0, sItteL runs first. sItteJ and sItteS run next, each only if items of
        ' that kind exist, and sItteO runs last.
        If BackFLG = 0 Then
            Call sItteL(0)
            If gintJyugyo > 0 Then
                Call sItteJ(0)
            End If
            If gintSJyugyo > 0 Then
                Call sItteS(0)
            End If
            Call sItteO()
        End If

        ' The table is built as in ReNumSJyugyo. It is resized to an old number plus one whenever
        ' that number exceeds gintLesson + 1.
        ReDim TranTBL(gintLesson + 1)
        For i = 1 To gintLesson
            If Lesson(i).intNum > gintLesson + 1 Then
                ReDim Preserve TranTBL(Lesson(i).intNum + 1)
            End If
            TranTBL(Lesson(i).intNum) = i
            Lesson(i).intNum = i
        Next

        If gintJyugyo > 0 Then
            For K = 1 To gintJyugyo
                ' Only CRLT(0).intL of each slot is translated. Lookups in this routine have no
                ' bound check, so a reference above UBound(TranTBL) raises
                ' IndexOutOfRangeException, and only the wkAfterCLTEs block catches it. A
                ' reference of 0 reads TranTBL(0), which stays 0 unless some Lesson had number 0.
                ClassSlots(K).CRLT(0).intL = TranTBL(ClassSlots(K).CRLT(0).intL)
            Next
        End If
        If gintSJyugyo > 0 Then
            For K = 1 To gintSJyugyo
                ' Each Sentaku item has its references 1..intCRLTMAX translated; index 0 is not
                ' touched.
                For C = 1 To Sentaku(K).intCRLTMAX
                    Sentaku(K).CRLT(C).intL = TranTBL(Sentaku(K).CRLT(C).intL)
                Next
            Next
        End If

        If gintOPTKamMAX > 0 Then
            For K = 1 To gintOPTKamMAX
                ' Row 1 may hold a negative lesson number. Its sign is kept and only the magnitude
                ' is translated: with TranTBL(3) = 2, the value -3 becomes -2 and 3 becomes 2.
                ' Rows 2 and 3 are looked up directly, so a negative value there throws.
                If gintOPTKam(1, K) >= 0 Then
                    gintOPTKam(1, K) = TranTBL(gintOPTKam(1, K))
                Else
                    gintOPTKam(1, K) = -TranTBL(Math.Abs(gintOPTKam(1, K)))
                End If
                gintOPTKam(2, K) = TranTBL(gintOPTKam(2, K))
                gintOPTKam(3, K) = TranTBL(gintOPTKam(3, K))
            Next
        End If

        If gintOPTAfterCLMAX > 0 Then
            ' All three rows of each after-class entry, and below each after-teacher entry, are
            ' translated as lesson numbers.
            For K = 1 To gintOPTAfterCLMAX
                gintOPTAfterCLs(1, K) = TranTBL(gintOPTAfterCLs(1, K))
                gintOPTAfterCLs(2, K) = TranTBL(gintOPTAfterCLs(2, K))
                gintOPTAfterCLs(3, K) = TranTBL(gintOPTAfterCLs(3, K))
            Next
        End If

        If gintOPTAfterTEMAX > 0 Then
            For K = 1 To gintOPTAfterTEMAX
                gintOPTAfterTEs(1, K) = TranTBL(gintOPTAfterTEs(1, K))
                gintOPTAfterTEs(2, K) = TranTBL(gintOPTAfterTEs(2, K))
                gintOPTAfterTEs(3, K) = TranTBL(gintOPTAfterTEs(3, K))
            Next
        End If

        ' wkAfterCLTEs is walked over a fixed 100 columns. Any exception, such as a column past
        ' its bounds or a number past TranTBL, is swallowed. Columns already translated keep their
        ' new values, and the rest keep their old ones.
        Try
            If wkAfterCLTEs Is Nothing = False Then
                For K = 1 To 100
                    wkAfterCLTEs(1, K) = TranTBL(wkAfterCLTEs(1, K))
                    wkAfterCLTEs(2, K) = TranTBL(wkAfterCLTEs(2, K))
                    wkAfterCLTEs(3, K) = TranTBL(wkAfterCLTEs(3, K))
                Next
            End If
        Catch ex As Exception

        End Try

        ' Y is declared As Object, so Name, lblLesson and frmLessonS_DoubleClick are bound late,
        ' which Option Strict Off allows. Each open frmLessonS child has its shown lesson number
        ' translated; Val turns blank text into 0, which is then looked up in TranTBL(0).
        For Each Y In MainForm.Instance.MdiChildren
            If "frmLessonS" = Y.Name Then
                Y.lblLesson.Text = CStr(TranTBL(Val(Y.lblLesson.Text)))
                ' The handler is called directly with a new EventArgs, and only after the label
                ' already holds the translated number.
                Call Y.frmLessonS_DoubleClick(Y, New EventArgs())
            End If
        Next Y

        Erase TranTBL

        gintDAME = X

        Call sJSSETALL(True)
        Call sJSSETALL(True)

    End Sub

    ''' <summary>
    ''' Sets to 0 every option entry in gintOPTKam, gintOPTAfterCLs and gintOPTAfterTEs that is
    ''' above gintLesson. With gintLesson = 5, a 7 becomes 0 while 5 and -7 stay. The function has
    ''' no return type and never assigns its name, so it returns Nothing. Any exception is
    ''' swallowed, which leaves the tables after the failing point unchecked.
    ''' </summary>
    Public Function VerifyOPTs_Lessons()
        ' OPTに登録されたLessonNoがマイナスMAXを越えたとき０にする
        Try
            If gintOPTKamMAX > 0 Then
                For K = 1 To gintOPTKamMAX
                    If gintOPTKam(1, K) > gintLesson Then
                        gintOPTKam(1, K) = 0
                    End If
                    If gintOPTKam(2, K) > gintLesson Then
                        gintOPTKam(2, K) = 0
                    End If
                    If gintOPTKam(3, K) > gintLesson Then
                        gintOPTKam(3, K) = 0
                    End If
                Next
            End If


            If gintOPTAfterCLMAX > 0 Then
                For K = 1 To gintOPTAfterCLMAX
                    If gintOPTAfterCLs(1, K) > gintLesson Then
                        gintOPTAfterCLs(1, K) = 0
                    End If
                    If gintOPTAfterCLs(2, K) > gintLesson Then
                        gintOPTAfterCLs(2, K) = 0
                    End If
                    If gintOPTAfterCLs(3, K) > gintLesson Then
                        gintOPTAfterCLs(3, K) = 0
                    End If
                Next
            End If

            If gintOPTAfterTEMAX > 0 Then
                For K = 1 To gintOPTAfterTEMAX
                    If gintOPTAfterTEs(1, K) > gintLesson Then
                        gintOPTAfterTEs(1, K) = 0
                    End If
                    If gintOPTAfterTEs(2, K) > gintLesson Then
                        gintOPTAfterTEs(2, K) = 0
                    End If
                    If gintOPTAfterTEs(3, K) > gintLesson Then
                        gintOPTAfterTEs(3, K) = 0
                    End If
                Next
            End If

        Catch ex As Exception

        End Try

    End Function

    Function fsMTrim(ByVal strS As String) As String

        Dim i, iLEN As Integer
        Dim strM1 As String

        iLEN = Len(strS)
        fsMTrim = ""
        If iLEN = 0 Then Exit Function
        For i = 1 To iLEN
            strM1 = Mid(strS, i, 1)
            If strM1 <> "　" And strM1 <> " " And strM1 <> "" Then
                fsMTrim = fsMTrim & strM1
            End If
        Next i

    End Function

End Module

End Namespace
