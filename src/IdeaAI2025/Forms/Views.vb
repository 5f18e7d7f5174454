Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>What the views write: cell texts, lesson names, day labels, and the grids that hold them.</summary>
Friend Module ViewText
    ''' <summary>The label of day d (gstrDay, else the weekday's first letter).</summary>
    Friend Function DayLabel(ByVal d As Integer) As String
        ' The result is empty when d is past gstrDay's upper bound or the entry is blank. The
        ' fallback then indexes gstrYOUBI by d Mod 7, so d = 8 gets the same first letter as d =
        ' 1.
        Dim s As String = ""
        If d <= UBound(gstrDay) Then s = Trim(gstrDay(d))
        If s = "" Then s = Left(gstrYOUBI(d Mod 7), 1)
        Return s
    End Function

    ''' <summary>
    ''' The subjects held in one grid cell, one a line. A lesson (intHOPT &lt; 29) gives its subject;
    ''' a group gives fstrSSName's label as seen from class c or teacher t (the other 0).
    ''' </summary>
    Friend Function CellText(ByVal cell As Define2.tblINDH2020, ByVal c As Integer, ByVal t As Integer) As String
        ' Entries are read from 1 to IntNumZero, so index 0 is never used and a cell with
        ' IntNumZero 0 gives "".
        Dim s As String = "", nm As String
        Dim e, n, k, r As Integer
        For e = 1 To cell.IntNumZero
            n = cell.IntNKJH_AR(e).intNum
            ' Below 29 the entry counts as a single lesson, and its name comes from CRLT(0), the
            ' slot's first entry only.
            If cell.IntNKJH_AR(e).intHOPT < 29 Then
                nm = Trim(Lesson(ClassSlots(n).CRLT(0).intL).strName)
            Else
                ' k, the entry's group number, goes to fstrSSName with both t and c, so the same
                ' group can read differently in a class view and in a teacher view. r is passed as
                ' 0 on every entry.
                k = cell.IntNKJH_AR(e).intKnum : r = 0
                nm = fstrSSName(n, k, t, c, r)
            End If
            ' The break goes only between names, so two subjects give "A" & vbCrLf & "B" with no
            ' trailing break.
            If s <> "" Then s = s & vbCrLf
            s = s & nm
        Next
        Return s
    End Function

    ''' <summary>Class, subject and teacher of one lesson entry.</summary>
    Friend Function CRLTName(ByVal x As Define2.ClassRoomSlot) As String
        ' The class, subject and teacher names are trimmed and joined by single spaces;
        ' frmAutoReport, FillTeian and FrmAssistAI all use this form.
        Return Trim(Class_Renamed(x.intC).strName) & " " & Trim(Lesson(x.intL).strName) & " " & Trim(Teach(x.intT).strName)
    End Function

    ''' <summary>The start dialog's buttons: 開く (the File menu's open) and 閉じる.</summary>
    Friend Sub StartButtons(ByVal f As Form)
        ' frmKidou and frmKidouSP both get their two buttons here, with the click handlers closing
        ' over f.
        Dim cmdOpen As New Button With {.Text = "開く", .Location = New Point(30, 20)}
        Dim cmdClose As New Button With {.Text = "閉じる", .Location = New Point(130, 20)}
        ' The start dialog closes before the open dialog appears, so it is not left behind it. f
        ' is passed as sender, which menuOpen_Click does not read.
        AddHandler cmdOpen.Click, Sub()
                                      f.Close()
                                      MainForm.Instance.menuOpen_Click(f, EventArgs.Empty)
                                  End Sub
        AddHandler cmdClose.Click, Sub() f.Close()
        f.ClientSize = New Size(240, 70)
        f.FormBorderStyle = FormBorderStyle.FixedDialog : f.MaximizeBox = False : f.MinimizeBox = False
        f.StartPosition = FormStartPosition.CenterParent
        ' CancelButton makes the Esc key act as 閉じる.
        f.CancelButton = cmdClose
        f.Controls.AddRange({cmdOpen, cmdClose})
    End Sub

    ''' <summary>A read-only grid that fills its window.</summary>
    Friend Function NewGrid() As DataGridView
        ' Each call returns a new grid. Users cannot add or delete rows, so FillWeek and FillTeian
        ' decide every row, and wrapping lets CellText's multi-line text show one subject per
        ' line.
        Dim g As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False, .RowHeadersWidth = 90, .BackgroundColor = Color.White}
        g.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        Return g
    End Function

    ''' <summary>
    ''' One row per class (or teacher) 1..count, one column per cell of the week (gintKihon.iNM &gt; 0),
    ''' the subjects of rec(i).DDHH(d, h) in each cell.
    ''' </summary>
    Friend Sub FillWeek(ByVal grid As DataGridView, ByVal count As Integer, ByVal names() As tblClass, ByVal rec() As InputRecord, ByVal ofTeach As Boolean)
        ' Columns are made only for open cells, where gintKihon.iNM(d, h) > 0, in day-then-period
        ' order. The cells list keeps each column's (d, h). With 2 days, 3 periods and (1,3)
        ' closed, the columns are 1-1, 1-2, 2-1, 2-2 and 2-3, and column 2 reads DDHH(2, 1).
        Dim d, h, i, j As Integer
        Dim cells As New List(Of Point)
        grid.Rows.Clear() : grid.Columns.Clear()
        For d = 1 To gintDay
            For h = 1 To gintHour
                If gintKihon.iNM(d, h) > 0 Then
                    cells.Add(New Point(d, h))
                    ' The column key is, for example, "C2_3", and its header is DayLabel(2) & "3".
                    grid.Columns.Add("C" & d & "_" & h, DayLabel(d) & h)
                    grid.Columns(grid.Columns.Count - 1).Width = 48
                End If
            Next
        Next
        ' With no open cell the grid is left with neither columns nor rows, since both were
        ' cleared above.
        If cells.Count = 0 Then Exit Sub
        ' Rows run from 1 to count, so index 0 of names and rec is never shown.
        For i = 1 To count
            Dim row As New DataGridViewRow
            row.CreateCells(grid)
            row.HeaderCell.Value = Trim(names(i).strName)
            For j = 0 To cells.Count - 1
                ' ofTeach decides whether the row index goes to CellText as class or as teacher,
                ' and the other gets 0, as CellText expects.
                row.Cells(j).Value = CellText(rec(i).DDHH(cells(j).X, cells(j).Y), If(ofTeach, 0, i), If(ofTeach, i, 0))
            Next
            grid.Rows.Add(row)
        Next
    End Sub

    ''' <summary>The week of class c drawn as a table: days across, periods down.</summary>
    Friend Function DrawWeek(ByVal c As Integer) As Bitmap
        ' Each cell is 60 by 20 pixels. One extra column holds the period numbers, and two extra
        ' rows hold the title and the day labels.
        Const W As Integer = 60, H As Integer = 20
        Dim d, hh As Integer
        ' The extra pixel keeps the last right and bottom grid lines inside the image: 5 days and
        ' 6 periods give 60×6+1 = 361 by 20×8+1 = 161.
        Dim bmp As New Bitmap(W * (gintDay + 1) + 1, H * (gintHour + 2) + 1)
        ' The Graphics object and the font are disposed here, while the bitmap is returned to the
        ' caller.
        Using g As Graphics = Graphics.FromImage(bmp), fnt As New Font(SystemFonts.DefaultFont.FontFamily, 8)
            g.Clear(Color.White)
            g.DrawString(Trim(Class_Renamed(c).strName), fnt, Brushes.Black, 2, 2)
            For d = 1 To gintDay
                ' Day labels go in row 1 (y = H + 2), in the column of their day.
                g.DrawString(DayLabel(d), fnt, Brushes.Black, W * d + 2, H + 2)
            Next
            For hh = 1 To gintHour
                ' Period hh is drawn in row hh + 1, leaving row 0 for the class name and row 1 for
                ' the days.
                g.DrawString(CStr(hh), fnt, Brushes.Black, 2, H * (hh + 1) + 2)
                For d = 1 To gintDay
                    Dim r As New Rectangle(W * d, H * (hh + 1), W, H)
                    ' An open cell gets its subjects drawn inside the rectangle, and a closed cell
                    ' is filled grey. The border is drawn after either, so it stays on top of the
                    ' fill.
                    If gintKihon.iNM(d, hh) > 0 Then
                        g.DrawString(CellText(InClass2020(c).DDHH(d, hh), c, 0), fnt, Brushes.Black, r)
                    Else
                        g.FillRectangle(Brushes.LightGray, r)
                    End If
                    g.DrawRectangle(Pens.Gray, r)
                Next
            Next
        End Using
        Return bmp
    End Function

    ''' <summary>The proposals in the order shown: lessons before groups, then by number, run and entry.</summary>
    Friend Function NarabiTeian(ByVal tbl() As TENAOSI.TenaTBL) As TENAOSI.TenaTBL()
        ' Nothing gives an empty array, so callers can loop over the result without a check.
        If tbl Is Nothing Then Return New TENAOSI.TenaTBL() {}
        ' Sorting works on a copy of the array, so the order of the array passed in stays as it
        ' was.
        Dim a() As TENAOSI.TenaTBL = CType(tbl.Clone, TENAOSI.TenaTBL())
        ' The sort keys are intSJ, then intNum, then intJnum, then intKnum, all ascending. With
        ' intSJ = 2 marking a group elsewhere, groups come after lessons of any lower kind.
        Array.Sort(a, Function(x, y)
                          If x.Teian.intSJ <> y.Teian.intSJ Then Return x.Teian.intSJ.CompareTo(y.Teian.intSJ)
                          If x.Teian.intNum <> y.Teian.intNum Then Return x.Teian.intNum.CompareTo(y.Teian.intNum)
                          If x.Teian.intJnum <> y.Teian.intJnum Then Return x.Teian.intJnum.CompareTo(y.Teian.intJnum)
                          Return x.Teian.intKnum.CompareTo(y.Teian.intKnum)
                      End Function)
        Return a
    End Function

    ''' <summary>The columns of a proposal list.</summary>
    Friend Sub TeianColumns(ByVal grid As DataGridView)
        ' The five columns are rebuilt from nothing; column 1 (授業) is widened for CRLTName's three
        ' names, and row headers are hidden.
        grid.Rows.Clear() : grid.Columns.Clear()
        For Each s As String In {"種類", "授業", "連続", "駒数", "日時"}
            grid.Columns.Add(s, s)
        Next
        grid.Columns(1).Width = 220
        grid.RowHeadersVisible = False
    End Sub

    ''' <summary>One row per proposal: lesson or group, its name, run, length and the day/period it goes to.</summary>
    Friend Sub FillTeian(ByVal grid As DataGridView, ByVal tbl() As TENAOSI.TenaTBL)
        ' Columns are added only when the grid has none, so a paint before ReDesigner still shows
        ' headed rows.
        If grid.Columns.Count = 0 Then TeianColumns(grid)
        grid.Rows.Clear()
        For Each x As TENAOSI.TenaTBL In tbl
            With x.Teian
                ' intSJ = 2 takes the group's name from Sentaku. Any other kind shows the first
                ' entry of ClassSlots(intNum).
                Dim nm As String = If(.intSJ = 2, Trim(Sentaku(.intNum).strName), CRLTName(ClassSlots(.intNum).CRLT(0)))
                ' intSDD = 0 means not placed and gives a blank; day 3, period 4 gives DayLabel(3)
                ' & "4".
                Dim dh As String = If(.intSDD > 0, DayLabel(.intSDD) & .intSHH, "")
                grid.Rows.Add(If(.intSJ = 2, "選択", "授業"), nm, .intJnum, .intLEN, dh)
            End With
        Next
    End Sub
