Imports System.IO
Imports System.Reflection
Imports Npgsql

'テスト共通：データベース、設定ファイル、プログラムの起動（Sub Main と同じ Application.Run）
Public Module TestHelper
    ''' <summary>
    ''' The test output folder also holds the built program and its INI folder.
    ''' </summary>
    Public ReadOnly gstrTestDir As String = Application.StartupPath
    Private ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' The shipped settings text is read once per test process and reused for every reset.
    ''' </summary>
    Private mstrIni原本 As String

    '出力先 INI の設定ファイルを出荷時の内容に戻す（MT0224_TEST_DB でデータベース名を替える）
    Public Sub subIni_Reset()
        Dim strFile As String = Path.Combine(gstrTestDir, "INI", "初期設定.xml")
        If mstrIni原本 Is Nothing Then
            ' Five levels up from the output folder leads to the source tree's INI folder.
            mstrIni原本 = File.ReadAllText(Path.Combine(gstrTestDir, "..", "..", "..", "..", "..", "src", "INI", "初期設定.xml"), Shift_JIS)
        End If
        Dim strIni As String = mstrIni原本
        Dim strDB As String = Environment.GetEnvironmentVariable("MT0224_TEST_DB")
        If Not String.IsNullOrEmpty(strDB) Then
            ' Setting MT0224_TEST_DB points the settings at another database without touching the
            ' source file.
            strIni = strIni.Replace("Database=mt0224", "Database=" & strDB)
        End If
        File.WriteAllText(strFile, strIni, Shift_JIS)
        ' Removing the definition makes the next start create it anew.
        File.Delete(Path.Combine(gstrTestDir, "INI", "MT0224_発注検討表２.xml"))
    End Sub

    ''' <summary>
    ''' The connection string comes from the same settings file the program reads. The caller must
    ''' dispose the opened connection.
    ''' </summary>
    Public Function fncConnection() As NpgsqlConnection
        Dim objCommDB As New clsCommDB
        objCommDB.mstrPATH = gstrTestDir
        objCommDB.pfc共通開始(Nothing)
        Dim cnn As New NpgsqlConnection(objCommDB.Xml初期設定.Xmlオラクル)
        cnn.Open()
        Return cnn
    End Function

    'SQL を実行する（テストデータ用）
    Public Sub subSQL(ByVal strSQL As String)
        Using cnn As NpgsqlConnection = fncConnection()
            Using cmd As New NpgsqlCommand(strSQL, cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    'マスター・実績を空にする（MSG、SYSTM の行は残す）
    Public Sub subData_Clear()
        ' The SYSTM row for company 1 is kept with period start 4 and closing day 0. Tests such as
        ' StartTests override these values.
        subSQL("TRUNCATE SNAME, TENPO, BUMON, SIIRE, MAKER, TANTO, SYOHN, URIAGE, TANA, ZAIDATA, TANAKAN; " &
               "DELETE FROM SYSTM WHERE KAISYA <> 1; UPDATE SYSTM SET HAJIME = 4, SIME = 0")
    End Sub

    'モジュールの共通オブジェクトを起動前の状態に戻す（FormClosed が Nothing にする）
    Public Sub subGlobals_New()
        ' Every global is replaced with a new instance, so handlers a test attaches must be added
        ' after subRun has started.
        gobjCommDB = New clsCommDB
        ModMT0224_Main.mcnnMate = New NpgsqlConnection
        gobjTenpo = New clsTenpo : gobjBunri = New clsBunri : gobjBumon = New clsBumon
        gobjTanto = New clsTanto : gobjSystm = New clsSystm : gobjSiire = New clsSiire
        gobjMaker = New clsMaker : gobjSyohn = New clsSyohn : gobjSyohn_h = New clsSyohn_h
        gobjSNAME = New clsSNAME : gobj日付管理 = New cls日付管理
        gFrmMs_Get = New FrmMs_Get : gFrm集計明細 = New Frm集計明細 : gFrmプリント範囲 = New Frmプリント範囲
        gdtbMain = New DataTable : gdtbSyohn_H = New DataTable
    End Sub

    ''' <summary>
    ''' Starts the program as Sub Main does. subAction runs from a timer once the range form is up;
    ''' the range form is closed afterwards unless subAction closed it.
    ''' </summary>
    Public Sub subRun(ByVal subAction As Action)
        subGlobals_New()
        Dim objErr As Exception = Nothing
        ' Ticks that come before the range form is visible just return, so the timer keeps polling
        ' every 300 ms.
        Dim tmr As New Timer With {.Interval = 300}
        AddHandler tmr.Tick, Sub()
                                 If gFrmプリント範囲 Is Nothing OrElse Not gFrmプリント範囲.Visible Then Exit Sub
                                 tmr.Stop()
                                 Try
                                     subAction()
                                 Catch ex As Exception
                                     objErr = ex
                                 End Try
                                 ' Closing the range form ends the program, so Main returns.
                                 If gFrmプリント範囲 IsNot Nothing AndAlso gFrmプリント範囲.Visible Then gFrmプリント範囲.Close()
                             End Sub
        tmr.Start()
        ' Main blocks until the program ends, running the timer on its message loop.
        ModMT0224_Main.Main()
        tmr.Dispose()
        If objErr IsNot Nothing Then
            Throw New Exception("in the running program: " & objErr.Message, objErr)
        End If
    End Sub

    Public glstMsg As New List(Of String)     '答えたメッセージボックスの文
    Public gstrFile As String = ""            'ファイル選択に答える名前（""：キャンセル）
    Public gblnDialog As Boolean              'ファイル選択が出た

    'メッセージボックスとファイル選択（Mono の CommonDialog+DialogForm）に Timer から答える
    Public Function fncAnswerer() As Timer
        ' glstMsg and gblnDialog are reset, so they only show what happens while this timer runs.
        glstMsg.Clear()
        gblnDialog = False
        ' The message text, the dialog's owner and its buttons are private fields, read through
        ' reflection.
        Dim fncFld = Function(obj As Object, typ As Type, strName As String) typ.GetField(strName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(obj)
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 ' The forms are copied first because closing one changes
                                 ' Application.OpenForms.
                                 For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
                                     If frm.GetType.Name = "MessageBoxForm" Then
                                         glstMsg.Add(CStr(fncFld(frm, frm.GetType, "msgbox_text")))
                                         frm.Close()
                                     ElseIf frm.GetType.Name = "DialogForm" Then
                                         gblnDialog = True
                                         ' The dialog's owner is the FileDialog, whose name box
                                         ' and buttons are set and pressed directly.
                                         Dim dlg As Object = fncFld(frm, frm.GetType, "owner")
                                         ' The name is typed only when gstrFile is not empty; an
                                         ' empty gstrFile presses Cancel instead.
                                         If gstrFile <> "" Then CType(fncFld(dlg, GetType(FileDialog), "fileNameComboBox"), ComboBox).Text = gstrFile
                                         CType(fncFld(dlg, GetType(FileDialog), If(gstrFile = "", "cancelButton", "openSaveButton")), Button).PerformClick()
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        Return tmr
    End Function

    '画面の処理を進める
    Public Sub subDoEvents(Optional ByVal intMs As Integer = 200)
        ' Messages are processed for intMs milliseconds, 200 by default, sleeping 10 ms between
        ' rounds.
        Dim dat As Date = Now.AddMilliseconds(intMs)
        Do While Now < dat
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub
End Module
