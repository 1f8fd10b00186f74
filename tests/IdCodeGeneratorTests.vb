Imports MySql.Data.MySqlClient
Imports PosIdAndCode
Imports Xunit

' Each test gets a fresh database made from src/schema.sql on the server that POSIDANDCODE_TEST_DB
' names, by default the one that db.sh starts.
Public Class IdCodeGeneratorTests
    Implements IDisposable

    ''' <summary>
    ''' The connection string names a server but no database, because the constructor creates a
    ''' separate database for each test instance.
    ''' </summary>
    Private ReadOnly server As String = If(Environment.GetEnvironmentVariable("POSIDANDCODE_TEST_DB"),
        "Server=127.0.0.1;Port=3307;User ID=root")
    ''' <summary>
    ''' The "N" format gives 32 hex digits with no dashes, so the name can go unquoted into the
    ''' Create Database and Drop Database text below.
    ''' </summary>
    Private ReadOnly dbName As String = "test_" & Guid.NewGuid().ToString("N")
    Private ReadOnly cnn As MySqlConnection
    Private ReadOnly dbUtil As New POSMySQL.POSControl.CDBUtil

    Public Sub New()
        cnn = New MySqlConnection(server)
        cnn.Open()
        ' Create, Use and the whole schema go as one multi-statement batch, so every later command
        ' on this connection runs in the new database; schema.sql must be copied beside the test
        ' binaries.
        Put("Create Database " & dbName & "; Use " & dbName & "; " &
            IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "schema.sql")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The drop runs on the same connection, so it has to come before the connection is
        ' disposed.
        Put("Drop Database " & dbName)
        cnn.Dispose()
    End Sub

    ' Runs SQL with its values as @p0, @p1 and so on.
    Private Sub Put(ByVal sql As String, ByVal ParamArray values() As Object)
        Using cmd As New MySqlCommand(sql, cnn)
            ' Value i becomes @p{i}, so the order of the values must follow the numbering of the
            ' placeholders; with no values no parameters are added.
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' With this date the expected codes carry year 24 and month 03.
    ''' </summary>
    Private ReadOnly march2024 As New Date(2024, 3, 15)

#Region "  Jobs  "

    <Fact>
    Public Sub GetNewIDTakesMaxInsideTheRangeAndEndsItsTransaction()
        Put("Insert Into IDRange Values (@p0, @p1, @p2, @p3)", 3, 1, 1000, 1999)
        ' 2500 lies outside 1000–1999, so only 1000 and 1005 count and the next ID is 1005 + 1 =
        ' 1006.
        Put("Insert Into Products Values (@p0), (@p1), (@p2)", 1000, 1005, 2500)
        Assert.Equal(1006, IdCodeGenerator.GetNewID(dbUtil, cnn, 1, IdCodeGenerator.IDRangeType.Products))
        ' BeginTransaction throws while another transaction is open on the connection, so this
        ' line passing shows GetNewID ended its own transaction.
        cnn.BeginTransaction().Rollback()
    End Sub

    <Fact>
    Public Sub GetNewIDInTheCallersTransactionLeavesItOpen()
        Put("Insert Into IDRange Values (@p0, @p1, @p2, @p3)", 3, 1, 1000, 1999)
        Dim trans = cnn.BeginTransaction()
        Put("Insert Into Products Values (@p0)", 1005)
        ' Row 1005 exists only inside trans, so getting 1006 shows GetNewID read within the
        ' caller's transaction.
        Assert.Equal(1006, IdCodeGenerator.GetNewID(dbUtil, cnn, trans, 1, IdCodeGenerator.IDRangeType.Products))
        trans.Rollback()
        ' After the rollback the range is empty again, so the next ID falls back to its minimum,
        ' 1000.
        Assert.Equal(1000, IdCodeGenerator.GetNewID(dbUtil, cnn, 1, IdCodeGenerator.IDRangeType.Products))
    End Sub

    <Fact>
    Public Sub GetMemberCodeSettingDetailReadsPropertyOrGivesDefaults()
        ' With no Property row, the defaults are expected: Manual, NoReset and 0 digits.
        Dim empty = IdCodeGenerator.GetMemberCodeSettingDetail(dbUtil, cnn)
        Assert.Equal(IdCodeGenerator.CodeSettingType.Manual, empty.MemberCodeSetting)
        Assert.Equal(IdCodeGenerator.CodeResetType.NoReset, empty.MemberResetCodeType)
        Assert.Equal(0, empty.NoDigit)
        ' The assertions below give the Property column order: code setting, digit count, reset
        ' type, then year setting.
        Put("Insert Into Property Values (@p0, @p1, @p2, @p3)", 1, 5, 1, 1)
        Dim setting = IdCodeGenerator.GetMemberCodeSettingDetail(dbUtil, cnn)
        Assert.Equal(IdCodeGenerator.CodeSettingType.YearMonth, setting.MemberCodeSetting)
        Assert.Equal(5, setting.NoDigit)
        Assert.Equal(IdCodeGenerator.CodeResetType.ResetEveryMonth, setting.MemberResetCodeType)
        Assert.Equal(1, setting.MemberCodeYearSetting)
    End Sub

    <Fact>
    Public Sub AutoCreateNewMemberCodeBuildsGroupPeriodAndCounter()
        Put("Insert Into Property Values (@p0, @p1, @p2, @p3)", 1, 5, 1, 0)
        Put("Insert Into MemberGroup Values (@p0, @p1)", 1, "G1")
        ' The code is built as group code G1, year 24, month 03, then the counter padded to 5
        ' digits; no recorded counter gives 1.
        Assert.Equal("G1240300001", IdCodeGenerator.AutoCreateNewMemberCode(dbUtil, cnn, 1, 0, march2024))
        ' These MaxMemberCode values are group 1, month 3, year 2024 and a highest counter of 41,
        ' so the next counter is 42.
        Put("Insert Into MaxMemberCode Values (@p0, @p1, @p2, @p3)", 1, 3, 2024, 41)
        Assert.Equal("G1240300042", IdCodeGenerator.AutoCreateNewMemberCode(dbUtil, cnn, 1, 0, march2024))
    End Sub

    <Fact>
    Public Sub InsertUpdateMaxMemberCodeRecordsTheCounterOfTheCode()
        Put("Insert Into Property Values (@p0, @p1, @p2, @p3)", 1, 5, 1, 0)
        Put("Insert Into MemberGroup Values (@p0, @p1)", 1, "G1")
        ' Only the last 5 characters, 00042, are kept, and the value 42 is stored under March 2024
        ' for group 1, so the next code is 43.
        IdCodeGenerator.InsertUpdateMaxMemberCode(dbUtil, cnn, 1, 0, "G1240300042", march2024)
        Dim row = dbUtil.List("Select * From MaxMemberCode", cnn).Rows(0)
        Assert.Equal({1, 3, 2024, 42}, row.ItemArray)
        Assert.Equal("G1240300043", IdCodeGenerator.AutoCreateNewMemberCode(dbUtil, cnn, 1, 0, march2024))
    End Sub

    <Fact>
    Public Sub ListCodeSettingTypeGivesTheShippedRows()
        ' The rows come from schema.sql; each row's ID must match the enum value named by its
        ' text, so the table and CodeSettingType have to change together.
        Dim dt = IdCodeGenerator.ListCodeSettingType(dbUtil, cnn)
        Assert.Equal(7, dt.Rows.Count)
        For Each r As DataRow In dt.Rows
            Assert.Equal([Enum].GetName(GetType(IdCodeGenerator.CodeSettingType), r(0)), CStr(r(1)))
        Next
    End Sub

    <Fact>
    Public Sub ListCodeResettTypeGivesTheShippedRows()
        ' This is the same check for CodeResetType, with its 3 rows.
        Dim dt = IdCodeGenerator.ListCodeResettType(dbUtil, cnn)
        Assert.Equal(3, dt.Rows.Count)
        For Each r As DataRow In dt.Rows
            Assert.Equal([Enum].GetName(GetType(IdCodeGenerator.CodeResetType), r(0)), CStr(r(1)))
        Next
    End Sub

    <Fact>
    Public Sub GetMemberFrontAddDataListGivesFieldsInIDOrder()
        ' The pairs are (ID, flag): (3,1), (1,0), (2,2); ID 2 has flag 2 and still comes back not
        ' required, so only 1 counts as required.
        Put("Insert Into MemberFrontAddData Values (@p0, @p1), (@p2, @p3), (@p4, @p5)", 3, 1, 1, 0, 2, 2)
        Dim fields = IdCodeGenerator.GetMemberFrontAddDataList(dbUtil, cnn)
        Assert.Equal({1, 2, 3}, fields.Select(Function(f) f.FrontAddType))
        Assert.Equal({False, False, True}, fields.Select(Function(f) f.IsRequire))
    End Sub

    <Fact>
    Public Sub GetMemberFrontUDDDataListLeavesOutDeletedAndSorts()
        ' Field 3, "Gone", has its last column set to 1, and field 2 has a NULL name.
        Put("Insert Into UserDefineData Values (@p0, @p1, 4, 0), (@p2, @p3, 1, 0), (@p4, @p5, 1, 1), (@p6, @p7, 1, 0)",
            1, "Color", 4, "Size", 3, "Gone", 2, DBNull.Value)
        Put("Insert Into MemberFrontUDD Values (@p0, @p1, @p2), (@p3, @p4, @p5), (@p6, @p7, @p8), (@p9, @p10, @p11)",
            1, 2, 1, 4, 1, 0, 3, 0, 1, 2, 1, 0)
        Dim fields = IdCodeGenerator.GetMemberFrontUDDDataList(dbUtil, cnn)
        ' Field 3 is left out even though MemberFrontUDD lists it. Fields 2 and 4 share sort value
        ' 1 and come in ID order, and field 1 comes last with sort value 2.
        Assert.Equal({2, 4, 1}, fields.Select(Function(f) f.UDDID))
        ' The NULL name of field 2 comes back as an empty string.
        Assert.Equal({"", "Size", "Color"}, fields.Select(Function(f) f.UDDName))
        Assert.Equal({False, False, True}, fields.Select(Function(f) f.IsRequire))
    End Sub

    <Fact>
    Public Sub GetMemberUDDOptionGivesOneFieldsOptionsByName()
        Put("Insert Into UserDefineOption Values (@p0, @p1, @p2), (@p3, @p4, @p5), (@p6, @p7, @p8)",
            1, 1, "Red", 2, 1, "Blue", 3, 2, "Big")
        Dim dt = IdCodeGenerator.GetMemberUDDOption(dbUtil, cnn, 1)
        ' Only field 1's options are returned, sorted by name, so Blue comes before Red even
        ' though Red has the lower ID; Big belongs to field 2 and is left out.
        Assert.Equal({"Blue", "Red"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("OptionName")))
    End Sub

#End Region

#Region "  ID range  "

    <Fact>
    Public Sub GetNewIDStartsAnEmptyRangeAtMinIDOrAt1()
        ' With no IDRange row at all, the first ID is 1.
        Assert.Equal(1, IdCodeGenerator.GetNewID(dbUtil, cnn, 1, IdCodeGenerator.IDRangeType.Products))
        Put("Insert Into IDRange Values (@p0, @p1, @p2, @p3)", 3, 1, 1000, 1999)
        Assert.Equal(1000, IdCodeGenerator.GetNewID(dbUtil, cnn, 1, IdCodeGenerator.IDRangeType.Products))
    End Sub

    <Fact>
    Public Sub GetNewIDGivesMinus1ForAUsedUpRange()
        Put("Insert Into IDRange Values (@p0, @p1, @p2, @p3)", 3, 1, 1000, 1999)
        Put("Insert Into Products Values (@p0)", 1999)
        ' 1999 is the top of the range and is already used, so the next ID would be 2000, which is
        ' out of range and gives -1.
        Assert.Equal(-1, IdCodeGenerator.GetNewID(dbUtil, cnn, 1, IdCodeGenerator.IDRangeType.Products))
    End Sub

    <Fact>
    Public Sub GetNewIDFallsBackToLevel0ForLevel1Only()
        ' There is only a level-0 range. Level 1 falls back to it and gets 1000, while level 2
        ' does not and starts at 1 as if no range existed.
        Put("Insert Into IDRange Values (@p0, @p1, @p2, @p3)", 3, 0, 1000, 1999)
        Assert.Equal(1000, IdCodeGenerator.GetNewID(dbUtil, cnn, 1, IdCodeGenerator.IDRangeType.Products))
        Assert.Equal(1, IdCodeGenerator.GetNewID(dbUtil, cnn, 2, IdCodeGenerator.IDRangeType.Products))
    End Sub

    <Fact>
    Public Sub GetNewIDGivesMinus1AndRollsBackWhenAQueryFails()
        Put("Drop Table Products")
        ' The failing query comes back as -1 instead of an exception.
        Assert.Equal(-1, IdCodeGenerator.GetNewID(dbUtil, cnn, 1, IdCodeGenerator.IDRangeType.Products))
        ' This BeginTransaction would throw if the failed call had left its transaction open.
        cnn.BeginTransaction().Rollback()
    End Sub

#End Region

#Region "  Code layout  "

    <Theory>
    <InlineData(IdCodeGenerator.CodeSettingType.MonthYear, "G1032400001")>
    <InlineData(IdCodeGenerator.CodeSettingType.YearOnly, "G12400001")>
    <InlineData(IdCodeGenerator.CodeSettingType.NoYearMonth, "G100001")>
    Public Sub AutoCreateNewMemberCodeLaysOutThePeriod(setting As Integer, expected As String)
        Put("Insert Into Property Values (@p0, @p1, @p2, @p3)", setting, 5, 0, 0)
        Put("Insert Into MemberGroup Values (@p0, @p1)", 1, "G1")
        Assert.Equal(expected, IdCodeGenerator.AutoCreateNewMemberCode(dbUtil, cnn, 1, 0, march2024))
    End Sub

    <Fact>
    Public Sub AutoCreateNewMemberCodeWithShopCodeUsesTheShop()
        Put("Insert Into Property Values (@p0, @p1, @p2, @p3)", 5, 5, 0, 0)
        Put("Insert Into MemberGroup Values (@p0, @p1)", 1, "G1")
        Put("Insert Into ProductLevel Values (@p0, @p1)", 7, "S7")
        Put("Insert Into MaxMemberCode Values (@p0, 0, 0, @p1), (@p2, 0, 0, @p3)", 1, 99, 7, 9)
        ' The expected code uses shop 7's code S7 instead of G1. Its counter comes from shop 7's
        ' row (9, so 00010), not group 1's 99.
        Assert.Equal("S700010", IdCodeGenerator.AutoCreateNewMemberCode(dbUtil, cnn, 1, 7, march2024))
    End Sub

    <Fact>
    Public Sub AutoCreateNewMemberCodeWithYearSetting1ShiftsOnlyThePrintedYear()
        Put("Insert Into Property Values (@p0, @p1, @p2, @p3)", 1, 5, 1, 1)
        Put("Insert Into MemberGroup Values (@p0, @p1)", 1, "G1")
        Put("Insert Into MaxMemberCode Values (@p0, @p1, @p2, @p3)", 1, 3, 2024, 41)
        ' Year setting 1 changes the printed year from 24 to 67, but the counter is still looked
        ' up under 2024, so 41 becomes 42.
        Assert.Equal("G1670300042", IdCodeGenerator.AutoCreateNewMemberCode(dbUtil, cnn, 1, 0, march2024))
    End Sub

    <Fact>
    Public Sub AutoCreateNewMemberCodeWithNullGroupCodeHasNoPrefixAndKeepsALongCounter()
        Put("Insert Into Property Values (@p0, @p1, @p2, @p3)", 1, 5, 1, 0)
        Put("Insert Into MemberGroup Values (@p0, @p1)", 1, DBNull.Value)
        Put("Insert Into MaxMemberCode Values (@p0, @p1, @p2, @p3)", 1, 3, 2024, 123455)
        ' A NULL group code gives no prefix at all. The 6-digit counter 123456 is kept whole, not
        ' cut to NoDigit 5, so the code is 24 + 03 + 123456.
        Assert.Equal("2403123456", IdCodeGenerator.AutoCreateNewMemberCode(dbUtil, cnn, 1, 0, march2024))
    End Sub

#End Region

#Region "  Counter keys and recording  "

    <Theory>
    <InlineData(IdCodeGenerator.CodeResetType.NoReset)>
    <InlineData(IdCodeGenerator.CodeResetType.ResetEveryYear)>
    Public Sub AutoCreateNewMemberCodeReadsTheRecordedCounter(reset As Integer)
        Put("Insert Into Property Values (@p0, @p1, @p2, @p3)", 4, 5, reset, 0)
        Put("Insert Into MemberGroup Values (@p0, @p1)", 1, "G1")
        IdCodeGenerator.InsertUpdateMaxMemberCode(dbUtil, cnn, 1, 0, "G100042", march2024)
        ' Under both reset types, the counter recorded for this date must be found again by the
        ' next call, so 42 becomes 43; codes in this layout carry no period, as G100042 shows.
        Assert.Equal("G100043", IdCodeGenerator.AutoCreateNewMemberCode(dbUtil, cnn, 1, 0, march2024))
    End Sub

    <Fact>
    Public Sub InsertUpdateMaxMemberCodeOnlyRaisesTheMaximum()
        Put("Insert Into Property Values (@p0, @p1, @p2, @p3)", 1, 5, 1, 0)
        Put("Insert Into MaxMemberCode Values (@p0, @p1, @p2, @p3)", 1, 3, 2024, 42)
        ' The code holds 7, which is below the stored 42, so the row keeps 42.
        IdCodeGenerator.InsertUpdateMaxMemberCode(dbUtil, cnn, 1, 0, "G1240300007", march2024)
        Assert.Equal(42, dbUtil.List("Select MaxCodeNumber From MaxMemberCode", cnn).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub InsertUpdateMaxMemberCodeRecordsNothingForManual()
        Put("Insert Into Property Values (@p0, @p1, @p2, @p3)", 0, 5, 0, 0)
        ' Under the Manual setting, no row is written at all.
        IdCodeGenerator.InsertUpdateMaxMemberCode(dbUtil, cnn, 1, 0, "G100042", march2024)
        Assert.Equal(0, dbUtil.List("Select * From MaxMemberCode", cnn).Rows.Count)
    End Sub

    ' A code that is only the counter, as a group with a NULL code gives, is recorded too.
    <Theory>
    <InlineData("00042", 42)>
    <InlineData("0042", 0)>
    <InlineData("G10004A", 0)>
    Public Sub InsertUpdateMaxMemberCodeRecordsTheLastNoDigitCharactersOr0(code As String, expected As Integer)
        Put("Insert Into Property Values (@p0, @p1, @p2, @p3)", 4, 5, 0, 0)
        IdCodeGenerator.InsertUpdateMaxMemberCode(dbUtil, cnn, 1, 0, code, march2024)
        ' A row is written even when the value is 0. "00042" gives 42, while "0042" is shorter
        ' than 5 digits and "0004A" is not a number, so both record 0.
        Assert.Equal(expected, dbUtil.List("Select MaxCodeNumber From MaxMemberCode", cnn).Rows(0)(0))
    End Sub

#End Region

End Class
