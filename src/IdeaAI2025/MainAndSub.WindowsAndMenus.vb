' Holds shared helpers for the MDI main window. They open the help PDF, or bring forward a viewer
' already showing it, by searching for a process name saved from an earlier start. They enable,
' disable or close MDI child forms, and they set each menu item's Enabled and Checked state from
' the mode flag. They also turn a day-by-hour integer grid into a fixed-width string and back. The
' close routines set ForceCloseAll to True while they run and back to False when done, and
' fstriNMExpand only reads correctly when gintDay and gintHour match their values at compression.
Option Strict Off
Option Explicit On
Imports System.IO

Namespace IdeaAI2025
Partial Module MainAndSub

    ''' <summary>
    ''' subMenuSET enables the five designated-list menu items in mode 2 only when this is at least
    ''' 5.
    ''' </summary>
    Public gintUsers As Integer     '직원별에서 직원 수
    ''' <summary>
    ''' The close routines below set this to True before closing children and back to False
    ''' afterwards, so it reads True only while one of them is running.
    ''' </summary>
    Public ForceCloseAll As Boolean 'すべてのフォームを閉じる処理中

    'ヘルプを開く処理のサブルーチン
    Public Sub subHELPOpen(ByVal iD As String)

        ' Any exception in the file check, the search or the start lands in the outer Catch, which
        ' clears PRCHelp and shows an error message instead of propagating.
        Try
            'ファイルが存在するかのチェック

            '詳細ガイドのファイルを使用
            If File.Exists(GstrAplPath & "\詳細ガイド.pdf") = False Then
                MessageBox.Show(MainForm.Instance, "ヘルプ用のファイルが見つかりません。再インストールにより復旧してください。")
                Exit Sub
            End If

            ' An empty name means no viewer process has been recorded, so the search is skipped
            ' and a new viewer is started.
            If Not GstrNameOfHelpP = "" Then

                Dim processes() As System.Diagnostics.Process
                Dim ia As Integer

                ' Every process with the recorded name is returned, but only one whose main window
                ' title contains the PDF file name counts as showing the guide.
                processes = System.Diagnostics.Process.GetProcessesByName(GstrNameOfHelpP)
                '起動しているアプリケーションの数だけループする
                For ia = 0 To processes.Length - 1
                    'アプリケーション名の一部が一致するか調べる
                    If processes(ia).MainWindowTitle.Contains("詳細ガイド.pdf") Then
                        'タスク名を指定してアクティブにする
                        AppActivate(processes(ia).Id)
                        ' Returning here means no second viewer is started while one already shows
                        ' the guide.
                        Exit Sub
                    End If
                Next ia

            End If

            ' The process object is kept in PRCHelp, and the Catch clears it if starting fails.
            PRCHelp = New System.Diagnostics.Process

            '詳細ガイドのファイルを使用
            PINFHelp = New System.Diagnostics.ProcessStartInfo(GstrAplPath & "\詳細ガイド.pdf")

            PINFHelp.WindowStyle = ProcessWindowStyle.Normal
            PRCHelp.StartInfo = PINFHelp
            PRCHelp.Start()

            ' If reading the process name or saving it throws, the error is ignored, so the help
            ' stays open and no message is shown.
            Try
                'ヘルプを開いたプロセスの名前を保存
                GstrNameOfHelpP = PRCHelp.ProcessName
                ' SaveSetting stores the name in the per-user application settings under
                ' ideaAI2025T, USER, NameOfHelp, so it outlives this session.
                SaveSetting(appname:="ideaAI2025T", section:="USER", key:="NameOfHelp", setting:=GstrNameOfHelpP)

            Catch ex As Exception

            End Try

        Catch ex As Exception

            'エラー処理
            'オブジェクトの取得をクリアする
            PRCHelp = Nothing
            MessageBox.Show(MainForm.Instance, "ヘルプを開けませんでした。実行中にエラーが発生しました。")

        End Try

    End Sub

    'Enabledプロパティを一括して変更するメソッド
    Public Function subEnabledAll(ByRef inST As Boolean) As Integer
        Dim aobj As Form

        ' Only children of the main form are touched, and a child named MainForm or already
        ' disposed is skipped.
        For Each aobj In MainForm.Instance.MdiChildren
            If "MainForm" <> aobj.Name Then
                If Not aobj.IsDisposed Then
                    aobj.Enabled = inST
                End If
            End If
        Next
        ' Counts every open form in the application, not only MDI children, minus one; with the
        ' main window and three other forms open it returns 3.
        Return System.Windows.Forms.Application.OpenForms.Count - 1
    End Function

    'Windows開きなおしルーチン
    Public Function subUNLoadAll() As Integer
        ' Raised before any child is touched and lowered only after the close loop ends.
        ForceCloseAll = True

        ' Every MDI child is disabled first, so none takes input while the loop below closes them
        ' one by one.
        Array.ForEach(MainForm.Instance.MdiChildren, Sub(Aform As Form) Aform.Enabled = False)
