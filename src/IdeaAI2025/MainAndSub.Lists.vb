' Helpers shared by the MDI forms: they refresh or enable every open child window except the
' caller, repaint timetable windows affected by an edit, and fill combo boxes from the global
' Teach, Lesson, Class_Renamed, Room and gstrDay tables. The MDI helpers loop over
' MainForm.Instance.MdiChildren as untyped Object values and call members by name, which needs
' Option Strict Off. Two module flags are the only state kept between calls. The combo fillers all
' clear the list first and then pick a selection, so a caller's earlier items or selection do not
' survive.
Option Strict Off
Option Explicit On

Imports IdeaAI2025.Define

Namespace IdeaAI2025
Partial Module MainAndSub

    ''' <summary>
    ''' Re-entrancy flags for the paint and enable helpers; while one is True, a nested call to the
    ''' same helper returns at once instead of walking the child forms again.
    ''' </summary>
    Private _isPainting, _isEnabling As Boolean
    ''' <summary>
    ''' Calls sJSSETALL(True) once, then FrmTHREAD on every open, undisposed MDI child whose Name
    ''' differs from Meform's; Meform comes to the front unless nobring is True.
    ''' </summary>
    Public Sub sfrmPaintALLnMe(ByRef Meform As Form, Optional ByVal nobring As Boolean = False)
        If _isPainting = True Then Exit Sub
