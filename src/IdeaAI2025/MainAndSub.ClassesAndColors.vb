' Builds and colours the scheduling data held in shared module arrays. subiCTNSet walks an entry
' list and picks one coordinate, either from ClassSlots or from Sentaku rows marked ○, and can
' push each pick into the short history that subiCTNINC keeps. The colour routines give classes,
' rooms, lessons and teachers a lngColor from grade tables, group names or a rotating 32-entry
' palette. subMakeClassRoom appends classes and optionally one room per class, and fills the
' strZoku1 grade names that the colour routines later match against gstrNEN.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System
Imports System.Windows.Forms
Imports System.Runtime.InteropServices 'EDITDEFの590行で使用
'
Namespace IdeaAI2025
Partial Module MainAndSub
    'INDHAND2020.bas より
    Friend Function subiCTNSet(ByRef inTCR As Define2.tblINDH2020, ByVal vRoomNo(,) As Integer, ByRef iCRLTFlg As Integer, ByRef CC As Integer, ByRef RR As Integer, ByRef LL As Integer, ByRef TT As Integer, ByRef JJ As Integer, ByRef SS As Integer, Optional ByRef iCTN() As Integer = Nothing) As Integer
        '21時間枠追加対応　↓まるまる置き換え
        Dim i As Integer
        Dim j As Integer
        Dim m As Integer
        Dim iW1 As Integer = 1
        ' iw keeps the TT passed in, because TT is ByRef and is overwritten inside the loop; the
        ' flag-4 path indexes vRoomNo with this original value.
        Dim iw As Integer
        Dim ixS As Integer

        iw = TT
        With inTCR
            ' Entries are walked from IntNumZero down to 1, so when several entries set j, the one
            ' with the lowest index decides the result; if IntNumZero is 0 or below, the loop does
            ' not run and 0 is returned.
            ixS = .IntNumZero
            '
            For i = ixS To 1 Step -1
                ' A HOPT below 29 means one fixed slot, so the coordinates come from element 0 of
                ' ClassSlots(JJ).CRLT, and SS is cleared to show that no Sentaku record was used.
                If .IntNKJH_AR(i).intHOPT < 29 Then
                    '21時間枠（HOPT=29以上）でなければ
                    JJ = .IntNKJH_AR(i).intNum
                    CC = ClassSlots(JJ).CRLT(0).intC
                    RR = ClassSlots(JJ).CRLT(0).intR
                    LL = ClassSlots(JJ).CRLT(0).intL
                    TT = ClassSlots(JJ).CRLT(0).intT
                    SS = 0
                    ' iCRLTFlg picks which coordinate is returned: 1 gives the C value, 3 and 4
                    ' give the T value, and 2 never sets j, so flag 2 always returns 0.
                    Select Case iCRLTFlg
                        Case 1
                            ' Each picked value is also moved to the front of the iCTN history,
                            ' but only when the caller passed that array.
                            If iCTN IsNot Nothing Then Call subiCTNINC(CC, iCTN)
                            j = CC

                        Case 2

                        Case 3
                            If iCTN IsNot Nothing Then Call subiCTNINC(TT, iCTN)
                            j = TT

                        Case 4
                            If iCTN IsNot Nothing Then Call subiCTNINC(TT, iCTN)
                            j = TT
                            ' vRoomNo is read at row 2 and at the column given by the original TT,
                            ' so the array must have a column for that value.
                            iW1 = vRoomNo(2, iw)
                    End Select
                Else
                    '21時間枠
                    SS = .IntNKJH_AR(i).intNum
                    ' For a 21-hour-frame entry, every CRLT row of Sentaku(SS) from intCRLTMAX
                    ' down to 1 is checked, and only rows whose jFlg has ○ at character position
                    ' intKnum are used.
                    For m = Sentaku(SS).intCRLTMAX To 1 Step -1
                        If Mid(Sentaku(SS).CRLT(m).jFlg, .IntNKJH_AR(i).intKnum, 1) = "○" Then
                            ' JJ is zeroed so that callers can tell the coordinates came from a
                            ' Sentaku row rather than from ClassSlots.
                            JJ = 0
                            ' In each mode one coordinate is held and the others are loaded from
                            ' the row: mode 1 holds TT, mode 3 holds CC and mode 4 holds RR, and j
                            ' is set only when the held value equals the row's. Example: in mode 3
                            ' with CC = 4, rows with intC 2 and 4 both update RR, LL, TT and the
                            ' history, but j becomes the T of the intC 4 row.
                            Select Case iCRLTFlg
                                Case 1
                                    CC = Sentaku(SS).CRLT(m).intC
                                    RR = Sentaku(SS).CRLT(m).intR
                                    LL = Sentaku(SS).CRLT(m).intL
                                    JJ = 0
                                    If iCTN IsNot Nothing Then Call subiCTNINC(CC, iCTN)
                                    ' TT may already hold a value written by an earlier HOPT < 29
                                    ' entry of the outer loop, because that branch overwrites TT.
                                    If TT = Sentaku(SS).CRLT(m).intT Then
                                        j = CC
                                    End If

                                Case 2

                                Case 3
                                    RR = Sentaku(SS).CRLT(m).intR
                                    LL = Sentaku(SS).CRLT(m).intL
                                    TT = Sentaku(SS).CRLT(m).intT
                                    JJ = 0
                                    If iCTN IsNot Nothing Then Call subiCTNINC(TT, iCTN)
                                    If CC = Sentaku(SS).CRLT(m).intC Then
                                        j = TT
                                    End If

                                Case 4
                                    CC = Sentaku(SS).CRLT(m).intC
                                    LL = Sentaku(SS).CRLT(m).intL
                                    TT = Sentaku(SS).CRLT(m).intT
                                    JJ = 0
                                    If iCTN IsNot Nothing Then Call subiCTNINC(TT, iCTN)
                                    If RR = Sentaku(SS).CRLT(m).intR Then
                                        j = TT
                                    End If
                            End Select
                        End If
                    Next  'OK
                End If
            Next  'OK
        End With
        '
        Return j
    End Function
    'CTNの時、戻り値が１本の場合、iCTNを更新する処理。
    '2020.10.9に作成
    Friend Sub subiCTNINC(ByRef j As Integer, ByRef iCTN() As Integer)
        Dim m As Integer
        Dim l As Integer

        ' Zero counts as no result, so the history is left as it is.
        If j = 0 Then Exit Sub
        iCTN(0) = j

        ' When j is already in iCTN(1), l keeps its default of 0 and the shift loop below does
        ' nothing.
        If iCTN(0) <> iCTN(1) Then
            'iCTNが最新でないなら、目的のコマを検索
            l = 8
            ' Slots 1 to 8 hold the history with the newest in slot 1, so iCTN needs at least nine
            ' elements; if j is not found, l stays 8 and the oldest entry in slot 8 is dropped.
            For m = 8 To 1 Step -1
                If iCTN(0) = iCTN(m) Then
                    l = m
                    Exit For
                End If
            Next
        End If
        ' Moving slots l-1 down to 0 up by one place brings j from slot 0 into slot 1. Example: a
        ' history of 5,3,7,2 with j = 7 gives l = 3 and the result 7,5,3,2.
        For m = l To 1 Step -1
            '１マス先にずらす
            iCTN(m) = iCTN(m - 1)
        Next
    End Sub


    ''' <summary>
    ''' Colours every class in two passes: first by its grade, then from a rotating palette for the
    ''' classes still at 0.
    ''' </summary>
    Friend Sub subColCset()
        ' ===============================================
        ' クラスの色をセット
        ' ===============================================
        Dim m As Integer, n As Integer
        Dim Rti As Integer
        Dim strMoji As String

        For n = 1 To gintClass
            ' 0 marks a class as unassigned, so a grade colour equal to 0 would be treated as
            ' unset and recoloured by the second pass.
            Class_Renamed(n).lngColor = 0

            ' 同学年、同クラスは同一色にする
            If Trim(Class_Renamed(n).strZoku1) <> "" Then
                ' strZoku1 is compared with the grade names gstrNEN(1) to gstrNEN(19), and the
                ' first match takes glngNENColor at the same index.
                For m = 1 To 19
                    If Trim(Class_Renamed(n).strZoku1) = gstrNEN(m) Then
                        Class_Renamed(n).lngColor = glngNENColor(m)
                        Exit For
                    End If
                Next
            End If
        Next

        ' 同学年、同クラスでない場合、あ行順、い行順で色を
        ' 交代する
        strMoji = ""
        Rti = 0
        For n = 1 To gintClass
            If Class_Renamed(n).lngColor = 0 Then
                ' The palette index moves on only when the first character of a name differs from
                ' that of the previous uncoloured class, so neighbouring classes with the same
                ' initial share a colour, and the index wraps from 32 back to 1. If the first
                ' uncoloured class has an empty name, it keeps index 0.
                If Left(Class_Renamed(n).strName, 1) <> strMoji Then
                    strMoji = Left(Class_Renamed(n).strName, 1)
                    Rti = Rti + 1
                    If Rti > 32 Then Rti = 1
                End If
                Class_Renamed(n).lngColor = glngColorTBL(Rti)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Gives the rooms the same two-pass colouring that subColCset gives the classes.
    ''' </summary>
    Friend Sub subColRset()
        ' ===============================================
        ' 教室の色をセット
        ' ===============================================
        Dim m As Integer, n As Integer
        Dim Rti As Integer
        Dim strMoji As String

        ' はじめに同一学年の同一色を設定
        For n = 1 To gintRoom
            Room(n).lngColor = 0

            ' 同学年、同クラスは同一色にする
            If Trim(Room(n).strZoku1) <> "" Then
                For m = 1 To 19
                    If Trim(Room(n).strZoku1) = gstrNEN(m) Then
                        Room(n).lngColor = glngNENColor(m)
                        Exit For
                    End If
                Next
            End If
        Next

        ' 同学年、同クラスでない場合、あ行順、い行順で色を
        ' 交代する
        strMoji = ""
        Rti = 0
        For n = 1 To gintRoom
            If Room(n).lngColor = 0 Then
                If Left(Room(n).strName, 1) <> strMoji Then
                    strMoji = Left(Room(n).strName, 1)
                    Rti = Rti + 1
                    If Rti > 32 Then Rti = 1
                End If
                Room(n).lngColor = glngColorTBL(Rti)
            End If
        Next n
    End Sub


    ''' <summary>
    ''' Groups lessons by strZoku2 and gives each distinct group its own palette colour, then
    ''' colours the remaining lessons by name initial.
    ''' </summary>
    Friend Sub subColLset()
        ' ===============================================
        ' 授業の色をセット
        ' ===============================================
        Dim m As Integer, n As Integer
        Dim Rti As Integer
        Dim strMoji As String

        ' 項目をクリア
        For n = 0 To 32
            ' gstrColor records which group name owns each palette slot; subColTset uses the same
            ' array, so each call clears it first.
            gstrColor(n) = ""
        Next

        ' 同一名称の色をセット
        Rti = 0
        For n = 1 To gintLesson
            Lesson(n).lngColor = 0
            If Trim(Lesson(n).strZoku2) <> "" Then

                ' Slot 0 stays empty and a non-blank group name cannot match it, so matches come
                ' only from slots 1 to Rti.
                For m = 0 To Rti
                    If Trim(Lesson(n).strZoku2) = gstrColor(m) Then
                        Lesson(n).lngColor = glngColorTBL(m)
                        Exit For
                    End If
                Next
                If Lesson(n).lngColor = 0 Then
                    ' Once 32 groups are in use, Rti stays at 32 and each further new group
                    ' overwrites slot 32, so those groups share the last colour and earlier
                    ' lessons of the overwritten group no longer match it.
                    If Rti < 32 Then
                        Rti = Rti + 1
                    End If
                    gstrColor(Rti) = Trim(Lesson(n).strZoku2)
                    Lesson(n).lngColor = glngColorTBL(Rti)
                End If
            End If
        Next

        ' 未設定の色をセット
        strMoji = ""
        ' Rti is not reset here, so the name-based colours carry on after the group colours.
        ' Example: if three groups used colours 1 to 3, the first ungrouped lesson gets colour 4.
        For n = 1 To gintLesson
            If Lesson(n).lngColor = 0 Then
                If Left(Lesson(n).strName, 1) <> strMoji Then
                    strMoji = Left(Lesson(n).strName, 1)
                    Rti = Rti + 1
                    If Rti > 32 Then Rti = 1
                End If
                Lesson(n).lngColor = glngColorTBL(Rti)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Applies the lesson grouping of subColLset to teachers, using their strZoku2 values.
    ''' </summary>
    Friend Sub subColTset()
        ' ===============================================
        ' 先生の背景色の設定
        ' ===============================================
        Dim m As Integer, n As Integer
        Dim Rti As Integer
        Dim strMoji As String

        ' 項目をクリア
        For n = 0 To 32
            gstrColor(n) = ""
        Next

        ' 同一名称の色をセット
        Rti = 0
        For n = 1 To gintTeach
            Teach(n).lngColor = 0
            If Trim(Teach(n).strZoku2) <> "" Then
                For m = 0 To Rti
                    If Trim(Teach(n).strZoku2) = gstrColor(m) Then
                        Teach(n).lngColor = glngColorTBL(m)
                        Exit For
                    End If
                Next
                If Teach(n).lngColor = 0 Then
                    If Rti < 32 Then
                        Rti = Rti + 1
                    End If
                    gstrColor(Rti) = Trim(Teach(n).strZoku2)
                    Teach(n).lngColor = glngColorTBL(Rti)
                End If
            End If
        Next

        ' 未設定の色をセット
        strMoji = ""
        For n = 1 To gintTeach
            If Teach(n).lngColor = 0 Then
                If Left(Teach(n).strName, 1) <> strMoji Then
                    strMoji = Left(Teach(n).strName, 1)
                    Rti = Rti + 1
                    If Rti > 32 Then Rti = 1
                End If
                Teach(n).lngColor = glngColorTBL(Rti)
            End If
        Next n
    End Sub


    ''' <summary>
    ''' Runs the class pass and then the room pass in one call; each pass restarts its palette at
    ''' index 1, so a class and a room can end up with the same colour.
    ''' </summary>
    Friend Sub subColCRset()
        ' ===============================================
        ' クラス、教室の色をセット
        ' ===============================================
        Dim m As Integer, n As Integer
        Dim Rti As Integer
        Dim strMoji As String

        ' はじめに同一学年の同一クラスを設定
        For n = 1 To gintClass
            Class_Renamed(n).lngColor = 0

            ' 同学年、同クラスは同一色にする
            If Trim(Class_Renamed(n).strZoku1) <> "" Then
                For m = 1 To 19
                    If Trim(Class_Renamed(n).strZoku1) = gstrNEN(m) Then
                        Class_Renamed(n).lngColor = glngNENColor(m)
                        Exit For
                    End If
                Next
            End If
        Next

        ' 同学年、同クラスでない場合、あ行順、い行順で色を
        ' 交代する
        strMoji = ""
        Rti = 0
        For n = 1 To gintClass
            If Class_Renamed(n).lngColor = 0 Then
                If Left(Class_Renamed(n).strName, 1) <> strMoji Then
                    strMoji = Left(Class_Renamed(n).strName, 1)
                    Rti = Rti + 1
                    If Rti > 32 Then Rti = 1
                End If
                Class_Renamed(n).lngColor = glngColorTBL(Rti)
            End If
        Next

        ' はじめに同一学年の同一色を設定
        For n = 1 To gintRoom
            Room(n).lngColor = 0

            ' 同学年、同クラスは同一色にする
            If Trim(Room(n).strZoku1) <> "" Then
                For m = 1 To 19
                    If Trim(Room(n).strZoku1) = gstrNEN(m) Then
                        Room(n).lngColor = glngNENColor(m)
                        Exit For
                    End If
                Next
            End If
        Next

        ' 同学年、同クラスでない場合、あ行順、い行順で色を
        ' 交代する
        strMoji = ""
        Rti = 0
        For n = 1 To gintRoom
            If Room(n).lngColor = 0 Then
                If Left(Room(n).strName, 1) <> strMoji Then
                    strMoji = Left(Room(n).strName, 1)
                    Rti = Rti + 1
                    If Rti > 32 Then Rti = 1
                End If
                Room(n).lngColor = glngColorTBL(Rti)
            End If
        Next n
    End Sub

    ''' <summary>
    ''' Adds iNen times iCls classes, each named grade prefix, then strH, then class suffix, and
    ''' with replaceRoom also one matching room per class. Example: iNen 2 and iCls 3 add six
    ''' classes and, with replaceRoom, six rooms.
    ''' </summary>
    Public Sub subMakeClassRoom(iNen As Integer, iCls As Integer, strH As String, istrN As Integer, istrC As Integer, Narrowornot As Boolean, Optional replaceRoom As Boolean = True)
        ' Under On Error Resume Next, a failing statement is skipped and the loops carry on
        ' instead of raising an error.
        On Error Resume Next

        'ファイルが開いていない（gintClass = 0）時には，配列が初期化されないので
        'ここで初期化を行っている．2020.3.5
        If gintClass = 0 Then
            ' With no classes loaded, InClass2020 is created with two elements so that index 0
            ' exists before the array grows.
            InClass2020 = New InputRecord(1) {}
            InitTbINand2(InClass2020)
            '
            Class_Renamed(0).strName = ""
            Class_Renamed(0).strName1 = ""
            Class_Renamed(0).strName2 = ""
        End If

        If replaceRoom AndAlso gintRoom = 0 Then
            Room = New tblClass(1) {}
            InitTbClass(Room)
            '
            InRoom2020 = New InputRecord(1) {}
            InitTbINand2(InRoom2020)
            '
            Room(0).strName = ""
            Room(0).strName1 = ""
            Room(0).strName2 = ""
        End If


        ' Resizes Class_Renamed to exactly gintClass + 1 elements before new classes are appended.
        ReDim Preserve Class_Renamed(gintClass)
        InitTbClass(Class_Renamed)

        Dim i As Integer, j As Integer
        Dim m As String, o As String

        For i = 1 To iNen

            m = ""
            ' istrN selects the grade prefix: 1 gives the gstrNumNM form, 2 the gstrNumGN form,
            ' and 3 both joined together.
            If (istrN = 1) Or (istrN = 3) Then
                m = m & gstrNumNM(i)
            End If
            If (istrN = 2) Or (istrN = 3) Then
                m = m & gstrNumGN(i)
            End If

            For j = 1 To iCls
                o = ""
                ' istrC works as a bit mask: 1 adds gstrNumNM, 2 adds gstrNumGN and 4 adds
                ' gstrNumAB, in that order. Example: istrC = 5 gives gstrNumNM(j) followed by
                ' gstrNumAB(j).
                If (istrC = 1) Or (istrC = 3) Or (istrC = 5) Or (istrC = 7) Then
                    o = o & gstrNumNM(j)
                End If
                If (istrC = 2) Or (istrC = 3) Or (istrC = 6) Or (istrC = 7) Then
                    o = o & gstrNumGN(j)
                End If
                If (istrC = 4) Or (istrC = 5) Or (istrC = 6) Or (istrC = 7) Then
                    o = o & gstrNumAB(j)
                End If

                ' クラスを追加
                gintClass = gintClass + 1
                ' Class_Renamed and InClass2020 are grown together so both keep one element per
                ' class index.
                ReDim Preserve Class_Renamed(gintClass)
                Class_Renamed(gintClass).Initialize()
                '
                ReDim Preserve InClass2020(gintClass)
                InClass2020(gintClass).Initialize()
                '
                Class_Renamed(gintClass).intNum = gintClass
                Class_Renamed(gintClass).strName = m & strH & o
                If Narrowornot = True Then
                    'もし半角化を指示された場合は，自動設定時に全角文字があった場合に半角化します．
                    Class_Renamed(gintClass).strName = StrConv(m & strH & o, VbStrConv.Narrow, 1041)
                End If
                ' strName1 is always the narrow form under Japanese locale 1041, even when strName
                ' was not narrowed; strName2 leaves out strH.
                Class_Renamed(gintClass).strName1 = StrConv(Class_Renamed(gintClass).strName, VbStrConv.Narrow, 1041)
                Class_Renamed(gintClass).strName2 = StrConv(m & o, VbStrConv.Narrow, 1041)

                ' This links the class to the room added for it below, or to none without
                ' replaceRoom.
                Class_Renamed(gintClass).intRoom = If(replaceRoom, gintRoom + 1, 0)
                Class_Renamed(gintClass).intLEN = 1 '2020.10.11
                ' Grades above GintNEN_MAX get gstrNEN(16); strZoku1 is the value the colour
                ' routines match against gstrNEN to pick a grade colour.
                If i <= GintNEN_MAX Then
                    Class_Renamed(gintClass).strZoku1 = gstrNEN(i)
                Else
                    Class_Renamed(gintClass).strZoku1 = gstrNEN(16)
                End If
                Class_Renamed(gintClass).strZoku2 = ""
                Class_Renamed(gintClass).strZoku3 = ""
                Class_Renamed(gintClass).intSchool = GintGakkoFLG

                ' Clone gives each class its own copy of the default iNM matrix, so later edits do
                ' not change gintKihon or any other class.
                Class_Renamed(gintClass).iOPT.iNM = CType(gintKihon.iNM.Clone, Integer(,))


                If replaceRoom = True Then


                    ' 教室を追加
                    gintRoom = gintRoom + 1
                    ReDim Preserve Room(gintRoom)
                    Room(gintRoom).Initialize()
                    '
                    ReDim Preserve InRoom2020(gintRoom)
                    InRoom2020(gintRoom).Initialize()
                    '
                    Room(gintRoom).intNum = gintRoom
                    Room(gintRoom).strName = m & strH & o
                    If Narrowornot = True Then
                        'もし半角化を指示された場合は，自動設定時に全角文字があった場合に半角化します．
                        Room(gintRoom).strName = StrConv(m & strH & o, VbStrConv.Narrow, 1041)
                    End If
                    Room(gintRoom).strName1 = StrConv(Room(gintRoom).strName, VbStrConv.Narrow, 1041)
                    Room(gintRoom).strName2 = StrConv(m & o, VbStrConv.Narrow, 1041)

                    ' The room refers to its own index, which matches the intRoom value set on the
                    ' class just added.
                    Room(gintRoom).intRoom = gintRoom
                    Room(gintRoom).intLEN = 1 '2020.10.11
                    If i <= GintNEN_MAX Then
                        Room(gintRoom).strZoku1 = gstrNEN(i)
                    Else
                        Room(gintRoom).strZoku1 = gstrNEN(16)
                    End If
                    Room(gintRoom).strZoku2 = ""
                    Room(gintRoom).strZoku3 = ""
                    Room(gintRoom).intSchool = GintGakkoFLG
                    '
                    Room(gintRoom).iOPT.iNM = CType(gintKihon.iNM.Clone, Integer(,))
                End If

            Next
        Next
        '
        On Error GoTo 0
        Exit Sub

    End Sub
End Module
End Namespace
