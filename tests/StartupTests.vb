Option Strict Off

Public Class StartupTests
    Inherits TestBase

    <Fact>
    Public Sub StartupTablesAndDefaultsBehindTheLicenceCheck()
        ' Without a stored registration the check returns 0, yet the start-up tables and defaults
        ' asserted below are filled anyway.
        Assert.Equal(0, MainAndSub.fiRegCheck())
        Assert.Equal(4, Define.gintSIKO)
        Assert.Equal(300, AIgogo.gintSEIGEN)
        Assert.Equal("火曜日", MainAndSub.gstrYOUBI(9))
        Assert.Equal("Ｚ", MainAndSub.gstrNumABC(26))
    End Sub

    <Fact>
    Public Sub MainWindowStartsInStartModeWithTheRecentFiles()
        ' Two files are recorded in turn, so b.idex is the newer one.
        MainAndSub.subPutRecentFiles("/tmp/a.idex") : MainAndSub.subPutRecentFiles("/tmp/b.idex")
        NewMainWindow()
        Dim m = MainForm.Instance
        Assert.True(m.menuOpen.Enabled) : Assert.False(m.menuSaveAs.Enabled) : Assert.False(m.menuMake.Enabled)
        Assert.True(MainAndSub.GBolTextFile)
        ' Items 12 and 13 of the File menu list the recent files newest first, and 終了 follows them
        ' directly.
        Assert.Equal({"/tmp/b.idex", "/tmp/a.idex", "終了"}, {m.menuFile.DropDownItems(12).Text, m.menuFile.DropDownItems(13).Text, m.menuFile.DropDownItems(14).Text})
        m.Hide()
    End Sub
End Class
