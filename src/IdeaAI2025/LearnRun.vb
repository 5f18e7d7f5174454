Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>What the learning run places before the rest.</summary>
Partial Public Module AIgogo
    Public Sub sJSLHRsetALL()
    End Sub
End Module
End Namespace