End Module

''' <summary>Log of the learning run and other checks.</summary>
Public Class fmLOG
    Inherits SingleForm(Of fmLOG)
    ''' <summary>
    ''' The box is read-only, scrolls both ways and fills the window.
    ''' </summary>
    Public Text1 As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .ReadOnly = True}

    Public Sub New()
        ' True makes the log an MDI child of the main window.
        SetUp("ログ", True)
        Controls.Add(Text1)
    End Sub
End Class

''' <summary>Progress of the learning run, with its interrupt button and timers.</summary>
Public Class frmMsg
    Inherits SingleForm(Of frmMsg)
    Public lblMessage As New Label With {.AutoSize = True, .Location = New Point(8, 8)}
    Public WithEvents comCHUDAN As New Button With {.Text = "中断", .Location = New Point(8, 40)}
    Public picBox As New PictureBox With {.Location = New Point(100, 40), .Size = New Size(32, 32)}
    ''' <summary>
    ''' These are Forms timers, since they raise Tick, so their handlers run on the window's thread.
    ''' Their Interval and start are not set in this class.
    ''' </summary>
    Public WithEvents Timer1 As New Timer
    Public WithEvents Timer2 As New Timer

    Public Sub New()
        SetUp("時間割作成", True)
        Size = New Size(420, 130)
        Controls.AddRange(New Control() {lblMessage, comCHUDAN, picBox})
    End Sub

    '残り時間（秒）を数え、0で止まる（止まったTimer2を時間切れとして読む）
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer2.Tick
        ' The count never goes below 0. From 2, one tick leaves 1, and the next leaves 0 and
        ' switches the timer off; a tick arriving at 0 only switches it off.
        If AIgogo.gintLIMIT > 0 Then AIgogo.gintLIMIT = AIgogo.gintLIMIT - 1
        If AIgogo.gintLIMIT <= 0 Then
            AIgogo.gintLIMIT = 0
            Timer2.Enabled = False
        End If
    End Sub

    '残り駒の表示
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        ' The label only shows the gintNOKORI value as it stands at each tick.
        lblMessage.Text = "残り駒は " & gintNOKORI & " 駒です"
    End Sub

    '中断：連鎖の探索をすぐに戻し、残り時間を0にする
    Private Sub comCHUDAN_Click(ByVal sender As Object, ByVal e As EventArgs) Handles comCHUDAN.Click
        gintCHUDAN = 1
        ' With gintLIMIT at 0, Timer2's next tick stops it, so the interrupt also reads as time
        ' having run out.
        AIgogo.gintLIMIT = 0
    End Sub
End Class

''' <summary>The learning run's choices: passes, kind, time limit, the analysis of what is left and saving the best result.</summary>
Public Class frmLearnGo
    Inherits SingleForm(Of frmLearnGo)
    Public numLearns As New NumericUpDown With {.Minimum = 0, .Maximum = 9999, .Location = New Point(150, 10)}
    ''' <summary>
    ''' Index 0 is Nothing, so indices 1 to 3 match the values of GintOptLearnType.
    ''' </summary>
    Public optType() As RadioButton = {Nothing,
        New RadioButton With {.Text = "すべての授業", .AutoSize = True, .Location = New Point(16, 44)},
        New RadioButton With {.Text = "選択・合同の授業", .AutoSize = True, .Location = New Point(16, 68)},
        New RadioButton With {.Text = "クラスの授業", .AutoSize = True, .Location = New Point(16, 92)}}
    Public numSeigen As New NumericUpDown With {.Minimum = 0, .Maximum = 999999, .Location = New Point(150, 124)}
    Public chkAnNOKORI As New CheckBox With {.Text = "残り駒を解析する", .AutoSize = True, .Location = New Point(16, 156)}
    Public chkSave As New CheckBox With {.Text = "最良の結果を保存する", .AutoSize = True, .Location = New Point(16, 180)}
    Public cmdOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(60, 214)}
    Public cmdCancel As New Button With {.Text = "キャンセル", .DialogResult = DialogResult.Cancel, .Location = New Point(150, 214)}

    Public Sub New()
        SetUp("時間割作成（学習）", False)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(300, 250)
        AcceptButton = cmdOK : CancelButton = cmdCancel
        Controls.AddRange(New Control() {New Label With {.Text = "学習の回数", .AutoSize = True, .Location = New Point(16, 12)}, numLearns,
            optType(1), optType(2), optType(3),
            New Label With {.Text = "制限時間（秒）", .AutoSize = True, .Location = New Point(16, 126)}, numSeigen, chkAnNOKORI, chkSave, cmdOK, cmdCancel})
    End Sub

    '表示のたびに今の設定を読む
    Private Sub frmLearnGo_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        ' The stored value is clamped because NumericUpDown.Value throws when set outside
        ' Minimum..Maximum; a stored 12000 shows as 9999.
        numLearns.Value = Math.Max(numLearns.Minimum, Math.Min(numLearns.Maximum, GintOptLearns))
        ' A stored type outside 1..3 shows as type 1.
        optType(If(GintOptLearnType >= 1 And GintOptLearnType <= 3, GintOptLearnType, 1)).Checked = True
        numSeigen.Value = Math.Max(numSeigen.Minimum, Math.Min(numSeigen.Maximum, AIgogo.gintSEIGEN))
        ' Only the value 1 checks the analysis box, while any positive GintLearnedSave checks the
        ' save box; on closing with OK both are written back as 1 or 0.
        chkAnNOKORI.Checked = Define2.GintLearnAnNOKORI = 1
        chkSave.Checked = LimitSettings.GintLearnedSave > 0
    End Sub

    'OKのときだけ設定を書く。キャンセルは残り時間を0にして、学習を始めない
    Private Sub frmLearnGo_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Any result other than OK leaves every setting as it was.
        If DialogResult <> DialogResult.OK Then
            AIgogo.gintLIMIT = 0
            Exit Sub
        End If
        GintOptLearns = CInt(numLearns.Value)
        ' The last checked button wins. Since VisibleChanged always checks one of them, a type is
        ' always chosen.
        For i As Integer = 1 To 3
            If optType(i).Checked Then GintOptLearnType = i
        Next
        AIgogo.gintSEIGEN = CInt(numSeigen.Value)
        Define2.GintLearnAnNOKORI = If(chkAnNOKORI.Checked, 1, 0)
        LimitSettings.GintLearnedSave = If(chkSave.Checked, 1, 0)
        '保存先：開いている時間割の横に「名前＋学習結果.idex」（開いていなければ自動バックアップのフォルダ）
        If chkSave.Checked AndAlso Trim(gstrDataFileName) <> "" Then
            ' The names are joined directly, so this relies on gstrDataPathName ending with a
            ' separator, as OpenTimetable's gstrDataPathName & gstrDataFileName does. A file
            ' sample.idex in folder P gives P & "sample学習結果.idex".
            LimitSettings.LearnedSavePath = gstrDataPathName & IO.Path.GetFileNameWithoutExtension(Trim(gstrDataFileName)) & "学習結果.idex"
        ElseIf chkSave.Checked Then
            ' With no file open the result goes in gstrSavePath's folder. When the box is
            ' unchecked, LearnedSavePath keeps its old value.
            LimitSettings.LearnedSavePath = IO.Path.Combine(IO.Path.GetDirectoryName(gstrSavePath), "学習結果.idex")
        End If
    End Sub
End Class

''' <summary>The proposals of the learning run (TENAOSI.TenaTBLs).</summary>
Public Class frmTenall2
    Inherits SingleForm(Of frmTenall2)
    Public Option1() As RadioButton = {New RadioButton With {.Text = "全体", .Location = New Point(8, 4)}, New RadioButton With {.Text = "進捗", .Location = New Point(120, 4)}}
    ''' <summary>
    ''' The interval is one second; nothing in this class starts the timer.
    ''' </summary>
    Public WithEvents Timer1 As New Timer With {.Interval = 1000}
    Public TimerP As Boolean
    Public grd As DataGridView = NewGrid()
    ''' <summary>
    ''' An empty start lets a paint before sNarabiSET show no rows instead of failing.
    ''' </summary>
    Private _narabi() As TENAOSI.TenaTBL = {}

    Public Sub New()
        SetUp("提案一覧", True)
        Size = New Size(560, 320)
        Dim top As New Panel With {.Dock = DockStyle.Top, .Height = 28}
        top.Controls.AddRange(Option1)
        Controls.Add(grd)
        Controls.Add(top)
    End Sub

    '並べ替えて、各駒の今の位置（日時）を入れる。未配置は空欄
    Public Sub sNarabiSET()
        ' The sorted copy has each entry's current day and period written into it from its slot's
        ' intDnum and intHnum at index intJnum; a 0 there shows as a blank in FillTeian.
        _narabi = NarabiTeian(TENAOSI.TenaTBLs)
        For i As Integer = 0 To _narabi.Length - 1
            With _narabi(i).Teian
                ' Kind 2 reads the group table Sentaku, and every other kind reads ClassSlots, the
                ' same split FillTeian uses for names.
                Dim j As Define2.TblAllJYUGYO = If(.intSJ = 2, Sentaku(.intNum), ClassSlots(.intNum))
                .intSDD = j.intDnum(.intJnum) : .intSHH = j.intHnum(.intJnum)
            End With
        Next
    End Sub

    Public Sub ReDesigner()
        TeianColumns(grd)
    End Sub

    ''' <summary>
    ''' The parameter is not read; the grid is refilled from _narabi as it stands.
    ''' </summary>
    Public Sub frmTenall2_Paint(ByVal f As Object)
        FillTeian(grd, _narabi)
    End Sub

    '学習中だけ、配置の進み具合を描き直す（学習の後は選んだ行をそのままにする）
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        If GBolLearning Then FrmTHREAD(Me)
    End Sub
End Class

''' <summary>The proposals of one automatic setting (IndexOfShitei; 0 = none), held in Tenav3tblVI.</summary>
Public Class frmTenav3
    Inherits SingleForm(Of frmTenav3)
    ''' <summary>
    ''' The caller fills this array before sNarabiSET. Nothing is accepted and shows an empty list.
    ''' </summary>
    Public Tenav3tblVI() As TENAOSI.TenaTBL
    Public IndexOfShitei As Integer
    Public grd As DataGridView = NewGrid()
    Private _narabi() As TENAOSI.TenaTBL = {}

    Public Sub New()
        SetUp("提案", True)
        Size = New Size(560, 320)
        Controls.Add(grd)
    End Sub

    Public Sub sNarabiSET()
        ' Unlike frmTenall2, no positions are refreshed here, so intSDD and intSHH show as stored
        ' in Tenav3tblVI.
        _narabi = NarabiTeian(Tenav3tblVI)
    End Sub

    Public Sub ReDesigner()
        TeianColumns(grd)
        ' The number of the automatic setting appears in the title only when IndexOfShitei is
        ' above 0.
        Text = If(IndexOfShitei > 0, "提案（自動処理指定" & IndexOfShitei & "）", "提案")
    End Sub

    Public Sub frmTenav3_Paint(ByVal f As Object)
        FillTeian(grd, _narabi)
    End Sub
End Class

''' <summary>How far the timetable is: placed and remaining counts, and the remaining lessons.</summary>
Public Class frmAutoReport
    Inherits SingleForm(Of frmAutoReport)
    Public lblKoma As New Label With {.Dock = DockStyle.Top, .Height = 24}
    Public lstNokori As New ListBox With {.Dock = DockStyle.Fill}

    Public Sub New()
        SetUp("時間割の状況", True)
        Size = New Size(420, 300)
        Controls.Add(lstNokori)
        Controls.Add(lblKoma)
    End Sub

    Public Sub frmAutoReport_Paint(ByVal f As Object)
        ' The placed count is derived: gintKOMA 100 and gintNOKORI 12 show 88 placed and 12
        ' remaining.
        lblKoma.Text = "全 " & gintKOMA & " 駒：配置済み " & (gintKOMA - gintNOKORI) & " 駒、残り " & gintNOKORI & " 駒"
        lstNokori.Items.Clear()
        If NOKORI Is Nothing Then Exit Sub
        ' NOKORI(0).intNum holds the entry count. It is capped at UBound, so a count of 50 in an
        ' array bounded at 40 lists 40 entries.
        For i As Integer = 1 To Math.Min(NOKORI(0).intNum, UBound(NOKORI))
            ' A ClassRoomSlot is built from the entry's class, lesson and teacher so that CRLTName
            ' can name it.
            Dim x As New Define2.ClassRoomSlot With {.intC = NOKORI(i).intC, .intL = NOKORI(i).intL, .intT = NOKORI(i).intT}
            ' Group entries get the group's name in front, and each line ends with its length in
            ' 駒.
            lstNokori.Items.Add(If(NOKORI(i).intSJ = 2, Trim(Sentaku(NOKORI(i).intNum).strName) & "　", "") & CRLTName(x) & "　" & NOKORI(i).intLEN & "駒")
        Next
    End Sub
