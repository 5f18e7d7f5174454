Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>
''' Move proposals: the run being moved (tblTEIAN), the chain of moves (TELVL), the proposals
''' recorded (TeNA) and the runs to place in a learning pass (TenaTBL).
''' </summary>
Public Module TENAOSI
    ''' <summary>One run: intSJ 1 lesson / 2 group, its number, run and entry, length, day and hour.</summary>
    Public Structure tblTEIAN
        Public intSJ, intNum, intJnum, intKnum, intLEN, intSDD, intSHH As Integer

        Public Shared Operator =(ByVal a As tblTEIAN, ByVal b As tblTEIAN) As Boolean
            Return a.intSJ = b.intSJ AndAlso a.intNum = b.intNum AndAlso a.intJnum = b.intJnum
        End Operator

        Public Shared Operator <>(ByVal a As tblTEIAN, ByVal b As tblTEIAN) As Boolean
            Return Not a = b
        End Operator
    End Structure

    ''' <summary>One run to place in a learning pass.</summary>
    Public Structure TenaTBL
        Public Teian As tblTEIAN
    End Structure

    Public TenaTBLs() As TenaTBL
    Public TeNA(0) As Integer
    Public TELVL(100) As tblTEIAN
    Public TeNAMAX, TenaLEVEL, TeAnnMAX, TeAnnEDA As Integer
    Public iTeianCNT, wkTeianCNT, gintTeianCNT, gintTeianCNT2, gintDD, giSikoBAK As Integer
    Public TeachTeNaMode As Integer
    Public BolShuffleMode As Boolean

    Public Sub sTeianINC(ByVal run As tblTEIAN, ByVal dd As Integer, ByVal hh As Integer)
    End Sub

    Public Sub sTeiIN_Next(ByVal run As tblTEIAN, ByVal dd As Integer, ByVal hh As Integer)
    End Sub

    Public Sub sTeiOUT_Next(ByVal run As tblTEIAN, ByVal firstBlocker As tblTEIAN, ByVal dd As Integer, ByVal hh As Integer)
    End Sub

    Public Sub TenaTBLMake()
    End Sub
End Module
End Namespace
