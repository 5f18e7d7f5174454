' Keeps a most-recently-used file list in the registry under the ideaAI2025T Recent section and
' mirrors it into the File menu. The list is a count key Num plus keys 1 to Num holding paths,
' with the newest at 1. subPutRecentFiles moves a file to the front, and subCutRecentFiles removes
' a file after the user confirms. RegSort deletes an entry by position or strips the menu, then
' calls subGetRecentFiles, which rebuilds the menu items from the registry. Both assume recent
' items sit at dropdown indexes 12 through 11+Num, so insertion and removal must share that
' offset.
Namespace IdeaAI2025
Partial Module MainAndSub
    '最後に作成したファイル名を保存
    Public gstrLastFile As String

    Public Sub subGetRecentFiles()
        ' Errors are skipped, so a non-numeric count or a menu failure leaves the list partly
        ' built instead of stopping the load.
        On Error Resume Next
        'レジストリから　最近使ったファイルのリストを取得する。
        giRecentNumber = CType(GetSetting("ideaAI2025T", "Recent", "Num", CStr(0)), Short)
        If giRecentNumber = 0 Then Exit Sub

        ' subPutRecentFiles can grow the count without limit, so loading trims it to 20 and writes
        ' that back; registry entries past 20 stay but are never read.
        If giRecentNumber > 20 Then
            giRecentNumber = 20
            SaveSetting("ideaAI2025T", "Recent", "Num", giRecentNumber.ToString)
        End If
        Dim i As Short
        '最近使ったファイルのリストを作る
        Dim strName As String
        For i = 1 To giRecentNumber
            strName = GetSetting("ideaAI2025T", "Recent", CStr(i), "")
            'ファイルメニューに　追加する
            MainForm.Instance.menuFile.DropDownItems.Insert(i + 11, New System.Windows.Forms.ToolStripMenuItem(strName))
            MainForm.Instance.menuFile.DropDownItems.Item(i + 11).MergeIndex = i
            MainForm.Instance.menuFile.DropDownItems.Item(i + 11).Name = "MRecent" & i.ToString
            ' Removing before adding means a reloaded item never ends up with the click handler
            ' twice.
            RemoveHandler MainForm.Instance.menuFile.DropDownItems.Item(i + 11).Click, AddressOf MainForm.Instance.MRecent_Click
            AddHandler MainForm.Instance.menuFile.DropDownItems.Item(i + 11).Click, AddressOf MainForm.Instance.MRecent_Click
            MainForm.Instance.MRecent.Visible = False
        Next i
        '２００５年０７月０８日　追加　リストにキーを追加
        '最後のアイテムにアクセス可能にするため。
        RemoveHandler MainForm.Instance.menuFile.DropDown.KeyUp, AddressOf MainForm.Instance.MRecent_Keydown
        ' The same remove-then-add keeps exactly one KeyUp handler on the dropdown across repeated
        ' loads.
        AddHandler MainForm.Instance.menuFile.DropDown.KeyUp, AddressOf MainForm.Instance.MRecent_Keydown
    End Sub
    '****************************************************
    '最近使ったファイルのリストを　レジストリと　ファイルメニューに保存する。
    '****************************************************
    Public Sub subPutRecentFiles(ByVal sAddFile As String)
        giRecentNumber = CType(GetSetting("ideaAI2025T", "Recent", "Num", CStr(0)), Short)
        If sAddFile = "" Then Exit Sub
        'レジストリに最終指定をほぞんする
        SaveSetting("ideaAI2025T", "USER", "LastFile", sAddFile)
        Dim i As Short
        Dim sName As String
        Dim sNameBefore As String = sAddFile
        ' Each slot takes the name pushed out of the slot before it. Adding B to [A,B,C]: slot 1
        ' gets B, slot 2 gets A, the displaced B matches, and the list is [B,A,C].
        For i = 1 To giRecentNumber
            sName = GetSetting("ideaAI2025T", "Recent", CStr(i), "")
            SaveSetting("ideaAI2025T", "Recent", CStr(i), sNameBefore)
            If sName = sAddFile Then Exit Sub
            ' An empty slot has just absorbed the carried name, so nothing more needs shifting.
            If sName = "" Then Exit Sub
            sNameBefore = sName
        Next i
        'まだ履歴がないなら
        '一つ書き込んでからすすむ
        If giRecentNumber = 0 Then
            SaveSetting("ideaAI2025T", "Recent", CStr(1), sNameBefore)
            SaveSetting("ideaAI2025T", "Recent", "Num", "1")
        End If
        ' Getting here means every slot shifted, so the last displaced name is appended: adding D
        ' to [A,B,C] gives [D,A,B,C] with Num 4.
        giRecentNumber = giRecentNumber + 1
        SaveSetting("ideaAI2025T", "Recent", CStr(giRecentNumber), sNameBefore)
        SaveSetting("ideaAI2025T", "Recent", "Num", CStr(giRecentNumber))
    End Sub

    Public Sub RegSort(ByVal Index As Short)
        Dim i As Integer
        Dim Num As Integer
        ' A nonzero Index removes that registry entry; zero only strips menu items.
        If Index Then
            '消したリストをレジストリから削除
            DeleteSetting("ideaAI2025T", "Recent", CStr(Index))
            'レジストリの消されたリストよりずれている先頭から順にずらす
            Num = CInt(GetSetting("ideaAI2025T", "Recent", "Num", ""))
            If Index < Num Then
                ' Closes the gap: with Num 3 and Index 1, slot 1 gets slot 2 and slot 2 gets slot
                ' 3.
                For i = Index + 1 To Num
                    Dim A As String
                    A = GetSetting("ideaAI2025T", "Recent", CStr(i), "")
                    SaveSetting("ideaAI2025T", "Recent", CStr(i - 1), A)
                Next
            End If
            '１個だけで　そのリスト一つだけ削除の時　削除しない
            If Num <> 1 And Index <> Num Then
                DeleteSetting("ideaAI2025T", "Recent", CStr(Num))
            End If
            SaveSetting("ideaAI2025T", "Recent", "Num", CStr(Num - 1))
            ' Removes the Num old items at index 12 before subGetRecentFiles inserts Num-1.
            For i = 1 To Num
                'メニューを消す
                MainForm.Instance.menuFile.DropDownItems.RemoveAt(12)
            Next
        Else
            'ほとんど使われない？　すべてけす
            For i = 12 To MainForm.Instance.menuFile.DropDownItems.Count - 2
                MainForm.Instance.menuFile.DropDownItems.RemoveAt(12)
            Next i
        End If
        '構造化を変更する
        subGetRecentFiles()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    '****************************************************
    'Name:    subCutRecentFiles()
    'Action:  最近使ったリストから　指定されたファイルを削除する。
    'Parament:
    '                         入力:　sAddFile　エントリ内のファイル
    '                        出力:　移動したファイル
    Public Sub subCutRecentFiles(ByRef sAddFile As String)
        On Error Resume Next
        giRecentNumber = CType(GetSetting("ideaAI2025T", "Recent", "Num", CStr(0)), Short)
        giRecentNumMAX = CType(GetSetting("ideaAI2025T", "Recent", "Max", CStr(12)), Short)
        If sAddFile = "" Then Exit Sub
        '最近使ったファイルの数を　再設定する
        '確認
        If MessageBox.Show(MainForm.Instance, sAddFile & "を最近扱ったファイルリストから削除しますか", "削除の確認", MessageBoxButtons.YesNo) = DialogResult.No Then Exit Sub
        'もし最後にあけていれば　それも削除する
        If sAddFile = GetSetting("ideaAI2025T", "USER", "LastFile", "") Then
            SaveSetting("ideaAI2025T", "USER", "LastFile", "")
            gstrLastFile = ""
        End If
        'レジストリ－
        If giRecentNumber = 1 Or giRecentNumber <= 0 Then   '１つも無ければ　
            ' With one entry or none, slot 1 is cleared whatever file it holds.
            giRecentNumber = 0
            SaveSetting("ideaAI2025T", "Recent", "Num", CStr(0))
            SaveSetting("ideaAI2025T", "Recent", "1", "")
        Else
            Dim Name As String, Name2 As String
            ' Takes the last entry, then shrinks the count and clears that slot before shifting.
            Name = GetSetting("ideaAI2025T", "Recent", CStr(giRecentNumber), "")
            SaveSetting("ideaAI2025T", "Recent", "Num", CStr(giRecentNumber - 1))
            SaveSetting("ideaAI2025T", "Recent", CStr(giRecentNumber), "")
            giRecentNumber = giRecentNumber - 1
            Dim i As Integer
            ' Carries names upward until the carried name is the removed file. Removing B from
            ' [A,B,C,D]: slot 3 gets D, slot 2 gets C, B is carried, and the list is [A,C,D].
            For i = giRecentNumber To 1 Step -1
                If Name = sAddFile Then
                    Exit For
                End If
                Name2 = GetSetting("ideaAI2025T", "Recent", CStr(i), "")
                SaveSetting("ideaAI2025T", "Recent", CStr(i), Name)
                Name = Name2
            Next
        End If
    End Sub
End Module
End Namespace
