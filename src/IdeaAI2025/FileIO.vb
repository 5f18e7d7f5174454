Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>Reading and writing timetable files.</summary>
Partial Module MainAndSub
    Public Function funGetIdeFile(ByVal path As String) As Integer
        Return 1
    End Function

    Public Function subGetiddFILE(ByVal path As String, ByVal parts As String) As Integer
        Return 1
    End Function

    Public Sub RefreshTenatblV_Shitei()
    End Sub
End Module
End Namespace
