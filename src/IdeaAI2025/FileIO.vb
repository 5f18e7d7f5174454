Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Reflection
Namespace IdeaAI2025
''' <summary>Reading and writing timetable files.</summary>
Partial Module MainAndSub
    ''' <summary>
    ''' What a timetable file (.idex, and .ide in the same way) holds: the program's tables, written
    ''' field by field in this order (README, "Timetable files"). The grids are not stored; they are
    ''' rebuilt with sJSSETALL after reading.
    ''' </summary>
    Private Class IdeRecord
        Public gintDay, gintHour As Integer
        Public gstrDay(), gstrHour() As String
        Public gintKihon As AssignmentGrid
        Public gintOPTKamMAX, gintOPTAfterCLMAX, gintOPTAfterTEMAX As Integer
        Public gintOPTKam(,), gintOPTAfterCLs(,), gintOPTAfterTEs(,) As Integer
        Public gintClass, gintRoom, gintLesson, gintTeach, gintJyugyo, gintSJyugyo As Integer
        Public Class_Renamed(), Room(), Lesson(), Teach() As tblClass
        Public ClassSlots(), Sentaku() As TblAllJYUGYO
        Public GintFileState As Integer
    End Class

    Private Const IDE_HEAD As String = "IdeaAI2025 timetable"
    Private Const IDE_VER As Integer = 1
    Private ReadOnly IdeFieldCache As New Dictionary(Of Type, FieldInfo())

    ''' <summary>Public instance fields of a record or structure, in the order they are declared.</summary>
    Private Function IdeFields(ByVal t As Type) As FieldInfo()
        Dim f As FieldInfo() = Nothing
        If Not IdeFieldCache.TryGetValue(t, f) Then
            f = t.GetFields(BindingFlags.Public Or BindingFlags.Instance).OrderBy(Function(x) x.MetadataToken).ToArray()
            IdeFieldCache(t) = f
        End If
        Return f
    End Function

    Private Sub IdeWrite(ByVal w As BinaryWriter, ByVal t As Type, ByVal v As Object)
        If t Is GetType(Integer) Then
            w.Write(CInt(v))
        ElseIf t Is GetType(Long) Then
            w.Write(CLng(v))
        ElseIf t Is GetType(Char) Then
            w.Write(CChar(v))
        ElseIf t Is GetType(String) Then
            ' Nothing and "" are kept apart.
            w.Write(v IsNot Nothing)
            If v IsNot Nothing Then w.Write(CStr(v))
        ElseIf t.IsPrimitive Then
            Throw New NotSupportedException(t.Name)
        ElseIf t.IsArray Then
            Dim a As Array = v
            If a Is Nothing Then w.Write(-1) : Exit Sub
            For d As Integer = 0 To a.Rank - 1
                w.Write(a.GetLength(d))
            Next
            ' For Each walks a 2-D array row by row (the last index changes fastest).
            For Each e As Object In a
                IdeWrite(w, t.GetElementType, e)
            Next
        Else
            For Each f As FieldInfo In IdeFields(t)
                IdeWrite(w, f.FieldType, f.GetValue(v))
            Next
        End If
    End Sub

    Private Function IdeRead(ByVal r As BinaryReader, ByVal t As Type) As Object
        If t Is GetType(Integer) Then Return r.ReadInt32()
        If t Is GetType(Long) Then Return r.ReadInt64()
        If t Is GetType(Char) Then Return r.ReadChar()
        If t Is GetType(String) Then Return If(r.ReadBoolean(), r.ReadString(), Nothing)
        If t.IsArray Then
            Dim n(t.GetArrayRank - 1) As Integer
            Dim total As Long = 1
            For d As Integer = 0 To n.Length - 1
                n(d) = r.ReadInt32()
                If d = 0 AndAlso n(0) = -1 Then Return Nothing
                If n(d) < 0 Then Throw New InvalidDataException()
                total = total * n(d)
                ' Every element takes at least one byte, so a damaged length cannot ask for more
                ' elements than the file has bytes left.
                If total > r.BaseStream.Length - r.BaseStream.Position Then Throw New InvalidDataException()
            Next
            Dim a As Array = Array.CreateInstance(t.GetElementType, n)
            Dim idx(n.Length - 1) As Integer
            For k As Long = 1 To total
                a.SetValue(IdeRead(r, t.GetElementType), idx)
                For d As Integer = n.Length - 1 To 0 Step -1
                    idx(d) += 1
                    If idx(d) < n(d) Then Exit For
                    idx(d) = 0
                Next
            Next
            Return a
        End If
        ' The fields are filled in one call: VB copies a boxed structure whenever it passes it on
        ' as Object, so setting them one by one would change only copies.
        Dim fs As FieldInfo() = IdeFields(t)
        Dim vals(fs.Length - 1) As Object
        For i As Integer = 0 To fs.Length - 1
            vals(i) = IdeRead(r, fs(i).FieldType)
        Next
        Return Runtime.Serialization.FormatterServices.PopulateObjectMembers(Runtime.Serialization.FormatterServices.GetUninitializedObject(t), fs, vals)
    End Function

    ''' <summary>
    ''' Writes the current timetable to path (.idex or .ide). Returns 0 when written, 1 when not.
    ''' </summary>
    Public Function funPutIdeFile(ByVal path As String) As Integer
        Try
            ' The file state tells whether a timetable (any lesson or group) exists.
            GintFileState = If(gintJyugyo + gintSJyugyo > 0, 1, 0)
            Dim rec As New IdeRecord With {.gintDay = gintDay, .gintHour = gintHour, .gstrDay = gstrDay, .gstrHour = gstrHour,
                .gintKihon = gintKihon, .gintOPTKamMAX = gintOPTKamMAX, .gintOPTAfterCLMAX = gintOPTAfterCLMAX,
                .gintOPTAfterTEMAX = gintOPTAfterTEMAX, .gintOPTKam = gintOPTKam, .gintOPTAfterCLs = gintOPTAfterCLs,
                .gintOPTAfterTEs = gintOPTAfterTEs, .gintClass = gintClass, .gintRoom = gintRoom, .gintLesson = gintLesson,
                .gintTeach = gintTeach, .gintJyugyo = gintJyugyo, .gintSJyugyo = gintSJyugyo,
                .Class_Renamed = Class_Renamed, .Room = Room, .Lesson = Lesson, .Teach = Teach,
                .ClassSlots = ClassSlots, .Sentaku = Sentaku, .GintFileState = GintFileState}
            Using ms As New MemoryStream, w As New BinaryWriter(ms, System.Text.Encoding.UTF8)
                w.Write(IDE_HEAD)
                w.Write(IDE_VER)
                IdeWrite(w, GetType(IdeRecord), rec)
                w.Flush()
                ' The file is written only once the whole record is ready.
                File.WriteAllBytes(path, ms.ToArray())
            End Using
            Return 0
        Catch ex As Exception
            Debug.Print(ex.ToString)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Reads a timetable file (.idex or .ide) into the tables and rebuilds the grids. Returns 0, or
    ''' 1 when the file cannot be read; then the tables are left as they were.
    ''' </summary>
    Public Function funGetIdeFile(ByVal path As String) As Integer
        Dim rec As IdeRecord
        Try
            Using r As New BinaryReader(File.OpenRead(path), System.Text.Encoding.UTF8)
                If r.ReadString() <> IDE_HEAD OrElse r.ReadInt32() <> IDE_VER Then Return 1
                rec = IdeRead(r, GetType(IdeRecord))
                If r.BaseStream.Position <> r.BaseStream.Length Then Return 1
            End Using
            ' The counts must fit the tables that came with them.
            If rec.gintDay < 1 OrElse rec.gintHour < 1 OrElse rec.gstrDay Is Nothing OrElse rec.gstrHour Is Nothing _
                OrElse rec.gintKihon.iNM Is Nothing OrElse rec.gintKihon.iNM.GetUpperBound(0) < rec.gintDay OrElse rec.gintKihon.iNM.GetUpperBound(1) < rec.gintHour _
                OrElse Not IdeFits(rec.Class_Renamed, rec.gintClass) OrElse Not IdeFits(rec.Room, rec.gintRoom) _
                OrElse Not IdeFits(rec.Lesson, rec.gintLesson) OrElse Not IdeFits(rec.Teach, rec.gintTeach) _
                OrElse Not IdeFits(rec.ClassSlots, rec.gintJyugyo) OrElse Not IdeFits(rec.Sentaku, rec.gintSJyugyo) _
                OrElse Not IdeFits(rec.gintOPTKam, 0) OrElse Not IdeFits(rec.gintOPTAfterCLs, 0) OrElse Not IdeFits(rec.gintOPTAfterTEs, 0) Then Return 1
        Catch ex As Exception
            Debug.Print(ex.ToString)
            Return 1
        End Try
        gintDay = rec.gintDay : gintHour = rec.gintHour
        gstrDay = rec.gstrDay : gstrHour = rec.gstrHour
        gintKihon = rec.gintKihon
        gintOPTKamMAX = rec.gintOPTKamMAX : gintOPTAfterCLMAX = rec.gintOPTAfterCLMAX : gintOPTAfterTEMAX = rec.gintOPTAfterTEMAX
        gintOPTKam = rec.gintOPTKam : gintOPTAfterCLs = rec.gintOPTAfterCLs : gintOPTAfterTEs = rec.gintOPTAfterTEs
        gintClass = rec.gintClass : gintRoom = rec.gintRoom : gintLesson = rec.gintLesson : gintTeach = rec.gintTeach
        gintJyugyo = rec.gintJyugyo : gintSJyugyo = rec.gintSJyugyo
        Class_Renamed = rec.Class_Renamed : Room = rec.Room : Lesson = rec.Lesson : Teach = rec.Teach
        ClassSlots = rec.ClassSlots : Sentaku = rec.Sentaku
        GintFileState = rec.GintFileState
        subAfterFileRead()
        Return 0
    End Function

    Private Function IdeFits(ByVal a As Array, ByVal count As Integer) As Boolean
        Return a IsNot Nothing AndAlso count >= 0 AndAlso a.GetLength(0) > count
    End Function

    ''' <summary>
    ''' Sizes the day/hour tables to the tables just read, and rebuilds the grids. The runs of the
    ''' last learning pass (frmTenall2's list) belonged to the old timetable and are dropped.
    ''' </summary>
    Private Sub subAfterFileRead()
        TENAOSI.TenaTBLs = New TENAOSI.TenaTBL() {}
        InitDayAndHour()
        sJSSETALL(True)
        RefreshTenatblV_Shitei()
        gintUpdateFlg = 0
    End Sub

    ''' <summary>
    ''' Reads the older text format (.idd, README "Timetable files"). parts names the parts to read:
    ''' H days, hours and the base grid, C classes (each with its home room), L subjects, T teachers,
    ''' S groups, J lessons; the tables of other parts stay as they are. Returns 0 when read, 1 when
    ''' the file cannot be read (then nothing changes).
    ''' </summary>
    Public Function subGetiddFILE(ByVal path As String, ByVal parts As String) As Integer
        Dim nDay As Integer = gintDay, nHour As Integer = gintHour, oldDay As Integer = gintDay, oldHour As Integer = gintHour
        Dim sDay() As String = gstrDay, sHour() As String = gstrHour
        Dim kihon As AssignmentGrid = gintKihon
        Dim cls As New List(Of tblClass), les As New List(Of tblClass), tea As New List(Of tblClass)
        Dim jyu As New List(Of TblAllJYUGYO), sen As New List(Of TblAllJYUGYO)
        Dim f() As String, nRead As Integer = 0
        Try
            For Each ln As String In File.ReadAllLines(path, System.Text.Encoding.UTF8)
                If Trim(ln) = "" Then Continue For
                f = ln.Split(","c)
                ' E lines are the entries of the group above them, and are read with part S.
                If InStr(parts, If(f(0) = "E", "S", f(0))) = 0 Then Continue For
                nRead += 1
                Select Case f(0)
                    Case "H"
                        nDay = CInt(f(1)) : nHour = CInt(f(2))
                        If nDay < 1 OrElse nHour < 1 Then Return 1
                        ' The grids made from here on are sized by the file's days and hours.
                        gintDay = nDay : gintHour = nHour
                        ReDim sDay(Math.Max(14, nDay)) : ReDim sHour(Math.Max(16, nHour))
                        Dim dn() As String = Split(f(3), " "), hn() As String = Split(f(4), " ")
                        For i As Integer = 1 To Math.Min(nDay, dn.Length) : sDay(i) = dn(i - 1) : Next
                        For i As Integer = 1 To Math.Min(nHour, hn.Length) : sHour(i) = hn(i - 1) : Next
                        kihon = New AssignmentGrid(True)
                        subiddOptSet(kihon, f(5), 0)
                    Case "C", "L", "T"
                        Dim c As New tblClass
                        c.Initialize()
                        c.strName = f(1) : c.strName1 = f(2) : c.strName2 = f(3) : c.intLEN = 1
                        If f(0) = "C" Then c.strZoku1 = f(4)
                        subiddOptSet(c.iOPT, f(f.Length - 1), 0)
                        If f(0) = "C" Then cls.Add(c)
                        If f(0) = "L" Then les.Add(c)
                        If f(0) = "T" Then tea.Add(c)
                    Case "J"
                        Dim j As TblAllJYUGYO = IddJyugyo(CInt(f(5)), f(6), False)
                        j.CRLT(0).intC = CInt(f(1)) : j.CRLT(0).intR = CInt(f(2)) : j.CRLT(0).intL = CInt(f(3)) : j.CRLT(0).intT = CInt(f(4))
                        jyu.Add(j)
                    Case "S"
                        sen.Add(IddJyugyo(CInt(f(2)), f(3), True))
                        Dim s As TblAllJYUGYO = sen(sen.Count - 1)
                        s.strName = f(1)
                        sen(sen.Count - 1) = s
                    Case "E"
                        Dim s As TblAllJYUGYO = sen(sen.Count - 1)
                        s.intCRLTMAX += 1
                        s.CRLT(s.intCRLTMAX).intC = CInt(f(1)) : s.CRLT(s.intCRLTMAX).intR = CInt(f(2))
                        s.CRLT(s.intCRLTMAX).intL = CInt(f(3)) : s.CRLT(s.intCRLTMAX).intT = CInt(f(4))
                        s.CRLT(s.intCRLTMAX).jFlg = f(5).ToCharArray
                        sen(sen.Count - 1) = s
                    Case Else
                        Return 1
                End Select
            Next
            ' A file with no line of the parts asked for is not read.
            If nRead = 0 Then Return 1
            ' Every lesson and group entry must name a class, subject and teacher that exist.
            Dim nC As Integer = If(InStr(parts, "C") > 0, cls.Count, gintClass)
            Dim nL As Integer = If(InStr(parts, "L") > 0, les.Count, gintLesson)
            Dim nT As Integer = If(InStr(parts, "T") > 0, tea.Count, gintTeach)
            Dim nR As Integer = If(InStr(parts, "C") > 0, cls.Count, gintRoom)
            For Each j As TblAllJYUGYO In jyu.Concat(sen)
                For e As Integer = 0 To j.intCRLTMAX
                    If j.CRLT(e).intC < 0 OrElse j.CRLT(e).intC > nC OrElse j.CRLT(e).intR < 0 OrElse j.CRLT(e).intR > nR _
                        OrElse j.CRLT(e).intL < 0 OrElse j.CRLT(e).intL > nL OrElse j.CRLT(e).intT < 0 OrElse j.CRLT(e).intT > nT Then Return 1
                Next
                For e As Integer = 1 To j.numMAX
                    If j.intDnum(e) < 0 OrElse j.intDnum(e) > nDay OrElse j.intHnum(e) < 0 OrElse j.intHnum(e) > nHour Then Return 1
                Next
            Next
        Catch ex As Exception
            Debug.Print(ex.ToString)
            Return 1
        Finally
            ' Set again below once the whole file is read.
            gintDay = oldDay : gintHour = oldHour
        End Try
        If InStr(parts, "H") > 0 Then
            gintDay = nDay : gintHour = nHour : gstrDay = sDay : gstrHour = sHour : gintKihon = kihon
        End If
        If InStr(parts, "C") > 0 Then
            ' The older format has no rooms of its own: class n has room n, of the same name.
            Class_Renamed = IddTable(Class_Renamed, cls, gintClass) : Room = IddTable(Room, cls, gintRoom)
            For i As Integer = 1 To gintClass
                Class_Renamed(i).intRoom = i
                Room(i).intRoom = i
                Room(i).iOPT = New AssignmentGrid With {.iNM = CType(Class_Renamed(i).iOPT.iNM.Clone, Integer(,))}
            Next
            Call subColCset() : Call subColRset()
        End If
        If InStr(parts, "L") > 0 Then Lesson = IddTable(Lesson, les, gintLesson) : Call subColLset()
        If InStr(parts, "T") > 0 Then Teach = IddTable(Teach, tea, gintTeach) : Call subColTset()
        If InStr(parts, "J") > 0 Then ClassSlots = IddJyuTable(ClassSlots, jyu, gintJyugyo)
        If InStr(parts, "S") > 0 Then Sentaku = IddJyuTable(Sentaku, sen, gintSJyugyo)
        GintFileState = If(gintJyugyo + gintSJyugyo > 0, 1, 0)
        subAfterFileRead()
        Return 0
    End Function

    ''' <summary>
    ''' A lesson or group of n single periods, placed where its option string marks them (day rows,
    ''' hour columns, in that order). A lesson's string, read with subiddOptSet, places an ordinary
    ''' period at 1-9 (code 1) and a fixed one at F (code 50); a group's, read with subiddOptSetS,
    ''' places its periods at S (code 52). More marks than periods: not readable.
    ''' </summary>
    Private Function IddJyugyo(ByVal n As Integer, ByVal sOPT As String, ByVal group As Boolean) As TblAllJYUGYO
        Dim j As TblAllJYUGYO : j.Initialize()
        If n < 0 OrElse n > 32 Then Throw New InvalidDataException()
        j.numMAX = n
        For e As Integer = 1 To n
            j.intNKJH(e).intJnum = e : j.intNKJH(e).intKnum = e
            j.intNKJH(e).intHOPT = If(group, 30, 10)
        Next
        Dim g As New AssignmentGrid(True), e2 As Integer = 0
        If group Then subiddOptSetS(g.iNM, sOPT, 1) Else subiddOptSet(g, sOPT, 1)
        For d As Integer = 1 To 12
            For h As Integer = 1 To 8
                If g.iNM(d, h) = If(group, 52, 1) OrElse (Not group AndAlso g.iNM(d, h) = 50) Then
                    e2 += 1
                    If e2 > n Then Throw New InvalidDataException()
                    j.intDnum(e2) = d : j.intHnum(e2) = h
                    If g.iNM(d, h) = 50 Then j.intNKJH(e2).intHOPT = 20
                End If
            Next
        Next
        Return j
    End Function

    ''' <summary>A table with element 0 kept from the current one and the rows read after it.</summary>
    Private Function IddTable(ByVal old() As tblClass, ByVal rows As List(Of tblClass), ByRef count As Integer) As tblClass()
        Dim t(rows.Count + 1) As tblClass
        InitTbClass(t)
        t(0) = old(0)
        For i As Integer = 1 To rows.Count
            t(i) = rows(i - 1)
            t(i).intNum = i
        Next
        count = rows.Count
        Return t
    End Function

    Private Function IddJyuTable(ByVal old() As TblAllJYUGYO, ByVal rows As List(Of TblAllJYUGYO), ByRef count As Integer) As TblAllJYUGYO()
        Dim t(rows.Count + 1) As TblAllJYUGYO
        InitTbJYUGYO(t)
        t(0) = old(0)
        For i As Integer = 1 To rows.Count
            t(i) = rows(i - 1)
            t(i).intNum = i
        Next
        count = rows.Count
        Return t
    End Function

    ''' <summary>
    ''' Rebuilds TenatblV_Kanren from the current lessons: the number of runs (a run is counted at
    ''' its first entry, intKnum = intJnum) of lessons (1) and of groups (2), and both together (0),
    ''' numbered like tblTEIAN.intSJ.
    ''' </summary>
    Public Sub RefreshTenatblV_Shitei()
        ReDim TenatblV_Kanren(2)
        For i As Integer = 1 To gintJyugyo
            For e As Integer = 1 To ClassSlots(i).numMAX
                If ClassSlots(i).intNKJH(e).intKnum = ClassSlots(i).intNKJH(e).intJnum Then TenatblV_Kanren(1) += 1
            Next
        Next
        For i As Integer = 1 To gintSJyugyo
            For e As Integer = 1 To Sentaku(i).numMAX
                If Sentaku(i).intNKJH(e).intKnum = Sentaku(i).intNKJH(e).intJnum Then TenatblV_Kanren(2) += 1
            Next
        Next
        TenatblV_Kanren(0) = TenatblV_Kanren(1) + TenatblV_Kanren(2)
    End Sub
End Module
End Namespace
