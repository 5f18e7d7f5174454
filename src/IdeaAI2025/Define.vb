Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>
''' The timetable's tables: classes, rooms, subjects and teachers (tblClass), the lessons
''' (ClassSlots) and elective groups (Sentaku), and the counts and switches that go with them.
''' </summary>
Public Module Define
    Public gintDay, gintHour As Integer
    Public gintClass, gintRoom, gintLesson, gintTeach As Integer
    Public gintJyugyo, gintSJyugyo As Integer
    Public Class_Renamed() As tblClass
    Public Room() As tblClass
    Public Lesson() As tblClass
    Public Teach() As tblClass
    Public ClassSlots() As Define2.TblAllJYUGYO
    Public Sentaku() As Define2.TblAllJYUGYO

    Public BackFLG As Integer
    Public gintMASK As AssignmentGrid
    Public gintTeachMASK, gintClassMASK, gintLessonMASK As Integer
    Public gintSINTYOK, GintOptLearns, wkOptLearns, GintOptLearnType As Integer
    Public gintUpdateFlg As Integer
    Public gintNOKORI, gintNOKORISentaku, gintNOKORIJugyo As Integer
    Public gintCHUDAN, gintShiteFLG, gintSIKO, gintDAME As Integer
    Public gintOSIDASI, gintOPTCHO, gintTEIAN As Integer
    Public GBolLearning As Boolean

    ''' <summary>
    ''' A day × period grid. Rows 1..gintDay and columns 1..gintHour are the cells; row 0 holds
    ''' values per period (fstriNMComp writes row 0 up to column 16).
    ''' </summary>
    Public Structure AssignmentGrid
        Public iNM(,) As Integer

        Public Sub New(ByVal init As Boolean)
            If init Then Initialize()
        End Sub

        Public Sub Initialize()
            iNM = New Integer(GridDays(), GridHours()) {}
        End Sub
    End Structure

    ''' <summary>Rows a day/period grid needs: at least 16, more when gintDay is larger.</summary>
    Friend Function GridDays() As Integer
        Return Math.Max(gintDay, 16)
    End Function

    Friend Function GridHours() As Integer
        Return Math.Max(gintHour, 16)
    End Function

    ''' <summary>One class, room, subject or teacher.</summary>
    Public Structure tblClass
        Public intNum As Integer
        Public strName, strName1, strName2 As String
        Public strZoku1, strZoku2, strZoku3, strZoku4, strZoku5, strZoku6 As String
        Public intRoom, intLEN, intSchool, intSpecialP, int2PDay As Integer
        Public lngColor As Long
        Public optRENZOK, opt1JKN, optMAX, optRENs, optRENBRK, optNJKN, opt1JKin, optGOZEN As Integer
        Public optONAJ, optTCLSRen, optSameGakunen, optSameSchoolREN, optNoSameSchoolPDay, optMASK As Integer
        Public iOPT As AssignmentGrid

        Public Sub Initialize()
            strName = "" : strName1 = "" : strName2 = ""
            strZoku1 = "" : strZoku2 = "" : strZoku3 = "" : strZoku4 = "" : strZoku5 = "" : strZoku6 = ""
            iOPT = New AssignmentGrid(True)
        End Sub

        ''' <summary>A copy that shares no array with this one.</summary>
        Public Function Clones() As tblClass
            Dim c As tblClass = Me
            If iOPT.iNM IsNot Nothing Then c.iOPT.iNM = CType(iOPT.iNM.Clone, Integer(,))
            Return c
        End Function
    End Structure

    ''' <summary>The grid of one class, room, subject or teacher: what each cell holds.</summary>
    Public Structure InputRecord
        Public DDHH(,) As Define2.tblINDH2020

        Public Sub Initialize()
            DDHH = New Define2.tblINDH2020(GridDays(), GridHours()) {}
            For d As Integer = 0 To DDHH.GetUpperBound(0)
                For h As Integer = 0 To DDHH.GetUpperBound(1)
                    DDHH(d, h).Initialize()
                Next
            Next
        End Sub

        ''' <summary>A copy that shares no array with this one.</summary>
        Public Function Clones() As InputRecord
            Dim c As InputRecord = Me
            If DDHH Is Nothing Then Return c
            c.DDHH = CType(DDHH.Clone, Define2.tblINDH2020(,))
            For d As Integer = 0 To DDHH.GetUpperBound(0)
                For h As Integer = 0 To DDHH.GetUpperBound(1)
                    If DDHH(d, h).IntNKJH_AR IsNot Nothing Then c.DDHH(d, h).IntNKJH_AR = CType(DDHH(d, h).IntNKJH_AR.Clone, Define2.tblNKJH())
                Next
            Next
            Return c
        End Function
    End Structure

    ''' <summary>A copy of a lesson that shares no array with it.</summary>
    Public Function tJYUGYOClones(ByVal src As Define2.TblAllJYUGYO) As Define2.TblAllJYUGYO
        Dim c As Define2.TblAllJYUGYO = src
        If src.intDnum IsNot Nothing Then c.intDnum = CType(src.intDnum.Clone, Integer())
        If src.intHnum IsNot Nothing Then c.intHnum = CType(src.intHnum.Clone, Integer())
        If src.WK_Dnum IsNot Nothing Then c.WK_Dnum = CType(src.WK_Dnum.Clone, Integer())
        If src.WK_Hnum IsNot Nothing Then c.WK_Hnum = CType(src.WK_Hnum.Clone, Integer())
        If src.intNKJH IsNot Nothing Then c.intNKJH = CType(src.intNKJH.Clone, Define2.tblNKJH())
        If src.iOPT IsNot Nothing Then c.iOPT = CType(src.iOPT.Clone, Integer(,))
        If src.AvailableDays IsNot Nothing Then c.AvailableDays = CType(src.AvailableDays.Clone, Integer())
        If src.CRLT IsNot Nothing Then
            c.CRLT = CType(src.CRLT.Clone, Define2.ClassRoomSlot())
            For i As Integer = 0 To c.CRLT.Length - 1
                If c.CRLT(i).jFlg IsNot Nothing Then c.CRLT(i).jFlg = CType(c.CRLT(i).jFlg.Clone, Char())
            Next
        End If
        Return c
    End Function

    ' The InitTb* procedures make each element of the array ready for use: an element already
    ' in use keeps its data (subMakeClassRoom and subMakeClassRoomTK call them after ReDim
    ' Preserve to keep the classes already built), a fresh one gets its Initialize.
    Public Sub InitTbClass(ByVal arr() As tblClass)
        For i As Integer = 0 To arr.Length - 1
            If arr(i).iOPT.iNM Is Nothing Then arr(i).Initialize()
        Next
    End Sub

    Public Sub InitTbLesson(ByVal arr() As tblClass)
        InitTbClass(arr)
    End Sub

    Public Sub InitTbTeach(ByVal arr() As tblClass)
        InitTbClass(arr)
    End Sub

    Public Sub InitTbJYUGYO(ByVal arr() As Define2.TblAllJYUGYO)
        For i As Integer = 0 To arr.Length - 1
            If arr(i).CRLT Is Nothing Then arr(i).Initialize()
        Next
    End Sub

    Public Sub InitTbGOUDO(ByVal arr() As Define2.TblAllJYUGYO)
        InitTbJYUGYO(arr)
    End Sub

    Public Sub InitTbINand2(ByVal arr() As InputRecord)
        For i As Integer = 0 To arr.Length - 1
            If arr(i).DDHH Is Nothing Then arr(i).Initialize()
        Next
    End Sub
End Module
End Namespace
Namespace IdeaAI2025
Partial Module MainAndSub
    ''' <summary>School type name of GintGakkoFLG / intSchool 1 to 5 (SYOU..DAIG); "" otherwise.</summary>
    Public Function GakkoFLG_from_Int(ByVal intSchool As Integer) As String
        Select Case intSchool
            Case 1 : Return "小学校"
            Case 2 : Return "中学校"
            Case 3 : Return "高等学校"
            Case 4 : Return "短期大学"
            Case 5 : Return "大学"
        End Select
        Return ""
    End Function

    Public Function FileExists(ByVal path As String) As Boolean
        Return System.IO.File.Exists(path)
    End Function
End Module
End Namespace
