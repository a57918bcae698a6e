''' <summary>
''' Exercises the record checker with xUnit facts. Rec, Header, Detail62 and Trailer build
''' 200-character fixed-width records whose first column is 1, 2 or 3, each starting from a layout
''' the checker accepts. Most facts change a few columns to cause one error, then run the record
''' through Check and compare the return code (0 passes, 1 fails) and the message text. Each message
''' names the failing 1-based column range. The last facts call the shared field validators
''' directly, which use the same 0/1 convention.
''' </summary>
Public Class Chk_2ndmediaTests
    ' Lays each (1-based column, text) pair into a 200-character record of spaces.
    Private Shared Function Rec(ParamArray cols() As Object) As String
        ' Starting from all spaces means any column no pair writes counts as blank to the checker.
        Dim r As Char() = New String(" "c, 200).ToCharArray()
        For i As Integer = 0 To cols.Length - 1 Step 2
            ' Column is 1-based, so text for column 10 starts at index 9. A later pair at the same
            ' column overwrites an earlier one. Text running past column 200, or an odd number of
            ' arguments, makes this throw.
            CStr(cols(i + 1)).CopyTo(0, r, CInt(cols(i)) - 1, CStr(cols(i + 1)).Length)
        Next
        Return New String(r)
    End Function

    Private Shared Function Header(ParamArray changes() As Object) As String
        ' Changes are appended after the defaults, so they win: Header(10, "61") writes "61" over
        ' the default "62" in columns 10-11.
        Return Rec({1, "1", 2, "04595257", 10, "62", 12, "11301", 17, "11312", 22, "1131215", 67, "Payer Co"}.Concat(changes).ToArray())
    End Function

    Private Shared Function Detail62(ParamArray changes() As Object) As String
        Return Rec({1, "2", 2, "04595257", 10, "62", 21, "R", 22, "1131215", 29, "A123456789", 39, "NO0001",
                    69, "00000003000000", 83, "0000006330", 93, "123456784", 102, "045800", 108, "0000120000",
                    134, "Wang"}.Concat(changes).ToArray())
    End Function

    Private Shared Function Trailer(ParamArray changes() As Object) As String
        Return Rec({1, "3", 2, "04595257", 10, "62", 12, "000000001", 21, "00000000003000000000",
                    41, "0000000000006330", 57, "02-12345678", 72, "Lin"}.Concat(changes).ToArray())
    End Function

    Private Shared Function Check(record As String, ByRef err As String) As Integer
        ' A new checker per call keeps state from carrying over between checks.
        Return New Chk_2ndmedia().chk_2ndmedia(record, err)
    End Function

    <Fact>
    Public Sub HeaderPassesWithBlankHeadOfficeAndReportsBadFields()
        ' Seeding "old" and then expecting "" shows that a passing check replaces err rather than
        ' appending to it.
        Dim err As String = "old"
        Assert.Equal(0, Check(Header(), err))
        Assert.Equal("", err)
        Assert.Equal(1, Check(Header(10, "61"), err))
        Assert.Equal("所得類別代號錯誤(10-11),", err)
        ' Only the message is asserted here; changing the last digit of columns 29-36 is enough to
        ' fail that field.
        Check(Header(29, "04595258"), err)
        Assert.Equal("總機構統編編碼邏輯錯誤(29-36),", err)
        ' Leaving columns 27-28 of the file date blank and blanking all of 67-116 yields both
        ' messages in one string, in column order.
        Check(Header(22, "11312  ", 67, New String(" "c, 50)), err)
        Assert.Equal("檔案製作日期錯誤(22-28),扣費義務人名稱空白(67-116)", err)
    End Sub

    <Fact>
    Public Sub DetailOfIncomeType62PassesAndReportsBadUnitCode()
        Dim err As String = ""
        Assert.Equal(0, Check(Detail62(), err))
        Assert.Equal("", err)
        ' Changing only the last digit of columns 93-101 turns a passing record into a failing
        ' one.
        Assert.Equal(1, Check(Detail62(93, "123456785"), err))
        Assert.Equal("投保單位代號邏輯錯誤(93-101),", err)
    End Sub

    <Fact>
    Public Sub DetailOfIncomeType66PassesAndReportsBadDividendFlag()
        ' Type 66 reuses the detail builder, but these overrides cover columns 93-133 with a
        ' different field layout, overwriting the type 62 values there.
        Dim good As String = Detail62(10, "66", 93, "0000000100", 103, "0000000090", 113, "0000050000",
                                      123, "1130630", 130, "1", 133, "T")
        Dim err As String = ""
        Assert.Equal(0, Check(good, err))
        ' Index 129 is column 130, so this replaces only the single-column field named in the
        ' message.
        Assert.Equal(1, Check(good.Remove(129, 1).Insert(129, "4"), err))
        Assert.Equal("股利註記錯誤(130-130),", err)
    End Sub

    <Fact>
    Public Sub TrailerWithTenDigitTotalPassesAndBadCountIsReported()
        Dim err As String = ""
        Assert.Equal(0, Check(Trailer(), err))
        Assert.Equal("", err)
        ' Checking goes on after the first bad field, so both the negative count and the blank
        ' phone are reported.
        Assert.Equal(1, Check(Trailer(12, "       -1", 57, New String(" "c, 15)), err))
        Assert.Equal("申報總筆數空白或小於0(12-20),聯絡電話空白(57-71),", err)
    End Sub

    <Fact>
    Public Sub WrongLengthAndRecordTypeAreReported()
        Dim err As String = ""
        ' A 201-character record gets a message with no column range.
        Assert.Equal(1, Check(Header() & " ", err))
        Assert.Equal("媒體格式長度錯誤", err)
        Assert.Equal(1, Check(Header(1, "4"), err))
        Assert.Equal("資料識別碼錯誤(1-1),", err)
    End Sub

    <Fact>
    Public Sub BlankNegativeOrNonNumericAmountIsReported()
        Dim err As String = ""
        Assert.Equal(1, Check(Detail62(69, New String(" "c, 14)), err))
        Assert.Equal("所得給付金額空白或小於0(69-82),", err)
        Assert.Equal(1, Check(Detail62(83, "       -10"), err))
        Assert.Equal("扣繳補充保費金額空白或小於0(83-92),", err)
        ' Thousands separators fail with the same message as a blank or negative amount.
        Assert.Equal(1, Check(Detail62(69, "     3,000,000"), err))
        Assert.Equal("所得給付金額空白或小於0(69-82),", err)
        Assert.Equal(1, Check(Trailer(21, "0000000000003000000X"), err))
        Assert.Equal("所得給付總額空白或小於0(21-40),", err)
    End Sub

    <Fact>
    Public Sub BlankIdBlankProcessingCodeAndShortIdAreReported()
        Dim err As String = ""
        Assert.Equal(1, Check(Detail62(29, New String(" "c, 10)), err))
        Assert.Equal("所得人身分證號錯誤(29-38),", err)
        Assert.Equal(1, Check(Detail62(21, " "), err))
        Assert.Equal("資料處理方式代碼錯誤(21-21),", err)
        ' A lone letter padded with spaces still fails the 10-column ID field.
        Assert.Equal(1, Check(Detail62(29, "A         "), err))
        Assert.Equal("所得人身分證號錯誤(29-38),", err)
    End Sub

    <Fact>
    Public Sub DetailIdPassesWhenEitherIdCheckAcceptsIt()
        Dim err As String = ""
        ' This value passes only the second ID validator (see ResidentCertificateIdCheck), and the
        ' record is still accepted.
        Assert.Equal(0, Check(Detail62(29, "AC01234567"), err))
        Assert.Equal(1, Check(Detail62(29, "AC01234568"), err))
    End Sub

    <Fact>
    Public Sub NationalIdCheck()
        Assert.Equal(0, Chk_2ndmedia.l_id_check("A123456789"))
        ' These cases show that a different last digit, a 3 as the second character, a lowercase
        ' letter, a non-digit end, an empty string and a single letter each return 1 instead of
        ' throwing.
        Assert.Equal(1, Chk_2ndmedia.l_id_check("A123456788"))
        Assert.Equal(1, Chk_2ndmedia.l_id_check("A323456789"))
        Assert.Equal(1, Chk_2ndmedia.l_id_check("a123456789"))
        Assert.Equal(1, Chk_2ndmedia.l_id_check("A12345678X"))
        Assert.Equal(1, Chk_2ndmedia.l_id_check(""))
        Assert.Equal(1, Chk_2ndmedia.l_id_check("A"))
    End Sub

    <Fact>
    Public Sub ResidentCertificateIdCheck()
        Assert.Equal(0, Chk_2ndmedia.f_id_check("AC01234567"))
        Assert.Equal(1, Chk_2ndmedia.f_id_check("AC01234568"))
        ' A G in the second position fails even though the digits are unchanged.
        Assert.Equal(1, Chk_2ndmedia.f_id_check("AG01234567"))
        Assert.Equal(1, Chk_2ndmedia.f_id_check(""))
        Assert.Equal(1, Chk_2ndmedia.f_id_check("A"))
    End Sub

    <Fact>
    Public Sub YearMonthCheck()
        ' A month of 00, a year part of 000, four characters and an embedded space are all
        ' rejected.
        Assert.Equal(0, Chk_2ndmedia.check_cym("11312"))
        Assert.Equal(1, Chk_2ndmedia.check_cym("11300"))
        Assert.Equal(1, Chk_2ndmedia.check_cym("00001"))
        Assert.Equal(1, Chk_2ndmedia.check_cym("1131"))
        Assert.Equal(1, Chk_2ndmedia.check_cym("113 1"))
    End Sub

    <Fact>
    Public Sub DateCheck()
        ' The 29th of month 02 passes with year part 113 but fails with 112; day 31 in month 04
        ' and month 13 fail.
        Assert.Equal(0, Chk_2ndmedia.check_cdate("1130229"))
        Assert.Equal(1, Chk_2ndmedia.check_cdate("1120229"))
        Assert.Equal(0, Chk_2ndmedia.check_cdate("1120228"))
        Assert.Equal(1, Chk_2ndmedia.check_cdate("1130431"))
        Assert.Equal(1, Chk_2ndmedia.check_cdate("1131301"))
        Assert.Equal(1, Chk_2ndmedia.check_cdate("0000101"))
        Assert.Equal(1, Chk_2ndmedia.check_cdate("113021"))
        Assert.Equal(1, Chk_2ndmedia.check_cdate("113 229"))
    End Sub

    <Fact>
    Public Sub BusinessNumberCheck()
        Assert.Equal(0, Chk_2ndmedia.check_ban("04595257"))
        Assert.Equal(1, Chk_2ndmedia.check_ban("04595258"))
        ' A second pair shows the same pattern: changing only the last digit turns a pass into a
        ' fail. Seven digits fail.
        Assert.Equal(0, Chk_2ndmedia.check_ban("10000078"))
        Assert.Equal(1, Chk_2ndmedia.check_ban("10000077"))
        Assert.Equal(1, Chk_2ndmedia.check_ban("0459525"))
    End Sub

    <Fact>
    Public Sub UnitCodeCheck()
        Assert.Equal(0, Chk_2ndmedia.check_unit_id("123456784"))
        ' Two codes that differ only in their last two digits both pass. An eight-digit code
        ' fails.
        Assert.Equal(0, Chk_2ndmedia.check_unit_id("123456720"))
        Assert.Equal(1, Chk_2ndmedia.check_unit_id("123456785"))
        Assert.Equal(1, Chk_2ndmedia.check_unit_id("12345678"))
    End Sub
End Class
