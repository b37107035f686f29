Imports System.IO

<Collection("DB")>
Public Class StartTests
    Public Sub New()
        subIni_Reset()
        subData_Clear()
    End Sub

    <Fact>
    Public Sub Start_CreatesDefinition_ReadsSystem_AndOpensRangeForm()
        subSQL("UPDATE SYSTM SET HAJIME = 3, SIME = 20; INSERT INTO SNAME VALUES (1, 999, 40, 'lock', 1)")
        Dim strTitle As String = ""
        subRun(Sub() strTitle = gFrmプリント範囲.Text)
        Assert.Equal("MT0224発注検討表２", strTitle)
        Assert.True(File.Exists(Path.Combine(gstrTestDir, "INI", "MT0224_発注検討表２.xml")))
        Assert.Equal(3, gint期首)
        Assert.Equal(20, gint締日)
        Assert.Equal(1, gintSyohnTenpoLock)
    End Sub
End Class
