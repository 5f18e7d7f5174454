' Refreshes an open form after shared data changes by looking at the form's Name and calling that
' form's own grid-loading, layout and paint routines. The form comes in as a plain Object, so
' every member is found by late binding at run time, and a form lacking the called member raises
' an error only then. Names not listed here match no branch, and nothing is called for them.
Namespace IdeaAI2025
Partial Module MainAndSub
    Public Sub FrmTHREAD(ByRef aobj As Object)


        ' A hidden form is skipped entirely, so it is not refreshed until it is shown and this
        ' routine is called again.
        If aobj.Visible = True Then
            If "frmJyugyo" = aobj.Name Then
                ' The grid is rebuilt before painting so the paint call draws the current data
                ' rather than the previous contents.
                aobj.grdJyu_ALL()
                aobj.frmJyugyo_Paint(aobj, True)
            ElseIf "frmTsuika" = aobj.Name Then
                aobj.frmTsuika_Paint()
            ElseIf "frmSJyugyo" = aobj.Name Then
                ' The order matters: selection state is updated first, then the grid is rebuilt
                ' from it, then the form is painted.
                aobj.SentakuCHG2()
                aobj.grdSJyu_ALL()
                aobj.frmSJyugyo_Paint(aobj)
            ElseIf aobj.Name = "frmClassA" Then
                aobj.frmClassA_Paint(aobj)
            ElseIf aobj.Name = "frmClassJA" Then
                aobj.frmClassJA_Paint(aobj)
            ElseIf aobj.Name = "frmClassJSA" Then
                aobj.frmClassJSA_Paint(aobj)
            ElseIf aobj.Name = "frmClassS" Then
                aobj.frmClassS_Paint(aobj)
            ElseIf aobj.Name = "frmClassT" Then
                aobj.frmClassT_Paint(aobj)
            ElseIf aobj.Name = "frmClassJS" Then
                aobj.frmClassJS_Paint(aobj)
            ElseIf aobj.Name = "frmRoomS" Then
                aobj.frmRoomS_Paint(aobj)
            ElseIf aobj.Name = "frmRoomA" Then
                aobj.frmRoomA_Paint(aobj)
            ElseIf aobj.Name = "frmRoomJA" Then
                aobj.frmRoomJA_Paint(aobj)
            ElseIf aobj.Name = "frmRoomJS" Then
                aobj.frmRoomJS_Paint(aobj)

            ElseIf aobj.Name = "frmLessonA" Then
                aobj.frmLessonA_Paint(aobj)
            ElseIf aobj.Name = "frmLessonJA" Then
                aobj.frmLessonJA_Paint(aobj)
            ElseIf aobj.Name = "frmLessonS" Then
                aobj.frmLessonS_Paint(aobj)
            ElseIf aobj.Name = "frmLessonJS" Then
                aobj.frmLessonJS_Paint(aobj)

            ElseIf aobj.Name = "frmTeachS" Then
                aobj.frmTeachS_Paint(aobj)
            ElseIf aobj.Name = "frmTeachJS" Then
                aobj.frmTeachJS_Paint(aobj)
            ElseIf aobj.Name = "frmTeachA" Then
                aobj.frmTeachA_Paint(aobj)
            ElseIf aobj.Name = "frmTeachKA" Then
                aobj.frmTeachKA_Paint(aobj)
            ElseIf aobj.Name = "frmTeachJA" Then
                aobj.frmTeachJA_Paint(aobj)

            ElseIf aobj.Name = "frmNOKORI" Then
                ' This form has no paint routine here, so its double-click handler is called
                ' directly with a new empty EventArgs to trigger its refresh logic.
                aobj.frmNOKORI_DoubleClick(aobj, New EventArgs)

            ElseIf aobj.Name = "frmTenall2" Then
                ' Ordering is set and the layout rebuilt before painting, the same three steps
                ' used by the two forms below.
                aobj.sNarabiSET()
                aobj.ReDesigner()
                aobj.frmTenall2_Paint(aobj)
            ElseIf aobj.Name = "frmTenav2" Then
                aobj.sNarabiSET()
                aobj.ReDesigner()
                aobj.frmTenav2_Paint(aobj)
            ElseIf aobj.Name = "frmTenav3" Then
                aobj.sNarabiSET()
                aobj.ReDesigner()
                aobj.frmTenav3_Paint(aobj)
            ElseIf aobj.Name = "frmTeianV" Then
                aobj.frmTeianV_Paint(aobj)
            ElseIf aobj.Name = "frmTestV" Then
                aobj.frmTestV_Paint(aobj)
            ElseIf aobj.Name = "frmSentakuA" Then
                aobj.frmSentakuA_Paint(aobj)
            ElseIf aobj.Name = "frmOption" Then

                ' The lesson picture is updated and repainted only while it is shown, but Redesign
                ' below runs in both cases.
                If aobj.Picture2.Visible = True Then
                    aobj.LessonCHG()
                    aobj.Picture2_Paint(aobj.Picture2)
                End If
                aobj.Redesign()

            ElseIf aobj.Name = "FrmAssistAI" Then
                aobj.FrmAssistAI_Paint(aobj)
            ElseIf aobj.Name = "frmAutoReport" Then
                aobj.frmAutoReport_Paint(aobj)

            ElseIf aobj.Name = "frmJyuSpecial" Then
                ' Reloads this form's data grid with no separate paint call.
                aobj.DGVLoad()
            ElseIf aobj.Name = "FrmSJyuAdd" Then
                aobj.FrmSJyuAdd_Paint(aobj)

            End If
        End If
    End Sub


End Module
End Namespace
