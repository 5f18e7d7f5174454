Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>Print settings that the timetable code reads.</summary>
Public Module PrintSettings
    Public Structure tprnTBL
        Public strName As String
    End Structure

    Public gintOBIFLG, gintNIDOBI As Integer
End Module
End Namespace
