Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>
''' Undo history: before an editing job changes a class, room, subject, teacher, lesson, group or
''' the option tables, it records a copy of what it is about to change.
''' </summary>
Public Module ItteModosi
    ''' <summary>
    ''' One recorded step. Entries of a history array are kept from index 1 on, oldest first.
    ''' </summary>
    Public Structure tItteRec
        Public blnUse As Boolean        'この記録が使われている
        Public intTesu As Integer       '手数（記録したときの TesuCNT）
        Public intIndex As Integer      '行番号（0 = 表全体）
        Public intMAX As Integer        '記録したときの件数（gintClass など）
        Public Tbl() As tblClass        'ItteC/R/L/T: intIndex = 0 なら 0..intMAX 行、それ以外はその1行
        Public Inp() As InputRecord     'ItteC1/R1/L1/T1: その表の行
        Public Jyu() As Define2.TblAllJYUGYO    'ItteJ/S: 授業・選択
        Public OPTKam(,), OPTAfterCLs(,), OPTAfterTEs(,) As Integer  'ItteO: オプション表
        Public OPTMAX() As Integer      'ItteO: gintOPTKamMAX, gintOPTAfterCLMAX, gintOPTAfterTEMAX

        Public Sub Initialize()
            blnUse = False : intTesu = 0 : intIndex = 0 : intMAX = 0
            Tbl = Nothing : Inp = Nothing : Jyu = Nothing
            OPTKam = Nothing : OPTAfterCLs = Nothing : OPTAfterTEs = Nothing : OPTMAX = Nothing
        End Sub
    End Structure

    ' gintItteFLG: 0 = 記録しない, 2 = 少しだけ記録, それ以外 = 記録する（subMenuSET が表示）
    Public gintItteFLG, gintItteView, ItteCount, TesuCNT As Integer
    ' 上限 ItteKMAX..ItteJMAX は MainAndSub にあり、subInitTBL が設定する。
    Public ItteK(), ItteO(), ItteC(), ItteC1(), ItteR(), ItteR1(), ItteL(), ItteL1(), ItteT(), ItteT1(), ItteJ(), ItteS() As tItteRec

    Public Sub sItteC(ByVal i As Integer)
        sItteTbl(ItteC, ItteC1, ItteCMAX, Class_Renamed, InClass2020, i, gintClass)
    End Sub

    Public Sub sItteR(ByVal i As Integer)
        sItteTbl(ItteR, ItteR1, ItteRMAX, Room, InRoom2020, i, gintRoom)
    End Sub

    Public Sub sItteL(ByVal i As Integer)
        sItteTbl(ItteL, ItteL1, ItteLMAX, Lesson, InLesson2020, i, gintLesson)
    End Sub

    Public Sub sItteT(ByVal i As Integer)
        sItteTbl(ItteT, ItteT1, ItteTMAX, Teach, InTeach2020, i, gintTeach)
    End Sub

    Public Sub sItteJ(ByVal i As Integer)
        If Not fItteON() Then Exit Sub
        Dim r As tItteRec = fItteNew(i, gintJyugyo)
        r.Jyu = fItteRows(ClassSlots, i, gintJyugyo, Function(x As Define2.TblAllJYUGYO) tJYUGYOClones(x))
        sItteAdd(ItteJ, r, ItteJMAX)
    End Sub

    Public Sub sItteS(ByVal i As Integer)
        If Not fItteON() Then Exit Sub
        Dim r As tItteRec = fItteNew(i, gintSJyugyo)
        r.Jyu = fItteRows(Sentaku, i, gintSJyugyo, Function(x As Define2.TblAllJYUGYO) tJYUGYOClones(x))
        sItteAdd(ItteS, r, ItteSMAX)
    End Sub

    Public Sub sItteO()
        If Not fItteON() Then Exit Sub
        Dim r As tItteRec = fItteNew(0, 0)
        r.OPTKam = gintOPTKam.Clone
        r.OPTAfterCLs = gintOPTAfterCLs.Clone
        r.OPTAfterTEs = gintOPTAfterTEs.Clone
        r.OPTMAX = New Integer() {gintOPTKamMAX, gintOPTAfterCLMAX, gintOPTAfterTEMAX}
        sItteAdd(ItteO, r, ItteOMAX)
    End Sub

    ''' <summary>Records nothing while the history is off or a step is being taken back.</summary>
    Private Function fItteON() As Boolean
        Return gintItteFLG <> 0 AndAlso Define.BackFLG = 0
    End Function

    Private Function fItteNew(ByVal i As Integer, ByVal n As Integer) As tItteRec
        Dim r As tItteRec
        r.Initialize()
        r.blnUse = True : r.intTesu = TesuCNT : r.intIndex = i : r.intMAX = n
        Return r
    End Function

    ''' <summary>The table row and its grid row go to the two arrays with the same step.</summary>
    Private Sub sItteTbl(ByRef his() As tItteRec, ByRef his1() As tItteRec, ByVal cap As Integer,
                         ByVal tbl() As tblClass, ByVal inp() As InputRecord, ByVal i As Integer, ByVal n As Integer)
        If Not fItteON() Then Exit Sub
        Dim r As tItteRec = fItteNew(i, n)
        r.Tbl = fItteRows(tbl, i, n, Function(x As tblClass) x.Clones)
        sItteAdd(his, r, cap)
        r = fItteNew(i, n)
        r.Inp = fItteRows(inp, i, n, Function(x As InputRecord) x.Clones)
        sItteAdd(his1, r, cap)
    End Sub

    ''' <summary>Copies of rows 0..n (i = 0) or of row i alone, as far as the table reaches.</summary>
    Private Function fItteRows(Of T)(ByVal src() As T, ByVal i As Integer, ByVal n As Integer, ByVal copy As Func(Of T, T)) As T()
        If src Is Nothing Then Return New T() {}
        Dim hi As Integer = Math.Min(If(i = 0, n, i), src.Length - 1)
        Dim rows As New List(Of T)
        For k As Integer = i To hi
            rows.Add(copy(src(k)))
        Next
        Return rows.ToArray
    End Function

    ''' <summary>
    ''' Appends r after the last used entry, growing the array up to cap; once cap entries are
    ''' kept, the oldest gives way.
    ''' </summary>
    Private Sub sItteAdd(ByRef his() As tItteRec, ByVal r As tItteRec, ByVal cap As Integer)
        If his Is Nothing Then ReDim his(10)
        Dim n As Integer = 0
        Do While n < his.Length - 1 AndAlso his(n + 1).blnUse
            n += 1
        Loop
        Do While n >= cap AndAlso n > 0
            Array.Copy(his, 2, his, 1, n - 1)
            his(n).Initialize() : n -= 1
        Loop
        If n + 1 > his.Length - 1 Then ReDim Preserve his(Math.Max(n + 1, Math.Min(cap, 2 * (his.Length - 1))))
        his(n + 1) = r
    End Sub
End Module
End Namespace
