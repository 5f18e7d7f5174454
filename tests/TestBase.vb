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
        MainAndSub.subInitTBL()
    End Sub

    ''' <summary>A new main window, loaded as the program loads it (Main's handler is not attached).</summary>
    Protected Shared Sub NewMainWindow()
        MainForm.Instance.Dispose()
        MainForm.Instance.Show()
    End Sub

    ''' <summary>
    ''' Answers the next modal window (MessageBox or dialog) with the given result, through a
    ''' WinForms timer that ticks inside the modal loop.
    ''' </summary>
    Protected Shared Sub AnswerModal(ByVal result As DialogResult, Optional ByVal times As Integer = 1)
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   If f.Modal Then
                                       f.DialogResult = result
                                       f.Close()
                                       times -= 1
                                       If times <= 0 Then t.Stop()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub
End Class
