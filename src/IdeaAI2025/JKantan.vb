Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>The simple lesson set-up per grade that frmTestV shows.</summary>
Public Module JKantan
    ''' <summary>
    ''' One grade of the simple set-up: its number and label (gstrNEN) and its classes
    ''' (intCls(1..intClsMAX)), for whose lessons the set-up is made.
    ''' </summary>
    Public Structure tblNen
        Public intNen As Integer
        Public strNen As String
        Public intCls() As Integer
        Public intClsMAX As Integer
    End Structure

    ''' <summary>The grades that have classes, 1..tNenMAX, in the order of gstrNEN.</summary>
    Public tNen() As tblNen
    Public tNenMAX As Integer

    ''' <summary>
    ''' Builds tNen from the classes: a class belongs to the grade whose gstrNEN label equals its
    ''' strZoku1; a class with no such label goes to ほか (16), as subMakeClassRoom does.
    ''' </summary>
    Public Sub Set_tNen()
        Dim c, m As Integer
        Dim nen(gintClass) As Integer
        For c = 1 To gintClass
            nen(c) = 16
            For m = 1 To 19
                If Trim(Class_Renamed(c).strZoku1) = gstrNEN(m) Then nen(c) = m : Exit For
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
            For c = 1 To gintClass
                If nen(c) <> m Then Continue For
                tNen(tNenMAX).intClsMAX += 1
                tNen(tNenMAX).intCls(tNen(tNenMAX).intClsMAX) = c
            Next
        Next
    End Sub
End Module
End Namespace
