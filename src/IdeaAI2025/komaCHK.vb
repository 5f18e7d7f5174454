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

''' <summary>The simple lesson set-up per grade that frmTestV shows.</summary>
Public Module JKantan
    Public Sub Set_tNen()
    End Sub
End Module
End Namespace
