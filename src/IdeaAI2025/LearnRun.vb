Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>What the learning run places before the rest.</summary>
Partial Public Module AIgogo
    ''' <summary>
    ''' Places the unplaced homeroom-type lessons (the subject names sSJTanninCHG lists, or
    ''' GSTRLHRname) into their first free cell before the other lessons, then rebuilds the
    ''' grids and counts when any was placed.
    ''' </summary>
    Public Sub sJSLHRsetALL()
        Dim i As Integer, e As Integer, d As Integer, h As Integer, intSet As Integer = 0
        Dim LHRs() As String = {"ＬＨＲ", "LHR", "学活", "学級活動", "がっかつ", "どうとく", "道徳", "総合", "総合的学習", "総合的探求", "課題研究"}
        For i = 1 To Define.gintJyugyo
            ' Lessons with no class or no subject in their first row are skipped before
            ' Lesson(intL) is read.
            If Define.ClassSlots(i).CRLT(0).intC = 0 OrElse Define.ClassSlots(i).CRLT(0).intL <= 0 Then Continue For
            Dim Kstr As String = Trim(Define.Lesson(Define.ClassSlots(i).CRLT(0).intL).strName)
            ' Trimmed names must match a listed name or GSTRLHRname exactly; the empty GSTRLHRname
            ' test keeps an unset name from matching.
            If Not (Array.IndexOf(LHRs, Kstr) >= 0 OrElse (MainAndSub.GSTRLHRname <> "" AndAlso Kstr = MainAndSub.GSTRLHRname)) Then Continue For
            For e = 1 To Define.ClassSlots(i).numMAX
                ' Only the first entry of each run (intKnum = intJnum) that has no day yet is
                ' handled.
                If Define.ClassSlots(i).intNKJH(e).intKnum <> Define.ClassSlots(i).intNKJH(e).intJnum OrElse Define.ClassSlots(i).intDnum(e) <> 0 Then Continue For
                Dim run As TENAOSI.tblTEIAN
                run.intSJ = 1 : run.intNum = i
                run.intJnum = Define.ClassSlots(i).intNKJH(e).intJnum : run.intKnum = run.intJnum
                ' The run length is the count of entries sharing this run number, so a two-entry
                ' run is checked over two consecutive hours.
                run.intLEN = LimitSettings.fRunLen(1, i, run.intJnum)
                Dim grid(Define.gintDay)() As LimitSettings.INMSet
                For d = 0 To Define.gintDay
                    grid(d) = New LimitSettings.INMSet(Define.gintHour) {}
                    ' Hour 0 is marked not possible so that fChk2020 never offers it.
                    grid(d)(0).RType = -1
                Next
                If LimitSettings.fChkJ2020Next(run, grid) = 0 Then Continue For
                For d = 1 To Define.gintDay
                    For h = 1 To Define.gintHour
                        ' Cells are tried day by day, then hour by hour; the intDnum(e) test
                        ' passes over the rest once the entry holds a day.
                        If grid(d)(h).RType = 0 AndAlso Define.ClassSlots(i).intDnum(e) = 0 Then
                            sJSetTujyo(run.intNum, run.intJnum, run.intLEN, d, h, run.intKnum)
                            intSet += 1
                        End If
                    Next
                Next
            Next
        Next
        ' Grids and counts are rebuilt once, and only if a lesson was placed.
        If intSet > 0 Then MainAndSub.sJSSETALL(False)
    End Sub
End Module
End Namespace
