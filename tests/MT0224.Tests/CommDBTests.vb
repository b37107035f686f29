Imports System.IO

''' <summary>
''' Tests in the "DB" collection run one after another in xUnit, so they can share the database and
''' globals.
''' </summary>
<Collection("DB")>
Public Class CommDBTests
    Public Sub New()
        ' xUnit builds a new instance for each test, so the INI globals are reset before every
        ' test.
        subIni_Reset()
    End Sub

    <Fact>
    Public Sub CsvWriteItem_CreatesThenAppends_InShiftJIS()
        Dim objCommDB As New clsCommDB
        objCommDB.mstrCSV_Write_File_Name = Path.Combine(Path.GetTempPath(), "mt0224_item.csv")
        ' The file is seeded with "old" so the first call (append False) must overwrite it rather
        ' than append.
        File.WriteAllText(objCommDB.mstrCSV_Write_File_Name, "old")
        Assert.True(objCommDB.pfcCSV_Write_Item(gstrPGMID, False, "店舗,1"))
        Assert.True(objCommDB.pfcCSV_Write_Item(gstrPGMID, True, "商品,2"))
        Assert.Equal(New String() {"店舗,1", "商品,2"}, File.ReadAllLines(objCommDB.mstrCSV_Write_File_Name, Text.Encoding.GetEncoding("Shift_JIS")))
        ' The folder does not exist, so the write fails and the call must return False.
        objCommDB.mstrCSV_Write_File_Name = Path.Combine(Path.GetTempPath(), "no_such_dir", "x.csv")
        Assert.False(objCommDB.pfcCSV_Write_Item(gstrPGMID, True, "x"))
    End Sub

    <Fact>
    Public Sub GetMsg_FoundAndNotFound()
        Dim objCommDB As New clsCommDB With {.mstrPATH = gstrTestDir}
        objCommDB.pfc共通開始(Nothing)
        Assert.True(objCommDB.pfcDBOpen())
        Assert.True(objCommDB.FncGET_MSG(15, 15))
        Assert.StartsWith("該当するデータがありません", objCommDB.mstrMsg_1)
        ' An unknown code returns False and leaves mstrMsg_1 empty.
        Assert.False(objCommDB.FncGET_MSG(999, 999))
        Assert.Equal("", objCommDB.mstrMsg_1)
        objCommDB.mcnnMate.Close()
    End Sub

    ''' <summary>
    ''' In the last case, 15 ≤ 30, so the range starts the day after February's clamped closing day
    ''' 28 (03/01) and ends on 03/30.
    ''' </summary>
    <Theory>
    <InlineData(20261216, 31, 20261201, 20261231)>
    <InlineData(20261216, 0, 20261201, 20261231)>
    <InlineData(20261216, 20, 20261121, 20261220)>
    <InlineData(20261221, 20, 20261221, 20270120)>
    <InlineData(20270315, 30, 20270301, 20270330)>
    Public Sub DateHelper_MonthRangeByClosingDay(ByVal intDate As Integer, ByVal int締日 As Integer, ByVal intFrom As Integer, ByVal intTo As Integer)
        Dim obj日付 As New cls日付管理 With {.mint締日 = int締日, .mintStartDate = intDate, .mintEndDate = intDate}
        Assert.True(obj日付.Fnc日付範囲取得())
        obj日付.Fnc年月範囲取得()
        Assert.Equal(intFrom, obj日付.mintStart月日付)
        Assert.Equal(intTo, obj日付.mintEnd月日付)
    End Sub

    <Fact>
    Public Sub DateHelper_RejectsBadDatesAndReversedRange()
        ' Month 13 fails parsing; the next line fails because the start comes after the end.
        Assert.False(New cls日付管理 With {.mintStartDate = 20261332, .mintEndDate = 20261231}.Fnc日付範囲取得())
        Assert.False(New cls日付管理 With {.mintStartDate = 20261231, .mintEndDate = 20261201}.Fnc日付範囲取得())
    End Sub
End Class
