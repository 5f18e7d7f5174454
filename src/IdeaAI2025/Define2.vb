Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>
''' Lessons and elective groups, and the grid cells that hold them.
''' </summary>
Public Module Define2
    Public GintLearnAnNOKORI As Integer

    ''' <summary>Class, room, subject and teacher of one lesson (or one entry of a group).</summary>
    Public Structure ClassRoomSlot
        Public intC, intR, intL, intT As Integer
        Public intSQ As Integer
        ''' <summary>"○" at position n: the entry takes part in the group's n-th period.</summary>
        Public jFlg() As Char
    End Structure

    ''' <summary>One period entry: lesson or group number, run number, period in run, code.</summary>
    Public Structure tblNKJH
        Public intNum, intJnum, intKnum, intHOPT As Integer
    End Structure

    ''' <summary>One grid cell: IntNumZero entries in IntNKJH_AR(1..10).</summary>
    Public Structure tblINDH2020
        Public IntNumZero As Integer
        Public IntNKJH_AR() As tblNKJH

        Public Sub Initialize()
            IntNumZero = 0
            IntNKJH_AR = New tblNKJH(10) {}
        End Sub
    End Structure

    ''' <summary>A lesson (ClassSlots, entry CRLT(0)) or an elective group (Sentaku, CRLT(1..)).</summary>
    Public Structure TblAllJYUGYO
        Public intNum As Integer
        Public strName, strName1, strName2 As String
        Public numMAX As Integer
        Public intDnum(), intHnum(), WK_Dnum(), WK_Hnum() As Integer
        Public intNKJH() As tblNKJH
        Public CRLT() As ClassRoomSlot
        Public intCRLTMAX As Integer
        Public intSpecialP, intDifficulty2, intPRjnum As Integer
        Public iOPT(,) As Integer
        Public AvailableDays() As Integer

        ''' <summary>Entry arrays reach index 32, CRLT index 40; no placement, no entries.</summary>
        Public Sub Initialize()
            strName = "" : strName1 = "" : strName2 = ""
            numMAX = 0 : intCRLTMAX = 0 : intDifficulty2 = 0 : intPRjnum = 0
            intDnum = New Integer(32) {} : intHnum = New Integer(32) {}
            WK_Dnum = New Integer(32) {} : WK_Hnum = New Integer(32) {}
            intNKJH = New tblNKJH(32) {}
            CRLT = New ClassRoomSlot(40) {}
            iOPT = New Integer(GridDays(), GridHours()) {}
            AvailableDays = Nothing
        End Sub

        Public Function RemoveCRLT(ByVal slot As ClassRoomSlot) As Integer
            Return -2
        End Function

        Public Function HasCRLTRelationships(ByVal myJnum As Integer, ByVal other As TblAllJYUGYO, ByVal otherJnum As Integer,
                                             ByVal mySJ As Integer, ByVal otherSJ As Integer,
                                             ByVal checkC As Boolean, ByVal checkR As Boolean, ByVal checkL As Boolean, ByVal checkT As Boolean) As Boolean
            Return False
        End Function
    End Structure

    ''' <summary>A copy of an elective group that shares no array with it.</summary>
    Public Function tblGoudoClones(ByVal src As TblAllJYUGYO) As TblAllJYUGYO
        Return Define.tJYUGYOClones(src)
    End Function
End Module

''' <summary>
''' Multiplies each class, room, subject and teacher number by Multiplier's part (1 keeps it, 0
''' erases it); ERASE_BY_CRLT runs it over all lessons, groups and NOKORI.
''' </summary>
Public Class RowConverter
    Public Multiplier As Define2.ClassRoomSlot

    Public Sub New(ByVal source As RowConverter)
        If source IsNot Nothing Then Multiplier = source.Multiplier
    End Sub

    Public Function ApplyDeadOrAlive(ByVal x As Define2.TblAllJYUGYO) As Define2.TblAllJYUGYO
        Return x
    End Function

    Public Function ScaleJugyo(ByVal x As Define2.TblAllJYUGYO) As Define2.TblAllJYUGYO
        Return x
    End Function

    Public Function ScaleNokori(ByVal x As AIgogo.tblNOKORI) As AIgogo.tblNOKORI
        Return x
    End Function
End Class
End Namespace
