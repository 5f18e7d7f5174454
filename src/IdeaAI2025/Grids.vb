Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>
''' Writing lessons into the four grids (InClass2020, InRoom2020, InLesson2020, InTeach2020) and
''' rebuilding them with the counts and the list of unplaced lessons.
''' </summary>
Partial Module MainAndSub
    Public Sub sJSSETALL(ByVal flag As Boolean)
    End Sub

    Public Sub sJSetKakutei(ByVal I As Integer, ByVal J As Integer, ByVal KOMAflg As Integer, ByVal D As Integer, ByVal H As Integer)
    End Sub

    Public Sub sJSetTujyo(ByVal I As Integer, ByVal J As Integer, ByVal KOMAflg As Integer, ByVal D As Integer, ByVal H As Integer, ByVal Knum As Integer)
    End Sub

    Public Sub sJSetKakutei2(ByVal I As Integer, ByVal J As Integer, ByVal KOMAflg As Integer, ByVal D As Integer, ByVal H As Integer)
    End Sub

    Public Sub sJSetTujyo2(ByVal I As Integer, ByVal J As Integer, ByVal KOMAflg As Integer, ByVal D As Integer, ByVal H As Integer)
    End Sub

    Public Function fintLjikanT(ByVal cell As Define2.tblINDH2020, ByVal t As Integer) As Integer
        Return 0
    End Function

    Public Sub sJchange(ByRef JJ As Integer, ByRef kind As Integer, ByVal oldNo As Integer, ByVal newNo As Integer)
    End Sub

    Public Sub sSchange(ByVal KK As Integer, ByVal kind As Integer, ByVal oldNo As Integer, ByVal newNo As Integer, ByVal N As Integer)
    End Sub
End Module
End Namespace