End Class

''' <summary>The simple lesson set-up per grade: JKantan's table (tNen), a row per grade with its classes.</summary>
Public Class frmTestV
    Inherits SingleForm(Of frmTestV)
    Public grd As DataGridView = NewGrid()

    Public Sub New()
        SetUp("授業の簡単設定", True)
        Size = New Size(480, 260)
        grd.RowHeadersVisible = False
        For Each s As String In {"学年", "クラス数", "クラス"}
            grd.Columns.Add(s, s)
        Next
        grd.Columns(2).Width = 260
        Controls.Add(grd)
    End Sub

    Public Sub frmTestV_Paint(ByVal f As Object)
        grd.Rows.Clear()
        ' Grades run from 1 to tNenMAX, each row listing its class names joined with 、.
        For n As Integer = 1 To JKantan.tNenMAX
            Dim cls As New List(Of String)
            For i As Integer = 1 To JKantan.tNen(n).intClsMAX
                cls.Add(Trim(Class_Renamed(JKantan.tNen(n).intCls(i)).strName))
            Next
            grd.Rows.Add(JKantan.tNen(n).strNen, JKantan.tNen(n).intClsMAX, String.Join("、", cls))
        Next
    End Sub
End Class

''' <summary>Every class's week, one picture each; the current class (gcurPoint) is framed.</summary>
Public Class frmClassA
    Inherits SingleForm(Of frmClassA)
    ''' <summary>
    ''' Index 0 is created too, but painting never shows it, since it starts at class 1.
    ''' </summary>
    Private ReadOnly _pictures As New List(Of PictureBox)

    ''' <summary>One picture per class; made as the class numbers grow.</summary>
    Public ReadOnly Property Picture1(ByVal i As Integer) As PictureBox
        Get
            ' The list grows until index i exists: asking for 3 with no pictures makes indices 0
            ' to 3, each hidden and added to the window.
            Do While _pictures.Count <= i
                Dim p As New PictureBox With {.Name = "Picture1_" & _pictures.Count, .Size = New Size(120, 90), .Visible = False, .SizeMode = PictureBoxSizeMode.AutoSize}
                _pictures.Add(p)
                Controls.Add(p)
            Loop
            Return _pictures(i)
        End Get
    End Property
    Public _Command3_1 As New Button With {.Text = "↑", .Location = New Point(4, 4), .Size = New Size(30, 24)}

    Public Sub New()
        SetUp("クラス別時間割", True)
        Size = New Size(800, 500)
        AutoScroll = True
        Controls.Add(_Command3_1)
        AddHandler _Command3_1.Click, AddressOf Command3_Click
    End Sub

    '↑：一つ前のクラスへ
    Public Sub Command3_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Only the ↑ button steps back, and never below class 1; the view is repainted in every
        ' case.
        If sender Is _Command3_1 AndAlso gcurPoint > 1 Then gcurPoint = gcurPoint - 1
        frmClassA_Paint(Me)
    End Sub

    Public Sub frmClassA_Paint(ByVal f As Object)
        ' Layout starts at y = 32, below the ↑ button, which is 24 pixels high at y = 4.
        Dim c, x, y As Integer
        x = 4 : y = 32
        For c = 1 To _pictures.Count - 1
            ' Pictures left over from a time with more classes are hidden rather than removed.
            If c > gintClass Then _pictures(c).Visible = False
        Next
        For c = 1 To gintClass
            Dim p As PictureBox = Picture1(c)
            p.Image = DrawWeek(c)
            p.BorderStyle = If(c = gcurPoint, BorderStyle.Fixed3D, BorderStyle.None)
            ' A picture wraps when it would pass x = 780, unless it is the first in its row. At
            ' 361 pixels wide, the first goes at x 4, the second at 373 (373 + 361 = 734), and the
            ' third would end at 1103, so it starts a new row 8 pixels below.
            If x > 4 AndAlso x + p.Image.Width > 780 Then x = 4 : y = y + p.Image.Height + 8
            ' AutoScrollPosition is negative once scrolled, so adding it places the pictures in
            ' scrolled coordinates.
            p.Location = New Point(x + AutoScrollPosition.X, y + AutoScrollPosition.Y)
            p.Visible = True
            x = x + p.Image.Width + 8
        Next
    End Sub