1:      On Error GoTo 0
        _isPainting = True
        Call sJSSETALL(True)
        Dim fm
        For Each fm In MainForm.Instance.MdiChildren
            ' Children are matched by Name, not by instance, so any other open window sharing
            ' Meform's Name is skipped as well.
            If fm.Name <> Meform.Name Then
                If fm.IsDisposed = False Then Call FrmTHREAD(fm)
            End If
        Next fm
        _isPainting = False
        If nobring = False Then Meform.BringToFront()

    End Sub
    ''' <summary>
    ''' Sets Enabled to BTorF on every MDI child whose Name differs from Meform's, leaving Meform
    ''' itself unchanged, then brings Meform to the front; BTorF is only read.
    ''' </summary>
    Public Sub sfrmEnableALLnMe(ByRef Meform As Form, ByRef BTorF As Boolean)
        If _isEnabling = True Then Exit Sub
        _isEnabling = True

        Dim fm
        For Each fm In MainForm.Instance.MdiChildren
            If fm.Name <> Meform.Name Then
                fm.Enabled = BTorF
            End If
        Next fm

        Meform.BringToFront()
        _isEnabling = False
    End Sub
    ''' <summary>
    ''' Repaints timetable windows after a change held in jyuCRLT, but only when numMAX is positive
    ''' and some entry 1..numMAX has both intDnum and intHnum above zero.
    ''' </summary>
    Public Sub sfrmPaintCRLT(ByRef jyuCRLT As Define2.TblAllJYUGYO)
        If jyuCRLT.numMAX > 0 Then
            Dim fm As Object, i, n As Integer
            n = 0
            For i = 1 To jyuCRLT.numMAX
                ' VB And evaluates both sides; n becomes 1 at the first qualifying entry and the
                ' scan stops there.
                If jyuCRLT.intDnum(i) > 0 And jyuCRLT.intHnum(i) > 0 Then n = 1 : Exit For
            Next i
            If n = 1 Then
                For Each fm In MainForm.Instance.MdiChildren
                    If fm.Name = "frmClassS" Then
                        ' Single-item windows repaint only if the number in their label, read with
                        ' Val (0 for non-numeric text), equals the class, room, lesson or teacher
                        ' of entry 0 of CRLT; for example a frmRoomS showing "12" repaints only
                        ' when CRLT(0).intR is 12.
                        If Val(fm.lblClass.Text) = jyuCRLT.CRLT(0).intC Then fm.frmClassS_Paint(fm)

                    ElseIf fm.Name = "frmClassJS" Then
                        If Val(fm.lblClass.Text) = jyuCRLT.CRLT(0).intC Then fm.frmClassJS_Paint(fm)

                    ElseIf fm.Name = "frmClassJA" Then
                        ' The JA overview windows have no item filter and repaint whenever the
                        ' loop reaches them.
                        fm.frmClassJA_Paint(fm)

                    ElseIf fm.Name = "frmRoomS" Then
                        If Val(fm.lblRoom.Text) = jyuCRLT.CRLT(0).intR Then fm.frmRoomS_Paint(fm)

                    ElseIf fm.Name = "frmLessonS" Then
                        If Val(fm.lblLesson.Text) = jyuCRLT.CRLT(0).intL Then fm.frmLessonS_Paint(fm)

                    ElseIf fm.Name = "frmTeachS" Then
                        If Val(fm.LblTeach.Text) = jyuCRLT.CRLT(0).intT Then fm.frmTeachS_Paint(fm)

                    ElseIf fm.Name = "frmTeachJS" Then
                        If Val(fm.LblTeach.Text) = jyuCRLT.CRLT(0).intT Then fm.frmTeachJS_Paint(fm)

                    ElseIf fm.Name = "frmTeachJA" Then
                        fm.frmTeachJA_Paint(fm)

                    End If
                Next fm
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills comb1 with a blank at index 0 followed by the distinct trimmed strZoku2 values of
    ''' teachers 1..gintTeach, in first-seen order, and selects the last one added.
    ''' </summary>
    Public Sub sComb1Set(ByRef comb1 As ComboBox, ByVal strA As String)
        Dim FRM As Form
        FRM = comb1.FindForm

        Dim r As Boolean
        r = comb1.Enabled
        ' The box is disabled while its items are rebuilt and re-enabled at the end only if it was
        ' enabled on entry.
        If r = True Then comb1.Enabled = False

        comb1.Items.Clear()
        comb1.Items.Insert(0, "")

        Dim b, A0, A As Integer
        b = 0
        If gintTeach > 0 Then
            Dim Kou As Control : Dim ii As Integer
            For A = 1 To gintTeach
                If A = 1 Then
                    ' Teacher 1's value is always inserted at index 1, even when blank; later
                    ' teachers are added only if non-blank.
                    comb1.Items.Insert(1, Trim(Teach(A).strZoku2))
                    b = 1
                Else
                    If Trim(Teach(A).strZoku2) <> "" Then
                        A0 = b
                        ' Searches the items already added (1..b); if no match, the loop ends with
                        ' ii = b + 1, which marks the value as new. Example: values "A", "B", "A"
                        ' give items "", "A", "B" and b = 2.
                        For ii = 1 To A0
                            If Trim(Teach(A).strZoku2) = comb1.Items(ii).ToString Then
                                Exit For
                            End If
                        Next ii
                        If ii > b Then
                            b = b + 1
                            comb1.Items.Insert(b, Trim(Teach(A).strZoku2))
                        End If
                    End If
                End If
            Next A

            ' Looks for a control named ToolTip1 among the form's top-level controls; b = 1 means
            ' only teacher 1's entry exists, so the "none registered" text is shown instead of the
            ' hint text.
            For Each Kou In FRM.Controls
                If Kou.Name = "ToolTip1" Then
                    If b = 1 Then
                        Kou.Text = "科コメントの登録がありませんでした"
                    Else
                        Kou.Text = "登録されている科コメントにチェックをつけます"
                    End If
                End If
            Next
        Else
            ' With no teachers the box keeps only the blank item and no selection is made.
            If r = True Then comb1.Enabled = r
            Exit Sub
        End If

        comb1.SelectedIndex = b

        If r = True Then comb1.Enabled = r

    End Sub
    ''' <summary>
    ''' Same distinct-value fill as sComb1Set, but taken from strZoku2 of lessons 1..gintLesson,
    ''' with the same ToolTip1 texts.
    ''' </summary>
    Public Sub sComb1LSNSet(ByRef comb1 As ComboBox, ByVal strA As String)

        Dim FRM As Form
        FRM = comb1.FindForm

        Dim r As Boolean
        r = comb1.Enabled
        If r = True Then comb1.Enabled = False

        comb1.Items.Clear()
        comb1.Items.Insert(0, "")

        Dim b, A0, A As Integer
        b = 0
        If gintLesson > 0 Then
            Dim Kou As Control : Dim ii As Integer
            For A = 1 To gintLesson
                If A = 1 Then
                    comb1.Items.Insert(1, Trim(Lesson(A).strZoku2))
                    b = 1
                Else
                    If Trim(Lesson(A).strZoku2) <> "" Then
                        A0 = b
                        For ii = 1 To A0
                            If Trim(Lesson(A).strZoku2) = comb1.Items(ii).ToString Then
                                Exit For
                            End If
                        Next ii
                        If ii > b Then
                            b = b + 1
                            comb1.Items.Insert(b, Trim(Lesson(A).strZoku2))
                        End If
                    End If
                End If
            Next A

            For Each Kou In FRM.Controls
                If Kou.Name = "ToolTip1" Then
                    If b = 1 Then
                        Kou.Text = "科コメントの登録がありませんでした"
                    Else
                        Kou.Text = "登録されている科コメントにチェックをつけます"
                    End If
                End If
            Next
        Else
            If r = True Then comb1.Enabled = r
            Exit Sub
        End If

        comb1.SelectedIndex = b

        If r = True Then comb1.Enabled = r

    End Sub

    ''' <summary>
    ''' Lists names by type: 0 teachers, 1 classes, 2 rooms; any other type leaves the box empty.
    ''' </summary>
    Public Sub SCombSetTCR(ByRef comb2 As ComboBox, ByVal type As Integer, ByVal indexofitem As Integer)

        comb2.Items.Clear()
        Select Case type
            Case 0
                Dim i As Integer
                For i = 1 To Define.gintTeach
                    comb2.Items.Add(Define.Teach(i).strName)
                Next
            Case 1
                Dim i As Integer
                For i = 1 To Define.gintClass
                    comb2.Items.Add(Define.Class_Renamed(i).strName)
                Next
            Case 2
                Dim i As Integer
                For i = 1 To Define.gintRoom
                    comb2.Items.Add(Define.Room(i).strName)                                         ' foreach roomsanme
                Next
        End Select
        ' indexofitem is applied only when the list is longer than it, so an out-of-range index
        ' leaves the box with no selection.
        If comb2.Items.Count > indexofitem Then comb2.SelectedIndex = indexofitem                   ' initialize

    End Sub
    ''' <summary>
    ''' Lists the non-empty names in gstrDay in array order and selects strA when it is one of them;
    ''' otherwise nothing is selected.
    ''' </summary>
    Public Sub SCombSetDays(ByRef comb2 As ComboBox, ByVal strA As String)

        comb2.Items.Clear()

        For Each dayname As String In gstrDay
            If dayname IsNot Nothing AndAlso dayname <> "" Then
                comb2.Items.Add(dayname)
            End If
        Next
        If strA IsNot Nothing AndAlso comb2.Items.Contains(strA) Then
            comb2.SelectedItem = strA
        End If

    End Sub
    ''' <summary>
    ''' Fills a fixed grade list: a blank at 0, then 1..19 where index 16 is "ほか" and 7年 to 9年
    ''' follow at 17 to 19, so indices are not in grade order.
    ''' </summary>
    Public Sub sComb2Set(ByRef comb2 As ComboBox, ByVal strA As String)

        Dim r As Boolean
        r = comb2.Enabled
        If r = True Then comb2.Enabled = False

        comb2.Items.Clear()
        comb2.Items.Insert(0, "")

        ' hikaku ends as the index of a matching grade, or 1 when strA matches none.
        Dim hikaku As Integer = 1

        comb2.Items.Insert(1, "１年")
        If strA = "１年" Then hikaku = 1

        comb2.Items.Insert(2, "２年")
        If strA = "２年" Then hikaku = 2

        comb2.Items.Insert(3, "３年")
        If strA = "３年" Then hikaku = 3

        comb2.Items.Insert(4, "４年")
        If strA = "４年" Then hikaku = 4

        comb2.Items.Insert(5, "５年")
        If strA = "５年" Then hikaku = 5

        comb2.Items.Insert(6, "６年")
        If strA = "６年" Then hikaku = 6

        comb2.Items.Insert(7, "中１年")
        If strA = "中１年" Then hikaku = 7

        comb2.Items.Insert(8, "中２年")
        If strA = "中２年" Then hikaku = 8

        comb2.Items.Insert(9, "中３年")
        If strA = "中３年" Then hikaku = 9

        comb2.Items.Insert(10, "高１年")
        If strA = "高１年" Then hikaku = 10

        comb2.Items.Insert(11, "高２年")
        If strA = "高２年" Then hikaku = 11

        comb2.Items.Insert(12, "高３年")
        If strA = "高３年" Then hikaku = 12

        comb2.Items.Insert(13, "高４年")
        If strA = "高４年" Then hikaku = 13

        comb2.Items.Insert(14, "短１年")
        If strA = "短１年" Then hikaku = 14

        comb2.Items.Insert(15, "短２年")
        If strA = "短２年" Then hikaku = 15

        comb2.Items.Insert(16, "ほか")
        If strA = "ほか" Then hikaku = 16

        comb2.Items.Insert(17, "７年")
        If strA = "７年" Then hikaku = 17

        comb2.Items.Insert(18, "８年")
        If strA = "８年" Then hikaku = 18

        comb2.Items.Insert(19, "９年")
        If strA = "９年" Then hikaku = 19

        ' In VB a string compared with Nothing also matches "", so both become "", which then
        ' selects the blank item at index 0.
        If strA = Nothing Then strA = ""

        Try
            ' A listed strA is selected by its own index; any unlisted value falls back to index 1
            ' ("１年").
            If comb2.Items.Count > 0 AndAlso comb2.Items.IndexOf(strA) >= 0 Then
                comb2.SelectedIndex = comb2.Items.IndexOf(strA)
            Else
                comb2.SelectedIndex = hikaku
            End If
        Catch ex As Exception
            ' If setting the selection throws, index hikaku is tried once more and a second
            ' failure is ignored.
            Try
                comb2.SelectedIndex = hikaku
            Catch ex_t As Exception
                ' 何もしない
            End Try
        End Try
        If r = True Then comb2.Enabled = r

    End Sub
    ''' <summary>
    ''' Fills a grid column's item list with the same 20 entries in the same order as the ComboBox
    ''' version; a column has no selection, so hikaku is not applied anywhere.
    ''' </summary>
    Public Sub sComb2Set(ByRef comb2 As DataGridViewComboBoxColumn, ByVal strA As String)

        comb2.Items.Clear()
        comb2.Items.Insert(0, "")

        Dim hikaku As Integer = 16

        comb2.Items.Insert(1, "１年")
        If strA = "１年" Then hikaku = 1

        comb2.Items.Insert(2, "２年")
        If strA = "２年" Then hikaku = 2

        comb2.Items.Insert(3, "３年")
        If strA = "３年" Then hikaku = 3

        comb2.Items.Insert(4, "４年")
        If strA = "４年" Then hikaku = 4

        comb2.Items.Insert(5, "５年")
        If strA = "５年" Then hikaku = 5

        comb2.Items.Insert(6, "６年")
        If strA = "６年" Then hikaku = 6

        comb2.Items.Insert(7, "中１年")
        If strA = "中１年" Then hikaku = 7

        comb2.Items.Insert(8, "中２年")
        If strA = "中２年" Then hikaku = 8

        comb2.Items.Insert(9, "中３年")
        If strA = "中３年" Then hikaku = 9

        comb2.Items.Insert(10, "高１年")
        If strA = "高１年" Then hikaku = 10

        comb2.Items.Insert(11, "高２年")
        If strA = "高２年" Then hikaku = 11

        comb2.Items.Insert(12, "高３年")
        If strA = "高３年" Then hikaku = 12

        comb2.Items.Insert(13, "高４年")
        If strA = "高４年" Then hikaku = 13

        comb2.Items.Insert(14, "短１年")
        If strA = "短１年" Then hikaku = 14

        comb2.Items.Insert(15, "短２年")
        If strA = "短２年" Then hikaku = 15

        comb2.Items.Insert(16, "ほか")
        If strA = "ほか" Then hikaku = 16

        comb2.Items.Insert(17, "７年")
        If strA = "７年" Then hikaku = 17

        comb2.Items.Insert(18, "８年")
        If strA = "８年" Then hikaku = 18

        comb2.Items.Insert(19, "９年")
        If strA = "９年" Then hikaku = 19


        If strA <> "" And hikaku = 0 Then
            hikaku = 16
        End If

    End Sub

    ''' <summary>
    ''' Same distinct-value fill as sComb1Set, but from teachers' strZoku4, with its own ToolTip1
    ''' texts.
    ''' </summary>
    Public Sub sComb3Set(ByRef comb3 As ComboBox, ByVal strA As String)

        Dim FRM As Form
        FRM = comb3.FindForm

        Dim r As Boolean
        r = comb3.Enabled
        If r = True Then comb3.Enabled = False

        comb3.Items.Clear()
        comb3.Items.Insert(0, "")

        Dim b, A0, A As Integer
        b = 0
        If gintTeach > 0 Then
            Dim Kou As Control : Dim ii As Integer
            For A = 1 To gintTeach
                If A = 1 Then
                    comb3.Items.Insert(1, Trim(Teach(A).strZoku4))
                    b = 1
                Else
                    If Trim(Teach(A).strZoku4) <> "" Then
                        A0 = b
                        For ii = 1 To A0
                            ' The item is compared as an Object, which Option Strict Off allows,
                            ' rather than through ToString as in the other fillers.
                            If Trim(Teach(A).strZoku4) = comb3.Items(ii) Then
                                Exit For
                            End If
                        Next ii
                        If ii > b Then
                            b = b + 1
                            comb3.Items.Insert(b, Trim(Teach(A).strZoku4))
                        End If
                    End If
                End If
            Next A

            For Each Kou In FRM.Controls
                If Kou.Name = "ToolTip1" Then
                    If b = 1 Then
                        Kou.Text = "校務の登録がありませんでした"
                    Else
                        Kou.Text = "登録されている校務にチェックをつけます"
                    End If
                End If
            Next
        Else
            If r = True Then comb3.Enabled = r
            Exit Sub
        End If

        comb3.SelectedIndex = b
        If r = True Then comb3.Enabled = r

    End Sub

    ''' <summary>
    ''' Returns strAA cut or padded to iNN characters and converted to full width using the Japanese
    ''' locale (1041); for example "AB" with iNN = 4 gives "ＡＢ" plus two full-width spaces.
    ''' </summary>
    Public Function fSTRNW(ByVal strAA As String, ByVal iNN As Integer) As String

        Dim sw As String
        ' The padding is a fixed run of full-width spaces, so an iNN longer than strAA plus that
        ' run gives a shorter result.
        sw = strAA & "　　　　　　　　　　　　　　　　　　　　　"
        sw = Left(sw, iNN)
        Return StrConv(sw, vbWide, 1041)

    End Function
    ''' <summary>
    ''' Rebuilds the strZoku3 field of class CC as the trimmed names of all teachers whose intRoom
    ''' equals CC, joined with "、"; CC is only read.
    ''' </summary>
    Public Sub sTanninSet(ByRef CC As Integer)
        Dim A As Integer
        ' Cleared first, so a class with no matching teacher ends with an empty string.
        Class_Renamed(CC).strZoku3 = ""
        For A = 1 To gintTeach
            If Teach(A).intRoom = CC Then
                If Trim(Class_Renamed(CC).strZoku3) = "" Then
                    Class_Renamed(CC).strZoku3 = Trim(Teach(A).strName)
                Else
                    ' Names are appended in teacher order; for example teachers 2 and 5 named X
                    ' and Y give "X、Y".
                    Class_Renamed(CC).strZoku3 = Trim(Class_Renamed(CC).strZoku3) & "、" & Trim(Teach(A).strName)
                End If
            End If
        Next A
    End Sub
End Module
End Namespace
