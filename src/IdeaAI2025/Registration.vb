Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>The registration that setup stores, and the licence check that reads it.</summary>
Partial Module MainAndSub
    Public Function LicRegCheck() As Integer
        Return 0
    End Function

    Public Sub subGetReg(ByVal mode As Integer)
    End Sub
End Module
End Namespace
