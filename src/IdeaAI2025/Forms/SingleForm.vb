Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>
''' A window the code reaches through FormName.Instance: one at a time, made anew once closed.
''' </summary>
Public Class SingleForm(Of T As {Form, New})
    Inherits Form

    Private Shared _instance As T
    Public Shared ReadOnly Property Instance As T
        Get
            If _instance Is Nothing OrElse _instance.IsDisposed Then _instance = New T
            Return _instance
        End Get
    End Property

    ''' <summary>Names the window after its class (FrmTHREAD matches windows by Name).</summary>
    Protected Sub SetUp(ByVal title As String, ByVal mdiChild As Boolean)
        ' Interned: subUNLoadWithoutME compares names with Is.
        Name = String.Intern(GetType(T).Name)
        Text = title
        If mdiChild Then MdiParent = MainForm.Instance
    End Sub

    ''' <summary>A view paints its data when it is shown (FrmTHREAD dispatches by Name).</summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        FrmTHREAD(Me)
    End Sub

    ''' <summary>
    ''' Lets a disabled window close, as it does under Windows: Mono drops WM_CLOSE for a disabled
    ''' form, and subUNLoadAll disables the windows before it closes them.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = &H10 AndAlso Not Enabled Then Enabled = True
        MyBase.WndProc(m)
    End Sub
End Class

''' <summary>A text box whose text never holds a line break.</summary>
Public Class REMOVEcrlfTextBox
    Inherits TextBox

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        If Text.Contains(vbCr) OrElse Text.Contains(vbLf) Then
            Text = Text.Replace(vbCr, "").Replace(vbLf, "")
            Return
        End If
        MyBase.OnTextChanged(e)
    End Sub
End Class
End Namespace
