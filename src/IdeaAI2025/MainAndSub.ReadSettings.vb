' Loads the program's saved options from the per-user settings store that Visual Basic's
' GetSetting reads, under the application name "ideaAI2025T", into module-level globals, with a
' default for each missing key. The function result starts as the value from LicRegCheck, and Main
' treats a result of 0 as a failed registration. The function then reads the base OPTION and USER
' keys, reads the OPTVIEW double-click arrays, and reads a group of keys only when gintUsers is 5
' (zeroing them otherwise). If a saved option profile is selected, a second pass overrides some of
' those values from section "OPTION" & profile. Read and conversion errors are passed over, so
' reading always continues to the end.
Option Strict Off
Option Explicit On
Namespace IdeaAI2025
Partial Module MainAndSub
    Public Function fiRegCheck() As Integer
        'レジストリデータよりデータを読み込み
        Dim i As Integer
        ' The result starts at 0 so that if LicRegCheck raises an error, the skipped assignment
        ' leaves 0 and Main stops the program.
        fiRegCheck = 0
        ' From here on, a failing statement is skipped. A stored value that cannot be converted to
        ' the target's type leaves that global with the value it already had.
        On Error Resume Next
        fiRegCheck = LicRegCheck() '次に要るかもしれない
        gintItteFLG = GetSetting("ideaAI2025T", "USER", "ITTE", "1")  'KANKYOCHK.B_ITTE
        gintItteView = GetSetting("ideaAI2025T", "OPTION", "ITTEVIEW", "0")
        gintSaveAuto = GetSetting("ideaAI2025T", "OPTION", "SAVEAUTO", "3")
        '自動バックアップ.idex
        gstrSavePath = GetSetting("ideaAI2025T", "OPTION", "SAVEPATH", System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop), "自動バックアップ.idex"))
        GIntSortTypeOfNokori = GetSetting("ideaAI2025T", "OPTION", "NOKORITYPE", "0")
        gintSIKO = GetSetting("ideaAI2025T", "OPTION", "SIKO", "4")  '初期値  KANKYO.B_SIKO
        gintABC = GetSetting("ideaAI2025T", "OPTION", "ABC", "0")    '初期値  KANKYO.B_ABC
        gintNoTndm = GetSetting("ideaAI2025T", "OPTION", "NOTNDM", "0")
        GintNoOverHiruyasumi = GetSetting("ideaAI2025T", "OPTION", "NOOVHIRUYASUMI", "0")
        gintONAJI = GetSetting("ideaAI2025T", "OPTION", "ONAJI", "1")
        gintONAJIJS = GetSetting("ideaAI2025T", "OPTION", "ONAJIJS", "0")
        gintONAJIJSEN = GetSetting("ideaAI2025T", "OPTION", "ONAJIJSEN", "0")
        gintOPTMAX = GetSetting("ideaAI2025T", "OPTION", "OPTMAX", "-5")      '初期値 もって６４－１２－１０－２－１－１=38
        gintOPTREN = GetSetting("ideaAI2025T", "OPTION", "OPTREN", "-4")      '初期値 １コマ２時間
        gintOPTRENBRK = GetSetting("ideaAI2025T", "OPTION", "OPTRENBRK", "0") '初期値 1
        ' The default here is the number 0 rather than the string "0". GetSetting takes a String
        ' default, so it reads the same as the other keys.
        gintOPTDBLV = GetSetting("ideaAI2025T", "OPTION", "OPTDBLV", 0)     'KANKYO.B_DBLK
        gintOPTGOZEN = GetSetting("ideaAI2025T", "OPTION", "OPTGOZEN", 0)   'KANKYO.B_GOZEN
        gintOPTYOKO = GetSetting("ideaAI2025T", "OPTION", "OPTYOKO", "0")     'KANKYO.B_YOKO
        gintRENDO = GetSetting("ideaAI2025T", "OPTION", "RENDO", "0")
        gintAIRENDO = GetSetting("ideaAI2025T", "OPTION", "AIRENDO", "1")
        GintAutoSaveByGen = CInt(GetSetting("ideaAI2025T", "OPTION", "AutoSaveByGen", "1"))
        GintAutoSaveGenNum = CInt(GetSetting("ideaAI2025T", "OPTION", "AutoSaveGenNum", "5"))
        GintAutoSaveGenCurrentNum = CInt(GetSetting("ideaAI2025T", "OPTION", "AutoSaveGenCurNum", "1"))
        LimitSettings.GInt_DoNotShowRedYellow = CInt(GetSetting("ideaAI2025T", "OPTION", "DoNotShowREDYELLOW", "0"))

        PrintSettings.gintOBIFLG = GetSetting("ideaAI2025T", "OPTION", "OBIFLG", "-4")
        gintOSIDASI = GetSetting("ideaAI2025T", "OPTION", "OSIDASI", "0")
        gintOSIDASIRoom = CInt(GetSetting("ideaAI2025T", "OPTION", "OSIDASIR", "1"))
        GintKAKUTEI_NoOverlap = CInt(GetSetting("ideaAI2025T", "OPTION", "NOVKAKU", "1"))
        gintTEIAN = GetSetting("ideaAI2025T", "OPTION", "TEIAN", "0")
        gintOPTCHO = GetSetting("ideaAI2025T", "OPTION", "OPTCHOU", "0")
        gintTryLIMIT = GetSetting("ideaAI2025T", "OPTION", "OPTTRYLIMIT", "5")
        gintTEIANV = GetSetting("ideaAI2025T", "OPTION", "TEIANV", "1")
        gintSINTYOK = GetSetting("ideaAI2025T", "OPTION", "SINTYOK", "1")
        gintOPT1JKN = GetSetting("ideaAI2025T", "OPTION", "OPT1JKN", "0")
        gintOPT1JKI = GetSetting("ideaAI2025T", "OPTION", "OPT1JKI", "1")
        gintJOHOV = GetSetting("ideaAI2025T", "OPTION", "JOHOV", "1")
        PrintSettings.gintNIDOBI = GetSetting("ideaAI2025T", "OPTION", "NIDOBI", "1")
        gintTEIANColor = GetSetting("ideaAI2025T", "OPTION", "OPTTEICOLOR", "0")
        gintLCNT = GetSetting("ideaAI2025T", "OPTION", "OPTLCNT", "0")
        gintLSPCNT = GetSetting("ideaAI2025T", "OPTION", "OPTLSPCNT", "1")
        gintSSName = GetSetting("ideaAI2025T", "OPTION", "SSName", "-1")
        gintGuideMSG = GetSetting("ideaAI2025T", "OPTION", "GUIDEMSG", "0")
        gintGuideMSGB = GetSetting("ideaAI2025T", "OPTION", "GUIDEMSGB", "0")
        gintTCLSRen = GetSetting("ideaAI2025T", "OPTION", "OPTTCLSREN", "0")

        GintMoveWithXButtonWheel = CInt(GetSetting("ideaAI2025T", "OPTION", "MXButtonW", "1"))
        '20240410 Catch数値
        GintTiltWheel = CInt(GetSetting("ideaAI2025T", "OPTION", "TiltWheel", "1"))

        ' When no OID key is stored, this falls back to whatever gstrUserID holds at this moment.
        gstrUsrID = GetSetting("ideaAI2025T", "OPTION", "OID", gstrUserID)

        GINT_DBLC_BEHAVIOR = CInt(GetSetting("ideaAI2025T", "OPTVIEW", "DBLC_BEHAV", "1"))
        Dim k As Integer
        ' Reads 3 × 4 keys into each of eight arrays, named like "DBLC_JYUC2_3" for i = 2, k = 3.
        ' The & and + both join strings here. Row 0 of the first index is never read.
        For i = 1 To 3
            For k = 0 To 3
                GINT_DBLC_BJYU_C(i, k) = CInt(GetSetting("ideaAI2025T", "OPTVIEW", "DBLC_JYUC" & CStr(i) & "_" + k.ToString(), "1"))
                GINT_DBLC_BJYU_R(i, k) = CInt(GetSetting("ideaAI2025T", "OPTVIEW", "DBLC_JYUR" & CStr(i) & "_" + k.ToString(), "1"))
                GINT_DBLC_BJYU_L(i, k) = CInt(GetSetting("ideaAI2025T", "OPTVIEW", "DBLC_JYUL" & CStr(i) & "_" + k.ToString(), "1"))
                GINT_DBLC_BJYU_T(i, k) = CInt(GetSetting("ideaAI2025T", "OPTVIEW", "DBLC_JYUT" & CStr(i) & "_" + k.ToString(), "1"))
                GINT_DBLC_BSEN_C(i, k) = CInt(GetSetting("ideaAI2025T", "OPTVIEW", "DBLC_SENC" & CStr(i) & "_" + k.ToString(), "1"))
                GINT_DBLC_BSEN_R(i, k) = CInt(GetSetting("ideaAI2025T", "OPTVIEW", "DBLC_SENR" & CStr(i) & "_" + k.ToString(), "1"))
                GINT_DBLC_BSEN_L(i, k) = CInt(GetSetting("ideaAI2025T", "OPTVIEW", "DBLC_SENL" & CStr(i) & "_" + k.ToString(), "1"))
                GINT_DBLC_BSEN_T(i, k) = CInt(GetSetting("ideaAI2025T", "OPTVIEW", "DBLC_SENT" & CStr(i) & "_" + k.ToString(), "1"))
            Next
        Next

        ' This group is read only when gintUsers is 5. In every other case it is forced to 0 and
        ' the two rewrite menu items are hidden. Main sets those two items again after subGetReg,
        ' so the visibility set here lasts only until then.
        If gintUsers = 5 Then
            gSPFlg = GetSetting("ideaAI2025T", "OPTION", "GSPFLG", "0") 'SPLIT
            gSPFlg2 = GetSetting("ideaAI2025T", "OPTION", "GSPFLG2", "0") 'SPLIT
            gSPFlgS = GetSetting("ideaAI2025T", "OPTION", "GSPFLGS", "0")
            gSPFlgDG = GetSetting("ideaAI2025T", "OPTION", "GSPFLGDG", "0")
            gSPFlgUnlockAll = GetSetting("ideaAI2025T", "OPTION", "GSPFLGZenkaijoUnlock", "0")

            gintIdoSel = GetSetting("ideaAI2025T", "OPTION", "IDOSEL", "0")
            gintSPv3 = GetSetting("ideaAI2025T", "OPTION", "SPv3", "0")
            gintSWide = GetSetting("ideaAI2025T", "OPTION", "SWIDE", "0")
            gintClassMASK = GetSetting("ideaAI2025T", "OPTION", "OPTMASKC", "0")
            gintLessonMASK = GetSetting("ideaAI2025T", "OPTION", "OPTMASKL", "0")

            MainForm.Instance.pop1Kakikae.Visible = True
            MainForm.Instance.pop2Kakikae.Visible = True
        Else
            ' gintSWide is not reset in this branch, so it keeps any earlier value.
            gSPFlgUnlockAll = 0
            gSPFlg = 0
            gSPFlg2 = 0
            gSPFlgS = 0
            gSPFlgDG = 0
            gintIdoSel = 0
            gintSPv3 = 0
            gintClassMASK = 0
            gintLessonMASK = 0
            MainForm.Instance.pop1Kakikae.Visible = False
            MainForm.Instance.pop2Kakikae.Visible = False
        End If
        TenaVFLGC = GetSetting("ideaAI2025T", "OPTION", "TenaVFLGC", "1")
        TenaVFLGR = GetSetting("ideaAI2025T", "OPTION", "TenaVFLGR", "0")
        TenaVFLGL = GetSetting("ideaAI2025T", "OPTION", "TenaVFLGL", "0")
        TenaVFLGT = GetSetting("ideaAI2025T", "OPTION", "TenaVFLGT", "1")

        ' Only the mask key goes through fstriNMExpand; the neighbouring mask values are taken as
        ' stored.
        gintMASK = fstriNMExpand(GetSetting("ideaAI2025T", "OPTION", "OPTMASK", "0")) 'KANKYO.B_MASK
        gintTeachMASK = GetSetting("ideaAI2025T", "OPTION", "OPTMASKT", "0")
        gintSMASK = GetSetting("ideaAI2025T", "OPTION", "SMASK", "0")
        ' This value must be below gintHour, which must already be set, or it is cleared to 0. For
        ' example, with gintHour = 6, a stored 4 stays 4, while a stored 6 or 7 becomes 0.
        gintSEIGEN = GetSetting("ideaAI2025T", "OPTION", "SEIGEN", "300")
        gintHiruyasumi = GetSetting("ideaAI2025T", "USER", "HIRUYASUMI", "4")
        If gintHiruyasumi >= gintHour Then
            gintHiruyasumi = 0
        End If
        ' These view flags are fixed on every start and not read from the store: entries 1 to 6
        ' become 1 and entry 0 becomes 5.
        For i = 1 To 6
            SAViewFLG(i) = 1
        Next
        SAViewFLG(0) = 5
        ' This overwrites the path Main assigned just before the call. The current directory is
        ' the default, and a trailing backslash is added so later code can append file names
        ' directly.
        gstrAplPath = GetSetting("ideaAI2025T", "USER", "AplPath", CurDir())
        If Right(gstrAplPath, 1) <> "\" Then gstrAplPath = gstrAplPath & "\"
        ' A license check result of 6 is turned into 0, so Main handles it the same as a failed
        ' registration.
        If fiRegCheck = 6 Then fiRegCheck = 0
        ' Each print table is reallocated to indices 0..1, which drops any earlier contents.
        ReDim WKPrnTable(1)
        ReDim WKPrnTableC(1)
        ReDim WKPrnTableT(1)
        gstrOptReg = GetSetting("ideaAI2025T", "USER", "gstrOptReg", "0")
        ' A stored profile of "4" is swapped for the value under gstrPRVOptReg. That value is then
        ' written back, so the next start reads the replacement directly.
        If gstrOptReg = "4" Then '再起の000001とならないように
            gstrOptReg = GetSetting("ideaAI2025T", "USER", "gstrPRVOptReg", "0")
            SaveSetting("ideaAI2025T", "USER", "gstrOptReg", gstrOptReg)
        End If
        ' Profile pass. Most reads pass the value just loaded from the base section as the
        ' default, so a key missing from the profile keeps the base value. For example, with base
        ' OBIFLG -4 and no OBIFLG under the profile section, it stays -4. The OPTMASK,
        ' DoNotShowREDYELLOW and OSIDASIR reads instead default to a fixed "0" or "1", so a
        ' missing key resets them.
        If gstrOptReg <> "0" Then
            gintSIKO = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "SIKO", CStr(gintSIKO)) '初期値  KANKYO.B_SIKO
            gintONAJI = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "ONAJI", CStr(gintONAJI))
            gintONAJIJS = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "ONAJIJS", CStr(gintONAJIJS))
            gintONAJIJSEN = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "ONAJIJSEN", CStr(gintONAJIJSEN))
            gintABC = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "ABC", CStr(gintABC)) '初期値  KANKYO.B_ABC
            gintOPTMAX = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTMAX", CStr(gintOPTMAX))  '初期値 もって６４－１２－１０－２－１－１=38
            gintOPTREN = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTREN", CStr(gintOPTREN))  '初期値 １コマ２時間
            gintOPTRENBRK = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTRENBRK", CStr(gintOPTRENBRK)) '初期値 1
            gintOPT1JKN = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPT1JKN", CStr(gintOPT1JKN))
            gintOPT1JKI = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPT1JKI", CStr(gintOPT1JKI))
            gintOPTGOZEN = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTGOZEN", CStr(gintOPTGOZEN))
            gintTCLSRen = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTTCLSREN", CStr(gintTCLSRen))
            gintOPTYOKO = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTYOKO", CStr(gintOPTYOKO))     'KANKYO.B_YOKO
            gintMASK = fstriNMExpand(GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTMASK", "0")) 'KANKYO.B_MASK
            gintTeachMASK = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTMASKT", CStr(gintTeachMASK)) 'KANKYO.B_MASK
            gintSMASK = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "SMASK", CStr(gintSMASK)) 'KANKYO.B_MASK
            LimitSettings.GInt_DoNotShowRedYellow = CInt(GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "DoNotShowREDYELLOW", "0"))
            PrintSettings.gintOBIFLG = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OBIFLG", CStr(PrintSettings.gintOBIFLG))
            PrintSettings.gintNIDOBI = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "NIDOBI", CStr(PrintSettings.gintNIDOBI))
            GintKAKUTEI_NoOverlap = CInt(GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "NOVKAKU", CStr(GintKAKUTEI_NoOverlap)))
            gintOSIDASI = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OSIDASI", CStr(gintOSIDASI))
            gintOSIDASIRoom = CShort(GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OSIDASIR", "1"))
            gintTEIAN = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "TEIAN", CStr(gintTEIAN))
            gintOPTCHO = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTCHOU", CStr(gintOPTCHO))
            gintTryLIMIT = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTTRYLIMIT", CStr(gintTryLIMIT))
        End If
        ' These eight keys are read from the base section after the profile pass, so a profile
        ' never overrides them.
        gintOPTMAdd = GetSetting("ideaAI2025T", "OPTION", "OPTMAdd", "1")
        gintOPTMSAdd = GetSetting("ideaAI2025T", "OPTION", "OPTMSAdd", "1")
        gintOPTDbl = GetSetting("ideaAI2025T", "OPTION", "OPTDbl", "1")
        gintOPTMdbl = GetSetting("ideaAI2025T", "OPTION", "OPTMdbl", "1")
        gintOPTMC = GetSetting("ideaAI2025T", "OPTION", "OPTMC", "1")
        gintOPTMR = GetSetting("ideaAI2025T", "OPTION", "OPTMR", "1")
        gintOPTML = GetSetting("ideaAI2025T", "OPTION", "OPTML", "1")
        gintOPTMT = GetSetting("ideaAI2025T", "OPTION", "OPTMT", "1")
        ' Restores normal error handling before returning, so errors in the caller are no longer
        ' skipped.
        On Error GoTo 0
    End Function
End Module
End Namespace
