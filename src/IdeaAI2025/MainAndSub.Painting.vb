' Builds the timetable state for ordinary classes and elective groups, sorts the leftover NOKORI
' list, and finds or repaints MDI child forms. SETAllJUGYOSub and SETAllSJYUSub each reset every
' slot's iOPT grid from gintKihon.iNM and mark placed entries into it. They pass forced entries to
' sJSetKakutei or sJSetKakutei2 and the others to sJSetTujyo or sJSetTujyo2, and they add to the
' shared counters gintKOMA and gintNOKORI, which these routines only increment and never reset.
' Find_frmTenav3 looks for an open frmTenav3 that shows the same table, and the sfrmPaint routines
' pass chosen children to FrmTHREAD.
Option Explicit On
Imports System.Linq
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System
Imports System.Reflection
Imports Microsoft.VisualBasic.CallType
Imports System.Drawing.Imaging
Imports Timer = System.Timers.Timer


Namespace IdeaAI2025
Partial Module MainAndSub

    ''' <summary>
    ''' Index 0 leaves NOKORI untouched, and so does any index outside 0 to 4. Indexes 1 to 4 first
    ''' resize the array to NOKORI(0).intNum + 1 elements, so an intNum of 3 gives length 4,
    ''' dropping or adding trailing entries. They then sort the whole array ascending by a key pair:
    ''' 1 by intC then intL, 2 by intR then intT, 3 by intL then intC, and 4 by intT then intC.
    ''' </summary>
    Public Sub SsortNokori(ByVal index As Integer)
        Select Case (index)
            Case 0
            Case 1
                Array.Resize(NOKORI, NOKORI(0).intNum + 1)
                ' The second key decides order only when the first keys are equal. Array.Sort is
                ' not stable, so entries equal on both keys may come out in any order.
                Array.Sort(NOKORI, Function(left, right)
                                       If left.intC <> right.intC Then
                                           Return left.intC - right.intC
                                       End If

                                       Return left.intL - right.intL
                                   End Function)
            Case 2
                Array.Resize(NOKORI, NOKORI(0).intNum + 1)
                Array.Sort(NOKORI, Function(left, right)
                                       If left.intR <> right.intR Then
                                           Return left.intR - right.intR
                                       End If

                                       Return left.intT - right.intT
                                   End Function)
            Case 3
                Array.Resize(NOKORI, NOKORI(0).intNum + 1)
                Array.Sort(NOKORI, Function(left, right)
                                       If left.intL <> right.intL Then
                                           Return left.intL - right.intL
                                       End If

                                       Return left.intC - right.intC
                                   End Function)
            Case 4
                Array.Resize(NOKORI, NOKORI(0).intNum + 1)
                Array.Sort(NOKORI, Function(left, right)
                                       If left.intT <> right.intT Then
                                           Return left.intT - right.intT
                                       End If

                                       Return left.intC - right.intC
                                   End Function)
        End Select
    End Sub
    ''' <summary>
    ''' For each class slot from 1 to gintJyugyo, rebuilds iOPT and registers each entry once per
    ''' run of equal intJnum. It counts one koma for every entry whose intKnum equals intJnum, and
    ''' one leftover for each such normal entry that still has no day and period.
    ''' </summary>
    Public Sub SETAllJUGYOSub()
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim M As Integer
        Dim N As Integer
        Dim P As Integer
        Dim KOMAflg As Integer

        '****************************************************************************************
        '*　このプロシージャは時間割データに全授業のコマ記号、先生No等を設定するものです。　　*
        '****************************************************************************************


        If gintJyugyo > 0 Then      '授業がある場合のみ該当
            '*** 全授業のコマ記号、先生NOをセットする ***
            For I = 1 To gintJyugyo
                ' Starts each slot from a fresh copy of the base grid, so marks from an earlier
                ' run do not carry over.
                ClassSlots(I).iOPT = gintKihon.iNM.Clone
                ' Placements are kept when CRLT(0) has intC and intL set, and intR and intT are
                ' either set or waived by gSPFlg2 and gSPFlg being 5 or more. They are cleared
                ' only when a required field is zero with its flag at 0. With a flag of 1 to 4 and
                ' a zero field neither branch fires and placements survive, e.g. gSPFlg = 3 with
                ' intT = 0.
                If ClassSlots(I).CRLT(0).intC <> 0 And (ClassSlots(I).CRLT(0).intR <> 0 Or gSPFlg2 >= 5) And ClassSlots(I).CRLT(0).intL <> 0 And (ClassSlots(I).CRLT(0).intT <> 0 Or gSPFlg >= 5) Then
                Else
                    If ClassSlots(I).CRLT(0).intC = 0 Or (ClassSlots(I).CRLT(0).intR = 0 And gSPFlg2 = 0) Or ClassSlots(I).CRLT(0).intL = 0 Or (ClassSlots(I).CRLT(0).intT = 0 And gSPFlg = 0) Then
                        For J = 1 To ClassSlots(I).numMAX
                            ClassSlots(I).intDnum(J) = 0
                            ClassSlots(I).intHnum(J) = 0
                        Next
                    End If
                End If

                If ClassSlots(I).numMAX > 0 Then     '登録個数が１以上ならば
                    P = 0
                    For J = 1 To ClassSlots(I).numMAX
                        '*時間割データに授業を作っている
                        If ClassSlots(I).intDnum(J) > 0 And ClassSlots(I).intHnum(J) > 0 Then
                            ' Writes the entry's intHOPT into the grid cell for its day and period
                            ' before any demotion below, so the cell keeps the original code.
                            ClassSlots(I).iOPT(ClassSlots(I).intDnum(J), ClassSlots(I).intHnum(J)) = ClassSlots(I).intNKJH(J).intHOPT
                        Else
                            ' A negative day or period counts as unplaced and is set to 0, which
                            ' the later zero checks and the gintNOKORI count rely on.
                            If ClassSlots(I).intDnum(J) < 0 OrElse ClassSlots(I).intHnum(J) < 0 Then
                                ClassSlots(I).intDnum(J) = 0 : ClassSlots(I).intHnum(J) = 0
                            End If
                        End If
                        KOMAflg = 0
                        ' KOMAflg counts all entries of the slot that share this entry's intJnum,
                        ' this one included, so it is at least 1.
                        For K = 1 To ClassSlots(I).numMAX
                            If ClassSlots(I).intNKJH(J).intJnum = ClassSlots(I).intNKJH(K).intJnum Then KOMAflg += 1
                        Next

                        '*********************************************************************************
                        '**　以下の処理は強制指定授業である。時間が設定されていれば、時間割データ等に  **
                        '**　セットする。ここで、設定時間が on点でなかった場合、on点に直す。          **
                        '*********************************************************************************
                        Do
                            ' An intHOPT above 19 marks a forced entry. If it lacks a day or
                            ' period it drops by 10 and is tested again. For example, 35 unplaced
                            ' becomes 25, then 15, and falls through to the normal path at
                            ' s_Next01. A 25 placed at day 2, period 3 stays forced with M = 2 and
                            ' N = 3.
                            If Not (ClassSlots(I).intNKJH(J).intHOPT > 19) Then GoTo s_Next01
                            M = ClassSlots(I).intDnum(J)
                            N = ClassSlots(I).intHnum(J)
                            If Not (M = 0 OrElse N = 0) Then Exit Do
                            ClassSlots(I).intNKJH(J).intHOPT -= 10
                        Loop
                        ' P holds the previous entry's intJnum and starts at 0 for each slot, so
                        ' only the first of consecutive entries sharing an intJnum is passed on.
                        If P <> ClassSlots(I).intNKJH(J).intJnum Then
                            Call sJSetKakutei(I, J, KOMAflg, M, N)
                        End If
                        P = ClassSlots(I).intNKJH(J).intJnum
                        If ClassSlots(I).intNKJH(J).intKnum = ClassSlots(I).intNKJH(J).intJnum Then
                            gintKOMA += 1
                        End If
                        ' Skips the normal-entry handling below.
                        GoTo t_Next01


s_Next01:  '**　以下の処理はそれ以外の授業である。時間が設定されていれば、時間割データ等にセット。
                        If P <> ClassSlots(I).intNKJH(J).intJnum Then
                            Call sJSetTujyo(I, J, KOMAflg, ClassSlots(I).intDnum(J), ClassSlots(I).intHnum(J), ClassSlots(I).intNKJH(J).intKnum)
                        End If
                        P = ClassSlots(I).intNKJH(J).intJnum
                        If ClassSlots(I).intNKJH(J).intKnum = ClassSlots(I).intNKJH(J).intJnum Then
                            gintKOMA += 1
                            ' An entry with both day and period at 0 is counted as not yet placed.
                            If ClassSlots(I).intDnum(J) = 0 And ClassSlots(I).intHnum(J) = 0 Then
                                gintNOKORI += 1
                            End If
                        End If

t_Next01:
                    Next
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Runs the same pass for elective groups 1 to gintSJyugyo. After its grid reset, a group is
    ''' skipped entirely when intCRLTMAX is 0, or when any CRLT from 1 to intCRLTMAX has a required
    ''' field zero with its flag at 0. Unlike class slots, a skipped group adds nothing to the
    ''' counters.
    ''' </summary>
    Public Sub SETAllSJYUSub()
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim M As Integer
        Dim N As Integer
        Dim O As Integer
        Dim tenaFlg As Integer
        Dim KOMAflg As Integer

        '****************************************************************************************
        '*　このプロシージャは時間割データに選択授業のコマ記号、先生No等を設定するものである。*
        '****************************************************************************************

        If gintSJyugyo > 0 Then      '選択授業がある場合のみ該当

            '*** 全選択授業のコマ記号、先生NOをセットする ***
            For I = 1 To gintSJyugyo
                Sentaku(I).iOPT = gintKihon.iNM.Clone
                tenaFlg = 0
                If Sentaku(I).intCRLTMAX > 0 Then
                    For J = 1 To Sentaku(I).intCRLTMAX
                        If Sentaku(I).CRLT(J).intC = 0 Or (Sentaku(I).CRLT(J).intR = 0 And gSPFlg2 = 0) Or Sentaku(I).CRLT(J).intL = 0 Or (Sentaku(I).CRLT(J).intT = 0 And gSPFlg = 0) Then
                            tenaFlg = 1
                            Exit For
                        End If
                    Next
                    If tenaFlg = 0 Then
                        If Sentaku(I).numMAX = 0 Then
                        Else            '登録個数が１以上ならば
                            O = 0
                            For J = 1 To Sentaku(I).numMAX
                                If Sentaku(I).intDnum(J) > 0 And Sentaku(I).intHnum(J) > 0 Then
                                    Sentaku(I).iOPT(Sentaku(I).intDnum(J), Sentaku(I).intHnum(J)) = Sentaku(I).intNKJH(J).intHOPT
                                Else
                                    If Sentaku(I).intDnum(J) < 0 OrElse Sentaku(I).intHnum(J) < 0 Then
                                        Sentaku(I).intDnum(J) = 0 : Sentaku(I).intHnum(J) = 0
                                    End If
                                End If
                                KOMAflg = 0
                                For K = 1 To Sentaku(I).numMAX
                                    If Sentaku(I).intNKJH(J).intJnum = Sentaku(I).intNKJH(K).intJnum Then KOMAflg += 1
                                Next
                                '*********************************************************************************
                                '**　以下の処理は強制指定授業である。時間が設定されていれば、時間割データ等に  **
                                '**　セットする。ここで、設定時間が on点でなかった場合、on点に直す。          **
                                '*********************************************************************************
                                Do
                                    ' Forced electives use a higher threshold of 39 and also treat
                                    ' negative values as unplaced. For example, 45 unplaced drops
                                    ' to 35 and goes to s_Next01.
                                    If Not (Sentaku(I).intNKJH(J).intHOPT > 39) Then GoTo s_Next01
                                    M = Sentaku(I).intDnum(J)
                                    N = Sentaku(I).intHnum(J)
                                    If Not (M <= 0 OrElse N <= 0) Then Exit Do
                                    Sentaku(I).intNKJH(J).intHOPT -= 10
                                Loop
                                If O <> Sentaku(I).intNKJH(J).intJnum Then
                                    Call sJSetKakutei2(I, J, KOMAflg, M, N)
                                End If
                                O = Sentaku(I).intNKJH(J).intJnum
                                If Sentaku(I).intNKJH(J).intKnum = Sentaku(I).intNKJH(J).intJnum Then
                                    gintKOMA += 1
                                End If
                                GoTo t_Next01

s_Next01:  '**　以下の処理はそれ以外の授業である。時間が設定されていれば、時間割データ等にセット。
                                ' Normal entries coded 20 to 29 are raised by 10 and those coded
                                ' 10 to 19 by 20, so both land in 30 to 39, and their day and
                                ' period are cleared; 25 becomes 35, for example. The grid cell
                                ' written above keeps the old code. Such entries are not
                                ' registered or counted, and they do not update O.
                                If Sentaku(I).intNKJH(J).intHOPT < 30 AndAlso Sentaku(I).intNKJH(J).intHOPT > 19 Then
                                    Sentaku(I).intNKJH(J).intHOPT += 10
                                    Sentaku(I).intDnum(J) = 0
                                    Sentaku(I).intHnum(J) = 0

                                ElseIf Sentaku(I).intNKJH(J).intHOPT < 20 AndAlso Sentaku(I).intNKJH(J).intHOPT > 9 Then
                                    Sentaku(I).intNKJH(J).intHOPT += 20
                                    Sentaku(I).intDnum(J) = 0
                                    Sentaku(I).intHnum(J) = 0
                                Else
                                    ' Only codes outside 10 to 29 reach registration through
                                    ' sJSetTujyo2.
                                    If O <> Sentaku(I).intNKJH(J).intJnum Then
                                        Call sJSetTujyo2(I, J, KOMAflg, Sentaku(I).intDnum(J), Sentaku(I).intHnum(J))
                                    End If
                                    O = Sentaku(I).intNKJH(J).intJnum
                                    If Sentaku(I).intNKJH(J).intKnum = Sentaku(I).intNKJH(J).intJnum Then
                                        gintKOMA += 1
                                        If Sentaku(I).intDnum(J) = 0 And Sentaku(I).intHnum(J) = 0 Then
                                            gintNOKORI += 1
                                        End If
                                    End If
                                End If

t_Next01:
                            Next
                        End If
                    End If
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Returns 1 when an open frmTenav3 has the same positive IndexOfShitei and a matching table, 2
    ''' when both indexes are 0 and the tables match, and 0 otherwise; a matching form is brought to
    ''' the front. Tables match when they have equal length and every element of findbytblv is found
    ''' in the form's Tenav3tblVI, regardless of order. Any exception, including a failed cast of a
    ''' child named frmTenav3, is printed and yields 0.
    ''' </summary>
    Public Function Find_frmTenav3(ByVal findbyindex As Integer, ByVal findbytblv As TENAOSI.TenaTBL()) As Integer
        Try
            '既存のフォーム存在確認
            ' A null or empty table never matches, so 0 is returned without scanning.
            If findbytblv Is Nothing OrElse findbytblv.Length = 0 Then Return 0
            If MainForm.Instance.MdiChildren IsNot Nothing Then
                For Each child As Form In MainForm.Instance.MdiChildren
                    If child.Name = "frmTenav3" Then
                        '異種フォーム混入対策
                        Dim frm As frmTenav3 = child
                        '内部データのチェック
                        Dim bolSameTbl As Boolean = False
                        If findbytblv IsNot Nothing AndAlso
                           frm.Tenav3tblVI IsNot Nothing AndAlso
                           findbytblv.Length = frm.Tenav3tblVI.Length Then
                            bolSameTbl = Array.TrueForAll(findbytblv, Function(tena) frm.Tenav3tblVI.Contains(tena))
                        End If
                        ' A positive findbyindex never matches a form whose IndexOfShitei is 0,
                        ' and a findbyindex of 0 matches only such a form.
                        If frm.IndexOfShitei > 0 AndAlso findbyindex = frm.IndexOfShitei AndAlso bolSameTbl Then
                            frm.BringToFront()
                            Return 1
                        ElseIf findbyindex = 0 AndAlso frm.IndexOfShitei = 0 AndAlso bolSameTbl Then
                            frm.BringToFront()
                            Return 2
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Debug.Print(ex.ToString)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Sends every visible, undisposed MDI child to FrmTHREAD, then forces a full garbage
    ''' collection.
    ''' </summary>
    Public Sub sfrmPaintALL()
        For Each fp As Form In MainForm.Instance.MdiChildren
            If Not fp.IsDisposed AndAlso fp.Visible Then
                FrmTHREAD(fp)
            End If
        Next
        GC.Collect()
    End Sub
    ''' <summary>
    ''' Matches by reference, so only the given form is passed to FrmTHREAD, and only if it is an
    ''' MDI child of MainForm; visibility is not checked.
    ''' </summary>
    Public Sub sfrmPaintSpecific(ByVal target As System.Windows.Forms.Form)
        For Each fp As Form In MainForm.Instance.MdiChildren
            If fp Is target Then
                FrmTHREAD(fp)
            End If
        Next
        GC.Collect()
    End Sub
    ''' <summary>
    ''' Compares exact runtime types, so subclasses of target are left out. Unlike the other two
    ''' routines, errors are caught and printed and no collection is forced.
    ''' </summary>
    Public Sub sfrmPaintByType(ByVal target As System.Type)
        Try
            For Each fp As Form In MainForm.Instance.MdiChildren
                If fp.[GetType]() = target Then
                    FrmTHREAD(fp)
                End If
            Next
        Catch ex As Exception
            Debug.Print(ex.ToString)
        End Try
    End Sub
End Module
End Namespace
