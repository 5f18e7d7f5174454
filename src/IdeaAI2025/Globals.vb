Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>
''' Globals that the module code reads without naming their module: settings read at start-up,
''' view positions, print and colour tables, and the tables of names used when classes are made.
''' </summary>
Partial Module MainAndSub
    ''' <summary>
    ''' Element type of gintGakujiOpt, which holds 19 of these (indices 0 to 18); all three fields
    ''' start at 0.
    ''' </summary>
    Public Structure tGakujiOpt
        Public iNum As Integer
        Public iJUN As Integer
        Public FLG As Integer
    End Structure

    ''' <summary>
    ''' One As clause types every name in its list, so each variable on these Integer lines is an
    ''' Integer that starts at 0 until code sets it.
    ''' </summary>
    Public gintSSName, gintAtoBMAX, gintONAJI, gintONAJIJS, gintONAJIJSEN, gintABC, gintNoTndm, GintNoOverHiruyasumi As Integer
    Public gintOPTMAX, gintOPTREN, gintOPTRENBRK, gintOPT1JKN, gintOPT1JKI, gintOPTGOZEN, gintTCLSRen, gintOPTYOKO As Integer
    Public gintSMASK, GintKAKUTEI_NoOverlap, gintOSIDASIRoom, gintTryLIMIT, GintAfter_CLAB, GintAfter_TEAB, GintGakkoFLG, pC1416FLG As Integer
    ''' <summary>
    ''' gSPFlg2 and gSPFlg decide in sJSSETALL whether a lesson lacking a room or teacher is still
    ''' listed as unplaced (5 or more); for groups, any nonzero value allows it.
    ''' </summary>
    Public pL1416FLG, pR1416FLG, gSPFlg2, pT1416FLG, gSPFlg, ItteKMAX, ItteOMAX, ItteCMAX As Integer
    ''' <summary>
    ''' ItteCMAX and these caps go to sItteAdd. At a cap of 3 with three steps held, entries 2 and 3
    ''' move to 1 and 2, and the new step becomes 3.
    ''' </summary>
    Public ItteRMAX, ItteLMAX, ItteTMAX, ItteSMAX, ItteJMAX, gflgDO, ViewXpC, ViewXFC As Integer
    Public ViewXpC2, ViewXFC2, ViewXpR, ViewXFR, ViewXpL, ViewXFL, ViewXpT, ViewXFT As Integer
    Public ViewXpT2, ViewXFT2, ViewXFT3, ViewXpL2, ViewYpL2, ViewXFL2, ViewYFL2, ViewXpR2 As Integer
    Public ViewYpR2, ViewXFR2, ViewYFR2, ViewXpTK, ViewXFTK, ViewXpTV, ViewXFTV, ViewXpT3V As Integer
    Public ViewXFT3V, ViewXpV, ViewXFV, ViewXpVT, ViewXFVT, ViewXpS, ViewXFS, ViewYpC As Integer
    Public ViewYFC, ViewYpC2, ViewYFC2, ViewYpR, ViewYFR, ViewYpL, ViewYFL, ViewYpT As Integer
    Public ViewYFT, ViewYpT2, ViewYFT2, ViewYpT3, ViewYFT3, ViewYpTK, ViewYFTK, ViewYpTV As Integer
    Public ViewYFTV, ViewYpT3V, ViewYFT3V, ViewYpV, ViewYFV, ViewYpVT, ViewYFVT, ViewYpS As Integer
    Public ViewYFS, ViewSXPic, ViewSYPic, ViewNFont, SViewFLG, gintFontRatio, gintFontRatiov2, gintFontRatiov3 As Integer
    Public MojFLGC, MojFLGR, MojFLGL, MojFLGT, RyakFLGC, RyakFLGR, RyakFLGL, RyakFLGT As Integer
    Public popCINDEX, popRINDEX, popLINDEX, popTINDEX, popJINDEX, popSINDEX, popSAINDEX, popSENNO As Integer
    Public cutCFLG, cutRFLG, cutLFLG, cutTFLG, cutJFLG, cutSFLG, cutSAFLG, gintNOKORISJ As Integer
    Public gintFRAME, gintSenflg, gintSenClsflg, gintHSenflg, gintHSenClsflg, gintObiStart, gintObiDay, gintObiHour As Integer
    ''' <summary>
    ''' sJSSETALL resets gintKOMA to 0 before recounting, and sItteO saves the three option counts
    ''' on this line with its table copies.
    ''' </summary>
    Public gintObiMax, gintModeFLG, gintKOMA, gcurPoint, gintOPTKamMAX, gintOPTAfterCLMAX, gintOPTAfterTEMAX, GintNEN_MAX As Integer
    ''' <summary>
    ''' GIntSortTypeOfNokori is the order handed to SsortNokori when sJSSETALL is called with True.
    ''' </summary>
    Public errSJUGYO, errJUGYO, gintSaveAuto, GIntSortTypeOfNokori, gintOPTDBLV, gintRENDO, gintAIRENDO, GintAutoSaveByGen As Integer
    Public GintAutoSaveGenNum, GintAutoSaveGenCurrentNum, gintTEIANV, gintJOHOV, gintTEIANColor, gintLCNT, gintLSPCNT, gintGuideMSG As Integer
    Public gintGuideMSGB, GintMoveWithXButtonWheel, GintTiltWheel, GINT_DBLC_BEHAVIOR, gintSWide, gSPFlgUnlockAll, gSPFlgS, gSPFlgDG As Integer
    Public gintIdoSel, gintSPv3, TenaVFLGC, TenaVFLGR, TenaVFLGL, TenaVFLGT, gintHiruyasumi, gintOPTMAdd As Integer
    Public gintOPTMSAdd, gintOPTDbl, gintOPTMdbl, gintOPTMC, gintOPTMR, gintOPTML, gintOPTMT, giRecentNumber As Integer
    Public giRecentNumMAX, gintGuideFLG, gintGuideNum, gintCores, gintResolution, TenaAflg, TeianYSize, JyugyoYSize As Integer
    Public SentakYSize, GintFileState As Integer
    ''' <summary>
    ''' fintLjikanT treats a subject whose trimmed name equals GSTRLHRname as homeroom-type, like
    ''' its built-in names; these strings are Nothing until assigned.
    ''' </summary>
    Public GSTRLHRname, gstrOptReg, gstrOptionSettei, GstrNameOfHelpP, gstrGetFile, gstrGetPath, gstrSavePath, gstrUsrID As String
    Public gstrDataPathName, gstrDataFileName, gstrDESTPATH, printErr, printEnd, printErr2, TempFileN As String
    Public GBolTextFile, GBolPrinter As Boolean
    Public CurBring, PictIcnDrg, PictIcnMou As Cursor
    Public GSngSysFntHRatio As Single
    Public PBrush As Brush
    Public PPen As Pen
    Public CURico As Icon
    Public PRCHelp As Process
    Public PINFHelp As ProcessStartInfo
    Public gintKihon As Define.AssignmentGrid
    ''' <summary>
    ''' Unsized here; sGridClear gives each grid indices 0 to count + 1, and on later rebuilds keeps
    ''' the rows and empties their cells.
    ''' </summary>
    Public InClass2020(), InRoom2020(), InLesson2020(), InTeach2020() As InputRecord
    ''' <summary>
    ''' VB bounds are inclusive, so each table is 4 by 101; sItteO stores clones of all three, so a
    ''' later edit does not change the recorded copy.
    ''' </summary>
    Public gintOPTKam(3, 100), gintOPTAfterCLs(3, 100), gintOPTAfterTEs(3, 100) As Integer
    Public wkAfterCLTEs(,) As Integer
    Public GstrAplPath As String
    Public TenaFLG As Integer
    Public TenaARI, TenaWK1, Tenawk2 As Define.AssignmentGrid
    Public popClass As tblClass
    Public popInClass As InputRecord

    '曜日・年・色などの表
    Public gstrYOUBI(14) As String
    ''' <summary>
    ''' Same 0 to 19 range as glngNENColor below.
    ''' </summary>
    Public gstrNEN(19) As String
    Public glngNENColor(19) As Long
    Public glngColorTBL(32) As Long
    Public gstrColor(32) As String
    Public gstrNumABC(26) As String
    Public gintGakujiOpt(18) As tGakujiOpt
    Public gintObiFD(6), gintObiFH(6), gintObiGD(6) As Integer
    Public gstrObiFL(6), gstrObiGL(6) As String
    Public gintobiNum(16, 17) As Integer
    Public gstrDay(14), gstrPrintDATE(14), gstrCSVDATE(14) As String
    Public gstrHour(16) As String
    Public gstrAtoB(100, 2) As String
    Public SAViewFLG(6) As Integer
    ''' <summary>
    ''' Each of these eight tables is 4 by 4, indices 0 to 3.
    ''' </summary>
    Public GINT_DBLC_BJYU_C(3, 3), GINT_DBLC_BJYU_R(3, 3), GINT_DBLC_BJYU_L(3, 3), GINT_DBLC_BJYU_T(3, 3) As Integer
    Public GINT_DBLC_BSEN_C(3, 3), GINT_DBLC_BSEN_R(3, 3), GINT_DBLC_BSEN_L(3, 3), GINT_DBLC_BSEN_T(3, 3) As Integer
    Public ClsO(63), SinG(7), SinK(7) As Object
    Public Tjikan(,) As Integer
    Public TenatblV_Kanren(2) As Integer
    Public gstrGuideMES(20) As String

    'クラス名・教室名の自動作成に使う文字（学年・組の部分）
    Public gstrNumNM() As String = {"", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20"}
    Public gstrNumGN() As String = {"", "一", "二", "三", "四", "五", "六", "七", "八", "九", "十", "十一", "十二", "十三", "十四", "十五", "十六", "十七", "十八", "十九", "二十"}
    Public gstrNumAB() As String = {"", "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T"}
End Module
End Namespace
