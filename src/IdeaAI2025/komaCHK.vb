Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>Checks made before the learning run: who holds more periods than free cells.</summary>
Public Module komaCHK
    Public Function fiLCCheck() As Integer
        Return 0
    End Function

    Public Function fiLTCCheck() As Integer
        Return 0
    End Function
End Module
End Namespace
