Imports MySql.Data.MySqlClient
Imports PosIdAndCode

' Runs the library's jobs on a shop database: Example [connection string] [member group ID] [shop ID].
Module Program

    ''' <summary>
    ''' Each argument is positional and optional, so a shop ID can only be given together with a
    ''' connection string and group ID; CInt throws on a non-numeric ID.
    ''' </summary>
    Sub Main(ByVal args As String())
        Dim cnnString = If(args.Length > 0, args(0), "Server=127.0.0.1;Port=3307;User ID=root;Database=posidandcode")
        Dim memberGroupID = If(args.Length > 1, CInt(args(1)), 1)
        Dim shopID = If(args.Length > 2, CInt(args(2)), 1)

        Using cnn As New MySqlConnection(cnnString)
            cnn.Open()
            Dim dbUtil As New POSMySQL.POSControl.CDBUtil
            Console.WriteLine("Next Products ID: " & IdCodeGenerator.GetNewID(dbUtil, cnn, 1, IdCodeGenerator.IDRangeType.Products))
            Dim setting = IdCodeGenerator.GetMemberCodeSettingDetail(dbUtil, cnn)
            Console.WriteLine("Member code setting: " & setting.MemberCodeSetting.ToString())
            Console.WriteLine("Reset type: " & setting.MemberResetCodeType.ToString())
            Console.WriteLine("Digits: " & setting.NoDigit)
            ' The new code is only read here and nothing is stored yet.
            Dim code = IdCodeGenerator.AutoCreateNewMemberCode(dbUtil, cnn, memberGroupID, shopID, Date.Today)
            Console.WriteLine("Member code: " & code)
            ' Recording the code just printed as the group's highest counter is what makes the
            ' next call below give a code one higher, as the tests also check.
            IdCodeGenerator.InsertUpdateMaxMemberCode(dbUtil, cnn, memberGroupID, shopID, code, Date.Today)
            Console.WriteLine("Next member code: " & IdCodeGenerator.AutoCreateNewMemberCode(dbUtil, cnn, memberGroupID, shopID, Date.Today))
        End Using
    End Sub

End Module
