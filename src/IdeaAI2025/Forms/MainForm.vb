Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>
''' The main window (MDI container) with the program's menus. It holds the entry point: Main runs
''' the message loop on this window, and its Load handler runs MainAndSub.Main.
''' </summary>
Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' The single live main window that Instance hands out; every MDI child's SetUp attaches to
    ''' whatever this field holds.
    ''' </summary>
    Private Shared _instance As MainForm
    ''' <summary>
    ''' A new MainForm is made when none exists or the last one was disposed. Every caller therefore
    ''' reaches the same open window, and an access after it closes builds a fresh one with new
    ''' menus and dialogs.
    ''' </summary>
    Public Shared ReadOnly Property Instance As MainForm
        Get
            If _instance Is Nothing OrElse _instance.IsDisposed Then _instance = New MainForm
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' The program's entry point. MainAndSub.Main (start-up, licence check) runs when the window
    ''' loads; it is hooked here, so a window opened without starting the program (a test) skips it.
    ''' </summary>
    Public Shared Sub Main()
        ' Visual styles are enabled before the Instance access on the next line creates the window
        ' and its controls.
        Application.EnableVisualStyles()
        ' Load is hooked here rather than in New, so only a run started through Main calls
        ' MainAndSub.Main. It is added before Application.Run shows the window, because Load fires
        ' on that first show.
        AddHandler MainForm.Instance.Load, AddressOf MainForm_Load
        ' Run returns when this window closes, which menuEnd_Click triggers through Close.
        Application.Run(MainForm.Instance)
    End Sub

    ''' <summary>
    ''' WithEvents lets the Handles clauses on menuSaveAs, menuOpen, menuLearn and menuEnd bind when
    ''' New assigns these fields.
    ''' </summary>
    Public WithEvents menuFile, menuShinki, menuOpen, menuSave, menuSaveAs, menuSaveAuto, menuInsatuS, menuTEXTS, menuhtmlS, MRecent, menuEnd As ToolStripMenuItem
    Public WithEvents menuTools, ToolsTohgoh, menuItte, menuItteModosi, menuIttecls, menuItteLittle, menuItteNot, menuItteView, menuItteViewAll As ToolStripMenuItem
    Public WithEvents menuSettei, menuOptionSP, menuSjyugyoA, menuHAZUSHIDH, menuKantanG, menuJSJs, MenuHanZen As ToolStripMenuItem
    Public WithEvents menuITIRAN0, menuShiteiITIRAN, menuShiteiNo1, menuShiteiNo2, menuShiteiNo3, menuShiteiNo4, window, menuMake, menuLearn As ToolStripMenuItem
    ''' <summary>
    ''' These three context menus are only built in New; this class attaches them to no control.
    ''' </summary>
    Public pop1, pop2, popC As ContextMenuStrip
    Public pop1Kakikae, Pop1komaDel, Pop1komaAdd, pop1HuriSeigen, pop1HuriSeigenK As ToolStripMenuItem
    Public pop2Kakikae, pop2komaDel, Pop2komaAdd, popCPASTE, popCCUT, popCINS As ToolStripMenuItem
    Public CmnDialogOpen As New OpenFileDialog
    Public CmnDialogSave As New SaveFileDialog

    ''' <summary>
    ''' MI sets Name as well as the shown text, so each item also carries its field's name as its
    ''' control name.
    ''' </summary>
    Private Shared Function MI(ByVal text As String, ByVal name As String) As ToolStripMenuItem
        Return New ToolStripMenuItem(text) With {.Name = name}
    End Function

    Public Sub New()
        Name = "MainForm"
        Text = "サンプルのＡＩ時間割 2025 Pro 体験版"
        IsMdiContainer = True
        Size = New Size(1000, 700)
        menuFile = MI("ファイル(&F)", "menuFile")
        menuShinki = MI("新規作成", "menuShinki") : menuOpen = MI("開く", "menuOpen")
        menuSave = MI("上書き保存", "menuSave") : menuSaveAs = MI("名前を付けて保存", "menuSaveAs") : menuSaveAuto = MI("自動保存", "menuSaveAuto")
        menuInsatuS = MI("印刷", "menuInsatuS") : menuTEXTS = MI("テキスト出力", "menuTEXTS") : menuhtmlS = MI("HTML出力", "menuhtmlS")
        ' MRecent is the disabled placeholder at index 11. With no recent entries menuEnd sits at
        ' index 12 and Count is 13, so MRecent_Keydown's loop from 12 to 11 runs no pass; with
        ' three entries Count is 16 and it checks indices 12 to 14.
        MRecent = MI("（最近使ったファイルはありません）", "MRecent") : MRecent.Enabled = False
        menuEnd = MI("終了", "menuEnd")
        ' 0..11 are fixed; the recent files are inserted from index 12, before 終了.
        menuFile.DropDownItems.AddRange(New ToolStripItem() {menuShinki, menuOpen, New ToolStripSeparator, menuSave, menuSaveAs, menuSaveAuto,
            New ToolStripSeparator, menuInsatuS, menuTEXTS, menuhtmlS, New ToolStripSeparator, MRecent, menuEnd})
        ' menuItte and menuItteModosi show the same text: the first is the top-level menu and the
        ' second is its first entry.
        menuItte = MI("一手戻す", "menuItte")
        menuItteModosi = MI("一手戻す", "menuItteModosi") : menuIttecls = MI("履歴を消す", "menuIttecls")
        menuItteLittle = MI("少しだけ記録", "menuItteLittle") : menuItteNot = MI("記録しない", "menuItteNot")
        menuItteView = MI("履歴を表示", "menuItteView") : menuItteViewAll = MI("履歴をすべて表示", "menuItteViewAll")
        menuItte.DropDownItems.AddRange(New ToolStripItem() {menuItteModosi, menuIttecls, menuItteLittle, menuItteNot, menuItteView, menuItteViewAll})
        menuSettei = MI("設定と表示", "menuSettei")
        menuOptionSP = MI("オプション設定", "menuOptionSP") : menuSjyugyoA = MI("授業を表示", "menuSjyugyoA")
        menuHAZUSHIDH = MI("日時の除外", "menuHAZUSHIDH") : menuKantanG = MI("授業の簡単設定", "menuKantanG")
        menuJSJs = MI("授業数を表示", "menuJSJs") : MenuHanZen = MI("時間割表全画面表示（半角）", "MenuHanZen")
        menuSettei.DropDownItems.AddRange(New ToolStripItem() {menuOptionSP, menuSjyugyoA, menuHAZUSHIDH, menuKantanG, menuJSJs, MenuHanZen})
        menuITIRAN0 = MI("一覧表", "menuITIRAN0")
        menuShiteiITIRAN = MI("自動処理指定一覧(A)", "menuShiteiITIRAN")
        menuShiteiNo1 = MI("自動処理指定1", "menuShiteiNo1") : menuShiteiNo2 = MI("自動処理指定2", "menuShiteiNo2")
        menuShiteiNo3 = MI("自動処理指定3", "menuShiteiNo3") : menuShiteiNo4 = MI("自動処理指定4", "menuShiteiNo4")
        menuITIRAN0.DropDownItems.AddRange(New ToolStripItem() {menuShiteiITIRAN, menuShiteiNo1, menuShiteiNo2, menuShiteiNo3, menuShiteiNo4})
        menuTools = MI("ツール", "menuTools") : ToolsTohgoh = MI("統合", "ToolsTohgoh")
        menuTools.DropDownItems.Add(ToolsTohgoh)
        menuMake = MI("時間割作成", "menuMake") : menuLearn = MI("時間割作成（学習）", "menuLearn")
        menuMake.DropDownItems.Add(menuLearn)
        window = MI("ウィンドウ", "window")
        ' MdiWindowListItem makes the ウィンドウ menu list the open MDI child windows by itself.
        Dim ms As New MenuStrip With {.Name = "MainMenu1", .MdiWindowListItem = window}
        ms.Items.AddRange(New ToolStripItem() {menuFile, menuItte, menuSettei, menuITIRAN0, menuTools, menuMake, window})
        Controls.Add(ms)
        ' The strip is both added to Controls, so it shows, and named as MainMenuStrip, so it
        ' becomes the form's main menu that child menus merge into.
        MainMenuStrip = ms
        pop1Kakikae = MI("授業の書き変え", "pop1Kakikae") : Pop1komaDel = MI("コマ削除", "Pop1komaDel") : Pop1komaAdd = MI("コマ追加", "Pop1komaAdd")
        pop1HuriSeigen = MI("振り制限", "pop1HuriSeigen") : pop1HuriSeigenK = MI("振り制限（確定）", "pop1HuriSeigenK")
        pop1 = New ContextMenuStrip : pop1.Items.AddRange(New ToolStripItem() {pop1Kakikae, Pop1komaDel, Pop1komaAdd, pop1HuriSeigen, pop1HuriSeigenK})
        pop2Kakikae = MI("授業の書き変え", "pop2Kakikae") : pop2komaDel = MI("コマ削除", "pop2komaDel") : Pop2komaAdd = MI("コマ追加", "Pop2komaAdd")
        pop2 = New ContextMenuStrip : pop2.Items.AddRange(New ToolStripItem() {pop2Kakikae, pop2komaDel, Pop2komaAdd})
        popCPASTE = MI("貼り付け", "popCPASTE") : popCCUT = MI("切り取り", "popCCUT") : popCINS = MI("新規挿入", "popCINS")
        popC = New ContextMenuStrip : popC.Items.AddRange(New ToolStripItem() {popCPASTE, popCCUT, popCINS})
    End Sub

    ''' <summary>
    ''' The start: only File, New, Open and Exit are enabled until a timetable is open; files are
    ''' picked in the dialogs (GBolTextFile); after Main (the Load handler) the File menu lists the
    ''' recent files.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' The flag and menu state are set before MyBase.OnLoad raises Load, so MainAndSub.Main
        ' runs with the menus already limited. RegSort(0) comes after it, once start-up has
        ' finished.
        GBolTextFile = True
        ' Mode 0 is also the state OpenTimetable falls back to when a file fails to load.
        gintModeFLG = 0 : subMenuSET()
        MyBase.OnLoad(e)
        RegSort(0)
    End Sub

    ''' <summary>
    ''' Shared so that Main can hook it before any instance code runs; sender and e are not read.
    ''' </summary>
    Private Shared Sub MainForm_Load(sender As Object, e As EventArgs)
        MainAndSub.Main()
    End Sub

    Private Sub menuLearn_Click(sender As Object, e As EventArgs) Handles menuLearn.Click
        TENAOSINEXT.MenuLearnClick()
    End Sub

    Private Sub menuEnd_Click(sender As Object, e As EventArgs) Handles menuEnd.Click
        ' Closing the main window ends the Application.Run loop started in Main.
        Close()
    End Sub
End Class
End Namespace