Re_Check:
        ' Closing a form removes it from OpenForms while the For Each is running over it, so after
        ' each Close the loop runs DoEvents and starts over from the top. It ends only when no
        ' visible form other than the main window remains.
        For Each aobj As Form In System.Windows.Forms.Application.OpenForms
            ' Checks by reference, so the main window is kept whatever its Name; hidden forms are
            ' never closed here.
            If MainForm.Instance IsNot aobj Then
                If aobj.Visible Then
                    aobj.Close()
                    Application.DoEvents()
                    GoTo Re_Check
                End If
            End If
        Next
        ForceCloseAll = False

        ' The result still counts any hidden forms left open, minus one for the main window.
        Return System.Windows.Forms.Application.OpenForms.Count - 1
    End Function

    Public Function subUNLoadAllWithOutAI() As Integer
        On Error Resume Next
        ForceCloseAll = True

        ' MdiChildren returns an array, so closing children inside Array.ForEach does not change
        ' the collection being walked.
        Array.ForEach(MainForm.Instance.MdiChildren, Sub(aobj As Form)

                                                         If "MainForm" <> aobj.Name Then
                                                             ' frmTenall2 is kept open only while gintSINTYOK is
                                                             ' 1, and is restored to a normal window instead.
                                                             ' Every other child except one named MainForm is
                                                             ' closed.
                                                             If Not (gintSINTYOK = 1 And "frmTenall2" = aobj.Name) Then
                                                                 aobj.Close()
                                                             Else
                                                                 aobj.WindowState = FormWindowState.Normal
                                                             End If
                                                         End If
                                                     End Sub)

        ForceCloseAll = False

        Return System.Windows.Forms.Application.OpenForms.Count - 1
    End Function

    Public Sub subUNLoadSetteiTOnly()
        On Error Resume Next
        ForceCloseAll = True

        Array.ForEach(MainForm.Instance.MdiChildren, Sub(aobj As Form)

                                                         ' Only the child that is the same object as
                                                         ' PrnSetT.Instance is closed; if that instance is
                                                         ' not an MDI child of the main form, nothing is
                                                         ' closed.
                                                         If MainForm.Instance IsNot aobj And PrnSetT.Instance Is aobj Then
                                                             If aobj.IsDisposed = False Then
                                                                 aobj.Close()
                                                             End If
                                                         End If
                                                     End Sub)
        ForceCloseAll = False
        GC.Collect()
    End Sub

    'Windows開きなおしルーチン
    Public Function subUNLoadWithoutME(ByVal strMe As String) As Integer
        On Error Resume Next
        ForceCloseAll = True

        Array.ForEach(MainForm.Instance.MdiChildren, Sub(aobj As Form)

                                                         ' The test uses Is, so a child is left open only
                                                         ' when its Name is the very same String object as
                                                         ' strMe.
                                                         If Not aobj.Name Is strMe Then
                                                             If aobj.IsDisposed = False Then
                                                                 aobj.Close()
                                                             End If
                                                         End If
                                                     End Sub)

        ForceCloseAll = False
        GC.Collect()

        Return System.Windows.Forms.Application.OpenForms.Count - 1
    End Function

    'メニュー制御サブルーチン
    Public Sub subMenuSET()

        ' If one assignment fails, execution moves on to the next, so the remaining menu items
        ' still get their state.
        On Error Resume Next

        ' Modes 0 to 3 are handled; any other value leaves every menu item as it was.
        Select Case gintModeFLG

            ' Start state: only File, New, Open and Exit are enabled. The Itte undo and clear
            ' items are left as they were.
            Case 0 ''開始
                MainForm.Instance.menuFile.Enabled = True           'ファイル
                MainForm.Instance.menuShinki.Enabled = True        '新規
                MainForm.Instance.menuOpen.Enabled = True          '開く
                MainForm.Instance.menuSave.Enabled = False           '上書き保存
                MainForm.Instance.menuSaveAs.Enabled = False        '名前を付けて保存
                MainForm.Instance.menuSaveAuto.Enabled = False        '上書き保存
                MainForm.Instance.menuInsatuS.Enabled = False           '印刷
                MainForm.Instance.menuTools.Enabled = False           '印刷
                MainForm.Instance.menuTEXTS.Enabled = False           'Export
                MainForm.Instance.menuhtmlS.Enabled = False           'Export
                MainForm.Instance.menuEnd.Enabled = True           '終了
                MainForm.Instance.menuItte.Enabled = False           '印刷

                MainForm.Instance.menuSettei.Enabled = False         '決まり事管理
                MainForm.Instance.menuITIRAN0.Enabled = False          '一覧表
                MainForm.Instance.menuShiteiITIRAN.Enabled = False    '指定一覧表
                MainForm.Instance.menuShiteiNo1.Enabled = False       '指定一覧表１
                MainForm.Instance.menuShiteiNo2.Enabled = False       '指定一覧表２
                MainForm.Instance.menuShiteiNo3.Enabled = False       '指定一覧表３
                MainForm.Instance.menuShiteiNo4.Enabled = False       '指定一覧表４

                MainForm.Instance.window.Enabled = False            'Windows
                MainForm.Instance.menuMake.Enabled = False          'シフト表の作成

            ' Same as mode 0, except that the File menu is disabled and the Windows menu is
            ' enabled.
            Case 1 ''開始
                MainForm.Instance.menuFile.Enabled = False           'ファイル
                MainForm.Instance.menuShinki.Enabled = True        '新規
                MainForm.Instance.menuOpen.Enabled = True           '開く
                MainForm.Instance.menuSave.Enabled = False           '上書き保存
                MainForm.Instance.menuSaveAs.Enabled = False           '名前を付けて保存
                MainForm.Instance.menuSaveAuto.Enabled = False           '上書き保存
                MainForm.Instance.menuTools.Enabled = False           '印刷
                MainForm.Instance.menuInsatuS.Enabled = False           '印刷
                MainForm.Instance.menuTEXTS.Enabled = False           'Export
                MainForm.Instance.menuhtmlS.Enabled = False           'Export
                MainForm.Instance.menuEnd.Enabled = True           '終了

                MainForm.Instance.menuSettei.Enabled = False       '決まり事管理
                MainForm.Instance.menuITIRAN0.Enabled = False          '一覧表
                MainForm.Instance.menuShiteiITIRAN.Enabled = False    '指定一覧表
                MainForm.Instance.menuShiteiNo1.Enabled = False       '指定一覧表１
                MainForm.Instance.menuShiteiNo2.Enabled = False       '指定一覧表２
                MainForm.Instance.menuShiteiNo3.Enabled = False       '指定一覧表３
                MainForm.Instance.menuShiteiNo4.Enabled = False       '指定一覧表４

                MainForm.Instance.window.Enabled = True            'Windows
                MainForm.Instance.menuItte.Enabled = False           '印刷
                MainForm.Instance.menuMake.Enabled = False           'シフト表の作成

            ' Every main menu is enabled, and the Itte sub-items then follow ItteModosi's flags.
            Case 2 'シフト作成
                MainForm.Instance.menuFile.Enabled = True           'ファイル
                MainForm.Instance.menuShinki.Enabled = True        '新規
                MainForm.Instance.menuOpen.Enabled = True           '開く
                MainForm.Instance.menuSave.Enabled = True           '上書き保存
                MainForm.Instance.menuSaveAs.Enabled = True           '上書き保存
                MainForm.Instance.menuSaveAuto.Enabled = True           '上書き保存
                MainForm.Instance.menuInsatuS.Enabled = True           '印刷
                MainForm.Instance.menuTEXTS.Enabled = True           'Export
                MainForm.Instance.menuTools.Enabled = True           '印刷
                MainForm.Instance.menuhtmlS.Enabled = True           'Export
                MainForm.Instance.menuEnd.Enabled = True           '終了
                MainForm.Instance.menuItte.Enabled = True          '１勤一覧表印刷
                ' For gintItteFLG 0, Not is checked and undo and clear are disabled. For 2, Little
                ' is checked. Any other value clears both checks. In both of these last two cases,
                ' undo and clear are enabled only while ItteCount is above zero.
                If ItteModosi.gintItteFLG = 0 Then
                    MainForm.Instance.menuItteModosi.Enabled = False          '１勤一覧表印刷
                    MainForm.Instance.menuIttecls.Enabled = False          '１勤一覧表印刷
                    MainForm.Instance.menuItteLittle.Checked = False
                    MainForm.Instance.menuItteNot.Checked = True
                Else
                    If ItteModosi.gintItteFLG = 2 Then
                        MainForm.Instance.menuItteLittle.Checked = True
                        MainForm.Instance.menuItteNot.Checked = False
                        If ItteModosi.ItteCount > 0 Then
                            MainForm.Instance.menuItteModosi.Enabled = True          '１勤一覧表印刷
                            MainForm.Instance.menuIttecls.Enabled = True          '１勤一覧表印刷
                        Else
                            MainForm.Instance.menuItteModosi.Enabled = False          '１勤一覧表印刷
                            MainForm.Instance.menuIttecls.Enabled = False          '１勤一覧表印刷
                        End If
                    Else
                        MainForm.Instance.menuItteLittle.Checked = False
                        MainForm.Instance.menuItteNot.Checked = False
                        If ItteModosi.ItteCount > 0 Then
                            MainForm.Instance.menuItteModosi.Enabled = True          '１勤一覧表印刷
                            MainForm.Instance.menuIttecls.Enabled = True          '１勤一覧表印刷
                        Else
                            MainForm.Instance.menuItteModosi.Enabled = False          '１勤一覧表印刷
                            MainForm.Instance.menuIttecls.Enabled = False          '１勤一覧表印刷
                        End If
                    End If
                End If
                ' View values 0, 1 and 2 set the pair of checks to none, View or ViewAll; any
                ' other value leaves both checks as they were.
                If ItteModosi.gintItteView = 0 Then
                    MainForm.Instance.menuItteView.Checked = False          '印刷
                    MainForm.Instance.menuItteViewAll.Checked = False          '印刷
                Else
                    If ItteModosi.gintItteView = 1 Then
                        MainForm.Instance.menuItteView.Checked = True          '印刷
                        MainForm.Instance.menuItteViewAll.Checked = False          '印刷
                    Else
                        If ItteModosi.gintItteView = 2 Then
                            MainForm.Instance.menuItteView.Checked = False          '印刷
                            MainForm.Instance.menuItteViewAll.Checked = True          '印刷
                        End If
                    End If
                End If
                MainForm.Instance.menuSettei.Enabled = True         '決まり事管理
                MainForm.Instance.menuITIRAN0.Enabled = True          '一覧表
                ' Below five the designated-list items are not disabled here; they keep whatever
                ' state an earlier mode gave them, for example False after mode 0, 1 or 3.
                If gintUsers >= 5 Then      '体験版5名制限
                    MainForm.Instance.menuShiteiITIRAN.Enabled = True    '指定一覧表
                End If
                If gintUsers >= 5 Then      '体験版5名制限
                    MainForm.Instance.menuShiteiNo1.Enabled = True       '指定一覧表１
                End If
                If gintUsers >= 5 Then      '体験版5名制限
                    MainForm.Instance.menuShiteiNo2.Enabled = True       '指定一覧表２
                End If
                If gintUsers >= 5 Then      '体験版5名制限
                    MainForm.Instance.menuShiteiNo3.Enabled = True       '指定一覧表３
                End If
                If gintUsers >= 5 Then      '体験版5名制限
                    MainForm.Instance.menuShiteiNo4.Enabled = True       '指定一覧表４
                End If

                MainForm.Instance.window.Enabled = True            'Windows
                MainForm.Instance.menuMake.Enabled = True          'シフト表の作成

            ' Confirmed state: saving, printing and export stay enabled, while File, Tools,
            ' settings, all list menus, Itte, Windows and Make are disabled.
            Case 3 '確定
                MainForm.Instance.menuFile.Enabled = False           'ファイル
                MainForm.Instance.menuShinki.Enabled = True        '新規
                MainForm.Instance.menuOpen.Enabled = True           '開く
                MainForm.Instance.menuSave.Enabled = True           '上書き保存
                MainForm.Instance.menuSaveAs.Enabled = True           '上書き保存
                MainForm.Instance.menuSaveAuto.Enabled = True           '上書き保存
                MainForm.Instance.menuInsatuS.Enabled = True           '印刷
                MainForm.Instance.menuTools.Enabled = False           '印刷
                MainForm.Instance.menuTEXTS.Enabled = True           'Export
                MainForm.Instance.menuhtmlS.Enabled = True           'Export
                MainForm.Instance.menuEnd.Enabled = True           '終了

                MainForm.Instance.menuSettei.Enabled = False         '決まり事管理
                MainForm.Instance.menuITIRAN0.Enabled = False          '一覧表
                MainForm.Instance.menuShiteiITIRAN.Enabled = False    '指定一覧表
                MainForm.Instance.menuShiteiNo1.Enabled = False       '指定一覧表１
                MainForm.Instance.menuShiteiNo2.Enabled = False       '指定一覧表２
                MainForm.Instance.menuShiteiNo3.Enabled = False       '指定一覧表３
                MainForm.Instance.menuShiteiNo4.Enabled = False       '指定一覧表４
                MainForm.Instance.menuItte.Enabled = False 'シフト表の作成

                MainForm.Instance.window.Enabled = False            'Windows
                MainForm.Instance.menuMake.Enabled = False          'シフト表の作成

        End Select

    End Sub


    'データ圧縮
    Public Function fstriNMComp(ByRef InTBL As AssignmentGrid) As String
        ' Writes each day row 0 to gintDay as two-digit hour fields 0 to gintHour followed by "-",
        ' then "CJ" and row 0's hours 0 to 16. For gintDay=1, gintHour=1 and rows (3,12),(0,7),
        ' this gives "0312-0007-CJ" plus 34 digits.
        Dim i, j As Integer
        Dim strRet As String

        strRet = ""

        '人数がきまり
        For i = 0 To gintDay
            '時間のループ
            For j = 0 To gintHour
                ' The format pads to at least two digits. Fields keep the two-character width that
                ' fstriNMExpand reads only for values 0 to 99; 100 or -5 produce three characters.
                strRet = strRet & String.Format("{0:00}", InTBL.iNM(i, j))
            Next j
            strRet = strRet & "-"
        Next i

        ' The "CJ" marker plus 17 two-digit fields makes a 36-character trailer, which
        ' fstriNMExpand finds with Right(inST, 36).
        strRet = strRet & "CJ"


        ' Always 17 fields from row 0, whatever gintHour is, so iNM's second dimension must reach
        ' index 16.
        For j = 0 To 16
            strRet = strRet & String.Format("{0:00}", InTBL.iNM(0, j))
        Next

        Return strRet
    End Function

    'データ圧縮
    Public Function fstriNMComp(ByRef InTBL(,) As Integer) As String
        ' Produces exactly the same string as the AssignmentGrid overload for the same values,
        ' reading a plain two-dimensional array instead.
        Dim i, j As Integer
        Dim strRet As String

        strRet = ""

        '人数がきまり
        For i = 0 To gintDay
            '時間のループ
            For j = 0 To gintHour
                strRet = strRet & String.Format("{0:00}", InTBL(i, j))
            Next j
            strRet = strRet & "-"
        Next i

        strRet = strRet & "CJ"


        ' Needs InTBL's second dimension to reach 16, as in the other overload.
        For j = 0 To 16
            strRet = strRet & String.Format("{0:00}", InTBL(0, j))
        Next

        Return strRet
    End Function


    '決まり時間データを展開
    Public Function fstriNMExpand(ByVal inST As String) As AssignmentGrid
        Dim ptt As AssignmentGrid
        Dim strWork As String
        Dim pStart As Integer
        Dim i, j As Integer


        ' The grid is created before the Try, so a caller always gets a grid back even when
        ' parsing fails partway through.
        ptt = New AssignmentGrid(True)

        ' Any exception is swallowed, and the grid is returned with only the cells filled before
        ' the failure.
        Try
            ' Mid is 1-based, so the first field starts at character 1.
            pStart = 1

            '人数がきまり
            For i = 0 To gintDay
                '時間のループ
                For j = 0 To gintHour
                    ' Val of a short or empty slice is 0, so a string shorter than expected leaves
                    ' zeros in the remaining cells; "03" reads as 3.
                    ptt.iNM(i, j) = CInt(Val(Mid(inST, pStart, 2)))
                    pStart = pStart + 2
                Next j
                ' Skips the "-" that closes each day row, so the next day starts at the right
                ' column.
                pStart = pStart + 1
            Next i

            ' The last 36 characters are the trailer, "CJ" plus 17 two-character fields, when the
            ' string came from fstriNMComp.
            strWork = Right(inST, 36)

            ' Only when the marker is present are row 0's hours 0 to 16 overwritten from the
            ' trailer; otherwise row 0 keeps the values read from the body.
            If Left(strWork, 2) = "CJ" Then
                '人数のみのデータを摘出
                pStart = 3
                For j = 0 To 16
                    ptt.iNM(0, j) = CInt(Val(Mid(strWork, pStart, 2)))
                    pStart = pStart + 2
                Next j
            End If

        Catch ex As Exception

        End Try

        Return ptt

    End Function

End Module
End Namespace
