Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>
''' Cell checks for the chain search, the limited day/hour settings and the learning run's
''' bookkeeping.
''' </summary>
Public Module LimitSettings
    Public F_CRLT_LimitDHCRLT As Define2.ClassRoomSlot
    Public F_Bol_LimitAll, F_Bol_LimitDH As Boolean
    Public F_Int_LimitDHType, F_Int_LimitAlwaysViewUI, GInt_DoNotShowRedYellow As Integer
    Public AnIntOptLearns, GintLearnedSave As Integer
    Public LearnedSavePath As String = ""
    Public BolLearnSaved As Boolean
    Public AnCountOfClass As New Dictionary(Of Integer, Integer)
    Public AnCountOfCRLT As New Dictionary(Of Integer, Integer)
    Public AnCountOfGakunen As New Dictionary(Of Integer, Integer)
    Public AnCountOfJUGYO As New Dictionary(Of Integer, Integer)
    Public AnCountOfSentaku As New Dictionary(Of Integer, Integer)
    Public AnCountOfTeach As New Dictionary(Of Integer, Integer)
    Public AnCountOfYohbi As New Dictionary(Of Integer, Integer)
    Public JyuDoSTK As New Stack(Of TENAOSI.tblTEIAN)
    Public SenDoSTK As New Stack(Of TENAOSI.tblTEIAN)

    ''' <summary>
    ''' One candidate cell. Nothing is a free cell; RType 0 free, 1 blocked only by runs that may
    ''' be moved (listed in Goteians), -1 not possible.
    ''' </summary>
    Public Structure INMSet
        Public RType As Integer
        Public Goteians() As TENAOSI.tblTEIAN
        Public BolAR() As Boolean
        Public Bol62 As Boolean

        Public Sub New(ByVal init As Boolean)
            RType = 0
            Goteians = Nothing
            BolAR = New Boolean(62) {}
            Bol62 = False
        End Sub

        Public Function ToIntegerAI() As Integer
            Return 0
        End Function
    End Structure

    Public Function fChkJ2020Next(ByRef wkTJ As TENAOSI.tblTEIAN, ByRef ttARNOT As INMSet()()) As Integer
        Return 0
    End Function

    Public Function fChkS2020Next(ByRef wkTJ As TENAOSI.tblTEIAN, ByRef ttARNOT As INMSet()()) As Integer
        Return 0
    End Function

    Public Function fChkJ2020Auto(ByRef wkTJ As TENAOSI.tblTEIAN, ByRef ttARNOT As INMSet()()) As Integer
        Return 0
    End Function

    Public Function fChkS2020AutoNext(ByRef wkTJ As TENAOSI.tblTEIAN, ByRef ttARNOT As INMSet()()) As Integer
        Return 0
    End Function

    Public Function fTuduki2020(ByVal mode As Integer, ByVal secondPass As Boolean, ByRef goOn As Boolean) As Integer
        Return 0
    End Function

    Public Sub AllSJ_PrepareAI()
    End Sub

    Public Sub AnDictionaryClear()
    End Sub

    Public Sub StackClear()
    End Sub

    Public Sub NokoriExamine(ByVal shiteFLG As Integer)
    End Sub

    Public Sub AlwaysThis(ByVal shiteFLG As Short)
    End Sub
End Module
End Namespace
