' Sets up the program's shared state at startup. It fills fixed lookup tables (weekday names,
' grade labels, two colour palettes and full-width letters), creates empty master tables for
' classes, lessons, rooms, teachers and slots, and creates the undo buffers and their limits. It
' then reads user preferences from the registry under the application name ideaAI2025T. Some
' settings fall back to another setting or to a computed value, and a result of zero is written
' back with SaveSetting so the next start reads it directly. The routine expects gintDay,
' gintHour, gstrCSVReg, gstrPrtReg, gSPFlg and gSPFlg2 to be set already, because each of them
' shapes a default, a key or a loop bound below.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing

Namespace IdeaAI2025
    Partial Module MainAndSub
        Public Sub subInitTBL()
            ' Any statement that raises an error is skipped and the routine goes on to the next
            ' one. For example, a stored registry value that CInt or CShort cannot convert leaves
            ' its target variable holding whatever it held before.
            On Error Resume Next

            ' エクセル関連構造変数初期化
            gintKihon.Initialize()
            gintMASK.Initialize()
            TenaWK1.Initialize()
            Tenawk2.Initialize()
            TenaARI.Initialize()

            ' ブラシ生成
            PBrush = System.Drawing.Brushes.Black
            PPen = New Pen(PBrush)

            '曜日文字列セット
            gstrYOUBI(0) = "日曜日"
            gstrYOUBI(1) = "月曜日"
            gstrYOUBI(2) = "火曜日"
            gstrYOUBI(3) = "水曜日"
            gstrYOUBI(4) = "木曜日"
            gstrYOUBI(5) = "金曜日"
            gstrYOUBI(6) = "土曜日"
            gstrYOUBI(7) = "日曜日"
            gstrYOUBI(8) = "月曜日"
            gstrYOUBI(9) = "火曜日"
            gstrYOUBI(10) = "水曜日"
            gstrYOUBI(11) = "木曜日"
            gstrYOUBI(12) = "金曜日"
            gstrYOUBI(13) = "土曜日"
            gstrYOUBI(14) = "日曜日"

            '年文字列セット
            gstrNEN(0) = ""
            ' Index 0 is blank. Indices 1–6 are plain grades, 7–9 junior-high grades, 10–13
            ' high-school grades, 14–15 junior-college grades and 16 is the catch-all label.
            gstrNEN(1) = "１年"
            gstrNEN(2) = "２年"
            gstrNEN(3) = "３年"
            gstrNEN(4) = "４年"
            gstrNEN(5) = "５年"
            gstrNEN(6) = "６年"
            gstrNEN(7) = "中１年"
            gstrNEN(8) = "中２年"
            gstrNEN(9) = "中３年"
            gstrNEN(10) = "高１年"
            gstrNEN(11) = "高２年"
            gstrNEN(12) = "高３年"
            gstrNEN(13) = "高４年"
            gstrNEN(14) = "短１年"
            gstrNEN(15) = "短２年"
            gstrNEN(16) = "ほか"

            ' ７年 to ９年 sit after the catch-all at 16, so label order does not follow index order
            ' past index 16.
            gstrNEN(17) = "７年"
            gstrNEN(18) = "８年"
            gstrNEN(19) = "９年"
            ' The plain grades １年 to ６年 (subMakeClassRoom labels grades above it ほか).
            GintNEN_MAX = 6


            '学年色パレットセット
            glngNENColor(0) = 0
            ' RGB packs red into the low byte: red + green×256 + blue×65536. Entry 1 is therefore
            ' 0 + 128×256 + 255×65536 = 16744448. Entry 0 is black, and entries 17–19 repeat the
            ' colours of 7–9, matching their labels' position after ほか.
            glngNENColor(1) = RGB(&H0, &H80, &HFF)
            glngNENColor(2) = RGB(&HFF, &H0, &H80)
            glngNENColor(3) = RGB(&H0, &H80, &H0)
            glngNENColor(4) = RGB(&H80, &H0, &HFF)
            glngNENColor(5) = RGB(&HFF, &H0, &H0)
            glngNENColor(6) = RGB(&H0, &H90, &H10)
            glngNENColor(7) = RGB(&H0, &H0, &HFF)
            glngNENColor(8) = RGB(&HC0, &H0, &HC0)
            glngNENColor(9) = RGB(&H0, &HC0, &HC0)
            glngNENColor(10) = RGB(&H80, &H80, &H0)
            glngNENColor(11) = RGB(&H0, &H40, &H0)
            glngNENColor(12) = RGB(&HC0, &H0, &H40)
            glngNENColor(13) = RGB(&H0, &H60, &H10)
            glngNENColor(14) = RGB(&HFF, &H80, &H0)
            glngNENColor(15) = RGB(&H0, &H80, &H0)
            glngNENColor(16) = RGB(&H80, &H0, &H0)
            glngNENColor(17) = RGB(&H0, &H0, &HFF)
            glngNENColor(18) = RGB(&HC0, &H0, &HC0)
            glngNENColor(19) = RGB(&H0, &HC0, &HC0)

            '項目別色パレットセット
            glngColorTBL(0) = 0
            ' This palette has 33 entries (0–32) and entry 0 is black. Entries 1–16 mostly match
            ' the grade palette but differ at 6 and 12, and 17–32 add further colours.
            glngColorTBL(1) = RGB(&H0, &H80, &HFF)
            glngColorTBL(2) = RGB(&HFF, &H0, &H80)
            glngColorTBL(3) = RGB(&H0, &H80, &H0)
            glngColorTBL(4) = RGB(&H80, &H0, &HFF)
            glngColorTBL(5) = RGB(&HFF, &H0, &H0)
            glngColorTBL(6) = RGB(&H0, &H40, &H10)
            glngColorTBL(7) = RGB(&H0, &H0, &HFF)
            glngColorTBL(8) = RGB(&HC0, &H0, &HC0)
            glngColorTBL(9) = RGB(&H0, &HC0, &HC0)
            glngColorTBL(10) = RGB(&H80, &H80, &H0)
            glngColorTBL(11) = RGB(&H0, &H40, &H0)
            glngColorTBL(12) = RGB(&HC0, &H0, &H30)
            glngColorTBL(13) = RGB(&H0, &H60, &H10)
            glngColorTBL(14) = RGB(&HFF, &H80, &H0)
            glngColorTBL(15) = RGB(&H0, &H80, &H0)
            glngColorTBL(16) = RGB(&H80, &H0, &H0)
            glngColorTBL(17) = RGB(&H0, &H40, &HFF)
            glngColorTBL(18) = RGB(&HFF, &H0, &H40)
            glngColorTBL(19) = RGB(&H20, &H40, &H0)
            glngColorTBL(20) = RGB(&H40, &H0, &HFF)
            glngColorTBL(21) = RGB(&H40, &H0, &H0)
            glngColorTBL(22) = RGB(&H0, &H80, &H20)
            glngColorTBL(23) = RGB(&H0, &H0, &H40)
            glngColorTBL(24) = RGB(&H40, &H0, &H40)
            glngColorTBL(25) = RGB(&H0, &H40, &H40)
            glngColorTBL(26) = RGB(&H40, &H40, &H0)
            glngColorTBL(27) = RGB(&H0, &H20, &H0)
            glngColorTBL(28) = RGB(&HC0, &H0, &H20)
            glngColorTBL(29) = RGB(&H0, &H10, &H20)
            glngColorTBL(30) = RGB(&HFF, &H40, &H0)
            glngColorTBL(31) = RGB(&H0, &H20, &H0)
            glngColorTBL(32) = RGB(&H20, &H0, &H0)

            'ＩＮＩファイル項目を初期化も同時に行う
            If GetSetting("ideaAI2025T", "USER", "SYOU", 0) = 1 Then GintGakkoFLG = 1
            If GetSetting("ideaAI2025T", "USER", "TYUU", 0) = 1 Then GintGakkoFLG = 2
            If GetSetting("ideaAI2025T", "USER", "KOUK", 0) = 1 Then GintGakkoFLG = 3
            If GetSetting("ideaAI2025T", "USER", "TANK", 0) = 1 Then GintGakkoFLG = 4
            If GetSetting("ideaAI2025T", "USER", "DAIG", 0) = 1 Then GintGakkoFLG = 5

            ' Each master table is reset the same way. Its count becomes 0, ReDim (1) gives two
            ' entries (indices 0 and 1), a table-specific helper fills them, and entry 0's three
            ' name fields are set to empty strings.
            gintClass = 0
            pC1416FLG = 0
            ReDim Class_Renamed(1)
            InitTbClass(Class_Renamed)
            Class_Renamed(0).strName = ""
            Class_Renamed(0).strName1 = ""
            Class_Renamed(0).strName2 = ""
            gintLesson = 0
            pL1416FLG = 0
            ReDim Lesson(1)
            InitTbLesson(Lesson)
            Lesson(0).strName = ""
            Lesson(0).strName1 = ""
            Lesson(0).strName2 = ""
            gintRoom = 0
            pR1416FLG = 0
            ReDim Room(1)
            InitTbClass(Room)
            Room(0).strName = ""
            Room(0).strName1 = ""
            Room(0).strName2 = ""
            ' Entry 0's length is 20 when gSPFlg2 is positive and 1 otherwise. The teacher table
            ' below follows the same pattern with gSPFlg and 10.
            If gSPFlg2 > 0 Then Room(0).intLEN = 20 Else Room(0).intLEN = 1
            gintTeach = 0
            pT1416FLG = 0
            ReDim Teach(1)
            InitTbTeach(Teach)
            Teach(0).strName = ""
            Teach(0).strName1 = ""
            Teach(0).strName2 = ""
            If gSPFlg > 0 Then Teach(0).intLEN = 10 Else Teach(0).intLEN = 1
            gintJyugyo = 0
            ReDim ClassSlots(1)
            InitTbJYUGYO(ClassSlots)
            ClassSlots(0).strName = ""
            ClassSlots(0).strName1 = ""
            ClassSlots(0).strName2 = ""
            gintSJyugyo = 0
            ReDim Sentaku(1)
            InitTbGOUDO(Sentaku)
            Sentaku(0).strName = ""
            Sentaku(0).strName1 = ""
            Sentaku(0).strName2 = ""


            '入力制約のテーブル
            ReDim NOKORI(1)
            ReDim InClass2020(1)
            ReDim InRoom2020(1)
            ReDim InLesson2020(1)
            ReDim InTeach2020(1)
            For i As Integer = 0 To 1
                InClass2020(i).Initialize()
                InRoom2020(i).Initialize()
                InLesson2020(i).Initialize()
                InTeach2020(i).Initialize()
            Next

            '戻す関連
            ReDim ItteK(10)
            ReDim ItteO(10)
            ReDim ItteC(10)
            ReDim ItteC1(10)
            ReDim ItteR(10)
            ReDim ItteR1(10)
            ReDim ItteL(10)
            ReDim ItteL1(10)
            ReDim ItteT(10)
            ReDim ItteT1(10)
            ReDim ItteJ(10)
            ReDim ItteS(10)
            For i As Integer = 0 To 10
                ItteK(i).Initialize()
                ItteO(i).Initialize()
                ItteC(i).Initialize()
                ItteC1(i).Initialize()
                ItteR(i).Initialize()
                ItteR1(i).Initialize()
                ItteL(i).Initialize()
                ItteL1(i).Initialize()
                ItteT(i).Initialize()
                ItteT1(i).Initialize()
                ItteJ(i).Initialize()
                ItteS(i).Initialize()
            Next
            ' ReDim without Preserve builds a fresh array, so the resized ItteJ has 51 entries,
            ' and all of them are initialized by the next loop.
            ReDim ItteJ(50)
            For i As Integer = 0 To 50
                ItteJ(i).Initialize()
            Next
            ' Three elements (0–2), left at their default values.
            ReDim TenatblV_Kanren(2)

            ' These limits are set separately from the array bounds above. At this point the
            ' arrays hold 11 entries (51 for ItteJ).
            ItteKMAX = 50
            ItteOMAX = 50
            ItteCMAX = 400
            ItteRMAX = 400
            ItteLMAX = 400
            ItteTMAX = 600
            ItteSMAX = 500
            ItteJMAX = 2500

            ' Full-width letters: indices 1–25 give Ａ to Ｙ. Both 0 and 26 give Ｚ, so a number
            ' reduced modulo 26 (for example 52 → 0) still reads Ｚ.
            gstrNumABC(0) = "Ｚ"
            gstrNumABC(1) = "Ａ"
            gstrNumABC(2) = "Ｂ"
            gstrNumABC(3) = "Ｃ"
            gstrNumABC(4) = "Ｄ"
            gstrNumABC(5) = "Ｅ"
            gstrNumABC(6) = "Ｆ"
            gstrNumABC(7) = "Ｇ"
            gstrNumABC(8) = "Ｈ"
            gstrNumABC(9) = "Ｉ"
            gstrNumABC(10) = "Ｊ"
            gstrNumABC(11) = "Ｋ"
            gstrNumABC(12) = "Ｌ"
            gstrNumABC(13) = "Ｍ"
            gstrNumABC(14) = "Ｎ"
            gstrNumABC(15) = "Ｏ"
            gstrNumABC(16) = "Ｐ"
            gstrNumABC(17) = "Ｑ"
            gstrNumABC(18) = "Ｒ"
            gstrNumABC(19) = "Ｓ"
            gstrNumABC(20) = "Ｔ"
            gstrNumABC(21) = "Ｕ"
            gstrNumABC(22) = "Ｖ"
            gstrNumABC(23) = "Ｗ"
            gstrNumABC(24) = "Ｘ"
            gstrNumABC(25) = "Ｙ"
            gstrNumABC(26) = "Ｚ"
            gflgDO = 0                  ' 処理中かを示すかどうかを示すフラグ   
            gintCHUDAN = 0              ' すでに中断ボタンが押されたかを示すフラグ

            gintUpdateFlg = 0       ' 更新中フラグ（0:更新なし, 1:表形式, 2:校舎別, 3:１６分割時間割） 
            TenaFLG = 1

            'ここから表示画面の表示位置情報の取得
            '表示座標系 A3時間割
            ViewXpC = GetSetting("ideaAI2025T", "SIZE", "ViewXpC", 0)
            ViewXFC = GetSetting("ideaAI2025T", "SIZE", "ViewXFC", 0)
            '表示座標系 A3時間割 学年横分割
            ViewXpC2 = GetSetting("ideaAI2025T", "SIZE", "ViewXpC2", 0)
            ViewXFC2 = GetSetting("ideaAI2025T", "SIZE", "ViewXFC2", 0)
            '表示座標系 A3時間割 校舎別
            ViewXpR = GetSetting("ideaAI2025T", "SIZE", "ViewXpR", 0)
            ViewXFR = GetSetting("ideaAI2025T", "SIZE", "ViewXFR", 0)
            '表示座標系 A3時間割 講座別
            ViewXpL = GetSetting("ideaAI2025T", "SIZE", "ViewXpL", 0)
            ViewXFL = GetSetting("ideaAI2025T", "SIZE", "ViewXFL", 0)

            '表示座標系 A3時間割 16分割
            ViewXpT = GetSetting("ideaAI2025T", "SIZE", "ViewXpT", 0)
            ViewXFT = GetSetting("ideaAI2025T", "SIZE", "ViewXFT", 0)
            '表示座標系 A3時間割 16分割２
            ViewXpT2 = GetSetting("ideaAI2025T", "SIZE", "ViewXpT2", 0)
            ViewXFT2 = GetSetting("ideaAI2025T", "SIZE", "ViewXFT2", 0)
            '表示座標系 A3時間割 16分割３
            ViewXFT3 = GetSetting("ideaAI2025T", "SIZE", "ViewXFT3", ViewXFT)

            '表示座標系 A3時間割 講座別２
            ViewXpL2 = GetSetting("ideaAI2025T", "SIZE", "ViewXpL2", 0)
            ViewYpL2 = GetSetting("ideaAI2025T", "SIZE", "ViewYpL2", 0)
            ViewXFL2 = GetSetting("ideaAI2025T", "SIZE", "ViewXFL2", 0)
            ViewYFL2 = GetSetting("ideaAI2025T", "SIZE", "ViewYFL2", 0)

            '表示座標系 A3時間割 校舎別２
            ViewXpR2 = GetSetting("ideaAI2025T", "SIZE", "ViewXpR2", 0)
            ViewYpR2 = GetSetting("ideaAI2025T", "SIZE", "ViewYpR2", 0)
            ViewXFR2 = GetSetting("ideaAI2025T", "SIZE", "ViewXFR2", 0)
            ViewYFR2 = GetSetting("ideaAI2025T", "SIZE", "ViewYFR2", 0)

            ' Only a zero result is written back. A missing key whose fallback ViewXFT is nonzero
            ' takes that value in memory, but nothing is saved.
            If ViewXFT3 = 0 Then
                ViewXFT3 = ViewXFT
                SaveSetting("ideaAI2025T", "SIZE", "ViewXFT3", ViewXFT)
            End If

            '表示座標系 A3時間割 講座変動
            ViewXpTK = GetSetting("ideaAI2025T", "SIZE", "ViewXpTK", 0)
            ViewXFTK = GetSetting("ideaAI2025T", "SIZE", "ViewXFTK", 0)
            '表示座標系 A3時間割 16分割
            ViewXpTV = GetSetting("ideaAI2025T", "SIZE", "ViewXpTV3", ViewXpTV)
            ViewXFTV = GetSetting("ideaAI2025T", "SIZE", "ViewXFTV3", ViewXFTV)
            '表示座標系 A3時間割 16分割２
            ViewXpT3V = GetSetting("ideaAI2025T", "SIZE", "ViewXpTV", gintDay * 200)
            If ViewXpTV = 0 Then
                ViewXpTV = ViewXpTV
                SaveSetting("ideaAI2025T", "SIZE", "ViewXpTV3", ViewXpTV)
            End If
            If ViewXFTV = 0 Then
                ViewXFTV = ViewXFTV
                SaveSetting("ideaAI2025T", "SIZE", "ViewXFTV3", ViewXFTV)
            End If
            ' A stored zero is replaced by gintDay×200 and saved under ViewXpTV. For example, with
            ' 6 days, 1200 is kept and written.
            If ViewXpT3V = 0 Then
                ViewXpT3V = gintDay * 200
                SaveSetting("ideaAI2025T", "SIZE", "ViewXpTV", gintDay * 200)
            End If
            ViewXFT3V = GetSetting("ideaAI2025T", "SIZE", "ViewXFTV", 0)


            '表示座標系 A3時間割 講座別 ※変動
            ViewXpV = GetSetting("ideaAI2025T", "SIZE", "ViewXpV", 0)
            ViewXFV = GetSetting("ideaAI2025T", "SIZE", "ViewXFV", 0)
            '表示座標系 A3時間割 講座別 ※変動異科目
            ViewXpVT = GetSetting("ideaAI2025T", "SIZE", "ViewXpVT", 0)
            ViewXFVT = GetSetting("ideaAI2025T", "SIZE", "ViewXFVT", 0)

            '表示座標系 A3時間割 講座別 ※連続
            ViewXpS = GetSetting("ideaAI2025T", "SIZE", "ViewXpS", 0)
            ViewXFS = GetSetting("ideaAI2025T", "SIZE", "ViewXFS", 0)
            'ここまで

            'ここから表示画面の表示位置情報の取得
            '表示座標系 A3時間割
            ViewYpC = GetSetting("ideaAI2025T", "SIZE", "ViewYpC", 0)
            ViewYFC = GetSetting("ideaAI2025T", "SIZE", "ViewYFC", 0)
            '表示座標系 A3時間割 学年横分割
            ViewYpC2 = GetSetting("ideaAI2025T", "SIZE", "ViewYpC2", 0)
            ViewYFC2 = GetSetting("ideaAI2025T", "SIZE", "ViewYFC2", 0)
            '表示座標系 A3時間割 校舎別
            ViewYpR = GetSetting("ideaAI2025T", "SIZE", "ViewYpR", 0)
            ViewYFR = GetSetting("ideaAI2025T", "SIZE", "ViewYFR", 0)
            '表示座標系 A3時間割 講座別
            ViewYpL = GetSetting("ideaAI2025T", "SIZE", "ViewYpL", 0)
            ViewYFL = GetSetting("ideaAI2025T", "SIZE", "ViewYFL", 0)
            '表示座標系 A3時間割 16分割
            ViewYpT = GetSetting("ideaAI2025T", "SIZE", "ViewYpT", 0)
            ViewYFT = GetSetting("ideaAI2025T", "SIZE", "ViewYFT", 0)
            '表示座標系 A3時間割 16分割２
            ViewYpT2 = GetSetting("ideaAI2025T", "SIZE", "ViewYpT2", 0)
            ViewYFT2 = GetSetting("ideaAI2025T", "SIZE", "ViewYFT2", 0)
            '表示座標系 A3時間割 16分割３
            ViewYpT3 = GetSetting("ideaAI2025T", "SIZE", "ViewYpT3", ViewYpT)
            ViewYFT3 = GetSetting("ideaAI2025T", "SIZE", "ViewYFT3", ViewYFT)

            If ViewYpT3 = 0 Then
                ViewYpT3 = ViewYpT
                SaveSetting("ideaAI2025T", "SIZE", "ViewYpT3", ViewYpT)
            End If
            If ViewYFT3 = 0 Then
                ViewYFT3 = ViewYFT
                SaveSetting("ideaAI2025T", "SIZE", "ViewYFT3", ViewYFT)
            End If
            '表示座標系 A3時間割 講座変動
            ViewYpTK = GetSetting("ideaAI2025T", "SIZE", "ViewYpTK", 0)
            ViewYFTK = GetSetting("ideaAI2025T", "SIZE", "ViewYFTK", 0)

            '表示座標系 A3時間割 16分割
            ViewYpTV = GetSetting("ideaAI2025T", "SIZE", "ViewYpTV", 0)
            ViewYFTV = GetSetting("ideaAI2025T", "SIZE", "ViewYFTV", 0)
            '表示座標系 A3時間割 16分割２
            ViewYpT3V = GetSetting("ideaAI2025T", "SIZE", "ViewYpT3V", ViewYpTV)
            ViewYFT3V = GetSetting("ideaAI2025T", "SIZE", "ViewYFT3V", ViewYFTV)
            If ViewYpT3V = 0 Then
                ViewYpT3V = ViewYpTV
                SaveSetting("ideaAI2025T", "SIZE", "ViewYpT3V", ViewYpTV)
            End If
            If ViewYFT3V = 0 Then
                ViewYFT3V = ViewYFTV
                SaveSetting("ideaAI2025T", "SIZE", "ViewYFT3V", ViewYFTV)
            End If

            '表示座標系 A3時間割 学年
            ViewYpV = GetSetting("ideaAI2025T", "SIZE", "ViewYpV", 0)
            ViewYFV = GetSetting("ideaAI2025T", "SIZE", "ViewYFV", 0)
            '表示座標系 A3時間割 学年 異科目
            ViewYpVT = GetSetting("ideaAI2025T", "SIZE", "ViewYpVT", 0)
            ViewYFVT = GetSetting("ideaAI2025T", "SIZE", "ViewYFVT", 0)
            '表示座標系 A3時間割 科目連続
            ViewYpS = GetSetting("ideaAI2025T", "SIZE", "ViewYpS", 0)
            ViewYFS = GetSetting("ideaAI2025T", "SIZE", "ViewYFS", 0)
            'ここまで


            ViewSXPic = GetSetting("ideaAI2025T", "SIZE", "ViewSXPic", 3980) 'キューブのサイズ
            ViewSYPic = GetSetting("ideaAI2025T", "SIZE", "ViewSYPic", 2720) 'キューブのサイズ

            ViewNFont = GetSetting("ideaAI2025T", "SIZE", "ViewNFont", 6) 'フォントポイント

            SViewFLG = GetSetting("ideaAI2025T", "OPTION", "SVIEWFLG", 0)   'スクロールバーの表示/非表示
            ' The three font ratios each default to 10 when never saved.
            gintFontRatio = GetSetting("ideaAI2025T", "SIZE", "FontRatio", 10)           '文字サイズ比率
            gintFontRatiov2 = GetSetting("ideaAI2025T", "SIZE", "FontRatiov2", 10)       '文字サイズ比率
            gintFontRatiov3 = GetSetting("ideaAI2025T", "SIZE", "FontRatiov3", 10)       '文字サイズ比率


            ' The string-display flags reset to 0 on every start. The abbreviation flags below are
            ' read from the registry, so they persist between runs.
            MojFLGC = 0
            MojFLGR = 0                                                         '文字列表示のフラグの初期化
            MojFLGL = 0
            MojFLGT = 0                                                         '文字列表示のフラグの初期化
            RyakFLGC = GetSetting("ideaAI2025T", "SIZE", "RyakFLGC", 0)         '短縮表示フラグ
            RyakFLGR = GetSetting("ideaAI2025T", "SIZE", "RyakFLGR", 0)
            RyakFLGL = GetSetting("ideaAI2025T", "SIZE", "RyakFLGL", 0)
            RyakFLGT = GetSetting("ideaAI2025T", "SIZE", "RyakFLGT", 0)

            ' Each flag is stored as text with default "1" and converted by CInt. Stored text that
            ' is not numeric leaves the field unchanged because of the error handling above.
            LimitSettings.F_CRLT_LimitDHCRLT.intC = CInt(GetSetting("ideaAI2025T", "RemoveFromDH", "checkC", "1"))
            LimitSettings.F_CRLT_LimitDHCRLT.intR = CInt(GetSetting("ideaAI2025T", "RemoveFromDH", "checkR", "1"))
            LimitSettings.F_CRLT_LimitDHCRLT.intL = CInt(GetSetting("ideaAI2025T", "RemoveFromDH", "checkL", "1"))
            LimitSettings.F_CRLT_LimitDHCRLT.intT = CInt(GetSetting("ideaAI2025T", "RemoveFromDH", "checkT", "1"))

            ' Only the exact text "0", which is also the default for a missing key, gives False.
            ' Any other stored text gives True.
            If GetSetting("ideaAI2025T", "RemoveFromDH", "checkRemAll", "0") = "0" Then
                LimitSettings.F_Bol_LimitAll = False
            Else
                LimitSettings.F_Bol_LimitAll = True
            End If

            ' Only the exact text "2" selects type 2. A missing key, "1" or any other text gives
            ' type 1.
            If GetSetting("ideaAI2025T", "RemoveFromDH", "kindofDH", "1") = "2" Then
                LimitSettings.F_Int_LimitDHType = 2
            Else
                LimitSettings.F_Int_LimitDHType = 1
            End If

            LimitSettings.F_Int_LimitAlwaysViewUI = CInt(GetSetting("ideaAI2025T", "RemoveFromDH", "AlwaysViewUI", "1"))
            GstrNameOfHelpP = GetSetting("ideaAI2025T", "USER", "NameOfHelp", "")

            'ワークテーブルNO.にゼロ初期化
            popCINDEX = 0
            popRINDEX = 0
            popLINDEX = 0
            popTINDEX = 0
            popJINDEX = 0
            popSINDEX = 0
            popSAINDEX = 0
            popSENNO = 0
            cutCFLG = 0
            cutRFLG = 0
            cutLFLG = 0
            cutTFLG = 0
            cutJFLG = 0
            cutSFLG = 0
            cutSAFLG = 0
            'ここまで

            'ここから日付順発生
            gintNOKORISJ = -1
            'ここまで

            '印刷中断タイトル名
            printErr = "印刷の際にプリンタでエラーが発生しました。エラーを解除してから再試行してください"
            printEnd = "ファイルへの出力が終了しました"
            printErr2 = "ファイルの処理でエラーが発生しました。出力を中止します"

            '学事日程初期値
            gintGakujiOpt(0).iNum = 0
            ' Element 0 is a header: iNum counts the enabled items, and FLG receives the RENZOKU
            ' setting below. Keys "1" to "18" sit in the section "GAKUJI" plus gstrCSVReg. A
            ' positive order enables its item, and zero or a negative value clears both the order
            ' and the flag.
            For i As Integer = 1 To 18
                gintGakujiOpt(i).iJUN = CShort(GetSetting("ideaAI2025T", "GAKUJI" + gstrCSVReg, VB.Trim(i), "0"))
                If gintGakujiOpt(i).iJUN > 0 Then
                    gintGakujiOpt(i).FLG = 1
                    gintGakujiOpt(0).iNum = gintGakujiOpt(0).iNum + 1
                Else
                    gintGakujiOpt(i).FLG = 0
                    gintGakujiOpt(i).iJUN = 0
                End If
            Next
            ' When no item has a positive order, items 1, 3, 4, 5, 6, 7 and 8 get orders 1 to 7 in
            ' that sequence and iNum becomes 7. Item 2 and items 9–18 stay off.
            If gintGakujiOpt(0).iNum = 0 Then
                '初期設定なし.全部選択に強制設定後スキップ
                gintGakujiOpt(0).iNum = 7
                gintGakujiOpt(1).iJUN = 1
                gintGakujiOpt(1).FLG = 1
                gintGakujiOpt(3).iJUN = 2
                gintGakujiOpt(3).FLG = 1
                gintGakujiOpt(4).iJUN = 3
                gintGakujiOpt(4).FLG = 1
                gintGakujiOpt(5).iJUN = 4
                gintGakujiOpt(5).FLG = 1
                gintGakujiOpt(6).iJUN = 5
                gintGakujiOpt(6).FLG = 1
                gintGakujiOpt(7).iJUN = 6
                gintGakujiOpt(7).FLG = 1
                gintGakujiOpt(8).iJUN = 7
                gintGakujiOpt(8).FLG = 1
            End If
            ' This is read after the defaults, so it applies whether or not the defaults were
            ' used.
            gintGakujiOpt(0).FLG = CShort(GetSetting("ideaAI2025T", "GAKUJI" + gstrCSVReg, "RENZOKU", "0"))

            'HTML書式初期化
            gintFRAME = CShort(GetSetting("ideaAI2025T", "HTML", "FRAME", GetSetting("ideaAI2025T", "Print" + gstrPrtReg, "FRAME", 0)))
            gintSenflg = CShort(GetSetting("ideaAI2025T", "Print" + gstrPrtReg, "Senflg", 0))
            gintSenClsflg = CShort(GetSetting("ideaAI2025T", "Print" + gstrPrtReg, "SenClsflg", 0))
            ' The HTML line flags fall back to the print flags read just above, so HTML output
            ' follows print settings until its own keys are saved.
            gintHSenflg = CShort(GetSetting("ideaAI2025T", "HTML", "HSenflg", GetSetting("ideaAI2025T", "Print" + gstrPrtReg, "Senflg", 0)))
            gintHSenClsflg = CShort(GetSetting("ideaAI2025T", "HTML", "HSenClsflg", GetSetting("ideaAI2025T", "Print" + gstrPrtReg, "SenClsflg", 0)))
            'OBI印刷範囲初期化
            gintObiStart = CShort(GetSetting("ideaAI2025T", "OBI", "Start", 1))
            gintObiDay = CShort(GetSetting("ideaAI2025T", "OBI", "Day", 5))
            gintObiHour = CShort(GetSetting("ideaAI2025T", "OBI", "Hour", 6))
            ' Cells are numbered day by day, then period by period, counting only cells whose iNM
            ' is positive. For example, if day 1 has periods 1–3 and day 2 only period 1, the
            ' cells get 1, 2, 3 and 4, and gintObiMax ends at 4. Cells with iNM at or below 0 keep
            ' whatever gintobiNum held before.
            gintObiMax = 0
            For i As Integer = 1 To gintDay
                For j As Integer = 1 To gintHour
                    If gintKihon.iNM(i, j) > 0 Then
                        gintObiMax = gintObiMax + 1
                        gintobiNum(i, j) = gintObiMax
                    End If
                Next j
            Next i
            'OBI印刷項目初期化
            gintObiFD(1) = CShort(GetSetting("ideaAI2025T", "OBI", "FD1", 0))
            gintObiFH(1) = CShort(GetSetting("ideaAI2025T", "OBI", "FH1", 0))
            gstrObiFL(1) = GetSetting("ideaAI2025T", "OBI", "FJ1", "")
            gintObiFD(2) = CShort(GetSetting("ideaAI2025T", "OBI", "FD2", 0))
            gintObiFH(2) = CShort(GetSetting("ideaAI2025T", "OBI", "FH2", 0))
            gstrObiFL(2) = GetSetting("ideaAI2025T", "OBI", "FJ2", "")
            gintObiFD(3) = CShort(GetSetting("ideaAI2025T", "OBI", "FD3", 0))
            gintObiFH(3) = CShort(GetSetting("ideaAI2025T", "OBI", "FH3", 0))
            gstrObiFL(3) = GetSetting("ideaAI2025T", "OBI", "FJ3", "")
            gintObiFD(4) = CShort(GetSetting("ideaAI2025T", "OBI", "FD4", 0))
            gintObiFH(4) = CShort(GetSetting("ideaAI2025T", "OBI", "FH4", 0))
            gstrObiFL(4) = GetSetting("ideaAI2025T", "OBI", "FJ4", "")
            gintObiFD(5) = CShort(GetSetting("ideaAI2025T", "OBI", "FD5", 0))
            gintObiFH(5) = CShort(GetSetting("ideaAI2025T", "OBI", "FH5", 0))
            gstrObiFL(5) = GetSetting("ideaAI2025T", "OBI", "FJ5", "")
            gintObiFD(6) = CShort(GetSetting("ideaAI2025T", "OBI", "FD6", 0))
            gintObiFH(6) = CShort(GetSetting("ideaAI2025T", "OBI", "FH6", 0))
            gstrObiFL(6) = GetSetting("ideaAI2025T", "OBI", "FJ6", "")
            gintObiGD(1) = CShort(GetSetting("ideaAI2025T", "OBI", "GD1", 0))
            gstrObiGL(1) = GetSetting("ideaAI2025T", "OBI", "GJ1", "")
            gintObiGD(2) = CShort(GetSetting("ideaAI2025T", "OBI", "GD2", 0))
            gstrObiGL(2) = GetSetting("ideaAI2025T", "OBI", "GJ2", "")
            gintObiGD(3) = CShort(GetSetting("ideaAI2025T", "OBI", "GD3", 0))
            gstrObiGL(3) = GetSetting("ideaAI2025T", "OBI", "GJ3", "")
            gintObiGD(4) = CShort(GetSetting("ideaAI2025T", "OBI", "GD4", 0))
            gstrObiGL(4) = GetSetting("ideaAI2025T", "OBI", "GJ4", "")
            gintObiGD(5) = CShort(GetSetting("ideaAI2025T", "OBI", "GD5", 0))
            gstrObiGL(5) = GetSetting("ideaAI2025T", "OBI", "GJ5", "")
            gintObiGD(6) = CShort(GetSetting("ideaAI2025T", "OBI", "GD6", 0))
            gstrObiGL(6) = GetSetting("ideaAI2025T", "OBI", "GJ6", "")

            'CUR.ICO読込
            CURico = My.Resources._2004point3

            Dim myBitmap As System.Drawing.Bitmap
            ' A blank bitmap the size of the default cursor receives the icon, drawn scaled to fit
            ' it. The Using block disposes only the Graphics, not the bitmap.
            myBitmap = New System.Drawing.Bitmap(Windows.Forms.Cursors.Default.Size.Width, Windows.Forms.Cursors.Default.Size.Height)
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(myBitmap)
                g.DrawImage(CURico.ToBitmap, 0, 0, Windows.Forms.Cursors.Default.Size.Width, Windows.Forms.Cursors.Default.Size.Height)
            End Using
            ' GetHicon creates a native icon handle from the bitmap, and CurBring is built from
            ' that handle.
            CurBring = New Cursor(myBitmap.GetHicon)
        End Sub
    End Module
End Namespace
