Option Strict Off
Imports System.Drawing

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts from an empty settings store and fresh start-up tables, behind the licence
''' check (nothing here stores a registration).
''' </summary>
Public MustInherit Class TestBase
    Protected Sub New()
        For Each app As String In {"ideaAI2025T", "quaneVan"}
            Try
                DeleteSetting(app)
            Catch ex As Exception
            End Try
        Next
        Define.gintDay = 0 : Define.gintHour = 0 : MainAndSub.GBolTextFile = False : TENAOSI.TenaTBLs = New TENAOSI.TenaTBL() {}
        Define2.GintLearnAnNOKORI = 0 : LimitSettings.GintLearnedSave = 0 : LimitSettings.LearnedSavePath = ""
        LimitSettings.F_Bol_LimitDH = False : PrintSettings.gintOBIFLG = 0
        MainAndSub.subInitTBL()
    End Sub

    ''' <summary>A new main window, loaded as the program loads it (Main's handler is not attached).</summary>
    Protected Shared Sub NewMainWindow()
        MainForm.Instance.Dispose()
        MainForm.Instance.Show()
    End Sub

    ''' <summary>Answers the next modal windows (MessageBox or dialog) with the given result.</summary>
    Protected Shared Sub AnswerModal(ByVal result As DialogResult, Optional ByVal times As Integer = 1)
        OnModal(times, Sub(f)
                           f.DialogResult = result : f.Close()
                       End Sub)
    End Sub

    ''' <summary>The timers answering modal windows (FormTests stops what no window took).</summary>
    Protected Shared ReadOnly _answering As New List(Of Timer)

    ''' <summary>
    ''' Handles the next `times` modal windows: act runs on each (default: answer OK). Returns what
    ''' each showed (caption | message).
    ''' </summary>
    Protected Shared Function OnModal(ByVal times As Integer, Optional ByVal act As Action(Of Form) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim t As New Timer With {.Interval = 150}
        _answering.Add(t)
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   If f.Modal AndAlso f.Visible Then
                                       t.Stop()
                                       Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       seen.Add(f.Text & "|" & If(fld Is Nothing, "", fld.GetValue(f)))
                                       If act Is Nothing Then
                                           f.DialogResult = DialogResult.OK : f.Close()
                                       Else
                                           act(f)
                                       End If
                                       times -= 1
                                       If times > 0 Then t.Start()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Return seen
    End Function
End Class
