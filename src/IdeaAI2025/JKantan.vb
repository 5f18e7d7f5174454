Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>The simple lesson set-up per grade that frmTestV shows.</summary>
Public Module JKantan
    ''' <summary>
    ''' One grade of the simple set-up: its label (gstrNEN), its classes, and per subject the
    ''' periods a week its classes have (the most any one class has).
    ''' </summary>
    Public Structure tblNen
        Public intNen As Integer
        Public strNen As String
        Public intCls() As Integer
        Public intClsMAX As Integer
        Public intJisu() As Integer
    End Structure

    ''' <summary>The grades that have classes, 1..tNenMAX, in the order of gstrNEN.</summary>
    Public tNen() As tblNen
    Public tNenMAX As Integer

    ''' <summary>
    ''' Builds tNen from the classes: a class belongs to the grade whose gstrNEN label equals its
    ''' strZoku1; a class with no such label goes to ほか (16), as subMakeClassRoom does.
    ''' </summary>
    Public Sub Set_tNen()
        Dim c, m, i, e As Integer
        Dim nen(gintClass) As Integer
        For c = 1 To gintClass
            nen(c) = 16
            For m = 1 To 19
                If Trim(Class_Renamed(c).strZoku1) = gstrNEN(m) Then nen(c) = m : Exit For
            Next
        Next
        ' Periods a week of each subject per class, from the lessons and the group entries.
        Dim jisu(gintClass, gintLesson) As Integer
        For i = 1 To gintJyugyo
            If ClassSlots(i).CRLT(0).intC > 0 AndAlso ClassSlots(i).CRLT(0).intL > 0 Then
                jisu(ClassSlots(i).CRLT(0).intC, ClassSlots(i).CRLT(0).intL) += ClassSlots(i).numMAX
            End If
        Next
        For i = 1 To gintSJyugyo
            For e = 1 To Sentaku(i).intCRLTMAX
                If Sentaku(i).CRLT(e).intC > 0 AndAlso Sentaku(i).CRLT(e).intL > 0 AndAlso Sentaku(i).CRLT(e).jFlg IsNot Nothing Then
                    jisu(Sentaku(i).CRLT(e).intC, Sentaku(i).CRLT(e).intL) += New String(Sentaku(i).CRLT(e).jFlg).Count(Function(ch) ch = "○"c)
                End If
            Next
        Next
        ReDim tNen(19)
        tNenMAX = 0
        For m = 1 To 19
            If Array.IndexOf(nen, m, 1) < 0 Then Continue For
            tNenMAX += 1
            tNen(tNenMAX).intNen = m
            tNen(tNenMAX).strNen = gstrNEN(m)
            ReDim tNen(tNenMAX).intCls(gintClass)
            ReDim tNen(tNenMAX).intJisu(gintLesson)
            For c = 1 To gintClass
                If nen(c) <> m Then Continue For
                tNen(tNenMAX).intClsMAX += 1
                tNen(tNenMAX).intCls(tNen(tNenMAX).intClsMAX) = c
                For i = 1 To gintLesson
                    tNen(tNenMAX).intJisu(i) = Math.Max(tNen(tNenMAX).intJisu(i), jisu(c, i))
                Next
            Next
        Next
    End Sub
End Module
End Namespace
