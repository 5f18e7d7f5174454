Option Strict Off

Public Class StartupTests
    Inherits TestBase

    <Fact>
    Public Sub StartupTablesAndDefaultsBehindTheLicenceCheck()
        Assert.Equal(0, MainAndSub.fiRegCheck())
        Assert.Equal(4, Define.gintSIKO)
        Assert.Equal(300, AIgogo.gintSEIGEN)
        Assert.Equal("火曜日", MainAndSub.gstrYOUBI(9))
        Assert.Equal("Ｚ", MainAndSub.gstrNumABC(26))
    End Sub
End Class
