' Works on the module's shared timetable arrays: ClassSlots with its count gintJyugyo, Sentaku
' with gintSJyugyo, and the Lesson, Class_Renamed, Room and Teach tables. fJSplit and fJSplit2
' move some entries of a lesson slot into a new slot appended at gintJyugyo, and always leave one
' initialized spare slot past the end. AddJyuGyoRange bulk-copies slots into ClassSlots without
' changing gintJyugyo. sSJTanninCHG takes a teacher off certain named lessons of one class and
' hands the same lessons of another class to that teacher. funSComp orders two lessons by their
' sorted distinct teacher, lesson, class or room numbers, and the fstr functions build multi-line
' description text for a class, room or teacher.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace IdeaAI2025
Partial Module MainAndSub
    ''' <summary>
    ''' Returns 1 and changes nothing when every entry of slot JJ has intJnum equal to Jn. Otherwise
    ''' it returns 0, moves those entries into a new slot, and on return JJ and Jn point at the new
    ''' slot and its run 1.
    ''' </summary>
    Public Function fJSplit(ByRef JJ As Integer, ByRef Jn As Integer) As Integer
        Dim N As Integer
        Dim NN As Integer
        Dim checkSPLITC As Integer

        '分割処理
        'JJ　　　　対象授業
        'Jn        分割位置（この列位置以降が分割）
        '戻り値　0=分割OK、1=分割NG

        '指導順序で分割

        checkSPLITC = 0
        ' checkSPLITC counts the entries being moved, which is also how far the later entries of
        ' JJ shift left.
        For NN = 1 To ClassSlots(JJ).numMAX
            If Jn = ClassSlots(JJ).intNKJH(NN).intJnum Then checkSPLITC = checkSPLITC + 1
        Next NN
        ' Moving every entry would leave JJ empty, so the split is refused before ClassSlots is
        ' touched.
        If checkSPLITC = ClassSlots(JJ).numMAX Then
            fJSplit = 1
            Exit Function
        End If
        ' The new slot takes index gintJyugyo, and gintJyugyo + 1 is kept as an initialized spare,
        ' so ClassSlots is grown to gintJyugyo + 2 elements.
        gintJyugyo = gintJyugyo + 1
        ReDim Preserve ClassSlots(gintJyugyo + 1)
        ClassSlots(gintJyugyo + 1).Initialize()
        ' The new slot starts as a clone of JJ so it keeps JJ's other fields, and sItteJ is then
        ' run on it for the multiple-teacher data.
        ClassSlots(gintJyugyo) = tJYUGYOClones(ClassSlots(JJ))
        Call sItteJ(gintJyugyo) '複数指導

        ' The entry list of the clone is rebuilt from scratch. Each position N is cleared before
        ' any append can reach it, because the append index never passes N.
        ClassSlots(gintJyugyo).numMAX = 0
        For N = 1 To ClassSlots(JJ).numMAX
            ClassSlots(gintJyugyo).intDnum(N) = 0
            ClassSlots(gintJyugyo).intHnum(N) = 0
            ClassSlots(gintJyugyo).intNKJH(N).intJnum = 0
            ClassSlots(gintJyugyo).intNKJH(N).intKnum = 0
            ClassSlots(gintJyugyo).intNKJH(N).intHOPT = 0
            ' Matching entries are packed from position 1 and renumbered as run 1. Their intKnum
            ' becomes their new position.
            If Jn = ClassSlots(JJ).intNKJH(N).intJnum Then
                ClassSlots(gintJyugyo).numMAX = ClassSlots(gintJyugyo).numMAX + 1
                ClassSlots(gintJyugyo).intDnum(ClassSlots(gintJyugyo).numMAX) = ClassSlots(JJ).intDnum(N)
                ClassSlots(gintJyugyo).intHnum(ClassSlots(gintJyugyo).numMAX) = ClassSlots(JJ).intHnum(N)
                ClassSlots(gintJyugyo).intNKJH(ClassSlots(gintJyugyo).numMAX).intHOPT = ClassSlots(JJ).intNKJH(N).intHOPT
                ClassSlots(gintJyugyo).intNKJH(ClassSlots(gintJyugyo).numMAX).intJnum = 1
                ClassSlots(gintJyugyo).intNKJH(ClassSlots(gintJyugyo).numMAX).intKnum = ClassSlots(gintJyugyo).numMAX
            End If
            ' Entries from the matched run onward are pulled left by checkSPLITC, and their
            ' intJnum drops by the same amount. With intJnum 1,1,3,3,5 and Jn=3, the entries at
            ' positions 3 and 4 leave, and the old position 5 becomes position 3 with intJnum 3,
            ' so JJ keeps 1,1,3.
            If Jn <= ClassSlots(JJ).intNKJH(N).intJnum Then
                ' Reads stay within index 32, and positions that would read past it are zeroed
                ' instead.
                If N + checkSPLITC <= 32 Then
                    ClassSlots(JJ).intDnum(N) = ClassSlots(JJ).intDnum(N + checkSPLITC)
                    ClassSlots(JJ).intHnum(N) = ClassSlots(JJ).intHnum(N + checkSPLITC)
                    ClassSlots(JJ).intNKJH(N).intHOPT = ClassSlots(JJ).intNKJH(N + checkSPLITC).intHOPT
                    ClassSlots(JJ).intNKJH(N).intJnum = ClassSlots(JJ).intNKJH(N + checkSPLITC).intJnum - checkSPLITC
                Else
                    ClassSlots(JJ).intDnum(N) = 0
                    ClassSlots(JJ).intHnum(N) = 0
                    ClassSlots(JJ).intNKJH(N).intHOPT = 0
                    ClassSlots(JJ).intNKJH(N).intJnum = 0
                    ClassSlots(JJ).intNKJH(N).intKnum = 0
                End If
            End If
        Next N
        ' After the shift, numMAX of JJ counts only the entries that stayed.
        ClassSlots(JJ).numMAX = ClassSlots(JJ).numMAX - checkSPLITC

        ' These ByRef outputs let the caller continue with the newly created slot.
        JJ = gintJyugyo
        Jn = 1
        fJSplit = 0
    End Function

    ''' <summary>
    ''' Works like fJSplit but selects entries by intKnum equal to KN. It returns 1 when all entries
    ''' match, otherwise 0, and then sets JJ to the new slot and KN to 1.
    ''' </summary>
    Public Function fJSplit2(ByRef JJ As Integer, ByRef KN As Integer) As Integer
        Dim N As Integer
        Dim NN As Integer
        Dim checkSPLITC As Integer

        '分割処理
        'JJ　　　　対象教科
        '戻り値　0=分割OK、1=分割NG

        '指導順序で分割
        'KN=0:教科　　1:時間　　

        checkSPLITC = 0
        ' Counts the entries whose intKnum equals KN. When every entry matches, the split is
        ' refused before anything changes.
        For NN = 1 To ClassSlots(JJ).numMAX
            If KN = ClassSlots(JJ).intNKJH(NN).intKnum Then checkSPLITC = checkSPLITC + 1
        Next NN
        If checkSPLITC = ClassSlots(JJ).numMAX Then
            fJSplit2 = 1
            Exit Function
        End If
        ' Growth and cloning match fJSplit: the new slot goes at gintJyugyo, a spare is
        ' initialized after it, and sItteJ is run on it.
        gintJyugyo = gintJyugyo + 1
        ReDim Preserve ClassSlots(gintJyugyo + 1)
        ClassSlots(gintJyugyo + 1).Initialize()
        ClassSlots(gintJyugyo) = tJYUGYOClones(ClassSlots(JJ))
        Call sItteJ(gintJyugyo) '複数指導

        ClassSlots(gintJyugyo).numMAX = 0
        For N = 1 To ClassSlots(JJ).numMAX
            ClassSlots(gintJyugyo).intDnum(N) = 0
            ClassSlots(gintJyugyo).intHnum(N) = 0
            ClassSlots(gintJyugyo).intNKJH(N).intJnum = 0
            ClassSlots(gintJyugyo).intNKJH(N).intKnum = 0
            ClassSlots(gintJyugyo).intNKJH(N).intHOPT = 0
            ' numMAX is set to 1 rather than incremented, so each match overwrites position 1.
            ' When several entries match, the new slot holds only the last one, as a single run
            ' with intHOPT 10.
            If KN = ClassSlots(JJ).intNKJH(N).intKnum Then
                ClassSlots(gintJyugyo).numMAX = 1
                ClassSlots(gintJyugyo).intDnum(ClassSlots(gintJyugyo).numMAX) = ClassSlots(JJ).intDnum(N)
                ClassSlots(gintJyugyo).intHnum(ClassSlots(gintJyugyo).numMAX) = ClassSlots(JJ).intHnum(N)
                ClassSlots(gintJyugyo).intNKJH(ClassSlots(gintJyugyo).numMAX).intHOPT = 10
                ClassSlots(gintJyugyo).intNKJH(ClassSlots(gintJyugyo).numMAX).intJnum = 1
                ClassSlots(gintJyugyo).intNKJH(ClassSlots(gintJyugyo).numMAX).intKnum = 1
            End If
            ' The shift copies intJnum unchanged because every run number of JJ is rebuilt in the
            ' loop below.
            If KN <= ClassSlots(JJ).intNKJH(N).intKnum Then
                If N + checkSPLITC <= 32 Then
                    ClassSlots(JJ).intDnum(N) = ClassSlots(JJ).intDnum(N + checkSPLITC)
                    ClassSlots(JJ).intHnum(N) = ClassSlots(JJ).intHnum(N + checkSPLITC)
                    ClassSlots(JJ).intNKJH(N).intHOPT = ClassSlots(JJ).intNKJH(N + checkSPLITC).intHOPT
                    ClassSlots(JJ).intNKJH(N).intJnum = ClassSlots(JJ).intNKJH(N + checkSPLITC).intJnum
                Else
                    ClassSlots(JJ).intDnum(N) = 0
                    ClassSlots(JJ).intHnum(N) = 0
                    ClassSlots(JJ).intNKJH(N).intHOPT = 0
                    ClassSlots(JJ).intNKJH(N).intJnum = 0
                    ClassSlots(JJ).intNKJH(N).intKnum = 0
                End If
            End If
        Next N
        ClassSlots(JJ).numMAX = ClassSlots(JJ).numMAX - checkSPLITC

        ' Index 0 is zeroed so no stale value sits before the first entry.
        ClassSlots(JJ).intNKJH(0).intJnum = 0
        For N = 1 To ClassSlots(JJ).numMAX
            ' A run is numbered by the position of its first entry. An entry with the same intDnum
            ' as the previous one and an intHnum one higher joins the previous entry's run.
            ClassSlots(JJ).intNKJH(N).intJnum = N
            ' intHOPT is first reduced to its group base, 10 or 20, with any other value treated
            ' as 10. The run markers are then set again from scratch.
            Select Case ClassSlots(JJ).intNKJH(N).intHOPT
                Case 10, 11, 12, 13
                    ClassSlots(JJ).intNKJH(N).intHOPT = 10
                Case 20, 21, 22, 23
                    ClassSlots(JJ).intNKJH(N).intHOPT = 20
                Case Else
                    ClassSlots(JJ).intNKJH(N).intHOPT = 10
            End Select
            ' Joining a run sets the previous entry to start (11/21) or middle (12/22) and the
            ' current one to end (13/23). For three 10-group entries with the same intDnum and
            ' intHnum 2,3,4, the result is intJnum 1,1,1 and intHOPT 11,12,13.
            If N > 1 Then
                If ClassSlots(JJ).intDnum(N - 1) = ClassSlots(JJ).intDnum(N) And ClassSlots(JJ).intHnum(N - 1) = ClassSlots(JJ).intHnum(N) - 1 Then
                    ClassSlots(JJ).intNKJH(N).intJnum = ClassSlots(JJ).intNKJH(N - 1).intJnum
                    ' The group of the current entry decides which marker set is used.
                    If ClassSlots(JJ).intNKJH(N).intHOPT > 19 Then
                        If ClassSlots(JJ).intNKJH(N - 1).intHOPT = 23 Then
                            ClassSlots(JJ).intNKJH(N - 1).intHOPT = 22
                        Else
                            ClassSlots(JJ).intNKJH(N - 1).intHOPT = 21
                        End If
                        ClassSlots(JJ).intNKJH(N).intHOPT = 23
                    Else
                        If ClassSlots(JJ).intNKJH(N - 1).intHOPT = 13 Then
                            ClassSlots(JJ).intNKJH(N - 1).intHOPT = 12
                        Else
                            ClassSlots(JJ).intNKJH(N - 1).intHOPT = 11
                        End If
                        ClassSlots(JJ).intNKJH(N).intHOPT = 13
                    End If
                End If
            End If
        Next N
        JJ = gintJyugyo
        KN = 1
        fJSplit2 = 0
    End Function
    ''' <summary>
    ''' Copies pJyugyo into ClassSlots starting at index popIndexj, overwriting what is there. It
    ''' does not change gintJyugyo.
    ''' </summary>
    Public Sub AddJyuGyoRange(pJyugyo() As TblAllJYUGYO, popIndexj As Integer)

        Dim ClassIndex As Integer = popIndexj
        Dim i As Integer = ClassIndex + pJyugyo.Length
        ' Indices up to popIndexj + Length - 1 must exist. The array is grown to one element more
        ' than that, and any slot whose iOPT is Nothing is treated as uninitialized and
        ' initialized.
        If i > ClassSlots.Length Then
            Array.Resize(ClassSlots, ClassIndex + pJyugyo.Length + 1)
            For j As Integer = 0 To ClassSlots.Length - 1
                If ClassSlots(j).iOPT Is Nothing Then ClassSlots(j).Initialize()
            Next
        End If

        ' The lambda captures ClassIndex and advances it, so the elements land in order at
        ' consecutive indices.
        Array.ForEach(pJyugyo, Sub(pRange)
                                   ClassSlots(ClassIndex) = pRange
                                   ClassIndex += 1
                               End Sub)

    End Sub

    '■SJ変更処理
    Public Sub sSJTanninCHG(ByRef TT As Integer, ByRef CC As Short, ByRef NewCC As Short)
        '授業・選択性授業の　先生　を＝０にする
        Dim N As Short
        Dim KK As Short
        Dim JJ As Short
        Dim Kstr As String
        Dim X2 As String
        Dim Wrk1 As Integer
        Dim Wrk2 As Integer

        ' Both multiple-teacher selections are cleared before any teacher assignment changes.
        Call sItteJ(0) '複数指導先生クリア
        Call sItteS(0) '複数指導先生クリア

        ' Only the first CRLT entry of each regular lesson is checked. A slot of class CC taught
        ' by TT that carries one of the listed lesson names, or GSTRLHRname, loses its teacher.
        For JJ = 1 To gintJyugyo
            If ClassSlots(JJ).CRLT(0).intC = CC And ClassSlots(JJ).CRLT(0).intT = TT Then
                Kstr = VB.Trim(Lesson(ClassSlots(JJ).CRLT(0).intL).strName)
                ' Not with a chain of <> tests is true exactly when Kstr equals one of the listed
                ' names.
                If Not (Kstr <> "ＬＨＲ" AndAlso Kstr <> "LHR" AndAlso Kstr <> "学活" AndAlso Kstr <> "学級活動" AndAlso Kstr <> "がっかつ" AndAlso Kstr <> "どうとく" AndAlso Kstr <> "道徳" AndAlso Kstr <> "総合" AndAlso Kstr <> "総合的学習" AndAlso Kstr <> "総合的探求" AndAlso Kstr <> "課題研究") OrElse Kstr = GSTRLHRname Then
                    ClassSlots(JJ).CRLT(0).intT = 0
                End If
            End If
            ' In the same pass, the named lessons of class NewCC not taught by TT go to sJchange
            ' with their current teacher and TT. When CC equals NewCC, an entry just cleared to
            ' teacher 0 also qualifies here.
            If ClassSlots(JJ).CRLT(0).intC = NewCC And ClassSlots(JJ).CRLT(0).intT <> TT Then
                X2 = VB.Trim(Lesson(ClassSlots(JJ).CRLT(0).intL).strName)
                If Not (X2 <> "ＬＨＲ" AndAlso X2 <> "LHR" AndAlso X2 <> "学活" AndAlso X2 <> "学級活動" AndAlso X2 <> "がっかつ" AndAlso X2 <> "どうとく" AndAlso X2 <> "道徳" AndAlso X2 <> "総合" AndAlso X2 <> "総合的学習" AndAlso X2 <> "総合的探求" AndAlso X2 <> "課題研究") OrElse X2 = GSTRLHRname Then
                    ' sJchange takes ByRef Integer arguments, so Integer copies are passed. The
                    ' index it hands back is written to JJ, and the loop resumes from that index.
                    Wrk1 = JJ
                    Wrk2 = 4
                    Call sJchange(Wrk1, Wrk2, ClassSlots(JJ).CRLT(0).intT, TT)
                    JJ = Wrk1
                End If
            End If
        Next JJ

        ' The same two rules are applied to every CRLT entry from 1 to intCRLTMAX of each
        ' selective lesson, using sSchange with the entry position N.
        For KK = 1 To gintSJyugyo
            For N = 1 To Sentaku(KK).intCRLTMAX
                If Sentaku(KK).CRLT(N).intC = CC And Sentaku(KK).CRLT(N).intT = TT Then
                    X2 = VB.Trim(Lesson(Sentaku(KK).CRLT(N).intL).strName)
                    If Not (X2 <> "ＬＨＲ" AndAlso X2 <> "LHR" AndAlso X2 <> "学活" AndAlso X2 <> "学級活動" AndAlso X2 <> "がっかつ" AndAlso X2 <> "どうとく" AndAlso X2 <> "道徳" AndAlso X2 <> "総合" AndAlso X2 <> "総合的学習" AndAlso X2 <> "総合的探求" AndAlso X2 <> "課題研究") OrElse X2 = GSTRLHRname Then
                        Sentaku(KK).CRLT(N).intT = 0
                    End If
                End If
                If Sentaku(KK).CRLT(N).intC = NewCC And Sentaku(KK).CRLT(N).intT <> TT Then

                    X2 = VB.Trim(Lesson(Sentaku(KK).CRLT(N).intL).strName)
                    If Not (X2 <> "ＬＨＲ" AndAlso X2 <> "LHR" AndAlso X2 <> "学活" AndAlso X2 <> "学級活動" AndAlso X2 <> "がっかつ" AndAlso X2 <> "どうとく" AndAlso X2 <> "道徳" AndAlso X2 <> "総合" AndAlso X2 <> "総合的学習" AndAlso X2 <> "総合的探求" AndAlso X2 <> "課題研究") OrElse X2 = GSTRLHRname Then
                        Call sSchange(KK, 4, Sentaku(KK).CRLT(N).intT, TT, N)
                    End If
                End If
            Next N
        Next KK

    End Sub

    '■２つの授業が同じか比較
    Public Function funSComp(ByRef s1 As TblAllJYUGYO, ByRef s2 As TblAllJYUGYO, ByRef SFlg As Integer) As Integer
        ' Returns 1 when s1 orders after s2 and 0 otherwise. The order compares the sorted
        ' distinct field values first, then the length of those lists, then intNum.
        Dim N As Integer
        Dim H As Integer
        ' b and b2 hold the sorted distinct values at indices 1 onward, so the fixed arrays limit
        ' how many distinct values fit.
        Dim b(40) As Integer
        Dim b2(40) As Integer
        Dim G As Integer
        Dim Wno As Integer
        Dim y As Integer

        '　一致=0、　不一致=1

        G = 1
        ' Index 0 stores intCRLTMAX, the raw entry count, and not the number of distinct values.
        b(0) = s1.intCRLTMAX
        For H = 1 To s1.intCRLTMAX
            ' SFlg chooses which field is compared: 1 teacher, 2 lesson, 3 class, 4 room.
            Select Case SFlg
                Case 1
                    Wno = s1.CRLT(H).intT
                Case 2
                    Wno = s1.CRLT(H).intL
                Case 3
                    Wno = s1.CRLT(H).intC
                Case 4
                    Wno = s1.CRLT(H).intR
            End Select
            ' G is one past the last filled position. Each value is insertion-sorted into
            ' b(1..G-1).
            If G > 1 Then
                For N = 1 To G - 1
                    ' A duplicate is marked by setting Wno to 0, so G does not grow for it.
                    If b(N) = Wno Then
                        Wno = 0
                        Exit For
                    End If
                    If b(N) > Wno Then
                        ' Wno挿入処理
                        For y = G - 1 To N Step -1
                            b(y + 1) = b(y)
                        Next y
                        b(N) = Wno
                        Exit For
                    End If
                    ' A value larger than every stored one is appended after the last position.
                    If N = G - 1 And Wno > b(N) Then
                        b(N + 1) = Wno
                    End If
                Next N
                If Wno <> 0 Then
                    G = G + 1
                End If
            Else
                b(1) = Wno
                G = G + 1
            End If
        Next H
        ' Builds b2 from s2 in the same way as b was built from s1.
        G = 1
        b2(0) = s2.intCRLTMAX
        For H = 1 To s2.intCRLTMAX
            Select Case SFlg
                Case 1
                    Wno = s2.CRLT(H).intT
                Case 2
                    Wno = s2.CRLT(H).intL
                Case 3
                    Wno = s2.CRLT(H).intC
                Case 4
                    Wno = s2.CRLT(H).intR
            End Select
            If G > 1 Then
                For N = 1 To G - 1
                    If b2(N) = Wno Then
                        Wno = 0
                        Exit For
                    End If
                    If b2(N) > Wno Then
                        ' Wno挿入処理
                        For y = G - 1 To N Step -1
                            b2(y + 1) = b2(y)
                        Next y
                        b2(N) = Wno
                        Exit For
                    End If
                    If N = G - 1 And Wno > b2(N) Then
                        b2(N + 1) = Wno
                    End If
                Next N
                If Wno <> 0 Then
                    G = G + 1
                End If
            Else
                b2(1) = Wno
                G = G + 1
            End If
        Next H

        funSComp = 0
        ' The comparison runs to one past the smaller raw count, so the position after the shorter
        ' list is also checked.
        If b(0) > b2(0) Then
            G = b2(0) + 1
        Else
            G = b(0) + 1
        End If
        ' Positions are compared in order, and the first difference decides the result. For
        ' example, s1 values {3,5} against s2 values {3,7} return 0, and the swapped pair returns
        ' 1.
        For H = 1 To G
            If b(H) > 0 Then
                If b2(H) > 0 Then
                    If b(H) > b2(H) Then
                        funSComp = 1
                        Exit For
                    End If
                    If b(H) < b2(H) Then
                        Exit For
                    End If
                Else
                    If b(H) = 0 Then
                        Exit For
                    End If
                    funSComp = 1
                    Exit For
                End If
            Else
                ' When both lists end at the same point, they are equal and the larger intNum
                ' orders later.
                If b2(H) = 0 Then
                    If s2.intNum < s1.intNum Then
                        funSComp = 1
                        Exit For
                    End If
                    Exit For
                Else
                    Exit For
                End If
            End If
        Next H

    End Function

    ''' <summary>
    ''' Builds "ｸﾗｽ:name", then the homeroom-teacher line or a no-teacher line, then one line for
    ''' each optional attribute that is set. An out-of-range CC yields an empty string.
    ''' </summary>
    Public Function fstrCCOpt(ByRef CC As Integer)
        Dim strTannin As String
        Dim strOPt2 As String
        Dim rtn As String

        ' The valid range is 1 to gintClass.
        If CC <= 0 Or CC > gintClass Then Return ""

        strTannin = ""
        If Class_Renamed(CC).strZoku3 <> "" Then
            strTannin = "担任 " & Trim(Class_Renamed(CC).strZoku3)
        End If

        ' Any nonzero intSchool counts as true here, and its label comes from GakkoFLG_from_Int.
        If Class_Renamed(CC).intSchool Then
            If strOPt2 <> "" Then strOPt2 = strOPt2 & vbCrLf
            strOPt2 = strOPt2 & "学校区分 " & GakkoFLG_from_Int(Class_Renamed(CC).intSchool).Trim
        End If

        If Class_Renamed(CC).strZoku1 <> "" Then
            If strOPt2 <> "" Then strOPt2 = strOPt2 & vbCrLf
            strOPt2 = strOPt2 & Class_Renamed(CC).strZoku1.Trim
        End If
        If Class_Renamed(CC).intSpecialP >= 1 Then
            If strOPt2 <> "" Then strOPt2 = strOPt2 & vbCrLf
            strOPt2 = strOPt2 & "休暇設定用クラス"
        End If
        ' A leading line break puts the optional block on its own line below the teacher line.
        If strOPt2 <> "" Then strOPt2 = vbCrLf & strOPt2
        If strTannin = "" Then
            rtn = "ｸﾗｽ:" & Trim(Class_Renamed(CC).strName) & vbCrLf & "担任設定なし" & strOPt2
        Else
            rtn = "ｸﾗｽ:" & Trim(Class_Renamed(CC).strName) & vbCrLf & strTannin & strOPt2
        End If

        Return rtn
    End Function

    ''' <summary>
    ''' Returns "教室:name", followed by the capacity when intLEN is not 1. An out-of-range RR yields
    ''' an empty string.
    ''' </summary>
    Public Function fstrRROpt(ByRef RR As Integer)
        Dim strRooms As String
        Dim strRooms2 As String

        If RR <= 0 Or RR > gintRoom Then Return ""

        strRooms = ""
        If Room(RR).intLEN <> 1 Then
            strRooms = "同時収容数 " & Trim(Room(RR).intLEN)
        End If
        If strRooms = "" Then
            strRooms2 = "教室:" & Trim(Room(RR).strName)
        Else
            strRooms2 = "教室:" & Trim(Room(RR).strName) & "、" & (strRooms)
        End If

        Return strRooms2
    End Function


    ''' <summary>
    ''' Returns "先生:name", and when any teacher option is set, the option text follows on the next
    ''' lines. An out-of-range TT yields an empty string.
    ''' </summary>
    Public Function fstrTTOpt(ByRef TT As Integer)

        Dim strTTNg As String
        Dim strTTKen As String

        If TT <= 0 Or TT > gintTeach Then Return ""

        strTTNg = ""
        ' The text attributes and the two flags below it are joined on one line with "、". Every
        ' option from optMAX onward gets its own line.
        If Trim(Teach(TT).strZoku6) = "" Then
        Else
            If strTTNg = "" Then
                strTTNg = Trim(Teach(TT).strZoku6)
            Else
                strTTNg = strTTNg & "、" & Trim(Teach(TT).strZoku6)
            End If
        End If
        If Trim(Teach(TT).strZoku4) <> "" Then
            If strTTNg <> "" Then strTTNg = strTTNg & "、"
            strTTNg = strTTNg & Trim(Teach(TT).strZoku4)
        End If
        If Trim(Teach(TT).strZoku5) <> "" Then
            If strTTNg <> "" Then strTTNg = strTTNg & "、"
            strTTNg = strTTNg & Trim(Teach(TT).strZoku5)
        End If
        ' Trim turns the number into a string, and with Option Strict Off it is converted back to
        ' a number for the comparison.
        If Trim(Teach(TT).optRENZOK) > 0 Then
            If strTTNg <> "" Then strTTNg = strTTNg & "、"
            strTTNg = strTTNg & "連続可"
        End If
        If Trim(Teach(TT).opt1JKN) = 1 Then
            If strTTNg <> "" Then strTTNg = strTTNg & "、"
            strTTNg = strTTNg & "休憩不要"
        End If
        If Teach(TT).optMAX > 0 Then
            If strTTNg <> "" Then strTTNg = strTTNg & vbCrLf
            strTTNg = strTTNg & "上限 " & Teach(TT).optMAX & "時間/日"
        End If
        If Teach(TT).optRENs > 0 Then
            If strTTNg <> "" Then strTTNg = strTTNg & vbCrLf
            strTTNg = strTTNg & "連続 " & Teach(TT).optRENs & "時間/日"
        End If
        ' This label is shown when optRENBRK is zero, not when it is set.
        If Teach(TT).optRENBRK = 0 Then
            If strTTNg <> "" Then strTTNg = strTTNg & vbCrLf
            strTTNg = strTTNg & "昼休みで区切る"
        End If
        If Teach(TT).optNJKN > 0 Then
            If strTTNg <> "" Then strTTNg = strTTNg & vbCrLf
            strTTNg = strTTNg & "空き " & Teach(TT).optNJKN & "時間/日"
        End If
        If Teach(TT).opt1JKin > 0 Then
            If strTTNg <> "" Then strTTNg = strTTNg & vbCrLf
            strTTNg = strTTNg & "　禁制＝空き時間"
        End If
        If Teach(TT).optGOZEN > 0 Then
            If strTTNg <> "" Then strTTNg = strTTNg & vbCrLf
            strTTNg = strTTNg & "　午前に確保"
        End If
        If Teach(TT).optONAJ > 0 Then
            If strTTNg <> "" Then strTTNg = strTTNg & vbCrLf
            strTTNg = strTTNg & "同ｸﾗｽ２度なし"
        End If
        If Teach(TT).optTCLSRen > 0 Then
            If strTTNg <> "" Then strTTNg = strTTNg & vbCrLf
            strTTNg = strTTNg & "同ｸﾗｽ連続なし"
        End If
        If Teach(TT).optSameGakunen > 0 Then
            If strTTNg <> "" Then strTTNg = strTTNg & vbCrLf
            strTTNg = strTTNg & "違う学年連続なし"
        End If
        If Teach(TT).optSameSchoolREN > 0 Then
            If strTTNg <> "" Then strTTNg = strTTNg & vbCrLf
            strTTNg = strTTNg & "違う学校連続なし"
        End If
        If Teach(TT).optNoSameSchoolPDay > 0 Then
            If strTTNg <> "" Then strTTNg = strTTNg & vbCrLf
            strTTNg = strTTNg & "違う学校同日不可"
        End If
        ' The name line is always present, and the option lines follow only when some option
        ' produced text.
        If strTTNg = "" Then
            strTTKen = "先生:" & Trim(Teach(TT).strName)
        Else
            strTTKen = "先生:" & Trim(Teach(TT).strName) & vbCrLf & strTTNg
        End If

        Return strTTKen

    End Function


End Module
End Namespace
