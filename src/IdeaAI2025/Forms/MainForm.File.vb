Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace IdeaAI2025
''' <summary>The main window's file commands: save as, and the recent-files entries.</summary>
Partial Public Class MainForm
    ''' <summary>
    ''' Asks for a file name (.idex or .ide), writes the timetable there, retitles the window and
    ''' puts the file at the top of the recent files. Cancel writes nothing.
    ''' </summary>
    Public Sub menuSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuSaveAs.Click
        Dim strFile As String = gstrDataFileName
        If gstrDataPathName <> "" AndAlso strFile <> "" Then strFile = gstrDataPathName & strFile
        Dim strPath As String = fstrGetPathName(-2, strFile)
        If strPath = "" Then Exit Sub
        If funPutIdeFile(strPath) <> 0 Then
            MessageBox.Show(Me, strPath & " に保存できませんでした。", "エラーメッセージ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        SeparatePathAndFile(strPath, gstrDataPathName, gstrDataFileName)
        gstrDESTPATH = strPath
        Text = "サンプルのＡＩ時間割 2025 Pro 体験版　" & gstrDataFileName
        subPutRecentFiles(strPath)
        ' The File menu shows the list again, with this file first.
        RegSort(0)
    End Sub

    ''' <summary>開く: asks for a timetable file (.idex, .ide or .idd) and opens it. Cancel does nothing.</summary>
    Public Sub menuOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuOpen.Click
        Dim strPath As String = fstrGetPathName(3, "")
        If strPath <> "" Then OpenTimetable(strPath)
    End Sub

    ''' <summary>Opens the recent file that was clicked.</summary>
    Public Sub MRecent_Click(ByVal sender As Object, ByVal e As EventArgs)
        OpenTimetable(VB.Trim(CType(sender, ToolStripItem).Text))
    End Sub

    ''' <summary>Opens a timetable file the way Main opens a file argument.</summary>
    Public Sub OpenTimetable(ByVal filePath1 As String)
        If Not FileExists(filePath1) Then
            MessageBox.Show(Me, filePath1 & " が見つかりません。", "エラーメッセージ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        subUNLoadAll()
        SeparatePathAndFile(filePath1, gstrDataPathName, gstrDataFileName)
        gstrDESTPATH = filePath1
        If (VB.LCase(VB.Right(Trim(gstrDataFileName), 3)) = "ide") OrElse (VB.LCase(VB.Right(Trim(gstrDataFileName), 4)) = "idex") Then
            If funGetIdeFile(gstrDESTPATH) = 0 Then
                Text = "サンプルのＡＩ時間割 2025 Pro 体験版　" & gstrDataFileName
                subPutRecentFiles(gstrDataPathName & gstrDataFileName)
                RegSort(0)
            Else
                Text = "サンプルのＡＩ時間割 2025 Pro 体験版　" & gstrDataFileName & "（エラー）"
                gstrDESTPATH = ""
                gintModeFLG = 0
                Call subMenuSET()
                Exit Sub
            End If
        Else
            If subGetiddFILE(gstrDESTPATH, "HCLTSJ") = 0 Then
                ' Saved again, the data takes the new format.
                Mid(gstrDataFileName, Len(gstrDataFileName), 1) = "e"
                Text = "サンプルのＡＩ時間割 2025 Pro 体験版　" & gstrDataFileName
                MessageBox.Show(Me, "このデータを新たに保存する際には、新しいファイル形式で保存されます。", "確認")
            End If
            gintUpdateFlg = 1
        End If
        Call SetREPandTena()
    End Sub

    ''' <summary>The Delete key removes the selected recent file from the list and the File menu.</summary>
    Public Sub MRecent_Keydown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode <> Keys.Delete Then Exit Sub
        Dim i As Integer
        For i = 12 To menuFile.DropDownItems.Count - 2
            If menuFile.DropDownItems(i).Selected Then
                Dim sName As String = menuFile.DropDownItems(i).Text
                subCutRecentFiles(sName)
                RegSort(0)
                Exit Sub
            End If
        Next
    End Sub
End Class
End Namespace
