Imports System.IO
Imports System.Xml.Serialization
Imports Npgsql

'--------------------------------------------------------------------------------
'　機能：共通処理（初期設定ファイル、ＤＢ接続、メッセージ、ＣＳＶ／ＰＤＦファイル）
'--------------------------------------------------------------------------------
Public Class clsCommDB
    ''' <summary>
    ''' Prefixed by plain concatenation to "\INI\初期設定.xml", so a trailing separator in mstrPATH
    ''' would give a doubled backslash.
    ''' </summary>
    Public mstrPATH As String = ""
    Public mcnnMate As New NpgsqlConnection
    Public mintSYSDATE As Integer               'yyyyMMdd
    Public mintSYSDATE_Time As Integer          'HHmmss
    Public mstrMsg_1 As String = ""

    'ＣＳＶ／ＰＤＦ書出し
    Public mstrCSV_Write_Title As String = ""
    Public mstrCSV_Write_Path As String = ""
    Public mstrCSV_Write_Name As String = ""
    Public mstrCSV_Write_Filter As String = ""
    Public mstrCSV_Write_Filter_Chk As String = ""
    Public mstrCSV_Write_File_Name As String = ""
    Public mintCSV_Write_Status As Integer      '0:OK 1:拡張子NG 2:キャンセル 9:エラー

    Private mstr初期設定_File As String = "\INI\初期設定.xml"
    ''' <summary>
    ''' Used both for the settings XML and for the CSV lines.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    '初期設定ファイルの要素名
    Public Structure Xml初期設定Data
        ''' <summary>
        ''' XmlSerializer maps each field to an element of the same name, and every value is kept as
        ''' a string.
        ''' </summary>
        Dim Xml会社 As String
        Dim Xml店舗 As String
        Dim Xml名称 As String
        Dim Xml端末 As String
        Dim Xml端末名称 As String
        Dim Xml担当者 As String
        Dim Xml複数起動 As String
        Dim Xmlオラクル As String
        Dim XmlCSV_READ_PATH As String
        Dim XmlCSV_READ_PATHLast As String
        Dim XmlCSV_READ_Last As String
        Dim XmlCSV_WRITE_PATH As String
        Dim XmlCSV_WRITE_PATHLast As String
        Dim XmlCSV_WRITE_Last As String
        Dim XmlEXCEL_PATH As String
        Dim XmlPDF_PATH As String
        Dim XmlLOG_PATH As String
        Dim XmlLOG As String
        Dim Xml端末Level As String
        Dim Xml担当Level As String
        Dim XmlメンテMode As String
        Dim Xml実行チェック As String
        Dim XmlSuperPassWord As String
        Dim XmlPrintNo As String
        Dim Xml検索 As String
        Dim Xml処理店舗 As String
        Dim Xmlプリンター As String
        Dim Xml週開始曜日 As String
        Dim Xml下代表示 As String
        Dim XmlTotalPage As String
    End Structure
    Public Xml初期設定 As Xml初期設定Data
    ''' <summary>
    ''' One serializer is shared by the read in pfc共通開始 and the write in psb共通終了.
    ''' </summary>
    Private serializer As New XmlSerializer(GetType(Xml初期設定Data))

    '初期設定ファイルを読む　無い・読めない時はFalse
    Public Function pfc共通開始(ByVal objPara As Object) As Boolean
        Dim strFile As String = mstrPATH & mstr初期設定_File
        ' A missing file returns False and leaves Xml初期設定 unchanged.
        If File.Exists(strFile) = False Then
            Return False
        End If
        Try
            Using objReader As New StreamReader(strFile, Shift_JIS)
                ' Assigned only after a successful Deserialize, so a parse failure leaves the
                ' earlier values in place.
                Xml初期設定 = CType(serializer.Deserialize(objReader), Xml初期設定Data)
            End Using
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    '初期設定ファイルに書き戻す
    Public Sub psb共通終了()
        ' Overwrites the whole file with the current Xml初期設定. There is no Try here, so I/O errors
        ' reach the caller.
        Using objWriter As New StreamWriter(mstrPATH & mstr初期設定_File, False, Shift_JIS)
            serializer.Serialize(objWriter, Xml初期設定)
        End Using
    End Sub

    'ＤＢ接続
    Public Function pfcDBOpen() As Boolean
        Try
            ' A new connection is built from Xmlオラクル on every call and replaces the field. Any
            ' failure to open returns False.
            mcnnMate = New NpgsqlConnection(Xml初期設定.Xmlオラクル)
            mcnnMate.Open()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    'サーバーの日付・時刻
    Public Sub pfcGetSysdate()
        ' Reads the server clock. 'YYYYMMDD' gives eight digits, which fit in an Integer.
        Using cmd As New NpgsqlCommand("SELECT to_char(now(),'YYYYMMDD'), to_char(now(),'HH24MISS')", mcnnMate)
            Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                rdr.Read()
                mintSYSDATE = CInt(rdr.GetString(0))
                mintSYSDATE_Time = CInt(rdr.GetString(1))
            End Using
        End Using
    End Sub

    'メッセージ取得　mstrMsg_1へ
    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        ' Messages are joined in MSGNO order with no separator. The result is False when there are
        ' no rows or every MSG is empty.
        mstrMsg_1 = ""
        Using cmd As New NpgsqlCommand("SELECT MSG FROM MSG WHERE MSGNO BETWEEN @f AND @t ORDER BY MSGNO", mcnnMate)
            cmd.Parameters.AddWithValue("f", intFrom)
            cmd.Parameters.AddWithValue("t", intTo)
            Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                Do While rdr.Read()
                    mstrMsg_1 = mstrMsg_1 & rdr.GetString(0)
                Loop
            End Using
        End Using
        Return mstrMsg_1 <> ""
    End Function

    'ファイル選択
    Public Sub pfcCSV_Write_Main()
        ' Cleared at the start so that cancel and error leave no file name. Status 1 still keeps
        ' the chosen name.
        mstrCSV_Write_File_Name = ""
        Try
            Using dlg As New SaveFileDialog
                With dlg
                    .Title = mstrCSV_Write_Title
                    .InitialDirectory = mstrCSV_Write_Path
                    .FileName = mstrCSV_Write_Name
                    .Filter = mstrCSV_Write_Filter
                    If .ShowDialog() <> DialogResult.OK Then
                        mintCSV_Write_Status = 2
                        Exit Sub
                    End If
                    mstrCSV_Write_File_Name = .FileName
                End With
            End Using
            ' Case-insensitive suffix check: with Filter_Chk ".csv", "OUT.CSV" passes.
            If mstrCSV_Write_File_Name.ToUpper.EndsWith(mstrCSV_Write_Filter_Chk.ToUpper) = False Then
                mintCSV_Write_Status = 1
                Exit Sub
            End If
            ' The chosen folder becomes the next InitialDirectory.
            mstrCSV_Write_Path = Path.GetDirectoryName(mstrCSV_Write_File_Name)
            mintCSV_Write_Status = 0
        Catch ex As Exception
            mintCSV_Write_Status = 9
        End Try
    End Sub

    '１行書出し　blnAppend=False:新規作成
    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
        Try
            ' Opens and closes the file on each call. The first call with blnAppend False creates
            ' or truncates it, and later calls should pass True.
            Using objWriter As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                objWriter.WriteLine(strData)
            End Using
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
End Class
