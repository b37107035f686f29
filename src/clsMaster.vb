Imports Npgsql

'--------------------------------------------------------------------------------
'　機能：マスター（コード＋名称）の名称取得と一覧
'--------------------------------------------------------------------------------
Public Class clsMaster
    ''' <summary>
    ''' Must be set and open before either lookup runs, because both pass it straight to Npgsql.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB
    ''' <summary>
    ''' Each subclass sets this in its constructor, and both queries put it into the SQL as the
    ''' table and as the key column.
    ''' </summary>
    Protected mstrTable As String = ""        'テーブル名＝コード列名

    '名称取得　無ければ""
    Public Function fnc名称_get(ByVal lngCd As Long) As String
        Using cmd As New NpgsqlCommand("SELECT NAME FROM " & mstrTable & " WHERE " & mstrTable & " = @cd", mcnnMate)
            cmd.Parameters.AddWithValue("cd", lngCd)
            ' ExecuteScalar gives Nothing when there is no row and DBNull when NAME is null, and
            ' both become "". Only the first row is read.
            Dim objName As Object = cmd.ExecuteScalar()
            If objName Is Nothing OrElse IsDBNull(objName) Then
                Return ""
            End If
            Return CStr(objName)
        End Using
    End Function

    'コード順の一覧（CD, NAME）
    Public Function fnc一覧_get() As DataTable
        Dim dtb As New DataTable
        ' Aliases the code column as CD, so every master yields the same two columns, CD and NAME,
        ' for binding.
        Using adp As New NpgsqlDataAdapter("SELECT " & mstrTable & " AS CD, NAME FROM " & mstrTable & " ORDER BY " & mstrTable, mcnnMate)
            adp.Fill(dtb)
        End Using
        Return dtb
    End Function
End Class

''' <summary>
''' Subclasses only choose the table. The name lookup and the list come from clsMaster.
''' </summary>
Public Class clsTenpo
    Inherits clsMaster
    Public Sub New()
        mstrTable = "TENPO"
    End Sub
End Class

Public Class clsMaker
    Inherits clsMaster
    Public Sub New()
        mstrTable = "MAKER"
    End Sub
End Class

Public Class clsBumon
    Inherits clsMaster
    Public Sub New()
        mstrTable = "BUMON"
    End Sub
End Class

Public Class clsSiire
    Inherits clsMaster
    Public Sub New()
        mstrTable = "SIIRE"
    End Sub
End Class

'担当者マスター
Public Class clsTanto
    Inherits clsMaster
    ''' <summary>
    ''' Filled by fnc担当者_get. When no row is found, the previous values stay.
    ''' </summary>
    Public mstrNAME As String = ""
    Public mintLEVEL As Integer

    Public Sub New()
        mstrTable = "TANTO"
    End Sub

    '担当者取得　有ればTrue（名称、レベル）
    Public Function fnc担当者_get(ByVal lngTanto As Long) As Boolean
        Using cmd As New NpgsqlCommand("SELECT NAME, LEVEL FROM TANTO WHERE TANTO = @cd", mcnnMate)
            cmd.Parameters.AddWithValue("cd", lngTanto)
            Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                If rdr.Read() = False Then
                    Return False
                End If
                mstrNAME = rdr.GetString(0)
                mintLEVEL = rdr.GetInt32(1)
            End Using
        End Using
        Return True
    End Function
End Class

'分類・商品・商品変換（接続の保持のみ）
Public Class clsBunri
    ''' <summary>
    ''' Only holds a connection and a clsCommDB reference, and has no queries of its own.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB
End Class

Public Class clsSyohn
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB
    Public mintSyohnTenpoLock As Integer
End Class

Public Class clsSyohn_h
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB
End Class

'システムマスター
Public Class clsSystm
    Public mcnnMate As NpgsqlConnection
    Public Structure SYSTM
        Dim mintKAISYA As Integer
        Dim mintHAJIME As Integer          '期首月
        Dim mintSIME As Integer            '締日
    End Structure
    ''' <summary>
    ''' A single-element array used as one record. Set mintKAISYA before calling fncシステム_get.
    ''' </summary>
    Public mudtSYSTM(0) As SYSTM

    Public Sub subシステム_Clear_All()
        ' Resets every field, KAISYA included.
        mudtSYSTM(0) = New SYSTM
    End Sub

    '会社のシステム情報　有ればTrue
    Public Function fncシステム_get() As Boolean
        Using cmd As New NpgsqlCommand("SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = @k", mcnnMate)
            ' mintKAISYA is the only key, and HAJIME and SIME are read from the first matching
            ' row.
            cmd.Parameters.AddWithValue("k", mudtSYSTM(0).mintKAISYA)
            Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                If rdr.Read() = False Then
                    Return False
                End If
                mudtSYSTM(0).mintHAJIME = rdr.GetInt32(0)
                mudtSYSTM(0).mintSIME = rdr.GetInt32(1)
            End Using
        End Using
        Return True
    End Function
End Class

'その他名称マスター
Public Class clsSNAME
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB
    Public Structure SNAME
        Dim mintKAISYA As Integer
        Dim mintMAIN As Integer
        Dim mlngSUB As Long
        Dim mstrNAME As String
        Dim mdecVALUE1 As Decimal
    End Structure
    ''' <summary>
    ''' A single-element record: set KAISYA, MAIN and SUB, then call fncその他名_get, which fills NAME
    ''' and VALUE1.
    ''' </summary>
    Public mudtSNAME(0) As SNAME

    'KAISYA, MAIN, SUB の行　有ればTrue
    Public Function fncその他名_get() As Boolean
        Using cmd As New NpgsqlCommand("SELECT NAME, VALUE1 FROM SNAME WHERE KAISYA = @k AND MAIN = @m AND SUB = @s", mcnnMate)
            cmd.Parameters.AddWithValue("k", mudtSNAME(0).mintKAISYA)
            cmd.Parameters.AddWithValue("m", mudtSNAME(0).mintMAIN)
            cmd.Parameters.AddWithValue("s", mudtSNAME(0).mlngSUB)
            Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                If rdr.Read() = False Then
                    Return False
                End If
                mudtSNAME(0).mstrNAME = rdr.GetString(0)
                mudtSNAME(0).mdecVALUE1 = rdr.GetDecimal(1)
            End Using
        End Using
        Return True
    End Function
End Class
