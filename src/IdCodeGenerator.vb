' Hands out new numeric IDs and member codes for a point-of-sale database, and reads the settings
' behind member sign-up forms. GetNewID picks the next key for an entity table inside a row of
' IDRange. If the caller passes no transaction, the two-argument form wraps the work in one.
' Member codes are built in two steps. AutoCreateNewMemberCode only reads the MaxMemberCode
' counter to propose a code. InsertUpdateMaxMemberCode must be called afterwards with the code
' actually used, because it is the only place the counter moves forward. The remaining regions
' turn the MemberFrontAddData and MemberFrontUDD tables into lists of small data objects.
Imports MySql.Data.MySqlClient
Imports POSMySQL
Public Class IdCodeGenerator

    ''' <summary>
    ''' Each value is matched in GetNewID to a table, its key column and an IDRangeTypeID used to
    ''' look up limits in IDRange.
    ''' </summary>
    Public Enum IDRangeType
        ProductGroup
        ProductDept
        Products
        MemberGroup
        Members
        StaffRole
        Staffs
        ComputerName
        MaterialGroup
        MaterialDept
        Materials
        UnitLarge
        UnitSmall
        UnitRatio
        Vendor
        ProductPriceUsingProduct
    End Enum


    ''' <summary>
    ''' Runs the transactional overload inside its own Serializable transaction on objCnn and
    ''' commits on success. Any exception rolls back and returns -1. The inner overload also returns
    ''' -1 when the range is full, so callers see both cases as -1.
    ''' </summary>
    Public Shared Function GetNewID(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal productLevelID As Integer, ByVal IDType As IDRangeType) As Integer

        Dim objTrans As MySql.Data.MySqlClient.MySqlTransaction
        objTrans = objCnn.BeginTransaction(IsolationLevel.Serializable)

        Dim newID As Integer
        Try

            newID = GetNewID(dbUtil, objCnn, objTrans, productLevelID, IDType)
            objTrans.Commit()


        Catch ex As Exception
            objTrans.Rollback()
            Return -1
        End Try

        Return newID

    End Function

    ''' <summary>
    ''' Finds the next free ID as Max(key)+1, counting only keys inside the MinID..MaxID window from
    ''' IDRange. Worked example: MinID 1000, MaxID 1999 and a current max of 1500 give 1501. If no
    ''' row lies in the window, the result is 1000. If 1999 is already taken, the result is -1.
    ''' Without an IDRange row the whole table is used, and an empty table gives 1.
    ''' </summary>
    Public Shared Function GetNewID(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal productLevelID As Integer, ByVal IDType As IDRangeType) As Integer


        Dim dt As DataTable
        Dim maxID As Integer
        Dim minID As Integer
        Dim queryStatement As String
        Dim queryField As String
        Dim paramString As String
        Dim sqlString As String
        Dim rangeTypeID As Integer

        Select Case IDType
            Case IDRangeType.ProductGroup
                queryStatement = "Select Max(ProductGroupID) + 1 as NewID From ProductGroup "
                queryField = "ProductGroupID"
                rangeTypeID = 1
            Case IDRangeType.ProductDept
                queryStatement = "Select Max(ProductDeptID) + 1 as NewID From ProductDept "
                queryField = "ProductDeptID"
                rangeTypeID = 2
            Case IDRangeType.Products
                queryStatement = "Select Max(ProductID) + 1 as NewID From Products "
                queryField = "ProductID"
                rangeTypeID = 3
            Case IDRangeType.MemberGroup
                queryStatement = "Select Max(MemberGroupID) + 1 as NewID From MemberGroup "
                queryField = "MemberGroupID"
                rangeTypeID = 4
            Case IDRangeType.Members
                queryStatement = "Select Max(MemberID) + 1 as NewID From Members "
                queryField = "MemberID"
                rangeTypeID = 5
            Case IDRangeType.StaffRole
                queryStatement = "Select Max(StaffRoleID) + 1 as NewID From StaffRole "
                queryField = "StaffRoleID"
                rangeTypeID = 6
            Case IDRangeType.Staffs
                queryStatement = "Select Max(StaffID) + 1 as NewID From Staffs "
                queryField = "StaffID"
                rangeTypeID = 7
            Case IDRangeType.ComputerName
                queryStatement = "Select Max(ComputerID) + 1 as NewID From ComputerName "
                queryField = "ComputerID"
                rangeTypeID = 8
            Case IDRangeType.MaterialGroup
                queryStatement = "Select Max(MaterialGroupID) + 1 as NewID From MaterialGroup "
                queryField = "MaterialGroupID"
                rangeTypeID = 9
            Case IDRangeType.MaterialDept
                queryStatement = "Select Max(MaterialDeptID) + 1 as NewID From MaterialDept "
                queryField = "MaterialDeptID"
                rangeTypeID = 10
            Case IDRangeType.Materials
                queryStatement = "Select Max(MaterialID) + 1 as NewID From Materials "
                queryField = "MaterialID"
                rangeTypeID = 11
            Case IDRangeType.UnitLarge
                queryStatement = "Select Max(UnitLargeID) + 1 as NewID From UnitLarge "
                queryField = "UnitLargeID"
                rangeTypeID = 12
            Case IDRangeType.UnitRatio
                queryStatement = "Select Max(UnitID) + 1 as NewID From UnitRatio "
                queryField = "UnitID"
                rangeTypeID = 13
            Case IDRangeType.UnitSmall
                queryStatement = "Select Max(UnitSmallID) + 1 as NewID From UnitSmall "
                queryField = "UnitSmallID"
                rangeTypeID = 14
            Case IDRangeType.Vendor
                queryStatement = "Select Max(VendorID) + 1 as NewID From Vendors "
                queryField = "VendorID"
                rangeTypeID = 15
            ' Shares IDRangeTypeID 1 with ProductGroup, so both take their limits from the same
            ' IDRange row.
            Case IDRangeType.ProductPriceUsingProduct
                queryStatement = "Select Max(ProductPriceID) + 1 as NewID From ProductPrice "
                queryField = "ProductPriceID"
                rangeTypeID = 1
            Case Else
                queryStatement = ""
                queryField = ""
        End Select

        'Get RangeID
        sqlString = "Select * From IDRange Where IDRangeTypeID = " & rangeTypeID & " AND ProductLevelID = " & productLevelID

        dt = dbUtil.List(sqlString, objCnn, objTrans)

        ' For shop level 1 only, a missing level-specific range falls back to the level-0 row.
        ' Other levels with no row run unbounded.
        If dt.Rows.Count = 0 And productLevelID = 1 Then

            sqlString = "Select * From IDRange Where IDRangeTypeID = " & rangeTypeID & " AND ProductLevelID = 0 "

            dt = dbUtil.List(sqlString, objCnn, objTrans)

        End If



        ' -1 marks a missing bound, so MinID or MaxID stored as -1 in IDRange is also treated as
        ' no limit on that side.
        If dt.Rows.Count = 0 Then
            maxID = -1
            minID = -1
        Else
            maxID = CInt(dt.Rows(0).Item("MaxID"))
            minID = CInt(dt.Rows(0).Item("MinID"))
        End If

        ' Builds the WHERE clause from whichever bounds exist. Example: with only MaxID 500 it
        ' becomes " Where ProductID <= 500".
        If minID <> -1 Then
            paramString = " Where " & queryField & " >= " & minID
        Else
            paramString = ""
        End If

        If maxID <> -1 Then
            If paramString <> "" Then
                paramString = paramString & " AND " & queryField & " <= " & maxID
            Else
                paramString = " Where " & queryField & " <= " & maxID
            End If

        End If

        queryStatement = queryStatement & paramString

        dt = dbUtil.List(queryStatement, objCnn, objTrans)

        ' Max over zero rows comes back as DBNull, which is how an empty window is detected.
        If Not IsDBNull(dt.Rows(0).Item("NewID")) Then

            Dim newID As Integer
            newID = CInt(dt.Rows(0).Item("NewID"))

            If maxID = -1 Then
                Return newID
            Else

                ' Max+1 past the upper bound means the window is used up, and -1 is returned
                ' instead of an ID outside the range.
                If newID > maxID Then
                    Return -1
                Else
                    Return newID
                End If

            End If


        Else
            ' An empty window starts at its lower bound, or at 1 when there is none.
            If minID = -1 Then
                Return 1
            Else
                Return minID
            End If
        End If

    End Function


#Region "  Member Auto Code     "


    ''' <summary>
    ''' Manual and ManualAllInteger are never generated or counted. The other values set the middle
    ''' part of a generated code. NewMemberCodeSetting maps stored values 1 to 6 onto these, and
    ''' anything else becomes Manual.
    ''' </summary>
    Public Enum CodeSettingType
        Manual
        YearMonth
        MonthYear
        YearOnly
        NoYearMonth
        ShopCode
        ManualAllInteger
    End Enum

    ''' <summary>
    ''' Chooses which MaxMemberCode row holds the counter: one row overall, one per month, or one
    ''' per year.
    ''' </summary>
    Public Enum CodeResetType
        NoReset
        ResetEveryMonth
        ResetEveryYear
    End Enum

    ''' <summary>
    ''' Settings for member codes, read from the first row of Property. NoDigit is the counter's
    ''' minimum width, both when padding and when parsing a code back.
    ''' </summary>
    Public Class MemberCodeSetting_Data
        Public MemberResetCodeType As CodeResetType
        Public MemberCodeSetting As CodeSettingType
        Public MemberCodeYearSetting As Integer
        Public NoDigit As Integer

        ''' <summary>
        ''' Unknown setting or reset numbers fall back to Manual and NoReset. MemberCodeDigit and
        ''' MemberCodeYearSetting are converted directly with CInt.
        ''' </summary>
        Public Shared Function NewMemberCodeSetting(ByVal rCodeSetting As DataRow) As MemberCodeSetting_Data
            Dim getclass As New MemberCodeSetting_Data

            getclass.NoDigit = CInt(rCodeSetting("MemberCodeDigit"))

            getclass.MemberCodeYearSetting = CInt(rCodeSetting("MemberCodeYearSetting"))


            Dim codeSetting As Object
            codeSetting = rCodeSetting("MemberCodeSettingType")
            Select Case codeSetting
                Case 1
                    getclass.MemberCodeSetting = CodeSettingType.YearMonth
                Case 2
                    getclass.MemberCodeSetting = CodeSettingType.MonthYear
                Case 3
                    getclass.MemberCodeSetting = CodeSettingType.YearOnly
                Case 4
                    getclass.MemberCodeSetting = CodeSettingType.NoYearMonth
                Case 5
                    getclass.MemberCodeSetting = CodeSettingType.ShopCode
                Case 6
                    getclass.MemberCodeSetting = CodeSettingType.ManualAllInteger
                Case Else
                    getclass.MemberCodeSetting = CodeSettingType.Manual
            End Select


            Dim resetCodeSetting As Object
            resetCodeSetting = rCodeSetting("MemberCodeResetType")
            Select Case resetCodeSetting
                Case 0
                    getclass.MemberResetCodeType = CodeResetType.NoReset
                Case 1
                    getclass.MemberResetCodeType = CodeResetType.ResetEveryMonth
                Case 2
                    getclass.MemberResetCodeType = CodeResetType.ResetEveryYear
                Case Else
                    getclass.MemberResetCodeType = CodeResetType.NoReset
            End Select

            Return getclass

        End Function

    End Class
    ''' <summary>
    ''' Same Property query as the overload below, run inside the caller's transaction. Callers read
    ''' only the first row.
    ''' </summary>
    Private Shared Function GetAutoMemberCodeProperty(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, _
                                                ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction) As DataTable

        Dim dt As DataTable

        Dim sqlString As String

        sqlString = "Select  MemberCodeSettingType, MemberCodeDigit, MemberCodeResetType, " & _
                "MemberCodeYearSetting From Property "

        dt = dbUtil.List(sqlString, objCnn, objTrans)


        Return dt

    End Function
    Private Shared Function GetAutoMemberCodeProperty(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, _
                                               ByVal objCnn As MySqlConnection) As DataTable

        Dim dt As DataTable
        Dim sqlString As String

        sqlString = "Select MemberCodeSettingType, MemberCodeDigit, MemberCodeResetType, " & _
              "MemberCodeYearSetting From Property "
        dt = dbUtil.List(sqlString, objCnn)

        Return dt
    End Function

    ''' <summary>
    ''' With no Property row, the result is a new object with default fields: Manual, NoReset,
    ''' NoDigit 0 and year setting 0.
    ''' </summary>
    Public Shared Function GetMemberCodeSettingDetail(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection) As MemberCodeSetting_Data
        Dim dt As DataTable = GetAutoMemberCodeProperty(dbUtil, objCnn)
        If dt.Rows.Count = 0 Then Return New MemberCodeSetting_Data
        Return MemberCodeSetting_Data.NewMemberCodeSetting(dt.Rows(0))

    End Function

    ''' <summary>
    ''' Builds prefix + date part + zero-padded counter. Example: group code "G1", YearMonth, a date
    ''' in March 2024, year setting 0 and next counter 42 with NoDigit 5 give "G1" + "2403" +
    ''' "00042". The counter is only read, so two calls with nothing recorded in between return the
    ''' same code. Returns "" when Property has no row.
    ''' </summary>
    Public Shared Function AutoCreateNewMemberCode(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, _
                ByVal objCnn As MySqlConnection, ByVal memberGroupID As Integer, ByVal shopID As Integer, ByVal inputDate As Date) As String


        Dim dt As DataTable
        dt = GetAutoMemberCodeProperty(dbUtil, objCnn)


        If dt.Rows.Count = 0 Then Return ""


        Dim codeSetting As MemberCodeSetting_Data
        codeSetting = MemberCodeSetting_Data.NewMemberCodeSetting(dt.Rows(0))


        Dim inputYear As Integer
        Dim inputAlternateYear As Integer
        Dim strShopCode As String
        Dim sql As String
        Dim dt2 As DataTable
        ' ShopCode takes its prefix from the shop's ProductLevelCode. Every other setting uses the
        ' member group's code. A null code gives an empty prefix.
        If codeSetting.MemberCodeSetting = CodeSettingType.ShopCode Then
            sql = "Select ProductLevelCode From ProductLevel Where ProductLevelID = " & shopID
            dt2 = dbUtil.List(sql, objCnn)
            If Not IsDBNull(dt2.Rows(0).Item("ProductLevelCode")) Then
                strShopCode = CStr(dt2.Rows(0).Item("ProductLevelCode"))
            Else
                strShopCode = ""
            End If

        Else
            sql = "Select MemberGroupCode From MemberGroup Where MemberGroupID = " & memberGroupID
            dt2 = dbUtil.List(sql, objCnn)
            If Not IsDBNull(dt2.Rows(0).Item("MemberGroupCode")) Then
                strShopCode = CStr(dt2.Rows(0).Item("MemberGroupCode"))
            Else
                strShopCode = ""
            End If
        End If

        Dim ci As System.Globalization.CultureInfo
        ci = System.Globalization.CultureInfo.InvariantCulture
        ' The year is formatted with the invariant culture so the four digits do not depend on the
        ' machine's calendar. inputAlternateYear keeps this value for the counter lookup.
        inputYear = CInt(inputDate.ToString("yyyy", ci))
        inputAlternateYear = inputYear
        ' Year setting 1 adds 543 to the year shown in the code, for example 2024 becomes 2567.
        ' The counter rows still use the year before this offset.
        If codeSetting.MemberCodeYearSetting = 1 Then
            inputYear = inputYear + 543
        End If

        Dim inputYearMonth As String
        inputYearMonth = CStr(inputYear)
        ' Mid from Len-1 keeps the last two digits, so 2024 gives "24".
        If inputYear > 99 Then
            inputYearMonth = Mid(inputYearMonth, Len(inputYearMonth) - 1)
        End If


        Select Case codeSetting.MemberCodeSetting
            Case CodeSettingType.YearMonth
                ' Pads the month to two digits so YearMonth codes keep a fixed width: March 2024
                ' gives "2403", December gives "2412".
                If Month(inputDate) < 10 Then
                    inputYearMonth = inputYearMonth & "0" & Month(inputDate)
                Else
                    inputYearMonth = inputYearMonth & Month(inputDate)
                End If

            Case CodeSettingType.MonthYear
                If Month(inputDate) < 10 Then
                    inputYearMonth = "0" & Month(inputDate) & inputYearMonth
                Else
                    inputYearMonth = Month(inputDate) & inputYearMonth
                End If


            ' YearOnly keeps just the two-digit year. NoYearMonth and ShopCode drop the date part
            ' entirely. Manual settings keep the year too, but InsertUpdateMaxMemberCode never
            ' records them.
            Case CodeSettingType.YearOnly
            Case CodeSettingType.NoYearMonth
                inputYearMonth = ""
            Case CodeSettingType.ShopCode
                inputYearMonth = ""
                memberGroupID = 0

        End Select

        Dim codeNumber As String
        ' The counter is keyed by shop for ShopCode and by member group otherwise, the same choice
        ' InsertUpdateMaxMemberCode makes when it stores the counter.
        If codeSetting.MemberCodeSetting = CodeSettingType.ShopCode Then
            codeNumber = CStr(GetNextMaxMemberCode(dbUtil, objCnn, codeSetting.MemberResetCodeType, inputAlternateYear, Month(inputDate), shopID))
        Else
            codeNumber = CStr(GetNextMaxMemberCode(dbUtil, objCnn, codeSetting.MemberResetCodeType, inputAlternateYear, Month(inputDate), memberGroupID))
        End If

        ' Padding only adds zeros on the left. A counter already wider than NoDigit is kept whole,
        ' so the code grows longer.
        While Len(codeNumber) < codeSetting.NoDigit

            codeNumber = "0" & codeNumber

        End While

        Return strShopCode & inputYearMonth & codeNumber

    End Function
    ''' <summary>
    ''' Returns the stored MaxCodeNumber + 1 for the row picked by the reset type, or 1 when no row
    ''' exists yet. NoReset and ResetEveryYear use 0 as the month, and NoReset uses 0 as the year
    ''' too, matching the keys InsertUpdateMaxMemberCode writes.
    ''' </summary>
    Private Shared Function GetNextMaxMemberCode(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, _
            ByVal objCnn As MySqlConnection, ByVal memberResetType As CodeResetType, _
            ByVal memberYear As Integer, ByVal memberMonth As Integer, _
            ByVal groupID As Integer) As Integer
        Dim dt As DataTable

        Dim sqlString As String
        Select Case memberResetType
            Case CodeResetType.NoReset
                sqlString = "Select * From MaxMemberCode Where MemberGroupID = " & groupID & _
                    " AND MemberMonth = 0 AND MemberYear = 0 "

            Case CodeResetType.ResetEveryMonth
                sqlString = "Select * From MaxMemberCode Where MemberGroupID = " & _
                    groupID & " AND MemberMonth = " & memberMonth & " AND  MemberYear = " & memberYear

            Case CodeResetType.ResetEveryYear
                sqlString = "Select * From MaxMemberCode Where MemberGroupID = " & groupID & _
                      " AND MemberMonth = 0 AND MemberYear = " & memberYear
            Case Else
                sqlString = ""
        End Select


        dt = dbUtil.List(sqlString, objCnn)

        If dt.Rows.Count = 0 Then
            Return 1
        Else
            Return CInt(dt.Rows(0).Item("MaxCodeNumber") + 1)
        End If

    End Function


    ''' <summary>
    ''' Records the counter found in a saved member code so the next generated code goes past it.
    ''' Manual settings and a missing Property row do nothing. The return value is always 0.
    ''' </summary>
    Public Shared Function InsertUpdateMaxMemberCode(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, _
            ByVal objCnn As MySqlConnection, ByVal memberGroupID As Integer, ByVal shopID As Integer, _
            ByVal memberCode As String, ByVal inputDate As Date) As Integer
        Dim codeNumber As Integer
        Dim memberMonth As Integer
        Dim memberYear As Integer
        Dim resetOk As Integer
        Dim groupID As Integer
        Dim dt As DataTable
        Dim codeSetting As MemberCodeSetting_Data
        Dim ex As Exception

        Dim dt2 As DataTable = GetAutoMemberCodeProperty(dbUtil, objCnn)
        If dt2.Rows.Count = 0 Then Return 0
        codeSetting = MemberCodeSetting_Data.NewMemberCodeSetting(dt2.Rows(0))

        Select Case codeSetting.MemberCodeSetting
            Case CodeSettingType.Manual, CodeSettingType.ManualAllInteger
                Return 0
            Case CodeSettingType.ShopCode
                groupID = shopID
            Case Else
                groupID = memberGroupID
        End Select

        ' The counter is the last NoDigit characters, and a shorter code records 0. With 5 digits,
        ' "G1240300042" gives "00042", which is 42, and so does "00042" alone.
        If Len(memberCode) < codeSetting.NoDigit Then
            codeNumber = 0
        Else
            memberCode = Mid(memberCode, Len(memberCode) - codeSetting.NoDigit + 1)
            ' A tail that is not numeric, for example a hand-typed code ending in letters, records
            ' 0. Because of the check at 508, 0 never lowers the counter.
            If Not IsNumeric(memberCode) Then
                codeNumber = 0
            Else
                resetOk = 1
                ' When CInt overflows on a long numeric tail, the first character is dropped and
                ' the parse is tried again until the value fits in an Integer.
                While resetOk = 1
                    Try
                        codeNumber = CInt(memberCode)
                        resetOk = 0
                    Catch ex
                        memberCode = Mid(memberCode, 2)
                    End Try
                End While
            End If
        End If

        Dim sqlString As String
        ' Works out the same month and year keys that GetNextMaxMemberCode searches, from the
        ' unadjusted date.
        Select Case codeSetting.MemberResetCodeType
            Case CodeResetType.NoReset
                memberMonth = 0
                memberYear = 0

            Case CodeResetType.ResetEveryMonth
                memberMonth = inputDate.Month
                memberYear = inputDate.Year

            Case CodeResetType.ResetEveryYear
                memberMonth = 0
                memberYear = inputDate.Year
        End Select
        sqlString = "Select * From MaxMemberCode Where MemberGroupID = " & groupID & _
            " AND MemberMonth = " & memberMonth & " AND  MemberYear = " & memberYear

        dt = dbUtil.List(sqlString, objCnn)

        ' The first code in a new month, year or group inserts its counter row.
        If dt.Rows.Count = 0 Then

            sqlString = "Insert INTO MaxMemberCode(MemberGroupID, MemberMonth, MemberYear, MaxCodeNumber)" & _
                " VALUES (" & groupID & ", " & memberMonth & "," & memberYear & ", " & codeNumber & ")"
            dbUtil.sqlExecute(sqlString, objCnn)
        Else
            ' The stored maximum only goes up. Saving a code with a lower number leaves the
            ' counter unchanged.
            If dt.Rows(0).Item("MaxCodeNumber") < codeNumber Then
                sqlString = " Update MaxMemberCode Set MaxCodeNumber = " & codeNumber & _
                    " Where MemberGroupID = " & groupID & " AND MemberMonth = " & memberMonth & _
                    " AND  MemberYear = " & memberYear

                dbUtil.sqlExecute(sqlString, objCnn)

            End If

        End If

        Return 0

    End Function

    ''' <summary>
    ''' Returns every row of CodeSettingType unfiltered.
    ''' </summary>
    Public Shared Function ListCodeSettingType(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, _
                       ByVal objCnn As MySqlConnection) As DataTable

        Dim sqlString As String

        sqlString = "Select * From CodeSettingType "

        Return dbUtil.List(sqlString, objCnn)

    End Function

    ''' <summary>
    ''' Returns every row of CodeResetType unfiltered.
    ''' </summary>
    Public Shared Function ListCodeResettType(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, _
                           ByVal objCnn As MySqlConnection) As DataTable

        Dim sqlString As String

        sqlString = "Select * From CodeResetType "

        Return dbUtil.List(sqlString, objCnn)

    End Function

#End Region

#Region "  Member Front      "

    ''' <summary>
    ''' One configured built-in field of the member sign-up form. FrontAddType holds the row ID from
    ''' MemberFrontAddData, and the constants below are integer values on that same scale.
    ''' </summary>
    Public Class MemberFrontAdd_Data

        Public FrontAddType As Integer
        Public IsRequire As Boolean

        Public Const FRONTADD_FIRSTNAME As Integer = 1
        Public Const FRONTADD_LASTNAME As Integer = 2
        Public Const FRONTADD_BIRTHDAY As Integer = 3
        Public Const FRONTADD_EXPIREDATE As Integer = 4
        Public Const FRONTADD_TELEPHONE As Integer = 5
        Public Const FRONTADD_MOBILE As Integer = 6
        Public Const FRONTADD_FAX As Integer = 7
        Public Const FRONTADD_EMAIL As Integer = 8
        Public Const FRONTADD_ADDRESS As Integer = 9
        Public Const FRONTADD_ZIPCODE As Integer = 10
        Public Const FRONTADD_IDCARD As Integer = 11
        Public Const FRONTADD_IDCARDISSUEDATE As Integer = 12
        Public Const FRONTADD_IDCARDEXPIREDATE As Integer = 13
        Public Const FRONTADD_BLOODTYPE As Integer = 14
        Public Const FRONTADD_NOTE As Integer = 15

        ''' <summary>
        ''' Only a stored value of exactly 1 counts as required. Any other number gives False.
        ''' </summary>
        Public Shared Function NewMemberFrontAddData(ByVal addType As Integer, ByVal isRequire As Integer) As MemberFrontAdd_Data

            Dim getClass As New MemberFrontAdd_Data

            getClass.FrontAddType = addType

            If isRequire = 1 Then
                getClass.IsRequire = True
            Else
                getClass.IsRequire = False
            End If

            Return getClass

        End Function

    End Class

    ''' <summary>
    ''' Builds one entry per MemberFrontAddData row, in ID order. An empty table gives an empty
    ''' list.
    ''' </summary>
    Public Shared Function GetMemberFrontAddDataList(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, _
                    ByVal objCnn As MySqlConnection) As List(Of MemberFrontAdd_Data)

        Dim result As New List(Of MemberFrontAdd_Data)

        Dim dt As DataTable
        Dim sqlString As String

        sqlString = "Select * From MemberFrontAddData Order By ID"
        dt = dbUtil.List(sqlString, objCnn)

        Dim i As Integer
        For i = 0 To dt.Rows.Count - 1

            result.Add(MemberFrontAdd_Data.NewMemberFrontAddData( _
                    CInt(dt.Rows(i).Item("ID")), _
                    CInt(dt.Rows(i).Item("Required"))))
        Next

        Return result

    End Function


