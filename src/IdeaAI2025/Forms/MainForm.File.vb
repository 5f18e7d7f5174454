Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>The main window's file commands: save as, and the recent-files entries.</summary>
Partial Public Class MainForm
    Public Sub menuSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuSaveAs.Click
    End Sub

    Public Sub MRecent_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Public Sub MRecent_Keydown(ByVal sender As Object, ByVal e As KeyEventArgs)
    End Sub
End Class
End Namespace
