' Turns the scheduling options off and sizes the day and hour arrays. subGetOptOFF zeroes most
' option flags, makes the limit values zero or negative while keeping their size, and reloads a
' few settings from the registry under the section "OPTION" & gstrOptReg. InitDayAndHour enlarges
' arrays when the day or hour count goes past their fixed sizes.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO.FileStream
Imports System.Math
Imports Microsoft.VisualBasic.FileIO

Imports System.Environment

Namespace IdeaAI2025

    Partial Module MainAndSub
        Sub subGetOptOFF()
            ' GetSetting is given the current value as its default, so the value stays as it is
            ' when the key is absent. Option Strict Off lets the returned string convert to the
            ' integer field.
            gintSIKO = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "SIKO", gintSIKO)

            gintONAJI = 0           '同TCL禁止
            gintONAJIJS = 0           '同時刻禁止
            gintONAJIJSEN = 0           '同時刻延期
            gintABC = 0           'C先ファーストF
            gintNoTndm = 0           '連担使用せず	 
            GintNoOverHiruyasumi = 0    '昼休み重なりお知らせなし
            ' 0 - Abs keeps the magnitude but forces the sign: 3 and -3 both become -3, so the
            ' limit survives while its sign is non-positive.
            gintOPTMAX = 0 - Abs(gintOPTMAX)    '上限逸脱可能数(クラス別）
            gintOPTREN = 0 - Abs(gintOPTREN)        '連続コマ数上限
            gintOPTRENBRK = 0        '連続コマ中休み設定
            gintOPT1JKN = 0 - Abs(gintOPT1JKN)     '1日教科数上限
            gintOPT1JKI = 0 - Abs(gintOPT1JKI)      '1日時間上限
            gintOPTGOZEN = 0        'ＡＭ・ＰＭ振替禁止
            gintTCLSRen = 0        'TｘTCL連続反転
            gintOPTYOKO = 0        '横並びあえて設定

            gintMASK = fstriNMExpand("0")

            gintTeachMASK = 0     'クラスマスク時の非担当教師反応解除

            gintSMASK = 0  'スペシャルクラスのマスク


            gintOBIFLG = 0 - Abs(gintOBIFLG)  'コマ数の時間帯制約　 + 逆 0 - 
            gintNIDOBI = 0           '二重のコマ重なりお知らせなし
            GintAfter_CLAB = 0           '後付け制約の緩和(クラス別）
            GintAfter_TEAB = 0           '後付け制約の緩和(教師）
            GintKAKUTEI_NoOverlap = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "NOVKAKU", GintKAKUTEI_NoOverlap)

            gintOSIDASI = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OSIDASI", gintOSIDASI)
            ' The default here is 1, not the current value.
            gintOSIDASIRoom = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OSIDASIR", 1)
            gintTEIAN = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "TEIAN", gintTEIAN)

            gintOPTCHO = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTCHOU", gintOPTCHO)
            gintTryLIMIT = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "OPTTRYLIMIT", gintTryLIMIT)

            gstrOptionSettei = GetSetting("ideaAI2025T", "OPTION" & gstrOptReg, "SetteiName", "全解除")

        End Sub

        Function InitDayAndHour() As Boolean
            ' If either count exceeds 16, gintobiNum is rebuilt square from the larger one: 20
            ' days and 10 hours gives (20, 21).
            If gintDay > 16 Or gintHour > 16 Then     '要素不足
                If gintDay > gintHour Then
                    gintobiNum = Nothing        '要素不足のため
                    ReDim gintobiNum(gintDay, gintDay + 1)
                Else
                    gintobiNum = Nothing        '要素不足のため
                    ReDim gintobiNum(gintHour, gintHour + 1)

                End If
            End If

            If gintDay > 14 Then
                ' Preserve keeps the existing names while the arrays grow.
                ReDim Preserve gstrDay(gintDay)
                ReDim Preserve gstrPrintDATE(gintDay)
                ReDim Preserve gstrCSVDATE(gintDay)
            End If

            If gintHour > 16 Then
                ReDim Preserve gstrHour(gintHour)
            End If

            TenaARI.Initialize()

            gintMASK.Initialize()

            ' Nothing converts to False for a Boolean result.
            Return Nothing
        End Function

    End Module

End Namespace
