' Holds timetable helpers that read the shared Sentaku, ClassSlots and Lesson arrays, and routines
' that keep options in the VB settings store through GetSetting and SaveSetting under the
' application name ideaAI2025T. fstrSSName, intLLgetin and intCCgetin scan a Sentaku entry's CRLT
' rows, keep only rows whose jFlg character at position Jnum is "○", and match one of the fields
' intT, intC, intR or intL. sJIDLoad and sJIDSave carry the gstrAtoB pair table to and from
' section OPTJID. subSetOptReg and subGetOptReg do the same for option globals in a section named
' "OPTION" plus gstrOptReg, so gstrOptReg must be set before either is called. Option Strict Off
' is what allows the late-bound Object parameters and the implicit conversion of GetSetting
' strings into the option globals.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace IdeaAI2025
Partial Module MainAndSub

    ''' <summary>
    ''' Builds a display name for selection entry SS. The result is the trimmed strName unless
    ''' gintSSName and Jnum are positive and at least one of TT, CC or RR is positive; in that case
    ''' the lesson names of matching CRLT rows are joined with "、". The filter is chosen by range,
    ''' not by match: a TT within 1..gintTeach matches intT, otherwise a CC within 1..gintClass
    ''' matches intC, otherwise an RR within 1..gintRoom matches intR. Example: TT=2 with rows for
    ''' lessons 5 and 7 under teacher 2 gives "name5、name7". If no row matches, strName is returned.
    ''' </summary>
    Public Function fstrSSName(ByRef SS As Integer, ByRef Jnum As Integer, ByRef TT As Integer, ByRef CC As Integer, ByRef RR As Integer) As String
        Dim i As Integer, j As Integer
        fstrSSName = Trim(Sentaku(SS).strName)
        If gintSSName <= 0 Or Jnum <= 0 Then Exit Function
        If TT <= 0 And CC <= 0 And RR <= 0 Then Exit Function
        ' st1 collects the joined names. st2 is assigned only when gintSSName is 1, 2 or 3, which
        ' select strName, strName1 or strName2 of the Lesson record.
        Dim st1 As String = "", st2 As String
        For i = 1 To Sentaku(SS).intCRLTMAX
            ' A row takes part only when its jFlg has "○" at character Jnum. If Jnum is past the
            ' end of jFlg, Mid returns an empty string and the row is skipped.
            If Mid(Sentaku(SS).CRLT(i).jFlg, Jnum, 1) = "○" Then    '時数チェック
                If (TT > 0) And (TT <= gintTeach) Then
                    If TT = Sentaku(SS).CRLT(i).intT Then
                        j = Sentaku(SS).CRLT(i).intL
                        Select Case gintSSName
                            Case 1
                                st2 = Trim(Lesson(j).strName)
                            Case 2
                                st2 = Trim(Lesson(j).strName1)
                            Case 3
                                st2 = Trim(Lesson(j).strName2)
                        End Select
                        ' InStr searches for substrings, so a name is skipped when it already
                        ' occurs anywhere inside st1. An empty st2 is never appended after the
                        ' first name, because InStr returns 1 for an empty search string.
                        If st1 = "" Then
                            st1 = st2
                        ElseIf InStr(1, st1, Trim(st2)) <= 0 Then       '同じ科目名は追加しない（連続科目を複数レコードに分けて登録している場合）
                            st1 = st1 & "、" & st2
                        End If
                    End If
                Else
                    ' This branch runs only when TT is outside 1..gintTeach. A valid TT that
                    ' matches no row therefore does not fall back to class or room.
                    If (CC > 0) And (CC <= gintClass) Then
                        If CC = Sentaku(SS).CRLT(i).intC Then
                            j = Sentaku(SS).CRLT(i).intL
                            Select Case gintSSName
                                Case 1
                                    st2 = Trim(Lesson(j).strName)
                                Case 2
                                    st2 = Trim(Lesson(j).strName1)
                                Case 3
                                    st2 = Trim(Lesson(j).strName2)
                            End Select
                            If st1 = "" Then
                                st1 = st2
                            ElseIf InStr(1, st1, Trim(st2)) <= 0 Then       '同じ科目名は追加しない（連続科目を複数レコードに分けて登録している場合）
                                st1 = st1 & "、" & st2
                            End If
                        End If
                    Else
                        ' Room is the last fallback and is used only when both TT and CC are out
                        ' of range.
                        If (RR > 0) And (RR <= gintRoom) Then
                            If RR = Sentaku(SS).CRLT(i).intR Then
                                j = Sentaku(SS).CRLT(i).intL
                                Select Case gintSSName
                                    Case 1
                                        st2 = Trim(Lesson(j).strName)
                                    Case 2
                                        st2 = Trim(Lesson(j).strName1)
                                    Case 3
                                        st2 = Trim(Lesson(j).strName2)
                                End Select
                                If st1 = "" Then
                                    st1 = st2
                                ElseIf InStr(1, st1, Trim(st2)) <= 0 Then       '同じ科目名は追加しない（連続科目を複数レコードに分けて登録している場合）
                                    st1 = st1 & "、" & st2
                                End If
                            End If
                        End If

                    End If
                End If
            End If
        Next
        ' If nothing was collected, the result stays the strName assigned on entry.
        If st1 <> "" Then fstrSSName = st1
    End Function

    ''' <summary>
    ''' Removes duplicate positive values among slots 1 to 4 of intFlg and stores the count of
    ''' distinct positive values in slot 0. For each positive slot j, every other slot holding the
    ''' same value is set to zero. Later duplicates are then no longer positive, so they are not
    ''' counted again. Example: slots 1..4 = 3, 5, 3, 0 become 3, 5, 0, 0, and slot 0 is set to 2.
    ''' intFlg is late-bound, so any indexable object with elements 0..4 can be passed.
    ''' </summary>
    Public Sub sDBLCheck(ByRef intFlg As Object)
        ' Any error, such as an index outside the object or a non-numeric element, is passed over
        ' and the next statement runs.
        On Error Resume Next
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        k = 0
        For j = 1 To 4
            If intFlg(j) > 0 Then
                k = k + 1
                For i = 1 To 4
                    If i <> j Then
                        If intFlg(j) = intFlg(i) Then
                            intFlg(i) = 0
                        End If
                    End If
                Next
            End If
        Next
        ' Slot 0 is written only when it differs from the count.
        If intFlg(0) <> k Then
            intFlg(0) = k
        End If
    End Sub


    ''' <summary>
    ''' Reloads the gstrAtoB pair table from section OPTJID. AtoBMAX gives the row count, or 0 when
    ''' the key is absent. For row i, column 1 comes from key strA followed by i and column 2 from
    ''' strB followed by i. Example: AtoBMAX=2 reads strA1, strB1, strA2 and strB2. A missing key
    ''' loads as an empty string.
    ''' </summary>
    Public Sub sJIDLoad()
        Dim i As Integer
        Dim kk As String

        gintAtoBMAX = GetSetting("ideaAI2025T", "OPTJID", "AtoBMAX", 0)
        ' Clearing first sets every entry to Nothing, so rows beyond the new count do not keep
        ' values from an earlier load. gstrAtoB must already be sized to hold index gintAtoBMAX.
        Array.Clear(gstrAtoB, 0, gstrAtoB.Length)

        For i = 1 To gintAtoBMAX
            ' Str puts a leading space before a positive number. Trim removes it so the key suffix
            ' is "1" rather than " 1".
            kk = Trim(Str(i))
            gstrAtoB(i, 1) = GetSetting("ideaAI2025T", "OPTJID", "strA" & kk, "")
            gstrAtoB(i, 2) = GetSetting("ideaAI2025T", "OPTJID", "strB" & kk, "")
        Next
    End Sub

    ''' <summary>
    ''' Writes the count and each row of gstrAtoB under the same OPTJID keys that sJIDLoad reads. An
    ''' entry that is Nothing is not written, so the store keeps whatever value it already held for
    ''' that key. Keys numbered above the new count stay stored but are not read back, because
    ''' loading stops at AtoBMAX.
    ''' </summary>
    Public Sub sJIDSave()
        Dim i As Integer
        Dim kk As String

        SaveSetting("ideaAI2025T", "OPTJID", "AtoBMAX", gintAtoBMAX)

        For i = 1 To gintAtoBMAX
            kk = Trim(Str(i))
            If gstrAtoB(i, 1) IsNot Nothing Then
                SaveSetting("ideaAI2025T", "OPTJID", "strA" & kk, gstrAtoB(i, 1))
            End If
            If gstrAtoB(i, 2) IsNot Nothing Then
                SaveSetting("ideaAI2025T", "OPTJID", "strB" & kk, gstrAtoB(i, 2))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns a lesson number (intL) for item JJ, or 0 when JJ is out of range or nothing matches.
    ''' When hOPT is below 30, JJ indexes ClassSlots (1..gintJyugyo) and the intL of row 0 is
    ''' returned directly. Otherwise JJ indexes Sentaku (1..gintSJyugyo), and intL comes from the
    ''' first CRLT row marked "○" at Jnum whose field selected by CRLflg equals iCRLNo. CRLflg 1
    ''' matches intC, 2 matches intR and 4 matches intT; any other value returns 0.
    ''' </summary>
    Public Function intLLgetin(ByRef JJ As Integer, ByRef hOPT As Object, ByRef Jnum As Integer, ByRef knum As Integer,
                            ByRef CRLflg As Integer, ByRef iCRLNo As Integer) As Integer
        Dim i As Integer
        intLLgetin = 0
        ' hOPT is declared Object, so this comparison with 30 is resolved late-bound at run time.
        If hOPT < 30 Then
            If (JJ <= gintJyugyo) And (JJ > 0) Then
                intLLgetin = ClassSlots(JJ).CRLT(0).intL
            End If
        Else
            If (JJ <= gintSJyugyo) And (JJ > 0) Then
                For i = 1 To Sentaku(JJ).intCRLTMAX
                    If Mid(Sentaku(JJ).CRLT(i).jFlg, Jnum, 1) = "○" Then    '時数チェック
                        Select Case CRLflg
                            Case 1
                                If Sentaku(JJ).CRLT(i).intC = iCRLNo Then
                                    intLLgetin = Sentaku(JJ).CRLT(i).intL
                                    ' The first matching row wins, and later rows are not
                                    ' examined.
                                    Exit Function
                                End If
                            Case 2
                                If Sentaku(JJ).CRLT(i).intR = iCRLNo Then
                                    intLLgetin = Sentaku(JJ).CRLT(i).intL
                                    Exit Function
                                End If
                            Case 4
                                If Sentaku(JJ).CRLT(i).intT = iCRLNo Then
                                    intLLgetin = Sentaku(JJ).CRLT(i).intL
                                    Exit Function
                                End If
                        End Select
                    End If
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Works like intLLgetin but returns the class number intC. When hOPT is below 30, the value
    ''' comes from row 0 of ClassSlots(JJ). Otherwise it comes from the first "○" row of Sentaku(JJ)
    ''' whose intR (CRLflg 2), intL (3) or intT (4) equals iCRLNo. CRLflg 1 has no case, so it
    ''' yields 0 in the Sentaku branch. Example: CRLflg=3 and iCRLNo=12 return the class of the
    ''' first row at Jnum that carries lesson 12.
    ''' </summary>
    Public Function intCCgetin(ByRef JJ As Integer, ByRef hOPT As Object, ByRef Jnum As Integer, ByRef knum As Integer,
                            ByRef CRLflg As Integer, ByRef iCRLNo As Integer) As Integer
        Dim i As Integer
        intCCgetin = 0
        If hOPT < 30 Then
            If (JJ <= gintJyugyo) And (JJ > 0) Then
                intCCgetin = ClassSlots(JJ).CRLT(0).intC
            End If
        Else
            If (JJ <= gintSJyugyo) And (JJ > 0) Then
                For i = 1 To Sentaku(JJ).intCRLTMAX
                    If Mid(Sentaku(JJ).CRLT(i).jFlg, Jnum, 1) = "○" Then    '時数チェック
                        Select Case CRLflg
                            Case 2
                                If Sentaku(JJ).CRLT(i).intR = iCRLNo Then
                                    intCCgetin = Sentaku(JJ).CRLT(i).intC
                                    Exit Function
                                End If
                            Case 3
                                If Sentaku(JJ).CRLT(i).intL = iCRLNo Then
                                    intCCgetin = Sentaku(JJ).CRLT(i).intC
                                    Exit Function
                                End If
                            Case 4
                                If Sentaku(JJ).CRLT(i).intT = iCRLNo Then
                                    intCCgetin = Sentaku(JJ).CRLT(i).intC
                                    Exit Function
                                End If
                        End Select
                    End If
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Saves the option globals under the profile section "OPTION" &amp; gstrOptReg, using the same
    ''' key names that subGetOptReg reads. When an option is added, both routines must be changed
    ''' together. The profile display name that subGetOptReg reads into gstrOptionSettei is not
    ''' written here.
    ''' </summary>
    Public Sub subSetOptReg()
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "SIKO", gintSIKO)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "ONAJI", gintONAJI)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "ONAJIJS", gintONAJIJS)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "ONAJIJSEN", gintONAJIJSEN)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "ABC", gintABC)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "NOTNDM", gintNoTndm)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "NOOVHIRUYASUMI", GintNoOverHiruyasumi)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTMAX", gintOPTMAX)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTREN", gintOPTREN)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTRENBRK", gintOPTRENBRK)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPT1JKN", gintOPT1JKN)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPT1JKI", gintOPT1JKI)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTGOZEN", gintOPTGOZEN)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTTCLSREN", gintTCLSRen)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTYOKO", gintOPTYOKO)
        Call gintMASK.Initialize()
        ' The mask array is stored as one string built by fstriNMComp, and subGetOptReg reads it
        ' back with fstriNMExpand.
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTMASK", fstriNMComp(gintMASK))
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTMASKT", gintTeachMASK)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "SMASK", gintSMASK)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OBIFLG", PrintSettings.gintOBIFLG)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "NIDOBI", PrintSettings.gintNIDOBI)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "NOVKAKU", GintKAKUTEI_NoOverlap)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OSIDASI", gintOSIDASI)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OSIDASIR", gintOSIDASIRoom)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "TEIAN", gintTEIAN)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTCHOU", gintOPTCHO)
        SaveSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTTRYLIMIT", gintTryLIMIT)
    End Sub

    ''' <summary>
    ''' Loads the option globals from the profile section, then copies them all into the base
    ''' section "OPTION" so that it holds the profile just loaded. Each read passes the global's
    ''' current value as its default, so a key missing from the profile leaves that option
    ''' unchanged.
    ''' </summary>
    Public Sub subGetOptReg()
        gintSIKO = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "SIKO", gintSIKO)
        gintONAJI = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "ONAJI", gintONAJI)
        gintONAJIJS = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "ONAJIJS", gintONAJIJS)
        gintONAJIJSEN = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "ONAJIJSEN", gintONAJIJSEN)
        GintNoOverHiruyasumi = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "NOOVHIRUYASUMI", GintNoOverHiruyasumi)
        gintABC = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "ABC", gintABC)
        gintNoTndm = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "NOTNDM", gintNoTndm)
        gintOPTMAX = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTMAX", gintOPTMAX)
        gintOPTREN = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTREN", gintOPTREN)
        gintOPTRENBRK = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTRENBRK", gintOPTRENBRK)
        gintOPT1JKN = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPT1JKN", gintOPT1JKN)
        gintOPT1JKI = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPT1JKI", gintOPT1JKI)
        gintOPTGOZEN = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTGOZEN", gintOPTGOZEN)
        gintTCLSRen = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTTCLSREN", gintTCLSRen)
        gintOPTYOKO = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTYOKO", gintOPTYOKO)
        ' The mask is rebuilt from its stored string. A missing key expands "0" instead of keeping
        ' the current mask.
        gintMASK = fstriNMExpand(GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTMASK", "0"))
        gintTeachMASK = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTMASKT", gintTeachMASK)
        gintSMASK = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "SMASK", gintSMASK)
        PrintSettings.gintOBIFLG = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OBIFLG", PrintSettings.gintOBIFLG)
        PrintSettings.gintNIDOBI = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "NIDOBI", PrintSettings.gintNIDOBI)
        GintKAKUTEI_NoOverlap = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "NOVKAKU", GintKAKUTEI_NoOverlap)
        gintOSIDASI = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OSIDASI", gintOSIDASI)
        ' Unlike the neighbouring reads, a missing OSIDASIR key sets the value to 1 instead of
        ' keeping the current one.
        gintOSIDASIRoom = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OSIDASIR", 1)                       '2023.08.08 追加
        gintTEIAN = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "TEIAN", gintTEIAN)
        gintOPTCHO = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTCHOU", gintOPTCHO)
        gintTryLIMIT = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTTRYLIMIT", gintTryLIMIT)

        ' The profile's display name is read here but is not copied into the base section below.
        gstrOptionSettei = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "SetteiName", "")
        ' From here on, every value is written to the base section, including any defaults applied
        ' above. When gstrOptReg is empty, this rewrites the same section that was just read.
        SaveSetting("ideaAI2025T", "OPTION", "SIKO", gintSIKO)
        SaveSetting("ideaAI2025T", "OPTION", "ONAJI", gintONAJI)
        SaveSetting("ideaAI2025T", "OPTION", "ONAJIJS", gintONAJIJS)
        SaveSetting("ideaAI2025T", "OPTION", "ONAJIJSEN", gintONAJIJSEN)
        SaveSetting("ideaAI2025T", "OPTION", "NOOVHIRUYASUMI", GintNoOverHiruyasumi)
        SaveSetting("ideaAI2025T", "OPTION", "ABC", gintABC)
        SaveSetting("ideaAI2025T", "OPTION", "NOTNDM", gintNoTndm)
        SaveSetting("ideaAI2025T", "OPTION", "OPTMAX", gintOPTMAX)
        SaveSetting("ideaAI2025T", "OPTION", "OPTREN", gintOPTREN)
        SaveSetting("ideaAI2025T", "OPTION", "OPTRENBRK", gintOPTRENBRK)
        SaveSetting("ideaAI2025T", "OPTION", "OPT1JKN", gintOPT1JKN)
        SaveSetting("ideaAI2025T", "OPTION", "OPT1JKI", gintOPT1JKI)
        SaveSetting("ideaAI2025T", "OPTION", "OPTGOZEN", gintOPTGOZEN)
        SaveSetting("ideaAI2025T", "OPTION", "OPTTCLSREN", gintTCLSRen)
        SaveSetting("ideaAI2025T", "OPTION", "OPTYOKO", gintOPTYOKO)
        SaveSetting("ideaAI2025T", "OPTION", "OPTMASK", fstriNMComp(gintMASK))
        SaveSetting("ideaAI2025T", "OPTION", "OPTMASKT", gintTeachMASK)
        SaveSetting("ideaAI2025T", "OPTION", "SMASK", gintSMASK)
        SaveSetting("ideaAI2025T", "OPTION", "OBIFLG", PrintSettings.gintOBIFLG)
        SaveSetting("ideaAI2025T", "OPTION", "NIDOBI", PrintSettings.gintNIDOBI)
        SaveSetting("ideaAI2025T", "OPTION", "NOVKAKU", GintKAKUTEI_NoOverlap)
        SaveSetting("ideaAI2025T", "OPTION", "OSIDASI", gintOSIDASI)
        SaveSetting("ideaAI2025T", "OPTION", "OSIDASIR", gintOSIDASIRoom)
        SaveSetting("ideaAI2025T", "OPTION", "TEIAN", gintTEIAN)
        SaveSetting("ideaAI2025T", "OPTION", "OPTCHOU", gintOPTCHO)
        SaveSetting("ideaAI2025T", "OPTION", "OPTTRYLIMIT", gintTryLIMIT)

    End Sub

End Module
End Namespace
