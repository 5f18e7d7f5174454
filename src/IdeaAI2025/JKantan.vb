Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>The simple lesson set-up per grade that frmTestV shows.</summary>
Public Module JKantan
    Public Sub Set_tNen()
    End Sub
End Module
End Namespace
