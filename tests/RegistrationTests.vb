Option Strict Off

Public Class RegistrationTests
    Inherits TestBase

    <Fact>
    Public Sub NoRegistrationStoredMeansNoLicenceAndNoUsers()
        MainAndSub.gintUsers = 5
        MainAndSub.subGetReg(0)
        Assert.Equal(0, MainAndSub.gintUsers)
        Assert.Equal("", MainAndSub.gstrUserID)
        Assert.Equal(0, MainAndSub.LicRegCheck())
        ' fiRegCheck still loads the option defaults, and the advanced options stay off.
        Assert.Equal(0, MainAndSub.fiRegCheck())
        Assert.Equal(1, ItteModosi.gintItteFLG)
        Assert.Equal(0, MainAndSub.gSPFlg)
    End Sub
End Class
