Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>Checks made before the learning run: who holds more periods than free cells.</summary>
Public Module komaCHK
    ''' <summary>Logs and shows each class with more periods to place than free cells; returns how many.</summary>
    Public Function fiLCCheck() As Integer
        Return fiKomaCheck(1)
    End Function

    ''' <summary>The same for each teacher.</summary>
    Public Function fiLTCCheck() As Integer
        Return fiKomaCheck(4)
    End Function

    ''' <summary>
    ''' kind 1 = class, 4 = teacher. For each one: the unplaced periods of its lessons and of the
    ''' group periods it takes part in (○), against the cells of the week (gintKihon) that none of
    ''' its placed periods holds. What it finds goes to fmLOG and, before the run goes on, to a
    ''' message.
    ''' </summary>
    Private Function fiKomaCheck(ByVal kind As Integer) As Integer
        Dim X, I, E, M, D, H, N, F, cnt As Integer
        Dim bolIn As Boolean
        Dim strName As String, strMES As String = ""
        fiKomaCheck = 0
        cnt = If(kind = 1, gintClass, gintTeach)
        For X = 1 To cnt
            Dim used(gintDay, gintHour) As Boolean
            N = 0
            For I = 1 To gintJyugyo
                If fiCRLTNo(ClassSlots(I).CRLT(0), kind) = X Then
                    For E = 1 To ClassSlots(I).numMAX
                        Call sKomaCount(ClassSlots(I).intDnum(E), ClassSlots(I).intHnum(E), used, N)
                    Next
                End If
            Next
            For I = 1 To gintSJyugyo
                For E = 1 To Sentaku(I).numMAX
                    bolIn = False
                    For M = 1 To Sentaku(I).intCRLTMAX
                        If fiCRLTNo(Sentaku(I).CRLT(M), kind) = X AndAlso MainAndSub.fbolSMaru(I, M, E) Then bolIn = True
                    Next
                    If bolIn Then Call sKomaCount(Sentaku(I).intDnum(E), Sentaku(I).intHnum(E), used, N)
                Next
            Next
            F = 0
            For D = 1 To gintDay
                For H = 1 To gintHour
                    If gintKihon.iNM(D, H) > 0 And Not used(D, H) Then F += 1
                Next
            Next
            If N > F Then
                fiKomaCheck += 1
                If kind = 1 Then strName = "クラス「" & Trim(Class_Renamed(X).strName) Else strName = "先生「" & Trim(Teach(X).strName)
                strMES = strMES & strName & "」は、残り駒(" & N & ")が空き時間(" & F & ")より多いため、全部は配置できません" & vbCrLf
            End If
        Next
        If strMES <> "" Then
            fmLOG.Instance.Text1.Text = fmLOG.Instance.Text1.Text & strMES
            MessageBox.Show(MainForm.Instance, strMES, "残り駒のチェック")
        End If
    End Function

    Private Function fiCRLTNo(ByRef crlt As Define2.ClassRoomSlot, ByVal kind As Integer) As Integer
        Return If(kind = 1, crlt.intC, crlt.intT)
    End Function

    ''' <summary>A placed period marks its cell used; an unplaced one adds to N.</summary>
    Private Sub sKomaCount(ByVal D As Integer, ByVal H As Integer, ByRef used(,) As Boolean, ByRef N As Integer)
        If D > 0 And H > 0 Then
            If D <= gintDay And H <= gintHour Then used(D, H) = True
        Else
            N += 1
        End If
    End Sub
End Module
End Namespace
