Option Strict Off
Option Explicit On
Namespace IdeaAI2025
''' <summary>
''' The registration that setup stores in the program's settings (section USER), and the licence
''' check that reads it. Nothing in the program writes a registration.
''' </summary>
Partial Module MainAndSub
    ''' <summary>
    ''' The kind of licence the stored registration holds; 0 when there is none or it is
    ''' incomplete (no user ID, name or licence kind).
    ''' </summary>
    Public Function LicRegCheck() As Integer
        Dim kind As Integer
        Call subGetReg(0)
        If gstrUserID = "" OrElse gstrUserName = "" OrElse GStrUSERLicence = "" Then Return 0
        If Not Integer.TryParse(GStrUSERLicence, kind) OrElse kind < 0 Then Return 0
        Return kind
    End Function

    '登録情報の取得
    Public Sub subGetReg(ByVal mode As Integer)
        gstrUserID = GetSetting("ideaAI2025T", "USER", "UserID", "")
        GStrUSERLicence = GetSetting("ideaAI2025T", "USER", "Licence", "")
        gstrUserName = GetSetting("ideaAI2025T", "USER", "UserName", "")
        gstrUserCName = GetSetting("ideaAI2025T", "USER", "UserCName", "")
        gintUsers = CInt(Val(GetSetting("ideaAI2025T", "USER", "Users", "0")))
    End Sub
End Module
End Namespace
