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

        ''' <summary>
        ''' Drops from this group the CRLT entries that name the class, room, subject or teacher of
        ''' slot (a zero part never matches) and keeps the others in order in a new CRLT array, so a
        ''' copy that still holds the old array (SentakuEditAt's list) keeps the old entries.
        ''' Returns -2 when nothing matched, -1 when the group has no CRLT table (it must be
        ''' re-initialised), 0 when no entry is left, else the number of entries left.
        ''' </summary>
        Public Function RemoveCRLT(ByVal slot As ClassRoomSlot) As Integer
            If CRLT Is Nothing Then Return -1
            Dim kept(CRLT.Length - 1) As ClassRoomSlot
            Dim n As Integer = 0
            kept(0) = CRLT(0)
            For i As Integer = 1 To Math.Min(intCRLTMAX, CRLT.Length - 1)
                If Not SameCRLT(CRLT(i), slot, True, True, True, True) Then
                    n += 1 : kept(n) = CRLT(i)
                End If
            Next
            If n = intCRLTMAX Then Return -2
            CRLT = kept : intCRLTMAX = n
            Return n
        End Function

        ''' <summary>
        ''' True when run myJnum of this lesson or group and run otherJnum of other share a class,
        ''' room, subject or teacher among the kinds switched on by checkC..checkT. mySJ/otherSJ:
        ''' 1 = a ClassSlots lesson (its CRLT(0)), 2 = a group (its entries marked ○ at the run's
        ''' position).
        ''' </summary>
        Public Function HasCRLTRelationships(ByVal myJnum As Integer, ByVal other As TblAllJYUGYO, ByVal otherJnum As Integer,
                                             ByVal mySJ As Integer, ByVal otherSJ As Integer,
                                             ByVal checkC As Boolean, ByVal checkR As Boolean, ByVal checkL As Boolean, ByVal checkT As Boolean) As Boolean
            For Each a As ClassRoomSlot In RunCRLT(Me, myJnum, mySJ)
                For Each b As ClassRoomSlot In RunCRLT(other, otherJnum, otherSJ)
                    If SameCRLT(a, b, checkC, checkR, checkL, checkT) Then Return True
                Next
            Next
            Return False
        End Function
    End Structure

    ''' <summary>A copy of an elective group that shares no array with it.</summary>
    Public Function tblGoudoClones(ByVal src As TblAllJYUGYO) As TblAllJYUGYO
        Return Define.tJYUGYOClones(src)
    End Function

    ''' <summary>The entries of x taking part in run Jnum: SJ 1 a lesson's CRLT(0), SJ 2 a group's ○ entries.</summary>
    Private Function RunCRLT(ByVal x As TblAllJYUGYO, ByVal Jnum As Integer, ByVal SJ As Integer) As List(Of ClassRoomSlot)
        Dim r As New List(Of ClassRoomSlot)
        If x.CRLT Is Nothing Then Return r
        If SJ = 1 Then
            r.Add(x.CRLT(0))
        Else
            For i As Integer = 1 To Math.Min(x.intCRLTMAX, x.CRLT.Length - 1)
                If Mid(New String(x.CRLT(i).jFlg), Jnum, 1) = "○" Then r.Add(x.CRLT(i))
            Next
        End If
        Return r
    End Function

    ''' <summary>True when a and b share a nonzero class, room, subject or teacher among the kinds chosen.</summary>
    Private Function SameCRLT(ByVal a As ClassRoomSlot, ByVal b As ClassRoomSlot, ByVal checkC As Boolean, ByVal checkR As Boolean, ByVal checkL As Boolean, ByVal checkT As Boolean) As Boolean
        Return (checkC AndAlso a.intC <> 0 AndAlso a.intC = b.intC) OrElse (checkR AndAlso a.intR <> 0 AndAlso a.intR = b.intR) OrElse
            (checkL AndAlso a.intL <> 0 AndAlso a.intL = b.intL) OrElse (checkT AndAlso a.intT <> 0 AndAlso a.intT = b.intT)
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

    ''' <summary>
    ''' A group with each CRLT entry scaled. An entry left with no class, room, subject or teacher
    ''' is dead and dropped, so a group whose entries all die is left with intCRLTMAX 0.
    ''' </summary>
    Public Function ApplyDeadOrAlive(ByVal x As Define2.TblAllJYUGYO) As Define2.TblAllJYUGYO
        If x.CRLT Is Nothing Then Return x
        Dim kept(x.CRLT.Length - 1) As Define2.ClassRoomSlot
        Dim n As Integer = 0
        kept(0) = x.CRLT(0)
        For i As Integer = 1 To Math.Min(x.intCRLTMAX, x.CRLT.Length - 1)
            Dim e As Define2.ClassRoomSlot = Scale(x.CRLT(i))
            If e.intC <> 0 OrElse e.intR <> 0 OrElse e.intL <> 0 OrElse e.intT <> 0 Then
                n += 1 : kept(n) = e
            End If
        Next
        x.CRLT = kept : x.intCRLTMAX = n
        Return x
    End Function

    ''' <summary>A lesson with its class, room, subject and teacher (CRLT(0)) scaled.</summary>
    Public Function ScaleJugyo(ByVal x As Define2.TblAllJYUGYO) As Define2.TblAllJYUGYO
        If x.CRLT Is Nothing Then Return x
        x.CRLT = CType(x.CRLT.Clone, Define2.ClassRoomSlot())
        x.CRLT(0) = Scale(x.CRLT(0))
        Return x
    End Function

    ''' <summary>An unplaced run with its class, room, subject and teacher scaled.</summary>
    Public Function ScaleNokori(ByVal x As AIgogo.tblNOKORI) As AIgogo.tblNOKORI
        x.intC *= Multiplier.intC : x.intR *= Multiplier.intR
        x.intL *= Multiplier.intL : x.intT *= Multiplier.intT
        Return x
    End Function

    Private Function Scale(ByVal e As Define2.ClassRoomSlot) As Define2.ClassRoomSlot
        e.intC *= Multiplier.intC : e.intR *= Multiplier.intR
        e.intL *= Multiplier.intL : e.intT *= Multiplier.intT
        Return e
    End Function
End Class
End Namespace
