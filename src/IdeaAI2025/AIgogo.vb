Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>
''' Placing and lifting one run of a lesson or elective group, the list of unplaced lessons
''' (NOKORI) and the learning run's time limit.
''' </summary>
Partial Public Module AIgogo
    ''' <summary>One unplaced run. NOKORI(0).intNum holds the count.</summary>
    Public Structure tblNOKORI
        Public intNum, intC, intR, intL, intT As Integer
        Public intSJ, intJnum, intKnum, intLEN As Integer
    End Structure

    Public NOKORI() As tblNOKORI
    Public gintLIMIT, gintSEIGEN, gintCheckCHK, gTimeUp As Integer
    Public TeiNow As TENAOSI.tblTEIAN

    ''' <summary>
    ''' Places run intJnum of lesson intNum (its intLEN entries) at day intDD from period intHH on:
    ''' the entries' day/period and the grids of its class, room, subject and teacher change
    ''' together. An entry still placed elsewhere is first taken out of the grids there. intKnum
    ''' (the entry the search met) does not change what is placed.
    ''' </summary>
    Public Sub sJSetTujyo(ByVal intNum As Integer, ByVal intJnum As Integer, ByVal intLEN As Integer, ByVal intDD As Integer, ByRef intHH As Integer, ByVal intKnum As Integer)
        Call sRunIO(intNum, intJnum, intLEN, intDD, intHH, False, True)
    End Sub

    ''' <summary>Lifts that run from day intDD, periods intHH on: entries back to 0, out of the grids.</summary>
    Public Sub sJOutTujyo(ByVal intNum As Integer, ByVal intJnum As Integer, ByVal intLEN As Integer, ByVal intDD As Integer, ByRef intHH As Integer)
        Call sRunIO(intNum, intJnum, intLEN, intDD, intHH, False, False)
    End Sub

    ''' <summary>The same for a group: the grids of every entry marked ○ for the period.</summary>
    Public Sub sJSetTujyo2(ByVal intNum As Integer, ByVal intJnum As Integer, ByVal intLEN As Integer, ByVal intDD As Integer, ByRef intHH As Integer)
        Call sRunIO(intNum, intJnum, intLEN, intDD, intHH, True, True)
    End Sub

    Public Sub sJOutTujyo2(ByVal intNum As Integer, ByVal intJnum As Integer, ByVal intLEN As Integer, ByVal intDD As Integer, ByRef intHH As Integer)
        Call sRunIO(intNum, intJnum, intLEN, intDD, intHH, True, False)
    End Sub

    ''' <summary>The k-th entry (k = 0..intLEN-1) with intNKJH.intJnum = intJnum goes to (intDD, intHH + k).</summary>
    Private Sub sRunIO(ByVal intNum As Integer, ByVal intJnum As Integer, ByVal intLEN As Integer, ByVal intDD As Integer, ByVal intHH As Integer, ByVal bolS As Boolean, ByVal bolIN As Boolean)
        Dim E, K As Integer
        Dim jyu() As Define2.TblAllJYUGYO = If(bolS, Sentaku, ClassSlots)
        K = 0
        For E = 1 To jyu(intNum).numMAX
            If K >= intLEN Then Exit For
            If jyu(intNum).intNKJH(E).intJnum = intJnum Then
                If bolIN Then
                    Call sKomaIO(intNum, E, jyu(intNum).intDnum(E), jyu(intNum).intHnum(E), bolS, False)
                    jyu(intNum).intDnum(E) = intDD : jyu(intNum).intHnum(E) = intHH + K
                    Call sKomaIO(intNum, E, intDD, intHH + K, bolS, True)
                Else
                    Call sKomaIO(intNum, E, intDD, intHH + K, bolS, False)
                    jyu(intNum).intDnum(E) = 0 : jyu(intNum).intHnum(E) = 0
                End If
                K += 1
            End If
        Next
    End Sub

    Private Sub sKomaIO(ByVal I As Integer, ByVal E As Integer, ByVal D As Integer, ByVal H As Integer, ByVal bolS As Boolean, ByVal bolIN As Boolean)
        If bolS Then
            MainAndSub.sSKomaIO(I, E, D, H, bolIN)
        Else
            MainAndSub.sJKomaIO(I, E, D, H, bolIN)
        End If
    End Sub
End Module

''' <summary>The same place/lift calls under the names the chain search uses in mode 3.</summary>
Public Module SchedulerCore2024
    Public Sub sJSetTujyo0000(ByVal intNum As Integer, ByVal intJnum As Integer, ByVal intLEN As Integer, ByVal intDD As Integer, ByRef intHH As Integer, ByVal intKnum As Integer)
        AIgogo.sJSetTujyo(intNum, intJnum, intLEN, intDD, intHH, intKnum)
    End Sub

    Public Sub sJOutTujyo0000(ByVal intNum As Integer, ByVal intJnum As Integer, ByVal intLEN As Integer, ByVal intDD As Integer, ByRef intHH As Integer)
        AIgogo.sJOutTujyo(intNum, intJnum, intLEN, intDD, intHH)
    End Sub

    Public Sub sJSetTujyo2024(ByVal intNum As Integer, ByVal intJnum As Integer, ByVal intLEN As Integer, ByVal intDD As Integer, ByRef intHH As Integer)
        AIgogo.sJSetTujyo2(intNum, intJnum, intLEN, intDD, intHH)
    End Sub

    Public Sub sJOutTujyo2024(ByVal intNum As Integer, ByVal intJnum As Integer, ByVal intLEN As Integer, ByVal intDD As Integer, ByRef intHH As Integer)
        AIgogo.sJOutTujyo2(intNum, intJnum, intLEN, intDD, intHH)
    End Sub
End Module
End Namespace
