' Holds the shared user and name-display globals together with the startup and refresh routines.
' Main sets display metrics and calls fiRegCheck, ending the process on 0. It then runs subInitTBL
' on a second thread while it loads image resources, and joins that thread before use. Next it
' opens a file given as the first command-line argument, reads registration through subGetReg, and
' shows or hides menu items by gintUsers. Finally it shows the main form and, when no argument was
' given, a startup dialog. After a file loads, SetREPandTena sets the menu mode and opens the
' report windows. The remaining routines page guide messages, tally per-teacher counts into
' Tjikan, and repaint open child forms by name.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileSystem
Imports Microsoft.VisualBasic.Interaction
Namespace IdeaAI2025

Partial Module MainAndSub
    Public gstrUserID As String '利用者のcode
    Public GStrUSERLicence As String 'ライセンスの種類
    Public gstrUserName As String 'ユーザー名（英）
    Public gstrUserCName As String 'ユーザー名（漢字）
    Public Lslist() As Integer
    Public gstrCSVReg As String 'CSVファイルの登録済みファイル
    Public gstrPrtReg As String '印刷の登録済みファイル


    Public gintSTANI As Integer
    Public gstrSNAME As String
    Public gstrSNAME1 As String '生徒略称
    Public gstrSNAME2 As String '生徒正式名
    Public gintSansyo As Integer
    Public gintSNameSS As Integer
    Public gintSNameSFlg As Integer
    Public gintSNameNFlg As Integer
    Public gintJTANI As Integer
    Public gstrSJNAME As String '授業略称表示
    Public gintJNameJJ As Integer '授業名
    Public gintJNameSFlg As Integer
    Public gintJNameNFlg As Integer

    Public gintKTANI() As Integer
    Public gstrKJNAME As String
    Public gintKNameJJ As Integer '担当者名
    Public gintKNameSFlg As Integer
    Public gintKNameNFlg As Integer

    Public gintDisp2 As Integer '２画の表示
    Public VoiceGuideEnabled As Boolean = True


    ''' <summary>
    ''' gintGuideFLG is both the message count and the on/off switch (0 = off). gintGuideNum is a
    ''' 1-based cursor that wraps after the last message. While more messages remain, each OK
    ''' recurses to show the next one, and the last message sets the flag to 0 so later calls return
    ''' at once. For example, with FLG = 3 and Num = 0, the calls show messages 1 and 2 as
    ''' "continued", then show 3 and switch guidance off.
    ''' </summary>
    Public Sub subGuideMES()
        Dim strMES As String
        If gintGuideFLG = 0 Then Exit Sub
        strMES = "ガイドメッセージ"
        If gintGuideFLG = gintGuideNum Then
            gintGuideNum = 1
        Else
            gintGuideNum = gintGuideNum + 1
        End If
        ' An empty message text shows only a generic prompt, and the cursor still advances.
        If gstrGuideMES(gintGuideNum) = "" Then
            MessageBox.Show(MainForm.Instance, "情報表示を確認して下さい", strMES)
        Else
            If gintGuideFLG > gintGuideNum And gstrGuideMES(gintGuideNum) <> "" Then
                strMES = "ガイドメッセージ(続きあり)"
                If (MessageBox.Show(MainForm.Instance, gstrGuideMES(gintGuideNum) & vbCr & vbCr & "ガイドメッセージが不要な場合は、[設定と表示]-[オプション]-[表示＆その他オプション］で、「初心者用ガイドメッセージを表示する」のチェックを外します", strMES)) = System.Windows.Forms.DialogResult.OK Then

                    Call subGuideMES()
                End If
            Else
                MessageBox.Show(MainForm.Instance, gstrGuideMES(gintGuideNum) & vbCr & vbCr & "ガイドメッセージが不要な場合は、[設定と表示]-[オプション]-[表示＆その他オプション］で、「初心者用ガイドメッセージを表示する」のチェックを外します", strMES)
                gintGuideFLG = 0 '終了
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds Tjikan from zero for teachers 1..gintTeach. Column 0 holds the total, and columns 1
    ''' and 2 split it by the category that fintLjikanT returns for each day/hour cell. Categories 2
    ''' to 4 count only while gintLCNT and/or gintLSPCNT are 0. With the stored defaults (0 and 1),
    ''' categories 1 and 2 count but 3 and 4 do not.
    ''' </summary>
    Public Sub CountTjikan()
        Dim wlngT, wlngH, wlngD As Integer
        Try
            ' The array is resized before the early exit, so it exists and is all zero even when
            ' there are no teachers, days or hours.
            ReDim Tjikan(gintTeach + 1, 2)
            If gintTeach <= 0 Or gintDay <= 0 Or gintHour <= 0 Then
                Exit Sub
            End If
            For wlngT = 1 To gintTeach
                For wlngD = 1 To gintDay
                    For wlngH = 1 To gintHour
                        Select Case fintLjikanT(InTeach2020(wlngT).DDHH(wlngD, wlngH), wlngT)
                            Case 1
                                Tjikan(wlngT, 1) = Tjikan(wlngT, 1) + 1
                                Tjikan(wlngT, 0) = Tjikan(wlngT, 0) + 1
                            Case 2
                                If gintLCNT = 0 Then
                                    Tjikan(wlngT, 2) = Tjikan(wlngT, 2) + 1
                                    Tjikan(wlngT, 0) = Tjikan(wlngT, 0) + 1
                                End If
                            Case 3
                                If gintLSPCNT = 0 Then
                                    Tjikan(wlngT, 1) = Tjikan(wlngT, 1) + 1
                                    Tjikan(wlngT, 0) = Tjikan(wlngT, 0) + 1
                                End If
                            Case 4
                                If gintLCNT = 0 AndAlso gintLSPCNT = 0 Then
                                    Tjikan(wlngT, 2) = Tjikan(wlngT, 2) + 1
                                    Tjikan(wlngT, 0) = Tjikan(wlngT, 0) + 1
                                End If
                            Case Else
                        End Select
                    Next
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' frm is declared Object, so Name and the paint calls are resolved at run time. A frmTeachJA
    ''' child is painted through its shared Instance, and a frmTeachJS child is painted through the
    ''' child itself.
    ''' </summary>
    Public Sub UpdateTJAJS()
        Dim frm As Object
        For Each frm In MainForm.Instance.MdiChildren
            If frm.Name = "frmTeachJA" Then
                frmTeachJA.Instance.frmTeachJA_Paint(frm)
            ElseIf frm.Name = "frmTeachJS" Then
                Call frm.frmTeachJS_Paint(frm)
            End If
        Next frm
    End Sub
    ''' <summary>
    ''' This is the class-side counterpart of UpdateTJAJS, with the same late-bound name check and
    ''' the same paint dispatch.
    ''' </summary>
    Public Sub updateCJAJS()
        Dim frm As Object
        For Each frm In MainForm.Instance.MdiChildren
            If frm.Name = "frmClassJA" Then
                frmClassJA.Instance.frmClassJA_Paint(frm)
            ElseIf frm.Name = "frmClassJS" Then
                Call frm.frmClassJS_Paint(frm)
            End If
        Next frm
    End Sub
    Public Sub Main()
        '表示倍率を設定
        gstrAplPath = "Z:ﾁﾆ\"
        gintCores = Environment.ProcessorCount
        ' This ratio scales to a 12-unit font. For example, a default font height of 15 gives 0.8,
        ' and a height of 12 gives 1.0.
        GSngSysFntHRatio = 12 / System.Drawing.SystemFonts.DefaultFont.Height 'Freesample用にフォントの大きさを調整する
        gintResolution = Screen.PrimaryScreen.Bounds.Width

        '初期登録チェック 登録されていない場合の対応
        If fiRegCheck() = 0 Then
            ' End stops the process at once, so nothing after this runs on a failed registration.
            MessageBox.Show(MainForm.Instance, "ユーザー登録が正しく行われていません。再度ｾｯﾄｱｯﾌﾟを行ってください。", "エラーメッセージ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End If
        Dim thd As Threading.Thread
        Dim wintCnt As Integer
        ' subInitTBL runs in parallel with the resource loading below. Main joins this thread
        ' before the tables are read and the file argument is opened.
        thd = New Threading.Thread(AddressOf subInitTBL)
        thd.Start()
        ' Loads 64 resources named "New_Mark_0" to "New_Mark_63". The next loop loads two sets of
        ' eight whose names end in 1 to 8, stored at indices 0 to 7 (for example, index 0 gets
        ' "i2000m1").
        For wintCnt = 0 To 63
            ClsO(wintCnt) = My.Resources.ResourceManager.GetObject("New_Mark_" & wintCnt.ToString)
        Next
        For wintCnt = 0 To 7
            SinG(wintCnt) = My.Resources.ResourceManager.GetObject("i2000m" & (wintCnt + 1).ToString)
            SinK(wintCnt) = My.Resources.ResourceManager.GetObject("i2000n" & (wintCnt + 1).ToString)
        Next
        PictIcnDrg = New Cursor(My.Resources._2003point2.Handle)
        PictIcnMou = Cursors.Default
        thd.Join()
        'Initialize
        Try
            'ファイルを開く
            Call RefreshTenatblV_Shitei()
            TenaAflg = 0
            ' The guide-message flags are read again under a different application name with
            ' default 0. This replaces the values fiRegCheck loaded.
            gintGuideMSG = GetSetting("quaneVan", "OPTION", "GUIDEMSG", CStr(0))
            gintGuideMSGB = GetSetting("quaneVan", "OPTION", "GUIDEMSGB", CStr(0))
            Try
                ' Makes the application folder current when it exists. Any failure to switch the
                ' drive or folder is ignored.
                If System.IO.Directory.Exists(gstrAplPath) Then
                    ChDrive(gstrAplPath)
                    ChDir(gstrAplPath)
                End If
            Catch ex As Exception

            End Try
            GBolPrinter = True
            TeianYSize = 0
            JyugyoYSize = 0
            SentakYSize = 0   '1行上にしたので　行っ上の項目削除
            Dim filePath1 As String
            Dim strData() As String = Environment.GetCommandLineArgs() 'これが起動コマンドライン引数を取得する手段
            ' Element 0 is the executable, so element 1 is the first argument. All quotes are
            ' stripped here, which means the two quote checks that follow find none.
            If Not strData Is Nothing AndAlso strData.Length > 1 AndAlso Not strData(1) Is Nothing AndAlso strData(1) <> "" Then
                filePath1 = VB.Trim(strData(1).Replace("""", "").Trim)
                If VB.Left(filePath1, 1) = """" Then Mid(filePath1, 1, 1) = " "
                If VB.Right(filePath1, 1) = """" Then filePath1 = VB.Left(filePath1, Len(filePath1) - 1)
                filePath1 = VB.Trim(filePath1)
                If FileExists(filePath1) Then '起動時ファイル指定チェック
                    SeparatePathAndFile(VB.Trim(filePath1), gstrDataPathName, gstrDataFileName)
                    gstrDESTPATH = VB.Trim(filePath1)
                    ' The extension test ignores case and matches names ending in "ide" or "idex".
                    If (VB.LCase(VB.Right(Trim(gstrDataFileName), 3)) = "ide") OrElse (VB.LCase(VB.Right(Trim(gstrDataFileName), 4)) = "idex") Then
                        ' funGetIdeFile returns 0 on success. On failure the title is marked as an
                        ' error, the mode is reset, and Main returns here. That return skips
                        ' subGetReg, the menu setup and showing the main form.
                        If funGetIdeFile(gstrDESTPATH) = 0 Then
                            MainForm.Instance.Text = "サンプルのＡＩ時間割 2025 Pro 体験版　" & gstrDataFileName
                            subPutRecentFiles(gstrDataPathName & gstrDataFileName)
                        Else
                            MainForm.Instance.Text = "サンプルのＡＩ時間割 2025 Pro 体験版　" & gstrDataFileName & "（エラー）"
                            gstrDESTPATH = ""
                            gintModeFLG = 0
                            Call subMenuSET()
                            Exit Sub
                        End If
                    Else
                        ' Any other extension is loaded through subGetiddFILE. On success the last
                        ' character of the name becomes "e" (for example "x.idd" becomes "x.ide"),
                        ' so the next save uses the newer format. The update flag is set whether
                        ' or not the load succeeded.
                        If subGetiddFILE(gstrDESTPATH, "HCLTSJ") = 0 Then
                            Mid(gstrDataFileName, Len(gstrDataFileName), 1) = "e"
                            MainForm.Instance.Text = "サンプルのＡＩ時間割 2025 Pro 体験版　" & gstrDataFileName
                            MessageBox.Show(MainForm.Instance, "このデータを新たに保存する際には、新しいファイル形式で保存されます。", "確認")
                        End If
                        gintUpdateFlg = 1
                    End If
                    ' An empty destination path means no usable file, so the name is cleared.
                    ' Otherwise the windows for the loaded file are opened.
                    If gstrDESTPATH = "" Then
                        gstrDataFileName = ""
                    Else
                        Call SetREPandTena()
                    End If
                End If
            End If
            ' A substring test, so both the ".ide" and ".idex" backup names match. The user is
            ' sent straight to Save As.
            If InStr(gstrDataFileName, "自動バックアップ.ide") <> 0 Then
                MessageBox.Show(MainForm.Instance, "自動バックアップファイルを開きました。名前を変えて保存して下さい", "保存して下さい", MessageBoxButtons.OK, MessageBoxIcon.Error)
                MainForm.Instance.menuSaveAs_Click(MainForm.Instance, New System.EventArgs())
            End If

            ' Registration is read before the menus are set, because the menu choice below depends
            ' on gintUsers.
            Call subGetReg(0) '登録情報の取得
            ' Single-user mode (gintUsers = 1) hides these items and all other values show them.
            ' This also overrides the two rewrite items that fiRegCheck set.
            If gintUsers = 1 Then
                '単独使用のメニュー無効化
                MainForm.Instance.menuOptionSP.Visible = False 'オプション設定
                MainForm.Instance.menuSjyugyoA.Visible = False '授業を表示
                MainForm.Instance.menuShiteiITIRAN.Visible = False '自動処理指定一覧(A)
                MainForm.Instance.menuShiteiNo1.Visible = False '自動処理指定1
                MainForm.Instance.menuShiteiNo2.Visible = False '自動処理指定2
                MainForm.Instance.menuShiteiNo3.Visible = False '自動処理指定3
                MainForm.Instance.menuShiteiNo4.Visible = False '自動処理指定4
                MainForm.Instance.menuShiteiITIRAN.Enabled = False '自動処理指定一覧(A)
                MainForm.Instance.menuShiteiNo1.Enabled = False
                MainForm.Instance.menuShiteiNo2.Enabled = False
                MainForm.Instance.menuShiteiNo3.Enabled = False
                MainForm.Instance.menuShiteiNo4.Enabled = False
                MainForm.Instance.menuHAZUSHIDH.Visible = False
                MainForm.Instance.pop1Kakikae.Visible = False '授業の書き変え（収まらないとき）
                MainForm.Instance.pop2Kakikae.Visible = False '授業の書き変え（収まらないとき）
                MainForm.Instance.menuKantanG.Visible = False
                MainForm.Instance.pop2komaDel.Visible = False 'Pop2コマ削除
                MainForm.Instance.Pop1komaDel.Visible = False 'pop1ｺﾏ削除
                MainForm.Instance.Pop1komaAdd.Visible = False 'pop1コマ追加
                MainForm.Instance.Pop2komaAdd.Visible = False 'pop2コマ追加
                MainForm.Instance.menuJSJs.Visible = False '授業数を表示
                MainForm.Instance.ToolsTohgoh.Visible = False 'Tohgoh
                MainForm.Instance.MenuHanZen.Visible = False
                MainForm.Instance.pop1HuriSeigen.Visible = False
                MainForm.Instance.pop1HuriSeigenK.Visible = False
            Else
                '複数使用でのメニュー有効化
                MainForm.Instance.menuOptionSP.Visible = True 'オプション設定
                MainForm.Instance.menuSjyugyoA.Visible = True '授業を表示
                MainForm.Instance.menuShiteiITIRAN.Visible = True '自動処理指定一覧(A)
                MainForm.Instance.menuShiteiNo1.Visible = True '自動処理指定1
                MainForm.Instance.menuShiteiNo2.Visible = True '自動処理指定2
                MainForm.Instance.menuShiteiNo3.Visible = True '自動処理指定3
                MainForm.Instance.menuShiteiNo4.Visible = True
                MainForm.Instance.menuShiteiITIRAN.Enabled = True '自動処理指定一覧(A)
                MainForm.Instance.menuShiteiNo1.Enabled = True
                MainForm.Instance.menuShiteiNo2.Enabled = True
                MainForm.Instance.menuShiteiNo3.Enabled = True
                MainForm.Instance.menuShiteiNo4.Enabled = True
                MainForm.Instance.menuHAZUSHIDH.Visible = True
                MainForm.Instance.pop1Kakikae.Visible = True '授業の書き変え（収まらないとき）
                MainForm.Instance.pop2Kakikae.Visible = True '授業の書き変え（収まらないとき）
                MainForm.Instance.menuKantanG.Visible = True
                MainForm.Instance.pop2komaDel.Visible = True 'Pop2コマ削除
                MainForm.Instance.Pop1komaDel.Visible = True 'pop1ｺﾏ削除
                MainForm.Instance.Pop1komaAdd.Visible = True 'pop1コマ追加
                MainForm.Instance.Pop2komaAdd.Visible = True 'pop2コマ追加
                MainForm.Instance.menuJSJs.Visible = True '授業数を表示
                MainForm.Instance.ToolsTohgoh.Visible = True 'Tohgoh
                MainForm.Instance.MenuHanZen.Visible = True '時間割表全画面表示（半角）
                MainForm.Instance.pop1HuriSeigen.Visible = True
                MainForm.Instance.pop1HuriSeigenK.Visible = True
            End If
            MainForm.Instance.Visible = True
            ' The startup dialog appears only when there is no argument: an empty command line, or
            ' one that matches the executable path once quotes are removed.
            If VB.Trim(System.Environment.CommandLine) = "" OrElse _
                System.Environment.CommandLine.Replace("""", "").Trim = Application.ExecutablePath Then
                If gintUsers = 1 Then
                    frmKidou.Instance.Show(MainForm.Instance)
                Else
                    frmKidouSP.Instance.Show(MainForm.Instance)
                End If
            End If
        Catch ex As Exception
            ' Any startup exception is shown to the user, and Main then returns normally.
            MessageBox.Show(MainForm.Instance, ex.Message, "エラーメッセージ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Puts the menus into mode 2 and titles the window with the loaded file name. A file state of
    ''' 1 opens and paints the report window, and also opens the second window when there is at
    ''' least one lesson and gintAIRENDO is nonzero (stored default 1). Any other file state
    ''' prepares JKantan and shows the test view instead.
    ''' </summary>
    Public Sub SetREPandTena()
        gintModeFLG = 2
        Call subMenuSET()
        MainForm.Instance.Text = "サンプルのＡＩ時間割 2025 Pro 体験版　" & gstrDataFileName
        If GintFileState = 1 Then
            frmAutoReport.Instance.Enabled = True
            frmAutoReport.Instance.Show()
            frmAutoReport.Instance.frmAutoReport_Paint(frmAutoReport.Instance) '時間割表の時
            If (gintJyugyo + gintSJyugyo > 0 And gintAIRENDO <> 0) Then
                frmTenall2.Instance.Show()
                frmTenall2.Instance.WindowState = System.Windows.Forms.FormWindowState.Normal
                frmTenall2.Instance.Enabled = True
            End If
        Else
            Call JKantan.Set_tNen()
            frmTestV.Instance.Show()
        End If
    End Sub
End Module
End Namespace
