Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>Log of the learning run and other checks.</summary>
Public Class fmLOG
    Inherits SingleForm(Of fmLOG)
    Public Text1 As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .ReadOnly = True}

    Public Sub New()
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
    Public WithEvents Timer1 As New Timer
    Public WithEvents Timer2 As New Timer

    Public Sub New()
        SetUp("時間割作成", True)
        Size = New Size(420, 130)
        Controls.AddRange(New Control() {lblMessage, comCHUDAN, picBox})
    End Sub
End Class

''' <summary>The learning run's choices: passes, kind and time limit.</summary>
Public Class frmLearnGo
    Inherits SingleForm(Of frmLearnGo)

    Public Sub New()
        SetUp("時間割作成（学習）", False)
    End Sub
End Class

Public Class frmTenall2
    Inherits SingleForm(Of frmTenall2)
    Public Option1() As RadioButton = {New RadioButton With {.Text = "全体", .Location = New Point(8, 8)}, New RadioButton With {.Text = "進捗", .Location = New Point(100, 8)}}
    Public WithEvents Timer1 As New Timer
    Public TimerP As Boolean

    Public Sub New()
        SetUp("提案一覧", True)
        Controls.AddRange(Option1)
    End Sub

    Public Sub sNarabiSET()
    End Sub

    Public Sub ReDesigner()
    End Sub

    Public Sub frmTenall2_Paint(ByVal f As Object)
    End Sub
End Class

Public Class frmTenav3
    Inherits SingleForm(Of frmTenav3)
    Public Tenav3tblVI() As TENAOSI.TenaTBL
    Public IndexOfShitei As Integer

    Public Sub New()
        SetUp("提案", True)
    End Sub

    Public Sub sNarabiSET()
    End Sub

    Public Sub ReDesigner()
    End Sub

    Public Sub frmTenav3_Paint(ByVal f As Object)
    End Sub
End Class

Public Class frmAutoReport
    Inherits SingleForm(Of frmAutoReport)

    Public Sub New()
        SetUp("時間割の状況", True)
    End Sub

    Public Sub frmAutoReport_Paint(ByVal f As Object)
    End Sub
End Class

Public Class frmTestV
    Inherits SingleForm(Of frmTestV)

    Public Sub New()
        SetUp("授業の簡単設定", True)
    End Sub

    Public Sub frmTestV_Paint(ByVal f As Object)
    End Sub
End Class

Public Class frmClassA
    Inherits SingleForm(Of frmClassA)
    Private ReadOnly _pictures As New List(Of PictureBox)

    ''' <summary>One picture per class; made as the class numbers grow.</summary>
    Public ReadOnly Property Picture1(ByVal i As Integer) As PictureBox
        Get
            Do While _pictures.Count <= i
                Dim p As New PictureBox With {.Name = "Picture1_" & _pictures.Count, .Size = New Size(120, 90), .Visible = False}
                _pictures.Add(p)
                Controls.Add(p)
            Loop
            Return _pictures(i)
        End Get
    End Property
    Public _Command3_1 As New Button With {.Text = "↑"}

    Public Sub New()
        SetUp("クラス別時間割", True)
    End Sub

    Public Sub Command3_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Public Sub frmClassA_Paint(ByVal f As Object)
    End Sub
End Class

Public Class frmClassJA
    Inherits SingleForm(Of frmClassJA)

    Public Sub New()
        SetUp("クラス時間割一覧", True)
    End Sub

    Public Sub frmClassJA_Paint(ByVal f As Object)
    End Sub
End Class

Public Class frmTeachJA
    Inherits SingleForm(Of frmTeachJA)

    Public Sub New()
        SetUp("先生時間割一覧", True)
    End Sub

    Public Sub frmTeachJA_Paint(ByVal f As Object)
    End Sub
End Class

Public Class FrmAssistAI
    Inherits SingleForm(Of FrmAssistAI)

    Public Sub New()
        SetUp("残り駒の解析", True)
    End Sub

    Public Sub FrmAssistAI_Paint(ByVal f As Object)
    End Sub
End Class

Public Class frmKidou
    Inherits SingleForm(Of frmKidou)

    Public Sub New()
        SetUp("はじめに", False)
    End Sub
End Class

Public Class frmKidouSP
    Inherits SingleForm(Of frmKidouSP)

    Public Sub New()
        SetUp("はじめに", False)
    End Sub
End Class

Public Class PrnSetT
    Inherits SingleForm(Of PrnSetT)

    Public Sub New()
        SetUp("印刷の設定", True)
    End Sub
End Class
End Namespace
