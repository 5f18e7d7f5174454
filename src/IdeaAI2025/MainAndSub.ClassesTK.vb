' Builds class and room tables for a timetable, selects text in a box, numbers each lesson's uses,
' and checks and tallies timetable entries. The subs share module-level arrays: Class_Renamed and
' Room with their companions InClass2020 and InRoom2020, ClassSlots for single-class entries and
' Sentaku for grouped ones. They also share the counters gintKOMA, gintNOKORI, errJUGYO and
' errSJUGYO. sJSoutALL zeroes those counters, logs incomplete entries to fmLOG, reapplies fixed
' placements through sJSetKakutei or sJSetKakutei2 and clears the others; sJSoutAllZ clears every
' placement.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VBStrConv = Microsoft.VisualBasic.VbStrConv
Imports System.Drawing.Text
Imports System.Runtime.InteropServices
Namespace IdeaAI2025
Partial Module MainAndSub
	''' <summary>
	''' Appends 6 × iCls classes: three grades with intSchool 2, then three with intSchool 3, each
	''' split into iCls classes. With replaceRoom it also adds one matching room per class. For
	''' example, iCls = 2 from gintClass = 0 leaves gintClass = 12.
	''' </summary>
	Public Sub subMakeClassRoomTK(ByVal iNen As Integer, ByVal iCls As Integer, ByVal strH As String, ByVal istrN As Integer, ByVal istrC As Integer, ByVal Narrowornot As Boolean, Optional ByVal replaceRoom As Boolean = True)
        'iNen中２＝１，高１＝２，高２＝３，高３＝４；iCls１組＝１，２組＝２；strH 末尾につける文字（ひらがな）
        '１：M1 ／ ２：a／ ３：M1a ／ ４：ア／ ５：M1ア／ ６：あア／ ７：M1あア
        Dim i, j As Integer
        Dim strName1, strName2 As String
        ' From here on a runtime error, such as an index outside a gstr array, is skipped and the
        ' next statement runs, which can leave an entry partly filled.
        On Error Resume Next
        ' InClass2020 is set up only when no class exists yet, and grown entry by entry below.
        If gintClass = 0 Then ReDim InClass2020(1) : InitTbINand2(InClass2020)
        ' The room tables are reset only when rooms are being made and none exist yet; otherwise
        ' new rooms go after gintRoom.
        If replaceRoom = True And gintRoom = 0 Then ReDim Room(1) : InitTbClass(Room) : ReDim InRoom2020(1) : InitTbINand2(InRoom2020)
        ReDim Preserve Class_Renamed(gintClass) : InitTbClass(Class_Renamed)
        For i = 1 To 3
            strName1 = ""
            ' The first-pass prefix depends on istrN: 1 gives "M" & gstrNumNM(i), 2 gives "M" &
            ' gstrNumGN(i), and 3 gives gstrNumNM(i) with no "M". Any other value gives no prefix.
            If istrN = 1 Then strName1 = "M" & gstrNumNM(i)
            If istrN = 2 Then strName1 = "M" & gstrNumGN(i)
            If istrN = 3 Then strName1 = gstrNumNM(i)
            For j = 1 To iCls
                strName2 = ""
                ' istrC acts as a bit set, with 1 adding gstrNumNM(j), 2 adding gstrNumGN(j) and 4
                ' adding gstrNumAB(j), always in that order. For example, 5 gives gstrNumNM(j) &
                ' gstrNumAB(j), and 0 gives an empty suffix.
                If istrC = 1 Or istrC = 3 Or istrC = 5 Or istrC = 7 Then strName2 = strName2 & gstrNumNM(j)
                If istrC = 2 Or istrC = 3 Or istrC = 6 Or istrC = 7 Then strName2 = strName2 & gstrNumGN(j)
                If istrC = 4 Or istrC = 5 Or istrC = 6 Or istrC = 7 Then strName2 = strName2 & gstrNumAB(j)
                gintClass = gintClass + 1
                ' InClass2020 grows in step with Class_Renamed, so both use the index gintClass.
                ReDim Preserve InClass2020(gintClass) : InClass2020(gintClass).Initialize()
                ReDim Preserve Class_Renamed(gintClass) : Class_Renamed(gintClass).Initialize()
                Class_Renamed(gintClass).intNum = gintClass
                Class_Renamed(gintClass).strName = strName1 & strH & strName2
                ' With Narrowornot the stored name becomes half-width under the Japanese locale
                ' (1041). strName1 is always the half-width form.
                If Narrowornot = True Then Class_Renamed(gintClass).strName = StrConv(strName1 & strH & strName2, VbStrConv.Narrow, 1041)
                Class_Renamed(gintClass).strName1 = StrConv(Class_Renamed(gintClass).strName, VbStrConv.Narrow, 1041)

                ' strName2 leaves out strH and joins only the prefix and the suffix.
                Class_Renamed(gintClass).strName2 = StrConv(strName1 & strName2, VbStrConv.Narrow, 1041)
                ' Each class points to the room added for it below, or to none without replaceRoom.
                Class_Renamed(gintClass).intRoom = If(replaceRoom, gintRoom + 1, 0)
                Class_Renamed(gintClass).intLEN = 1
                ' gstrNEN(7) to gstrNEN(9) label this pass's grades; the second pass uses
                ' gstrNEN(10) to gstrNEN(12).
                Class_Renamed(gintClass).strZoku1 = gstrNEN(6 + i)
                Class_Renamed(gintClass).strZoku2 = ""
                Class_Renamed(gintClass).strZoku3 = ""
                Class_Renamed(gintClass).intSchool = 2
                Class_Renamed(gintClass).iOPT.iNM = gintKihon.iNM.Clone()
                '教室
                If replaceRoom = True Then
                    ' After this increment gintRoom equals the intRoom stored on the class above,
                    ' because that value was taken before the increment.
                    gintRoom = gintRoom + 1
                    ReDim Preserve Room(gintRoom) : Room(gintRoom).Initialize()
                    ReDim Preserve InRoom2020(gintRoom) : InRoom2020(gintRoom).Initialize()
                    Room(gintRoom).intNum = gintRoom
                    Room(gintRoom).strName = strName1 & strH & strName2
                    If Narrowornot = True Then Room(gintRoom).strName = StrConv(strName1 & strH & strName2, VbStrConv.Narrow, 1041)
                    Room(gintRoom).strName1 = StrConv(Room(gintRoom).strName, VbStrConv.Narrow, 1041)
                    Room(gintRoom).strName2 = StrConv(strName1 & strName2, VbStrConv.Narrow, 1041)
                    Room(gintRoom).intRoom = gintRoom
                    Room(gintRoom).intLEN = 1
                    Room(gintRoom).strZoku1 = gstrNEN(6 + i)
                    Room(gintRoom).strZoku2 = ""
                    Room(gintRoom).strZoku3 = ""
                    Room(gintRoom).intSchool = 2
                    Room(gintRoom).iOPT.iNM = gintKihon.iNM.Clone()
                End If
            Next
        Next
        ' The second pass prefixes differently: there is never an "M", istrN = 1 uses
        ' gstrNumNM(i), and 2 or 3 use gstrNumGN(i).
        For i = 1 To 3
            strName1 = ""
            If istrN = 1 Then strName1 = gstrNumNM(i)
            If istrN = 2 Or istrN = 3 Then strName1 = gstrNumGN(i)
            For j = 1 To iCls
                strName2 = ""
                If istrC = 1 Or istrC = 3 Or istrC = 5 Or istrC = 7 Then strName2 = strName2 & gstrNumNM(j)
                If istrC = 2 Or istrC = 3 Or istrC = 6 Or istrC = 7 Then strName2 = strName2 & gstrNumGN(j)
                If istrC = 4 Or istrC = 5 Or istrC = 6 Or istrC = 7 Then strName2 = strName2 & gstrNumAB(j)
                gintClass = gintClass + 1
                ReDim Preserve InClass2020(gintClass) : InClass2020(gintClass).Initialize()
                ReDim Preserve Class_Renamed(gintClass) : Class_Renamed(gintClass).Initialize()
                Class_Renamed(gintClass).intNum = gintClass
                Class_Renamed(gintClass).strName = strName1 & strH & strName2
                If Narrowornot = True Then Class_Renamed(gintClass).strName = StrConv(strName1 & strH & strName2, VbStrConv.Narrow, 1041)
                Class_Renamed(gintClass).strName1 = StrConv(Class_Renamed(gintClass).strName, VbStrConv.Narrow, 1041)
                Class_Renamed(gintClass).strName2 = StrConv(strName1 & strName2, VbStrConv.Narrow, 1041)
                Class_Renamed(gintClass).intRoom = If(replaceRoom, gintRoom + 1, 0)
                Class_Renamed(gintClass).intLEN = 1
                Class_Renamed(gintClass).strZoku1 = gstrNEN(9 + i)
                Class_Renamed(gintClass).strZoku2 = ""
                Class_Renamed(gintClass).strZoku3 = ""
                Class_Renamed(gintClass).intSchool = 3
                Class_Renamed(gintClass).iOPT.iNM = gintKihon.iNM.Clone()
                '教室
                If replaceRoom = True Then
                    gintRoom = gintRoom + 1
                    ReDim Preserve Room(gintRoom) : Room(gintRoom).Initialize()
                    ReDim Preserve InRoom2020(gintRoom) : InRoom2020(gintRoom).Initialize()
                    Room(gintRoom).intNum = gintRoom
                    Room(gintRoom).strName = strName1 & strH & strName2
                    If Narrowornot = True Then Room(gintRoom).strName = StrConv(strName1 & strH & strName2, VbStrConv.Narrow, 1041)
                    Room(gintRoom).strName1 = StrConv(Room(gintRoom).strName, VbStrConv.Narrow, 1041)
                    Room(gintRoom).strName2 = StrConv(strName1 & strName2, VbStrConv.Narrow, 1041)
                    Room(gintRoom).intRoom = gintRoom
                    Room(gintRoom).intLEN = 1
                    Room(gintRoom).strZoku1 = gstrNEN(9 + i)
                    Room(gintRoom).strZoku2 = ""
                    Room(gintRoom).strZoku3 = ""
                    Room(gintRoom).intSchool = 3
                    Room(gintRoom).iOPT.iNM = gintKihon.iNM.Clone()
                End If
            Next
        Next
        On Error GoTo 0
    End Sub
	''' <summary>
	''' Selects the whole text only if there is some, and gives the box focus either way.
	''' </summary>
	Public Sub Text_Sel(ByRef TextA As REMOVEcrlfTextBox)
		If TextA.Text <> "" Then
            TextA.SelectionStart = 0
            TextA.SelectionLength = Len(TextA.Text)
        End If
		TextA.Focus()
	End Sub
	''' <summary>
	''' Numbers each use of a lesson in intSQ, counting separately for each lesson. It walks
	''' ClassSlots from index 0 (CRLT(0) only), then every CRLT entry of each Sentaku from index 0.
	''' If lesson 2 sits on ClassSlots(3), ClassSlots(7) and Sentaku(1).CRLT(2), they get 1, 2 and
	''' 3.
	''' </summary>
	Public Sub sLessonSQSet()
        If gintLesson <= 0 Then Exit Sub 'empty2020
		Dim intSS As Integer
		Dim k As Integer
		Dim i, j As Integer
		For k = 1 To gintLesson
			intSS = 0
			For i = 0 To gintJyugyo
				If ClassSlots(i).CRLT(0).intL = k Then
					intSS = intSS + 1
					ClassSlots(i).CRLT(0).intSQ = intSS
				End If
			Next 
			For j = 0 To gintSJyugyo
				For i = 1 To Sentaku(j).intCRLTMAX
					If Sentaku(j).CRLT(i).intL = k Then
						intSS = intSS + 1
						Sentaku(j).CRLT(i).intSQ = intSS
					End If
				Next 
			Next 
		Next 
	End Sub
	''' <summary>
	''' Checks every entry and rebuilds the counters. errJUGYO and errSJUGYO count incomplete
	''' entries, gintKOMA counts the placements kept or counted, and gintNOKORI counts the unfixed
	''' ones among them. Log lines are appended to the existing text of fmLOG.Instance.Text1.
	''' </summary>
	Public Sub sJSoutALL()
		Dim intCC, intTT, intRR As Integer
		Dim intSS1 As Integer
		Dim bolS As Integer
		Dim strCC, strSS As String
		errJUGYO = 0
		errSJUGYO = 0
		gintKOMA = 0
		gintNOKORI = 0
		If gintJyugyo > 0 Then
			For intCC = 1 To gintJyugyo
                ' An entry is incomplete when its class or lesson is 0, when its room is 0 and
                ' gSPFlg2 is 0, or when its teacher is 0 and gSPFlg is 0. A nonzero flag allows
                ' that field to be empty.
                If ClassSlots(intCC).CRLT(0).intC = 0 Or (ClassSlots(intCC).CRLT(0).intR = 0 And gSPFlg2 = 0) Or ClassSlots(intCC).CRLT(0).intL = 0 Or (ClassSlots(intCC).CRLT(0).intT = 0 And gSPFlg = 0) Then
                    errJUGYO = errJUGYO + 1
                    strSS = ""
                    ' strCC records that a missing field name has already been written, so later
                    ' names get a "、" before them. strSS gathers the fields that are set, joined
                    ' by "：".
                    strCC = ""
                    If ClassSlots(intCC).CRLT(0).intC = 0 Then
                        fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "クラス" : strCC = "A"
                    Else
                        strSS = "クラス=" & Trim(Class_Renamed(ClassSlots(intCC).CRLT(0).intC).strName)
                    End If
                    If ClassSlots(intCC).CRLT(0).intR = 0 Then
                        If strCC = "" Then
                            fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "教室" : strCC = "A"
                        Else
                            fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "、教室"
                        End If
                    Else
                        If strSS = "" Then
                            strSS = strSS & "教室=" & Trim(Room(ClassSlots(intCC).CRLT(0).intR).strName)
                        Else
                            strSS = strSS & "：教室=" & Trim(Room(ClassSlots(intCC).CRLT(0).intR).strName)
                        End If
                    End If

                    If ClassSlots(intCC).CRLT(0).intL = 0 Then
                        If strCC = "" Then
                            fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "科目" : strCC = "A"
                        Else
                            fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "、科目"
                        End If
                    Else
                        If strSS = "" Then
                            strSS = strSS & "科目=" & Trim(Lesson(ClassSlots(intCC).CRLT(0).intL).strName)
                        Else
                            strSS = strSS & "：科目=" & Trim(Lesson(ClassSlots(intCC).CRLT(0).intL).strName)
                        End If
                    End If

                    If ClassSlots(intCC).CRLT(0).intT = 0 Then
                        If strCC = "" Then
                            fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "先生" : strCC = "A"
                        Else
                            fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "、先生"
                        End If
                    Else
                        If strSS = "" Then
                            strSS = strSS & "先生=" & Trim(Teach(ClassSlots(intCC).CRLT(0).intT).strName)
                        Else
                            strSS = strSS & "：先生=" & Trim(Teach(ClassSlots(intCC).CRLT(0).intT).strName)
                        End If
                    End If
                    ' The log line lists the missing field names, then the message, the row number
                    ' and the fields that are set. An entry lacking room and teacher starts with
                    ' "教室、先生".
                    fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "が未設定(空白)の授業があります（" & intCC & "行目： " & strSS & "）" & vbCrLf
                    ' In both branches the options are reset to a copy of gintKihon.iNM.
                    ' Placements are cleared and given intHOPT 10, which is below the
                    ' fixed-placement threshold of 20.
                    If ClassSlots(intCC).numMAX = 0 Then
                        ClassSlots(intCC).iOPT = gintKihon.iNM.Clone()
                    Else
                        ClassSlots(intCC).iOPT = gintKihon.iNM.Clone()
                        For intRR = 1 To ClassSlots(intCC).numMAX
                            ClassSlots(intCC).intDnum(intRR) = 0 : ClassSlots(intCC).intHnum(intRR) = 0
                            ClassSlots(intCC).intNKJH(intRR).intHOPT = 10
                        Next
                    End If
                Else
                    If ClassSlots(intCC).numMAX = 0 Then
                        '初期配置なし
                    Else
                        ' intSS1 holds the previous placement's intJnum, so consecutive placements
                        ' that share an intJnum call sJSetKakutei only for the first of them.
                        intSS1 = 0
                        For intRR = 1 To ClassSlots(intCC).numMAX
                            ' An intHOPT of 20 or more marks a fixed placement, which keeps its
                            ' day and hour and is counted. For example, fixed placements with
                            ' intJnum 1, 1, 2 call sJSetKakutei for placements 1 and 3 and add 3
                            ' to gintKOMA.
                            If ClassSlots(intCC).intNKJH(intRR).intHOPT > 19 Then
                                If intSS1 <> ClassSlots(intCC).intNKJH(intRR).intJnum Then
                                    sJSetKakutei(intCC, intRR, 0, ClassSlots(intCC).intDnum(intRR), ClassSlots(intCC).intHnum(intRR))
                                End If
                                intSS1 = ClassSlots(intCC).intNKJH(intRR).intJnum
                                gintKOMA = gintKOMA + 1
                            Else
                                ' An unfixed placement loses its day and hour. It adds to gintKOMA
                                ' and gintNOKORI only when its intKnum equals its intJnum.
                                ClassSlots(intCC).intDnum(intRR) = 0 : ClassSlots(intCC).intHnum(intRR) = 0
                                intSS1 = ClassSlots(intCC).intNKJH(intRR).intJnum
                                If ClassSlots(intCC).intNKJH(intRR).intKnum = ClassSlots(intCC).intNKJH(intRR).intJnum Then
                                    gintKOMA = gintKOMA + 1
                                    gintNOKORI = gintNOKORI + 1
                                End If
                            End If
                        Next
                    End If
                    ' Logs a warning, without raising errJUGYO, when numMAX exceeds gintDay,
                    ' gintONAJI is positive and intSpecialP is not 1. The warning is skipped for a
                    ' lesson with int2PDay > 0 and AvailableDays set while numMAX is under twice
                    ' gintDay. With gintDay = 5, numMAX = 7 is skipped but numMAX = 10 is logged.
                    If ClassSlots(intCC).numMAX > gintDay And gintONAJI > 0 And ClassSlots(intCC).intSpecialP <> 1 Then
                        '授業時数が授業日数より長い場合、ダブル授業に設定されていなければエラー
                        'Lesson(ClassSlots(intCC).CRLT(0).intL).int2PDay>0の場合は半年開講の可能性あり
                        If ClassSlots(intCC).CRLT(0).intL > 0 AndAlso Lesson(ClassSlots(intCC).CRLT(0).intL).int2PDay > 0 AndAlso ClassSlots(intCC).AvailableDays IsNot Nothing AndAlso ClassSlots(intCC).numMAX < gintDay * 2 Then
                            ' 半年開講クラスの場合、エラーとしない
                        Else
                            strSS = "クラス=" & Trim(Class_Renamed(ClassSlots(intCC).CRLT(0).intC).strName)
                            strSS = strSS & "：教室=" & Trim(Room(ClassSlots(intCC).CRLT(0).intR).strName)
                            strSS = strSS & "：科目=" & Trim(Lesson(ClassSlots(intCC).CRLT(0).intL).strName)
                            strSS = strSS & "：先生=" & Trim(Teach(ClassSlots(intCC).CRLT(0).intT).strName)
                            fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "授業時数が多いため、配置できない授業があります。配置するためにはオプションを変更してください（" & intCC & "行目： " & strSS & "）" & vbCrLf
                        End If
                    End If
                End If
            Next
		End If
		' For grouped entries, every CRLT entry with any field at 0 adds to errSJUGYO, and there
		' are no gSPFlg exceptions. bolS limits the log to one line per Sentaku, about its first
		' incomplete entry.
		If gintSJyugyo > 0 Then
			For intCC = 1 To gintSJyugyo
				bolS = 0
				' A Sentaku with no CRLT entries is neither checked nor counted.
				If Sentaku(intCC).intCRLTMAX > 0 Then
					For intTT = 1 To Sentaku(intCC).intCRLTMAX
						If Sentaku(intCC).CRLT(intTT).intC = 0 Or Sentaku(intCC).CRLT(intTT).intR = 0 Or Sentaku(intCC).CRLT(intTT).intL = 0 Or Sentaku(intCC).CRLT(intTT).intT = 0 Then
							errSJUGYO = errSJUGYO + 1
							If bolS = 0 Then
								strSS = ""
								strCC = ""
								If Sentaku(intCC).CRLT(intTT).intC = 0 Then
									fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "クラス" : strCC = "B"
								Else
									strSS = "クラス=" & Trim(Class_Renamed(Sentaku(intCC).CRLT(intTT).intC).strName)
								End If
								If Sentaku(intCC).CRLT(intTT).intR = 0 Then
                                    If strCC = "" Then
                                        fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "教室" : strCC = "B"
                                    Else
                                        fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "、教室"
                                    End If
                                Else
                                    If strSS = "" Then
                                        strSS = strSS & "教室=" & Trim(Room(Sentaku(intCC).CRLT(intTT).intR).strName)
                                    Else
                                        strSS = strSS & "：教室=" & Trim(Room(Sentaku(intCC).CRLT(intTT).intR).strName)
                                    End If
								End If
								If Sentaku(intCC).CRLT(intTT).intL = 0 Then
									If strCC = "" Then
										fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "科目" : strCC = "B"
									Else
										fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "、科目"
									End If
                                Else
                                    If strSS = "" Then
                                        strSS = strSS & "科目=" & Trim(Lesson(Sentaku(intCC).CRLT(intTT).intL).strName)
                                    Else
                                        strSS = strSS & "：科目=" & Trim(Lesson(Sentaku(intCC).CRLT(intTT).intL).strName)
                                    End If
								End If
								If Sentaku(intCC).CRLT(intTT).intT = 0 Then
									If strCC = "" Then
										fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "先生" : strCC = "B"
									Else
										fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "、先生"
									End If
                                Else
                                    If strSS = "" Then
                                        strSS = strSS & "先生=" & Trim(Teach(Sentaku(intCC).CRLT(intTT).intT).strName)
                                    Else
                                        strSS = strSS & "：先生=" & Trim(Teach(Sentaku(intCC).CRLT(intTT).intT).strName)
                                    End If
                                End If
                                fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & "が未設定(空白)の選択合同展開ＴＴ授業があります（" & Trim(Sentaku(intCC).strName) & "： " & strSS & "）" & vbCrLf
							End If
							bolS = 1
						End If
					Next 
					' Placements are processed only when every CRLT entry is complete; otherwise
					' they stay as they are and are not counted.
					If bolS = 0 Then
						If Sentaku(intCC).numMAX = 0 Then
							'初期配置なし
						Else
							intSS1 = 0
							For intRR = 1 To Sentaku(intCC).numMAX
								' This works like the ClassSlots case, except that fixed
								' placements need intHOPT of 40 or more and go through
								' sJSetKakutei2.
								If Sentaku(intCC).intNKJH(intRR).intHOPT > 39 Then
									If intSS1 <> Sentaku(intCC).intNKJH(intRR).intJnum Then
										sJSetKakutei2(intCC, intRR, 0, Sentaku(intCC).intDnum(intRR), Sentaku(intCC).intHnum(intRR))
									End If
									intSS1 = Sentaku(intCC).intNKJH(intRR).intJnum
									gintKOMA = gintKOMA + 1
								Else
									Sentaku(intCC).intDnum(intRR) = 0 : Sentaku(intCC).intHnum(intRR) = 0
									intSS1 = Sentaku(intCC).intNKJH(intRR).intJnum
									If Sentaku(intCC).intNKJH(intRR).intKnum = Sentaku(intCC).intNKJH(intRR).intJnum Then
										gintKOMA = gintKOMA + 1
										gintNOKORI = gintNOKORI + 1
									End If
								End If
							Next 
						End If
					End If
				End If
			Next 
		End If
	End Sub
	''' <summary>
	''' Clears every placement, fixed or not: the counters go to zero, day, hour and intHOPT become
	''' 0, and numMAX becomes 0, so later placement loops do not run.
	''' </summary>
	Public Sub sJSoutAllZ()
		Dim intCC, intSS, intRR As Integer
		Dim bolS As Integer
		errJUGYO = 0
		errSJUGYO = 0
		gintKOMA = 0
		gintNOKORI = 0
		If gintJyugyo > 0 Then
			For intCC = 1 To gintJyugyo
				If ClassSlots(intCC).numMAX = 0 Then
					'初期配置なし
				Else
					intSS = 0
					For intRR = 1 To ClassSlots(intCC).numMAX
						ClassSlots(intCC).intDnum(intRR) = 0 : ClassSlots(intCC).intHnum(intRR) = 0
						ClassSlots(intCC).intNKJH(intRR).intHOPT = 0
					Next 
					ClassSlots(intCC).numMAX = 0
				End If
			Next 
		End If
		If gintSJyugyo > 0 Then
			For intCC = 1 To gintSJyugyo
				bolS = 0
				' A Sentaku's placements are zeroed only if it has CRLT entries, but every Sentaku
				' gets numMAX reset below.
				If Sentaku(intCC).intCRLTMAX > 0 Then
					intSS = 0
					For intRR = 1 To Sentaku(intCC).numMAX
						Sentaku(intCC).intDnum(intRR) = 0 : Sentaku(intCC).intHnum(intRR) = 0
						Sentaku(intCC).intNKJH(intRR).intHOPT = 0
					Next 
				End If
				Sentaku(intCC).numMAX = 0
			Next 
		End If
	End Sub

End Module
End Namespace