#End Region

#Region "  Front UDD       "

    ''' <summary>
    ''' One user-defined field on the member sign-up form. UDDTypeID is compared against the
    ''' UDDDTYPE constants, and Ordering sets its position.
    ''' </summary>
    Public Class MemberFrontUDD_Data

        Public UDDID As Integer
        Public UDDName As String
        Public UDDTypeID As Integer
        Public Ordering As Integer
        Public IsRequire As Boolean

        Public Const UDDDTYPE_TEXT As Integer = 1
        Public Const UDDDTYPE_NUMERIC As Integer = 2
        Public Const UDDDTYPE_CHECKBOX As Integer = 3
        Public Const UDDDTYPE_RADIO As Integer = 4
        Public Const UDDDTYPE_DATE As Integer = 5

        ''' <summary>
        ''' As with the built-in fields, only an isRequire of 1 gives True.
        ''' </summary>
        Public Shared Function NewMemberFrontUDDData(ByVal uddID As Integer, ByVal uddName As String, _
                ByVal uddType As Integer, ByVal ordering As Integer, ByVal isRequire As Integer) As MemberFrontUDD_Data

            Dim getClass As New MemberFrontUDD_Data

            getClass.UDDID = uddID
            getClass.UDDName = uddName
            getClass.UDDTypeID = uddType
            getClass.Ordering = ordering

            If isRequire = 1 Then
                getClass.IsRequire = True
            Else
                getClass.IsRequire = False
            End If

            Return getClass

        End Function

    End Class

    ''' <summary>
    ''' Joins the form's field list to UserDefineData and skips fields marked deleted. Rows are
    ''' sorted by Ordering, with UDDID breaking ties, so the list order is stable.
    ''' </summary>
    Public Shared Function GetMemberFrontUDDDataList(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, _
            ByVal objCnn As MySqlConnection) As List(Of MemberFrontUDD_Data)

        Dim result As New List(Of MemberFrontUDD_Data)

        Dim dt As DataTable
        Dim sqlString As String

        sqlString = "Select mfu.UDDID, mfu.Ordering, mfu.Required, UDDName, UDDTypeID, Required " & _
                    "From MemberFrontUDD mfu, UserDefineData udd Where mfu.UDDID = udd.UDDID AND udd.Deleted = 0 " & _
                    "Order By mfu.Ordering, mfu.UDDID "
        dt = dbUtil.List(sqlString, objCnn)

        Dim i As Integer
        For i = 0 To dt.Rows.Count - 1

            ' A null name is replaced with "" inside the DataTable before CStr runs, since CStr
            ' cannot convert DBNull.
            If IsDBNull(dt.Rows(i).Item("UDDName")) Then
                dt.Rows(i).Item("UDDName") = ""
            End If

            result.Add(MemberFrontUDD_Data.NewMemberFrontUDDData( _
                    CInt(dt.Rows(i).Item("UDDID")), _
                    CStr(dt.Rows(i).Item("UDDName")), _
                    CInt(dt.Rows(i).Item("UDDTypeID")), _
                    CInt(dt.Rows(i).Item("Ordering")), _
                    CInt(dt.Rows(i).Item("Required"))))
        Next

        Return result

    End Function

    ''' <summary>
    ''' Lists the choices for one user-defined field, sorted by name. A field with no options gives
    ''' an empty table.
    ''' </summary>
    Public Shared Function GetMemberUDDOption(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, _
            ByVal objCnn As MySqlConnection, ByVal uddID As Integer) As DataTable
        Dim sqlString As String = "Select OptionID, OptionName From UserDefineOption " & _
                    "Where UDDID = " & uddID & " Order By OptionName "
        Return dbUtil.List(sqlString, objCnn)
    End Function

#End Region

End Class