End Class

''' <summary>All classes by day and period.</summary>
Public Class frmClassJA
    Inherits SingleForm(Of frmClassJA)
    Public grd As DataGridView = NewGrid()

    Public Sub New()
        SetUp("クラス時間割一覧", True)
        Size = New Size(700, 300)
        Controls.Add(grd)
    End Sub

    Public Sub frmClassJA_Paint(ByVal f As Object)
        ' Classes are rows with the class number passed as c; the teacher view below passes True,
        ' so the row index goes in as t.
        FillWeek(grd, gintClass, Class_Renamed, InClass2020, False)
    End Sub
End Class

''' <summary>All teachers by day and period.</summary>
Public Class frmTeachJA
    Inherits SingleForm(Of frmTeachJA)
    Public grd As DataGridView = NewGrid()

    Public Sub New()
        SetUp("先生時間割一覧", True)
        Size = New Size(700, 300)
        Controls.Add(grd)
    End Sub

    Public Sub frmTeachJA_Paint(ByVal f As Object)
        FillWeek(grd, gintTeach, Teach, InTeach2020, True)
    End Sub
End Class

''' <summary>Why lessons remain: the counts the learning run's analysis collected (LimitSettings.AnCountOf...).</summary>
Public Class FrmAssistAI
    Inherits SingleForm(Of FrmAssistAI)
    Public Text1 As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .ReadOnly = True}

    Public Sub New()
        SetUp("残り駒の解析", True)
        Size = New Size(420, 360)
        Controls.Add(Text1)
    End Sub

    Public Sub FrmAssistAI_Paint(ByVal f As Object)
        Dim s As String = ""
        ' Each section is left out when its dictionary is empty.
        s &= Counts("クラス", LimitSettings.AnCountOfClass, Function(k) Trim(Class_Renamed(k).strName))
        s &= Counts("先生", LimitSettings.AnCountOfTeach, Function(k) Trim(Teach(k).strName))
        s &= Counts("学年", LimitSettings.AnCountOfGakunen, Function(k) gstrNEN(k))
        s &= Counts("曜日", LimitSettings.AnCountOfYohbi, Function(k) DayLabel(k))
        s &= Counts("授業", LimitSettings.AnCountOfJUGYO, Function(k) CRLTName(ClassSlots(k).CRLT(0)))
        s &= Counts("選択・合同", LimitSettings.AnCountOfSentaku, Function(k) Trim(Sentaku(k).strName))
        ' Combination keys are shown as bare numbers.
        s &= Counts("組み合わせ", LimitSettings.AnCountOfCRLT, Function(k) CStr(k))
        Text1.Text = s
    End Sub

    '見出しと、多い順の「名前：回数」（回数は学習1回あたり）
    Private Shared Function Counts(ByVal title As String, ByVal dic As Dictionary(Of Integer, Integer), ByVal name As Func(Of Integer, String)) As String
        ' Values are divided with /, giving a fraction: 15 counted over 10 runs shows 1.5.
        If dic.Count = 0 Then Return ""
        Dim s As String = "【" & title & "】" & vbCrLf
        ' Sections list the largest counts first.
        For Each kv In dic.OrderByDescending(Function(x) x.Value)
            s &= "  " & name(kv.Key) & "：" & kv.Value / LimitSettings.AnIntOptLearns & vbCrLf
        Next
        Return s & vbCrLf
    End Function
End Class

''' <summary>
''' Not an MDI child, so it can open before any timetable, as a fixed dialog centred on its parent.
''' </summary>
Public Class frmKidou
    Inherits SingleForm(Of frmKidou)

    Public Sub New()
        SetUp("はじめに", False)
        StartButtons(Me)
    End Sub
End Class

''' <summary>
''' The same start dialog as frmKidou, built with the same buttons and handlers.
''' </summary>
Public Class frmKidouSP
    Inherits SingleForm(Of frmKidouSP)

    Public Sub New()
        SetUp("はじめに", False)
        StartButtons(Me)
    End Sub
End Class

Public Class PrnSetT
    Inherits SingleForm(Of PrnSetT)

    Public Sub New()
        ' Only the name, title and MDI parent are set; the window gets no controls here.
        SetUp("印刷の設定", True)
    End Sub
End Class
End Namespace
