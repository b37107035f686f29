Imports System.IO

<Collection("DB")>
Public Class StartTests
    Private ReadOnly mstrIni As String = Path.Combine(gstrTestDir, "INI", "初期設定.xml")
    Private ReadOnly mstr画面定義 As String = Path.Combine(gstrTestDir, "INI", "MT0224_発注検討表２.xml")

    Public Sub New()
        subIni_Reset()
        subData_Clear()
    End Sub

    <Fact>
    Public Sub Start_CreatesDefinition_ReadsSystem_AndOpensRangeForm()
        ' The changed period-start and closing-day values, plus one SNAME row, must show up in the
        ' program's globals after start.
        subSQL("UPDATE SYSTM SET HAJIME = 3, SIME = 20; INSERT INTO SNAME VALUES (1, 999, 40, 'lock', 1)")
        Dim strTitle As String = ""
        subRun(Sub() strTitle = gFrmプリント範囲.Text)
        Assert.Equal("MT0224発注検討表２", strTitle)
        ' The first start writes the screen definition file.
        Assert.True(File.Exists(mstr画面定義))
        Assert.Equal(3, gint期首)
        Assert.Equal(20, gint締日)
        Assert.Equal(1, gintSyohnTenpoLock)
        Assert.Equal("サンプル商事", gstrIni名称)

        '２回目は作成済みの定義を読む
        File.AppendAllText(mstr画面定義, " ")
        ' A space is appended so the file differs from what the program writes. An unchanged write
        ' time then shows the second start read the file instead of rewriting it.
        Dim datWrite As Date = File.GetLastWriteTime(mstr画面定義)
        subRun(Sub() strTitle = gFrmプリント範囲.Text)
        Assert.Equal(datWrite, File.GetLastWriteTime(mstr画面定義))
    End Sub

    <Fact>
    Public Sub Start_WithoutSettingsFile_StopsWithMessage()
        File.Delete(mstrIni)
        ' The program stops with exit code 0 once its message has been answered, without creating
        ' a screen definition.
        Assert.Equal(0, fncExe_Run())
        Assert.False(File.Exists(mstr画面定義))
    End Sub

    <Fact>
    Public Sub Start_WithoutDatabase_StopsWithMessage()
        ' Port 1 makes the database connection fail while the settings file stays readable.
        File.WriteAllText(mstrIni, File.ReadAllText(mstrIni, Text.Encoding.GetEncoding("Shift_JIS")).Replace("Port=5432", "Port=1"), Text.Encoding.GetEncoding("Shift_JIS"))
        Assert.Equal(0, fncExe_Run())
        Assert.False(File.Exists(mstr画面定義))
    End Sub

    <Fact>
    Public Sub Start_WithUnreadableDefinition_ShowsMessage90AndCloses()
        ' A definition file that is not valid XML must produce a message and then a normal exit.
        File.WriteAllText(mstr画面定義, "broken")
        Assert.Equal(0, fncExe_Run())
    End Sub

    'プログラムを別プロセスで起動し、メッセージが出たまま待っていることを確かめて Enter で閉じる
    Private Function fncExe_Run() As Integer
        ' The program runs in its own process under mono from the test output folder.
        ' MONO_IOMAP=all lets Mono match paths regardless of case and separators.
        Dim psi As New ProcessStartInfo("mono", "MT0224.exe") With {.WorkingDirectory = gstrTestDir, .UseShellExecute = False}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using prc As Process = Process.Start(psi)
            ' If the process exits within 8 seconds, it did not stop at a message, and the test
            ' fails.
            Assert.False(prc.WaitForExit(8000), "no message was waiting")
            ' Return is sent up to 20 times, one second apart. If the process still does not exit,
            ' it is killed and -1 is returned.
            For intI As Integer = 1 To 20
                Process.Start("xdotool", "key Return").WaitForExit()
                If prc.WaitForExit(1000) Then Return prc.ExitCode
            Next
            prc.Kill()
            Return -1
        End Using
    End Function
End Class
