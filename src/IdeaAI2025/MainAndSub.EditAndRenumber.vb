' Keeps the school timetable's shared data consistent after edits: splitting a path into folder
' and file, decoding a 96-character option string into a 12×8 grid, counting periods, copying and
' deleting classes, dropping lessons tied to a class, room, lesson or teacher, and renumbering
' classes, rooms and teachers. Every routine reads and writes the module-wide arrays
' (Class_Renamed, ClassSlots, Sentaku, Teach, Room, Lesson) and their counters (gintClass,
' gintJyugyo, gintSJyugyo and so on). Renumbering goes through TranTBL, which maps old numbers to
' new positions. DELClass depends on this order: it shifts the class array first, then ReNumClass
' reads the old intNum values still stored in the shifted entries.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.Win32

Namespace IdeaAI2025
Partial Module MainAndSub

#Region "基本"

    ''' <summary>
    ''' Maps an old number to its new 1-based position. It is filled only inside ReNumClass,
    ''' ReNumRoom and ReNumTeach, and reset to Nothing before each of them returns. Old numbers with
    ''' no entry read as 0.
    ''' </summary>
    Public TranTBL() As Integer

    ''' <summary>
    ''' Moves characters from the end of FullPath into strGetFile until a "\", "/" or ":" is reached
    ''' or two characters remain. For example, "C:\a\b.txt" gives "C:\a\" and "b.txt".
    ''' </summary>
    Sub SeparatePathAndFile(ByVal FullPath As String, _
                       Optional ByRef strGetPath As String = "", _
                       Optional ByRef strGetFile As String = "")
        strGetPath = FullPath : strGetFile = ""
        Do Until (Len(strGetPath) <= 2) Or (Right(strGetPath, 1) = "\") _
            Or (Right(strGetPath, 1) = "/") Or (Right(strGetPath, 1) = ":")
            strGetFile = Right(strGetPath, 1) & strGetFile
            strGetPath = Left(strGetPath, Len(strGetPath) - 1)
        Loop
        ' When no separator was found, the folder falls back to the current directory with a
        ' trailing "\". The whole trimmed input becomes the file: "b.txt" stops the loop at "b."
        ' and ends as CurDir & "\" and "b.txt".
        If Right(strGetPath, 1) <> "\" And _
           Right(strGetPath, 1) <> "/" And _
           Right(strGetPath, 1) <> ":" Then
            strGetPath = CurDir()
            If Right(strGetPath, 1) <> "\" Then strGetPath = strGetPath & "\"
            strGetFile = Trim(FullPath)
        End If
    End Sub

    ''' <summary>
    ''' Fills iOPT.iNM from the first 96 characters of sOPT, 8 per row. "0", space and missing
    ''' characters give 0, and digits give 1. "K" gives 90. "F" and "S" give 1 when FDflg is 0,
    ''' otherwise 50 and 52.
    ''' </summary>
    Sub subiddOptSet(ByRef iOPT As Define.AssignmentGrid, _
ByVal sOPT As String, ByVal FDflg As Integer)
        Dim i As Integer, ai As String, n1 As Integer, n2 As Integer
        For i = 1 To 3 * 8 * 4
            ' Character i lands at row Int((i-1)/8)+1 and column (i-1) Mod 8+1. For example, i=9
            ' gives (2,1) and i=96 gives (12,8).
            n1 = Int((i - 1) / 8) + 1
            n2 = (i - 1) Mod 8 + 1
            ' Mid past the end of sOPT returns "", so a short string clears the remaining cells.
            ' Any character not listed leaves its cell unchanged.
            ai = Mid(sOPT, i, 1)
            Select Case ai
                Case "0", " ", ""
                    iOPT.iNM(n1, n2) = 0
                Case "1", "2", "3", "4", "5", "6", "7", "8", "9"
                    iOPT.iNM(n1, n2) = 1
                Case "K"
                    iOPT.iNM(n1, n2) = 90
                Case "F"
                    If FDflg = 0 Then
                        iOPT.iNM(n1, n2) = 1
                    Else
                        iOPT.iNM(n1, n2) = 50
                    End If
                Case "S"
                    If FDflg = 0 Then
                        iOPT.iNM(n1, n2) = 1
                    Else
                        iOPT.iNM(n1, n2) = 52
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Uses the same 96-character layout as subiddOptSet but writes only the "S" cells, leaving
    ''' every other cell of iOPT as it was.
    ''' </summary>
    Sub subiddOptSetS(ByRef iOPT(,) As Integer, ByVal sOPT As String, ByVal FDflg As Integer)
        Dim i As Integer, ai As String, n1 As Integer, n2 As Integer
        For i = 1 To 3 * 8 * 4
            n1 = Int((i - 1) / 8) + 1
            n2 = (i - 1) Mod 8 + 1
            ai = Mid(sOPT, i, 1)
            Select Case ai
                Case "S"
                    If FDflg = 0 Then
                        iOPT(n1, n2) = 1
                    Else
                        iOPT(n1, n2) = 52
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' gintKOMA counts each slot whose intKnum equals intJnum. gintNOKORI counts the subset still
    ''' unplaced: intDnum is 0 for class slots, and intHnum is 0 for Sentaku groups that have at
    ''' least one CRLT entry. Any exception ends the count quietly, keeping the totals reached so
    ''' far.
    ''' </summary>
    Sub sCountKOMA()
        Try
            Dim i As Integer, j As Integer
            Dim lST As Integer, lINT As Integer
            gintKOMA = 0 : gintNOKORI = 0
            If gintJyugyo = 0 And gintSJyugyo = 0 Then Exit Sub
            For i = 1 To gintJyugyo
                lST = ClassSlots(i).numMAX
                For j = 1 To lST
                    If ClassSlots(i).intNKJH(j).intKnum = ClassSlots(i).intNKJH(j).intJnum Then
                        gintKOMA = gintKOMA + 1
                        If ClassSlots(i).intDnum(j) = 0 Then gintNOKORI = gintNOKORI + 1
                    End If
                Next
            Next
            For i = 1 To gintSJyugyo
                lINT = Sentaku(i).numMAX
                For j = 1 To lINT
                    If Sentaku(i).intNKJH(j).intKnum = Sentaku(i).intNKJH(j).intJnum Then
                        gintKOMA = gintKOMA + 1
                        If Sentaku(i).intHnum(j) = 0 Then
                            If Sentaku(i).intCRLTMAX > 0 Then gintNOKORI = gintNOKORI + 1
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected class (popCINDEX) and its InClass2020 entry into the clipboard
    ''' variables. It enables paste and cut, labels the insert menu "挿入", and sets cutCFLG to 1.
    ''' </summary>
    Function CopyClass(ByVal RemoveSJ As Boolean) As Boolean
        MainForm.Instance.popCPASTE.Enabled = True
        popClass = Class_Renamed(popCINDEX).Clones
        popInClass = InClass2020(popCINDEX).Clones
        MainForm.Instance.popCCUT.Enabled = True
        MainForm.Instance.popCINS.Text = "挿入"
        cutCFLG = 1
    End Function

    ''' <summary>
    ''' Removes class popCINDEX by moving each later class down one slot, with sItteC called on each
    ''' slot before it is overwritten. The count then shrinks. For example, with 5 classes and
    ''' popCINDEX=2, classes 3 to 5 move to slots 2 to 4.
    ''' </summary>
    Sub DELClass()
        Dim i As Integer
        TesuCNT += 1 : ItteCount += 1 : gintUpdateFlg = 1
        If popCINDEX < gintClass Then
            frmClassA.Instance.Picture1(gintClass).Visible = False
            For i = popCINDEX + 1 To gintClass
                sItteC(i - 1)
                Class_Renamed(i - 1) = Class_Renamed(i).Clones
                InClass2020(i - 1) = InClass2020(i).Clones
            Next
            ' Slot gintClass keeps a copy of the last class but falls outside the new count.
            sItteC(gintClass) : gintClass -= 1
        Else
            frmClassA.Instance.Picture1(gintClass).Visible = False
            sItteC(gintClass) : gintClass -= 1
        End If
        MainForm.Instance.popCCUT.Enabled = True
        MainForm.Instance.popCINS.Text = "新規挿入"
        cutCFLG = 0
        ' If the current position now lies past the last class, this runs the first Command3
        ' button handler on frmClassA.
        If gcurPoint > gintClass Then
            frmClassA.Instance.Command3_Click(frmClassA.Instance._Command3_1, New System.EventArgs())
        End If
        ' The shifted entries still hold their old intNum, so ReNumClass can map them. In the
        ' example, old 3 to 5 become 2 to 4, and references to the deleted class 2 find no entry
        ' and become 0.
        ReNumClass()
        sfrmPaintALL()
        updateCJAJS()
    End Sub

    ''' <summary>
    ''' Applies RemoveCRLT to a copy of every Sentaku group. It then acts on the result: -2 leaves
    ''' the group, -1 resets it with Initialize, 0 deletes it, and a positive value keeps the edited
    ''' copy. The survivors are written back as the new Sentaku array, and AI preparation is
    ''' refreshed.
    ''' </summary>
    Sub SentakuEditAt(ByVal CRLT As Define2.ClassRoomSlot)
        Dim iJugyo As Integer, Jidx As Integer, S As Define2.TblAllJYUGYO
        Dim A As New List(Of Define2.TblAllJYUGYO)(Define.Sentaku)
        ' The For limit is read once, so decrementing gintSJyugyo does not shorten the loop.
        ' Define.Sentaku stays the unedited source until the end.
        For iJugyo = 1 To gintSJyugyo
            ' A's indexes shift after each removal, so the group is found at Jidx. A(Jidx) is a
            ' copy: RemoveCRLT works on S, which is written back to A.
            Jidx = A.IndexOf(Define.Sentaku(iJugyo)) : S = A(Jidx)
            Select Case S.RemoveCRLT(CRLT)
                Case -2
                    Continue For
                Case -1
                    Define.Sentaku(iJugyo).Initialize() : A(Jidx) = Define.Sentaku(iJugyo)
                Case 0
                    sItteS(iJugyo) : A.Remove(Define.Sentaku(iJugyo)) : gintSJyugyo -= 1
                Case Is > 0
                    sItteS(iJugyo) : A(Jidx) = S
            End Select
        Next
        ' The list also holds element 0, so the rebuilt array keeps its 1-based layout.
        Define.Sentaku = A.ToArray
        LimitSettings.AllSJ_PrepareAI()
    End Sub

    ''' <summary>
    ''' Drops every class slot whose CRLT(0) shares a non-zero class, lesson, room or teacher number
    ''' with CRLT. For example, CRLT.intT=3 removes each slot with teacher 3, whatever its other
    ''' fields hold. A zero field on the slot never matches.
    ''' </summary>
    Sub JyugyoEditAt(ByVal CRLT As Define2.ClassRoomSlot)
        Dim iJugyo As Integer, Jidx As Integer
        Dim A As New System.Collections.ArrayList(Define.ClassSlots)
        If gintJyugyo > 0 Then sItteJ(0)
        For iJugyo = 1 To gintJyugyo
            ' Removals shift the list, so the slot's position is looked up again by value on every
            ' pass.
            Jidx = A.IndexOf(Define.ClassSlots(iJugyo))
            If (Define.ClassSlots(iJugyo).CRLT(0).intC <> 0 AndAlso Define.ClassSlots(iJugyo).CRLT(0).intC = CRLT.intC) OrElse
                (Define.ClassSlots(iJugyo).CRLT(0).intL <> 0 AndAlso Define.ClassSlots(iJugyo).CRLT(0).intL = CRLT.intL) OrElse
                    (Define.ClassSlots(iJugyo).CRLT(0).intR <> 0 AndAlso Define.ClassSlots(iJugyo).CRLT(0).intR = CRLT.intR) OrElse
                        (Define.ClassSlots(iJugyo).CRLT(0).intT <> 0 AndAlso Define.ClassSlots(iJugyo).CRLT(0).intT = CRLT.intT) Then
                A.RemoveAt(Jidx) : gintJyugyo -= 1
            End If
        Next
        Define.ClassSlots = CType(A.ToArray(GetType(Define2.TblAllJYUGYO)), Define2.TblAllJYUGYO())
    End Sub

    ''' <summary>
    ''' Renumbers classes to 1..gintClass in array order. It rewrites the class references in
    ''' ClassSlots, in Sentaku CRLT entries 1..intCRLTMAX and in Teach.intRoom, then updates open
    ''' frmClassS windows. sJSSETALL runs twice afterwards unless forbidsetall is True.
    ''' </summary>
    Sub ReNumClass(Optional forbidsetall As Boolean = False)
        Dim i As Integer, j As Integer

        Dim intDAMEBAK As Integer
        ' gintDAME is held at 1 during the renumbering and restored from intDAMEBAK at the end.
        intDAMEBAK = gintDAME : gintDAME = 1
        If Define.BackFLG = 0 Then
            sItteC(0) : If gintJyugyo > 0 Then sItteJ(0)
            If gintSJyugyo > 0 Then sItteS(0)
            If gintTeach > 0 Then sItteT(0)
        End If
        ReDim TranTBL(gintClass + 1)

        For i = 1 To gintClass
            ' The table starts with room for gintClass+1 and grows when an old number is larger.
            ' For example, 3 classes numbered 1, 2 and 7 grow it to index 8, giving TranTBL(7)=3.
            If Class_Renamed(i).intNum > gintClass + 1 Then
                ReDim Preserve TranTBL(Class_Renamed(i).intNum + 1)
            End If
            TranTBL(Class_Renamed(i).intNum) = i
            Class_Renamed(i).intNum = i
        Next i
        If gintJyugyo > 0 Then
            For i = 1 To gintJyugyo
                ClassSlots(i).CRLT(0).intC = TranTBL(ClassSlots(i).CRLT(0).intC)
            Next i
        End If
        If gintSJyugyo > 0 Then
            For i = 1 To gintSJyugyo
                For j = 1 To Sentaku(i).intCRLTMAX
                    Sentaku(i).CRLT(j).intC = TranTBL(Sentaku(i).CRLT(j).intC)
                Next
            Next i
        End If
        If gintTeach > 0 Then
            For i = 1 To gintTeach
                ' A room number beyond TranTBL is set to 0 before the lookup.
                If Teach(i).intRoom > UBound(TranTBL) Then
                    sItteT(i) : Teach(i).intRoom = 0
                End If
                Teach(i).intRoom = TranTBL(Teach(i).intRoom)
            Next i
        End If
        Dim m As Object
        ' The windows are late-bound: each frmClassS label holding an old number is replaced by
        ' its new number, and the window is repainted.
        For Each m In MainForm.Instance.MdiChildren
            If m.Name = "frmClassS" Then
                m.lblClass.Text = CStr(TranTBL(Val(m.lblClass.Text)))
                m.frmClassS_Paint(m)
            End If
        Next
        TranTBL = Nothing
        gintDAME = intDAMEBAK
        If Not forbidsetall Then
            sJSSETALL(True)
            sJSSETALL(True)
        End If
    End Sub

    ''' <summary>
    ''' Renumbers rooms the same way ReNumClass does classes. The new numbers reach the room fields
    ''' of ClassSlots, Sentaku, classes and lessons, and each open frmRoomS window gets its label
    ''' updated and its double-click handler run.
    ''' </summary>
    Sub ReNumRoom(Optional forbidsetall As Boolean = False)
        Dim i As Integer, j As Integer
        Dim intDAMEBAK As Integer
        intDAMEBAK = gintDAME : gintDAME = 1
        If Define.BackFLG = 0 Then
            sItteR(0)
            If gintClass > 0 Then sItteC(0)
            If gintLesson > 0 Then sItteL(0)
            If gintJyugyo > 0 Then sItteJ(0)
            If gintSJyugyo > 0 Then sItteS(0)
        End If
        ReDim TranTBL(gintRoom + 1)
        'How many Rooms.
        For i = 1 To gintRoom
            ' The table grows when an old room number exceeds gintRoom+1, so every old number can
            ' be indexed.
            If Room(i).intNum > gintRoom + 1 Then ReDim Preserve TranTBL(Room(i).intNum + 1)
            TranTBL(Room(i).intNum) = i : Room(i).intNum = i
        Next i
        If gintJyugyo > 0 Then
            For i = 1 To gintJyugyo
                ClassSlots(i).CRLT(0).intR = TranTBL(ClassSlots(i).CRLT(0).intR)
            Next i
        End If
        If gintSJyugyo > 0 Then
            For i = 1 To gintSJyugyo
                For j = 1 To Sentaku(i).intCRLTMAX
                    Sentaku(i).CRLT(j).intR = TranTBL(Sentaku(i).CRLT(j).intR)
                Next
            Next i
        End If
        If gintClass > 0 Then
            For i = 1 To gintClass
                ' Class and lesson room numbers beyond TranTBL become 0 instead of being looked
                ' up.
                If Class_Renamed(i).intRoom > UBound(TranTBL) Then
                    Class_Renamed(i).intRoom = 0
                Else
                    Class_Renamed(i).intRoom = TranTBL(Class_Renamed(i).intRoom)
                End If
            Next i
        End If
        If gintLesson > 0 Then
            For i = 1 To gintLesson
                If Lesson(i).intRoom > UBound(TranTBL) Then
                    Lesson(i).intRoom = 0
                Else
                    Lesson(i).intRoom = TranTBL(Lesson(i).intRoom)
                End If
            Next i
        End If
        Dim m As Object
        For Each m In MainForm.Instance.MdiChildren
            If m.Name = "frmRoomS" Then
                m.lblRoom.Text = CStr(TranTBL(Val(m.lblRoom.Text)))
                m.frmRoomS_DoubleClick(m, New System.EventArgs())
            End If
        Next
        TranTBL = Nothing
        gintDAME = intDAMEBAK
        If Not forbidsetall Then
            sJSSETALL(True)
            sJSSETALL(True)
        End If
    End Sub

    ''' <summary>
    ''' Renumbers teachers to 1..gintTeach and rewrites the teacher fields of ClassSlots and the
    ''' Sentaku CRLT entries. Each open frmTeachS window gets its label updated and its double-click
    ''' handler run. Unlike the class and room versions, sJSSETALL always runs twice here.
    ''' </summary>
    Sub ReNumTeach()
        Dim intDAMEBAK As Integer
        intDAMEBAK = gintDAME : gintDAME = 1
        Dim i As Integer, j As Integer
        If Define.BackFLG = 0 Then
            sItteT(0)
            If gintJyugyo > 0 Then sItteJ(0)
            If gintSJyugyo > 0 Then sItteS(0)
        End If

        ReDim TranTBL(gintTeach + 1)
        For i = 1 To gintTeach
            If Teach(i).intNum > gintTeach + 1 Then
                ReDim Preserve TranTBL(Teach(i).intNum + 1)
            End If
            TranTBL(Teach(i).intNum) = i
            Teach(i).intNum = i
        Next i
        If gintJyugyo > 0 Then
            For i = 1 To gintJyugyo
                ClassSlots(i).CRLT(0).intT = TranTBL(ClassSlots(i).CRLT(0).intT)
            Next i
        End If
        If gintSJyugyo > 0 Then
            For i = 1 To gintSJyugyo
                For j = 1 To Sentaku(i).intCRLTMAX
                    Sentaku(i).CRLT(j).intT = TranTBL(Sentaku(i).CRLT(j).intT)
                Next
            Next i
        End If

        Dim m As Object
        For Each m In MainForm.Instance.MdiChildren
            If m.Name = "frmTeachS" Then
                m.LblTeach.Text = CStr(TranTBL(Val(m.LblTeach.Text)))
                m.frmTeachS_DoubleClick(m, New System.EventArgs())
            End If
        Next
        TranTBL = Nothing
        gintDAME = intDAMEBAK
        sJSSETALL(True)
        sJSSETALL(True)
    End Sub

#End Region

    ''' <summary>
    ''' Builds per-field factors and hands them to RowConverter, which maps Sentaku, ClassSlots and
    ''' AIgogo.NOKORI. The day and hour assignments are then cleared.
    ''' </summary>
    Sub ERASE_BY_CRLT(ByVal CReplace As Boolean, _
                      ByVal RReplace As Boolean, _
                      ByVal LReplace As Boolean, _
                      ByVal TReplace As Boolean)
        Dim converter As RowConverter = Nothing
        converter = New RowConverter(converter)
        converter.Multiplier = Nothing
        ' A Boolean comparison negated with Abs yields 1 when the flag is False and 0 when it is
        ' True. For example, CReplace=True gives intC=0, and RReplace=False gives intR=1.
        converter.Multiplier.intC = Math.Abs(-(CReplace = False))
        converter.Multiplier.intR = Math.Abs(-(RReplace = False))
        converter.Multiplier.intL = Math.Abs(-(LReplace = False))
        converter.Multiplier.intT = Math.Abs(-(TReplace = False))
        Define.Sentaku = Array.ConvertAll(Define.Sentaku, New Converter(Of Define2.TblAllJYUGYO, Define2.TblAllJYUGYO)(AddressOf converter.ApplyDeadOrAlive))
        Define.ClassSlots = Array.ConvertAll(Define.ClassSlots, New Converter(Of Define2.TblAllJYUGYO, Define2.TblAllJYUGYO)(AddressOf converter.ScaleJugyo))
        AIgogo.NOKORI = Array.ConvertAll(AIgogo.NOKORI, New Converter(Of AIgogo.tblNOKORI, AIgogo.tblNOKORI)(AddressOf converter.ScaleNokori))
        ' This clearing runs on the already converted arrays, so every class slot loses its day
        ' and hour placements.
        If Define.gintJyugyo > 0 Then
            For i As Integer = 1 To Define.gintJyugyo
                If Define.ClassSlots(i).numMAX = 0 Then GoTo CONTI
                For j As Integer = 1 To Define.ClassSlots(i).numMAX
                    Define.ClassSlots(i).intDnum(j) = 0
                    Define.ClassSlots(i).intHnum(j) = 0
                Next
CONTI:
            Next
        End If
        If Define.gintSJyugyo > 0 Then
            For i As Integer = 1 To Define.gintSJyugyo
                ' Only Sentaku groups with at least one CRLT entry have their placements cleared.
                ' Groups with none keep theirs.
                If Define.Sentaku(i).intCRLTMAX > 0 Then
                    For j As Integer = 1 To Define.Sentaku(i).numMAX
                        Define.Sentaku(i).intDnum(j) = 0
                        Define.Sentaku(i).intHnum(j) = 0
                    Next
                End If
            Next
        End If
    End Sub

End Module
End Namespace
