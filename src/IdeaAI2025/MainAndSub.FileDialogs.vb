Namespace IdeaAI2025
Partial Module MainAndSub
    ''' <summary>
    ''' Shows the open or save dialog chosen by intSEL and returns the full path picked. It returns
    ''' an empty string on cancel, on a caught exception, or for an intSEL that no case handles.
    ''' Non-negative values show CmnDialogOpen, except 11, which shows CmnDialogSave; negative
    ''' values show CmnDialogSave. strFilename presets the dialog name. Because it is ByRef, case -2
    ''' can rewrite it for the caller.
    ''' </summary>
    Public Function fstrGetPathName(ByVal intSEL As Integer, ByRef strFilename As String) As String
        ' Outside text-file mode no dialog appears and the caller gets a scratch file path
        ' instead. This branch runs before the Try, so a failure while creating the file reaches
        ' the caller. gstrGetPath and gstrGetFile keep their earlier values.
        If GBolTextFile = False Then
            ' GetSetting reads the value that SaveSetting below stores under this application
            ' name, section and key. If the key has never been saved, it returns an empty string,
            ' which the next check treats the same as a vanished file.
            TempFileN = GetSetting("ideaAI2025T", "OPTION", "TEMPPATH")
            ' The stored path is reused only while that file still exists. An empty setting or a
            ' deleted file leads to a new one.
            If TempFileN = "" OrElse Not IO.File.Exists(TempFileN) Then
                ' GetTempFileName creates an empty file with a unique name and returns its path.
                TempFileN = System.IO.Path.GetTempFileName
                ' Only an empty string or "0" from GetTempFileName leads to the fallback below.
                ' Any other returned path is kept as the scratch file with no further check.
                If TempFileN = "" OrElse TempFileN = "0" Then
                    ' The fallback uses a fixed subfolder of the user temp folder with a random
                    ' name inside it. CreateDirectory does nothing if the folder already exists.
                    TempFileN = System.IO.Path.GetTempPath() & "Welsano\"
                    ' The folder path ends with a backslash, so appending the random name on the
                    ' next line yields a file inside this folder rather than a sibling name next
                    ' to it.
                    System.IO.Directory.CreateDirectory(TempFileN)
                    ' GetRandomFileName only builds a name and creates nothing on disk, which is
                    ' why the file is created explicitly right after.
                    TempFileN = TempFileN & System.IO.Path.GetRandomFileName
                    ' Creating and closing the file at once makes this path exist, like one from
                    ' GetTempFileName, so the existence check above accepts it on the next call.
                    System.IO.File.CreateText(TempFileN).Close()
                End If
            End If
            ' The path is written back on every call, including when it was reused, so later calls
            ' keep returning the same file until it is deleted.
            SaveSetting("ideaAI2025T", "OPTION", "TEMPPATH", TempFileN)
            ' In this mode intSEL and strFilename are ignored. Open selectors and save selectors
            ' alike receive the same scratch path, and no dialog property is touched.
            Return TempFileN
        End If
        ' This reset makes a cancel or an unmatched intSEL return an empty string.
        fstrGetPathName = ""
        ' Both globals are emptied before any dialog is touched. After the Select they are
        ' refilled from the chosen name, or from CurDir and strFilename if something throws, so
        ' leftovers from a previous call are not mixed into this one.
        gstrGetPath = "" : gstrGetFile = ""
        ' The Try covers setting dialog properties, showing the dialog and splitting the result.
        ' Errors from any of these go to the Catch instead of the caller, unlike errors in the
        ' scratch-file branch above.
        Try
            ' CmnDialogOpen and CmnDialogSave belong to MainForm and are reused on every call. Any
            ' property a case leaves unset, such as InitialDirectory, FilterIndex, OverwritePrompt
            ' or CheckPathExists, keeps whatever an earlier call set.
            Select Case intSEL
                ' Values with no matching case, such as 6, 7, 12 or -1, show no dialog and return
                ' an empty string. The split after the Select still runs, on whatever FileName
                ' CmnDialogOpen holds from an earlier call.
                Case 0
                    '読み込み後、ファイル名判別　その他ファイル
                    MainForm.Instance.CmnDialogOpen.Title = "ファイルを指定"
                    ' Each case writes the title, the name and usually the filter to both dialogs,
                    ' although it shows only one. This keeps the two shared dialogs in step for
                    ' whichever one a later call shows.
                    MainForm.Instance.CmnDialogSave.Title = "ファイルを指定"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    ' An empty DefaultExt means no extension is added to a name typed without one.
                    MainForm.Instance.CmnDialogOpen.DefaultExt = ""
                    MainForm.Instance.CmnDialogSave.DefaultExt = ""
                    ' A filter string alternates a display text and a pattern, separated by "|". A
                    ' list with an odd number of parts makes the setter throw ArgumentException,
                    ' which the Catch turns into an empty result.
                    MainForm.Instance.CmnDialogOpen.Filter = "すべてのファイル (*.*)|*.*"
                    MainForm.Instance.CmnDialogSave.Filter = "すべてのファイル (*.*)|*.*"
                    ' CheckFileExists makes the dialog refuse a name that does not exist, so only
                    ' existing files come back from this case.
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = True
                    ' CheckPathExists rejects names whose folder is missing. Together with the
                    ' line above, the result names a file that existed when the dialog closed.
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = True
                    ' ShowReadOnly False hides the read-only check box, so the dialog has no
                    ' read-only choice to report back.
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    ' Only DialogResult.Cancel counts as a cancel; any other result, normally OK,
                    ' takes the chosen name. Passing MainForm.Instance makes the dialog modal to
                    ' the main window.
                    If MainForm.Instance.CmnDialogOpen.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        ' The chosen name is mirrored into the save dialog, so both shared dialogs
                        ' hold the same file afterwards.
                        MainForm.Instance.CmnDialogSave.FileName = MainForm.Instance.CmnDialogOpen.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector 1 picks an existing file in the older .idd format. The single-entry
                ' filter limits the listing to that extension.
                Case 1
                    '古いバージョンの時間割データファイルを指定してください
                    MainForm.Instance.CmnDialogOpen.Title = "古いバージョンの時間割データファイルを指定してください"
                    MainForm.Instance.CmnDialogSave.Title = "古いバージョンの時間割データファイルを指定してください"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    ' DefaultExt applies when a typed name has no extension. FileDialog drops a
                    ' leading dot, so ".idd" and "idd" act alike.
                    MainForm.Instance.CmnDialogOpen.DefaultExt = ".idd"
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".idd"
                    MainForm.Instance.CmnDialogOpen.Filter = "以前の時間割データ (*.idd)|*.idd"
                    MainForm.Instance.CmnDialogSave.Filter = "以前の時間割データ (*.idd)|*.idd"
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = True
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = True
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    If MainForm.Instance.CmnDialogOpen.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogSave.FileName = MainForm.Instance.CmnDialogOpen.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector 2 opens data in either format, listing .idex first and .ide second,
                ' while DefaultExt names .ide. CmnDialogOpen.FilterIndex is never set in this
                ' method, so the open dialog starts on whichever entry index it last held,
                ' including one the user picked in an earlier dialog.
                Case 2
                    '読み込み後、ファイル名判別  下位互換　.ide
                    MainForm.Instance.CmnDialogOpen.Title = "時間割データファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogSave.Title = "時間割データファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.DefaultExt = ".ide"
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".ide"
                    MainForm.Instance.CmnDialogOpen.Filter = "時間割データ (*.idex)|*.idex|時間割データ (*.ide)|*.ide"
                    MainForm.Instance.CmnDialogSave.Filter = "時間割データ (*.idex)|*.idex|時間割データ (*.ide)|*.ide"
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = True
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = True
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    If MainForm.Instance.CmnDialogOpen.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogSave.FileName = MainForm.Instance.CmnDialogOpen.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Both selectors share every step except the extension and the filter. The
                ' four-entry list for 3 puts the combined .idex/.ide entry first, so an open
                ' dialog on index 1 shows both current formats together.
                Case 3, 30
                    '読み込み後、ファイル名判別  .ide,古.ide
                    MainForm.Instance.CmnDialogOpen.Title = "時間割データファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogSave.Title = "時間割データファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    ' Value 30 narrows the choice to .idex only. Value 3 also accepts .ide and the
                    ' older .idd format, with the combined .idex/.ide entry listed first.
                    If intSEL = 30 Then
                        ' With a single .idex entry, files in .ide or .idd format are not listed,
                        ' and .idex is the extension added to a typed bare name.
                        MainForm.Instance.CmnDialogOpen.DefaultExt = ".idex"
                        MainForm.Instance.CmnDialogSave.DefaultExt = ".idex"
                        MainForm.Instance.CmnDialogOpen.Filter = "時間割データ (*.idex)|*.idex"
                        MainForm.Instance.CmnDialogSave.Filter = "時間割データ (*.idex)|*.idex"
                    Else
                        MainForm.Instance.CmnDialogOpen.DefaultExt = ".ide"
                        MainForm.Instance.CmnDialogSave.DefaultExt = ".ide"
                        MainForm.Instance.CmnDialogOpen.Filter = "時間割データ (*.idex;*.ide)|*.idex;*.ide|時間割データ (*.idex)|*.idex|時間割データ (*.ide)|*.ide|以前の時間割データ (*.idd)|*.idd"
                        MainForm.Instance.CmnDialogSave.Filter = "時間割データ (*.idex;*.ide)|*.idex;*.ide|時間割データ (*.idex)|*.idex|時間割データ (*.ide)|*.ide|以前の時間割データ (*.idd)|*.idd"
                    End If
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = True
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = True
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    If MainForm.Instance.CmnDialogOpen.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogSave.FileName = MainForm.Instance.CmnDialogOpen.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector 4 opens .idx data, and its list also admits .txt and any file;
                ' CheckFileExists still forces an existing file. Filter is set before DefaultExt
                ' here, the reverse of other cases, which changes nothing because the two
                ' properties are independent.
                Case 4
                    '授業の簡単設定データファイルを指定してください
                    MainForm.Instance.CmnDialogOpen.Title = "授業の簡単設定データファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogSave.Title = "授業の簡単設定データファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.Filter = "授業簡単設定データ (*.idx)|*.idx|テキストデータ (*.txt)|*.txt|すべてのファイル (*.*)|*.*"
                    MainForm.Instance.CmnDialogSave.Filter = "授業簡単設定データ (*.idx)|*.idx|テキストデータ (*.txt)|*.txt|すべてのファイル (*.*)|*.*"
                    MainForm.Instance.CmnDialogOpen.DefaultExt = ".idx"
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".idx"
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = True
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = True
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    If MainForm.Instance.CmnDialogOpen.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogSave.FileName = MainForm.Instance.CmnDialogOpen.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector 5 reads an existing .idptset file. It is the open-side partner of
                ' selector -5, which writes the same extension through the save dialog.
                Case 5
                    '印刷・出力の設定データ入力
                    MainForm.Instance.CmnDialogOpen.Title = "印刷・出力の設定データ入力"
                    MainForm.Instance.CmnDialogSave.Title = "印刷・出力の設定データ入力"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.Filter = "印刷・出力設定データ (*.idptset)|*.idptset"
                    MainForm.Instance.CmnDialogSave.Filter = "印刷・出力設定データ (*.idptset)|*.idptset"
                    MainForm.Instance.CmnDialogOpen.DefaultExt = ".idptset"
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".idptset"
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = True
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = True
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    If MainForm.Instance.CmnDialogOpen.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogSave.FileName = MainForm.Instance.CmnDialogOpen.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector 8 shows the open dialog for .txt or .csv, but both existence checks are
                ' turned off below. It can therefore return a name that does not exist yet, even
                ' one in a missing folder, and the caller must cope with either.
                Case 8
                    'テキスト（CSV形式）ファイルを指定してください
                    MainForm.Instance.CmnDialogOpen.Title = "テキスト（CSV形式）ファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogSave.Title = "テキスト（CSV形式）ファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.DefaultExt = ".txt"
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".txt"
                    '駒割り当て時に選択できるCSV形式とする
                    MainForm.Instance.CmnDialogSave.FilterIndex = 1
                    MainForm.Instance.CmnDialogOpen.Filter = "テキストデータ (*.txt)|*.txt|CSV形式データ (*.csv)|*.csv"
                    ' The save list adds an all-files entry that the open list lacks.
                    MainForm.Instance.CmnDialogSave.Filter =
                               "テキストデータ (*.txt)|*.txt|CSV形式データ (*.csv)|*.csv|すべてのファイル (*.*)|*.*"
                    'テキスト出力時にすべてのファイルを選択できるようにする
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = False
                    ' With CheckPathExists off as well, the open dialog accepts a typed name in
                    ' any folder without validation.
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = False
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    ' This case shows the open dialog, so OverwritePrompt here only carries over
                    ' to later save calls.
                    MainForm.Instance.CmnDialogSave.OverwritePrompt = True
                    If MainForm.Instance.CmnDialogOpen.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogSave.FileName = MainForm.Instance.CmnDialogOpen.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector 9 works like selector 8 but for .dat room text, with DefaultExt .dat
                ' and no existence checks, so a new file name can come back.
                Case 9
                    '教室テキストデータファイルを指定してください
                    MainForm.Instance.CmnDialogOpen.Title = "教室テキストデータファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogSave.Title = "教室テキストデータファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.DefaultExt = ".dat"
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".dat"
                    ' The open list groups .dat and .txt in one entry; the save list offers them
                    ' separately, plus CSV and all files.
                    MainForm.Instance.CmnDialogOpen.Filter = "教室テキストデータ (*.dat;*.txt)|*.dat;*.txt|CSV形式データ (*.csv)|*.csv"
                    MainForm.Instance.CmnDialogSave.Filter = "教室テキストデータ (*.dat)|*.dat|テキストデータ (*.txt)|*.txt|CSV形式データ (*.csv)|*.csv|すべてのファイル (*.*)|*.*"
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = False
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = False
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    MainForm.Instance.CmnDialogSave.OverwritePrompt = True
                    If MainForm.Instance.CmnDialogOpen.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogSave.FileName = MainForm.Instance.CmnDialogOpen.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector 10 also accepts names that do not exist. Unlike 8 and 9, both dialogs
                ' get the same four-entry list with .txt first, and the open list includes an
                ' all-files entry.
                Case 10
                    '先生順テキストデータファイルを指定してください
                    MainForm.Instance.CmnDialogOpen.Title = "先生順テキストデータファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogSave.Title = "先生順テキストデータファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.DefaultExt = ".txt"
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".txt"
                    MainForm.Instance.CmnDialogSave.FilterIndex = 1
                    MainForm.Instance.CmnDialogOpen.Filter = "テキストデータ (*.txt)|*.txt|CSV形式データ (*.csv)|*.csv|教室テキストデータ (*.dat)|*.dat|すべてのファイル (*.*)|*.*"
                    MainForm.Instance.CmnDialogSave.Filter = "テキストデータ (*.txt)|*.txt|CSV形式データ (*.csv)|*.csv|教室テキストデータ (*.dat)|*.dat|すべてのファイル (*.*)|*.*"
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = False
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = False
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    MainForm.Instance.CmnDialogSave.OverwritePrompt = True
                    If MainForm.Instance.CmnDialogOpen.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogSave.FileName = MainForm.Instance.CmnDialogOpen.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector 11 is the only non-negative value that shows CmnDialogSave, and it
                ' returns a .bmp name to write to.
                Case 11
                    '画像ファイル保存
                    MainForm.Instance.CmnDialogOpen.Title = "保存する画像ファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogSave.Title = "保存する画像ファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    ' Only the save dialog gets an extension and filter here because it is the one
                    ' shown. The open dialog keeps the filter from the previous call.
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".bmp"
                    ' DefaultExt .bmp and the single-entry list mean a name typed without an
                    ' extension comes back ending in .bmp.
                    MainForm.Instance.CmnDialogSave.Filter = "Bitmap形式画像ファイル (*.bmp)|*.bmp"
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = False '保存時falseにすべき
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = False '保存時falseにすべき
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    MainForm.Instance.CmnDialogSave.OverwritePrompt = True '同-ファイル名での上書き
                    If MainForm.Instance.CmnDialogSave.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogOpen.FileName = MainForm.Instance.CmnDialogSave.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogSave.FileName
                    End If
                ' Selector 13 picks an existing .idex or .ide file through the open dialog. The
                ' save filter lists .ide only, but that dialog is not shown here.
                Case 13
                    '時間割データファイル名を指定（結合）
                    MainForm.Instance.CmnDialogOpen.Title = "結合する時間割データファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogSave.Title = "結合する時間割データファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.DefaultExt = ".ide"
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".ide"
                    MainForm.Instance.CmnDialogOpen.Filter = "時間割データ (*.idex;*.ide)|*.idex;*.ide|時間割データ (*.idex)|*.idex|時間割データ (*.ide)|*.ide"
                    MainForm.Instance.CmnDialogSave.Filter = "時間割データ (*.ide)|*.ide"
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = True
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = True
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    ' ShowDialog without an argument makes the currently active window the owner,
                    ' unlike most cases, which pass MainForm.Instance.
                    If MainForm.Instance.CmnDialogOpen.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogSave.FileName = MainForm.Instance.CmnDialogOpen.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector 14 matches 13 apart from its title. It leaves DefaultExt untouched, so
                ' both dialogs keep the default extension from whichever call set it last.
                Case 14
                    '時間割データファイル名を指定（連結）
                    MainForm.Instance.CmnDialogOpen.Title = "連結する時間割データファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogSave.Title = "連結する時間割データファイル名を指定（入力）"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.Filter = "時間割データ (*.idex;*.ide)|*.idex;*.ide|時間割データ (*.idex)|*.idex|時間割データ (*.ide)|*.ide"
                    MainForm.Instance.CmnDialogSave.Filter = "時間割データ (*.ide)|*.ide"
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = True
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = True
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    If MainForm.Instance.CmnDialogOpen.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogSave.FileName = MainForm.Instance.CmnDialogOpen.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector -2 saves data and steers the user to .idex. An .ide name is rewritten
                ' to .idex before the dialog opens, and the caller sees the rewrite through the
                ' ByRef parameter even after a cancel.
                Case -2
                    '書き出し後、ファイル名判別  下位互換　.ide
                    MainForm.Instance.CmnDialogOpen.Title = "出力先のファイル名を指定"
                    MainForm.Instance.CmnDialogSave.Title = "出力先のファイル名を指定"
                    If strFilename <> "" Then
                        ' For a bare file name GetDirectoryName gives an empty string, and
                        ' Directory.Exists returns False for it. So InitialDirectory changes only
                        ' when strFilename includes a folder that exists. In VB, comparing Nothing
                        ' with "" is equal, so Nothing skips this block.
                        If IO.Directory.Exists(System.IO.Path.GetDirectoryName(strFilename)) Then
                            MainForm.Instance.CmnDialogSave.InitialDirectory = System.IO.Path.GetDirectoryName(strFilename)
                        End If
                    End If
                    ' The same check is repeated for the open dialog, which this case does not
                    ' show. It only gives later open calls the same starting folder.
                    If strFilename <> "" Then
                        If IO.Directory.Exists(System.IO.Path.GetDirectoryName(strFilename)) Then
                            MainForm.Instance.CmnDialogOpen.InitialDirectory = System.IO.Path.GetDirectoryName(strFilename)
                        End If
                    End If
                    ' This two-entry list puts .idex at index 1, which the lines below select in
                    ' every path.
                    MainForm.Instance.CmnDialogSave.Filter = "時間割データ (*.idex)|*.idex|時間割データ (*.ide)|*.ide"
                    '標準で .idex とする
                    If strFilename IsNot Nothing AndAlso strFilename <> "" AndAlso System.IO.Path.GetExtension(strFilename) = ".ide" Then
                        ' strFilename is ByRef, so the caller also gets the new extension, e.g.
                        ' C:\data\a.ide becomes C:\data\a.idex.
                        strFilename = System.IO.Path.ChangeExtension(strFilename, ".idex")
                    Else
                        MainForm.Instance.CmnDialogSave.DefaultExt = ".idex"
                        MainForm.Instance.CmnDialogSave.FilterIndex = 1
                    End If
                    ' These lines run in both branches, so the save dialog always opens on the
                    ' .idex entry with .idex as the default extension.
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".idex"
                    MainForm.Instance.CmnDialogSave.FilterIndex = 1
                    ' Because these assignments run after the possible rewrite, both dialogs open
                    ' with the .idex name; for example, a.ide appears as a.idex.
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = False
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = False
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    MainForm.Instance.CmnDialogSave.OverwritePrompt = True
                    ' This makes the save dialog reject names in folders that do not exist. Since
                    ' the dialog is shared, the setting stays on for later save calls.
                    MainForm.Instance.CmnDialogSave.CheckPathExists = True
                    ' Only the starting name is forced to .idex. The user can still switch to the
                    ' .ide entry or type another name, and that name is what comes back.
                    If MainForm.Instance.CmnDialogSave.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        ' The saved name is copied into the open dialog because the split after
                        ' the Select reads CmnDialogOpen.FileName.
                        MainForm.Instance.CmnDialogOpen.FileName = MainForm.Instance.CmnDialogSave.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector -20 shares the folder handling of -2 but keeps the caller's format. It
                ' never changes strFilename, and it narrows the save list to a single entry that
                ' matches the given name.
                Case -20
                    '.ide,.idex
                    MainForm.Instance.CmnDialogOpen.Title = "出力先のファイル名を指定"
                    MainForm.Instance.CmnDialogSave.Title = "出力先のファイル名を指定"
                    ' The name is assigned before the folder checks and is not rewritten
                    ' afterwards, so the dialog opens with the caller's name and extension
                    ' unchanged.
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    If strFilename <> "" Then
                        If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(strFilename)) Then
                            MainForm.Instance.CmnDialogSave.InitialDirectory = System.IO.Path.GetDirectoryName(strFilename)
                        End If
                    End If
                    If strFilename <> "" Then
                        If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(strFilename)) Then
                            MainForm.Instance.CmnDialogOpen.InitialDirectory = System.IO.Path.GetDirectoryName(strFilename)
                        End If
                    End If
                    ' Whichever branch runs below replaces this list with a single entry, so the
                    ' two-entry list is not what the dialog shows.
                    MainForm.Instance.CmnDialogSave.Filter = "時間割データ (*.idex)|*.idex|時間割データ (*.ide)|*.ide"
                    '標準で .idex とする
                    If strFilename IsNot Nothing AndAlso strFilename <> "" AndAlso System.IO.Path.GetExtension(strFilename) = ".ide" Then
                        MainForm.Instance.CmnDialogSave.Filter = "時間割データ (*.ide)|*.ide"
                        MainForm.Instance.CmnDialogSave.DefaultExt = ".ide"
                        MainForm.Instance.CmnDialogSave.FilterIndex = 1
                    Else
                        MainForm.Instance.CmnDialogSave.Filter = "時間割データ (*.idex)|*.idex"
                        MainForm.Instance.CmnDialogSave.DefaultExt = ".idex"
                        MainForm.Instance.CmnDialogSave.FilterIndex = 1
                    End If

                    MainForm.Instance.CmnDialogOpen.CheckFileExists = False
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = False
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    MainForm.Instance.CmnDialogSave.OverwritePrompt = True
                    MainForm.Instance.CmnDialogSave.CheckPathExists = True
                    If MainForm.Instance.CmnDialogSave.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogOpen.FileName = MainForm.Instance.CmnDialogSave.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector -4 writes .idx data through the save dialog, as the partner of selector
                ' 4. The open-dialog flags set below have no effect on the save dialog shown here.
                Case -4
                    '授業の簡単設定データ書き込み
                    MainForm.Instance.CmnDialogOpen.Title = "出力先のファイル名を指定"
                    MainForm.Instance.CmnDialogSave.Title = "出力先のファイル名を指定"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.Filter = "授業簡単設定データ (*.idx)|*.idx"
                    ' The save list holds .idx only, so unlike selector 4 this dialog offers no
                    ' .txt or all-files entry.
                    MainForm.Instance.CmnDialogSave.Filter = "授業簡単設定データ (*.idx)|*.idx"
                    MainForm.Instance.CmnDialogOpen.DefaultExt = ".idx"
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".idx"
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = True
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = True
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    MainForm.Instance.CmnDialogSave.OverwritePrompt = True
                    If MainForm.Instance.CmnDialogSave.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogOpen.FileName = MainForm.Instance.CmnDialogSave.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector -5 does not set OverwritePrompt, so the save dialog keeps the value it
                ' already has; no case in this method sets it to False.
                Case -5
                    '印刷・出力の設定データ出力
                    MainForm.Instance.CmnDialogOpen.Title = "印刷・出力の設定データ出力"
                    MainForm.Instance.CmnDialogSave.Title = "印刷・出力の設定データ出力"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.Filter = "印刷・出力設定データ (*.idptset)|*.idptset"
                    MainForm.Instance.CmnDialogSave.Filter = "印刷・出力設定データ (*.idptset)|*.idptset"
                    MainForm.Instance.CmnDialogOpen.DefaultExt = ".idptset"
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".idptset"
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = True
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = True
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    If MainForm.Instance.CmnDialogSave.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogOpen.FileName = MainForm.Instance.CmnDialogSave.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector -8 saves a .txt or .csv text file, starting on the .txt entry. Its
                ' filter and extension match those of selector -10.
                Case -8
                    'テキスト（CSV形式）データ書き込み
                    MainForm.Instance.CmnDialogOpen.Title = "出力先のテキストファイル名を指定"
                    MainForm.Instance.CmnDialogSave.Title = "出力先のテキストファイル名を指定"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.DefaultExt = ".txt"
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".txt"
                    MainForm.Instance.CmnDialogSave.FilterIndex = 1
                    MainForm.Instance.CmnDialogOpen.Filter = "テキストデータ (*.txt)|*.txt|CSV形式データ (*.csv)|*.csv|すべてのファイル (*.*)|*.*"
                    MainForm.Instance.CmnDialogSave.Filter = "テキストデータ (*.txt)|*.txt|CSV形式データ (*.csv)|*.csv|すべてのファイル (*.*)|*.*"
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = False
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = False
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    MainForm.Instance.CmnDialogSave.OverwritePrompt = True
                    If MainForm.Instance.CmnDialogSave.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogOpen.FileName = MainForm.Instance.CmnDialogSave.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector -10 differs from -8 only in its title.
                Case -10
                    '先生順テキスト（CSV形式）データ書き込み
                    MainForm.Instance.CmnDialogOpen.Title = "出力先の先生順テキストデータファイル名を指定"
                    MainForm.Instance.CmnDialogSave.Title = "出力先の先生順テキストデータファイル名を指定"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.DefaultExt = ".txt"
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".txt"
                    MainForm.Instance.CmnDialogSave.FilterIndex = 1
                    MainForm.Instance.CmnDialogOpen.Filter = "テキストデータ (*.txt)|*.txt|CSV形式データ (*.csv)|*.csv|すべてのファイル (*.*)|*.*"
                    MainForm.Instance.CmnDialogSave.Filter = "テキストデータ (*.txt)|*.txt|CSV形式データ (*.csv)|*.csv|すべてのファイル (*.*)|*.*"
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = False
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = False
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    MainForm.Instance.CmnDialogSave.OverwritePrompt = True
                    If MainForm.Instance.CmnDialogSave.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogOpen.FileName = MainForm.Instance.CmnDialogSave.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector -12 offers both formats and starts on the entry that matches the given
                ' name. For example, out.ide sets DefaultExt ".ide" and FilterIndex 2, the .ide
                ' entry, while out.idex or an empty name sets ".idex" and index 1.
                Case -12
                    '.ide or .idex
                    '付加ファイルを分けて出力用（シリーズ対応）
                    MainForm.Instance.CmnDialogOpen.Title = "分割して出力する先のファイル名を指定"
                    MainForm.Instance.CmnDialogSave.Title = "分割して出力する先のファイル名を指定"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.Filter = "時間割データ (*.idex)|*.idex|時間割データ (*.ide)|*.ide"
                    MainForm.Instance.CmnDialogSave.Filter = "時間割データ (*.idex)|*.idex|時間割データ (*.ide)|*.ide"
                    '標準で .idex とする
                    If strFilename IsNot Nothing AndAlso strFilename <> "" AndAlso System.IO.Path.GetExtension(strFilename) = ".ide" Then
                        ' GetExtension keeps the leading dot, so this assigns ".ide", the only
                        ' value the condition above lets through.
                        MainForm.Instance.CmnDialogSave.DefaultExt = System.IO.Path.GetExtension(strFilename)
                        MainForm.Instance.CmnDialogSave.FilterIndex = 2
                    Else
                        MainForm.Instance.CmnDialogSave.DefaultExt = ".idex"
                        MainForm.Instance.CmnDialogSave.FilterIndex = 1
                    End If
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = True
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = True
                    MainForm.Instance.CmnDialogSave.OverwritePrompt = True
                    ' Like 13 and 14, this call passes no owner. CmnDialogSave.CheckPathExists is
                    ' not set here, so it keeps whatever value the dialog already had, for example
                    ' True after a -2 or -20 call.
                    If MainForm.Instance.CmnDialogSave.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogOpen.FileName = MainForm.Instance.CmnDialogSave.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
                ' Selector -16 saves an .html or .htm file but leaves FilterIndex as it is. After
                ' a -12 call that set index 2, this dialog therefore starts on the .htm entry.
                Case -16
                    'HTML形式データ書き込み
                    MainForm.Instance.CmnDialogOpen.Title = "出力先のHTMLファイル名を指定"
                    MainForm.Instance.CmnDialogSave.Title = "出力先のHTMLファイル名を指定"
                    MainForm.Instance.CmnDialogOpen.FileName = strFilename
                    MainForm.Instance.CmnDialogSave.FileName = strFilename
                    MainForm.Instance.CmnDialogOpen.DefaultExt = ".html"
                    MainForm.Instance.CmnDialogSave.DefaultExt = ".html"
                    MainForm.Instance.CmnDialogOpen.Filter = "HTML形式データ (*.html)|*.html|HTML形式データ (*.htm)|*.htm|すべてのファイル (*.*)|*.*"
                    MainForm.Instance.CmnDialogSave.Filter = "HTML形式データ (*.html)|*.html|HTML形式データ (*.htm)|*.htm|すべてのファイル (*.*)|*.*"
                    MainForm.Instance.CmnDialogOpen.CheckFileExists = False
                    MainForm.Instance.CmnDialogOpen.CheckPathExists = False
                    MainForm.Instance.CmnDialogOpen.ShowReadOnly = False
                    MainForm.Instance.CmnDialogSave.OverwritePrompt = True
                    If MainForm.Instance.CmnDialogSave.ShowDialog(MainForm.Instance) = Windows.Forms.DialogResult.Cancel Then
                        fstrGetPathName = ""
                    Else
                        MainForm.Instance.CmnDialogOpen.FileName = MainForm.Instance.CmnDialogSave.FileName
                        fstrGetPathName = MainForm.Instance.CmnDialogOpen.FileName
                    End If
            End Select
            ' This reads CmnDialogOpen.FileName, not the return value, so the save cases copy
            ' their chosen name into it first. After a cancel it still holds the preset name, so
            ' gstrGetPath and gstrGetFile are filled even when the return value is empty.
            SeparatePathAndFile(MainForm.Instance.CmnDialogOpen.FileName, gstrGetPath, gstrGetFile)
        Catch ex As Exception
            ' Any exception from configuring or showing a dialog ends here. The result is empty,
            ' the folder falls back to the process current directory, and the file name falls back
            ' to strFilename, including any rewrite made by case -2.
            gstrGetPath = CurDir()
            ' strFilename is copied whole, so when it contains a folder, gstrGetFile holds the
            ' full path rather than only a file name.
            gstrGetFile = strFilename
            ' The explicit Return gives an empty string even when the dialog had already produced
            ' a name. If the split after the Select throws, the chosen path is dropped and only
            ' the fallbacks above remain.
            Return ""
        End Try
    End Function
End Module
End Namespace
