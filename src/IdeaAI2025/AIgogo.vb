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

    Public Sub sJSetTujyo(ByVal intNum As Integer, ByVal intJnum As Integer, ByVal intLEN As Integer, ByVal intDD As Integer, ByRef intHH As Integer, ByVal intKnum As Integer)
    End Sub

    Public Sub sJOutTujyo(ByVal intNum As Integer, ByVal intJnum As Integer, ByVal intLEN As Integer, ByVal intDD As Integer, ByRef intHH As Integer)
    End Sub

    Public Sub sJSetTujyo2(ByVal intNum As Integer, ByVal intJnum As Integer, ByVal intLEN As Integer, ByVal intDD As Integer, ByRef intHH As Integer)
    End Sub

    Public Sub sJOutTujyo2(ByVal intNum As Integer, ByVal intJnum As Integer, ByVal intLEN As Integer, ByVal intDD As Integer, ByRef intHH As Integer)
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
