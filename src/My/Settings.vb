Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>The target of My.Settings; the program keeps its settings with GetSetting/SaveSetting.</summary>
Friend NotInheritable Class Settings
    Public Shared ReadOnly [Default] As New Settings
End Class
End Namespace
