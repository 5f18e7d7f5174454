Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>
''' Undo history: before an editing job changes a class, room, subject, teacher, lesson, group or
''' the option tables, it records a copy of what it is about to change.
''' </summary>
Public Module ItteModosi
    ''' <summary>One recorded step of a table (index 0 = the whole table).</summary>
    Public Structure tItteRec
        Public intTesu, intIndex As Integer

        Public Sub Initialize()
            intTesu = 0 : intIndex = 0
        End Sub
    End Structure

    Public gintItteFLG, gintItteView, ItteCount, TesuCNT As Integer
    Public ItteK(), ItteO(), ItteC(), ItteC1(), ItteR(), ItteR1(), ItteL(), ItteL1(), ItteT(), ItteT1(), ItteJ(), ItteS() As tItteRec
    Public ItteKMAX, ItteOMAX, ItteCMAX, ItteRMAX, ItteLMAX, ItteTMAX, ItteSMAX, ItteJMAX As Integer

    Public Sub sItteC(ByVal i As Integer)
    End Sub

    Public Sub sItteR(ByVal i As Integer)
    End Sub

    Public Sub sItteL(ByVal i As Integer)
    End Sub

    Public Sub sItteT(ByVal i As Integer)
    End Sub

    Public Sub sItteJ(ByVal i As Integer)
    End Sub

    Public Sub sItteS(ByVal i As Integer)
    End Sub

    Public Sub sItteO()
    End Sub
End Module
End Namespace
