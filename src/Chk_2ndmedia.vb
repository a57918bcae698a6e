''' <summary>
''' Validates one fixed-width 200-character text record and reports every problem found as one
''' combined message string. chk_2ndmedia reads the first character as a record kind of 1, 2 or 3
''' and checks the columns laid out for that kind. It hands identifiers, year-months and dates to
''' the shared helper functions below, which each return 0 for valid and 1 for invalid. Each message
''' names the 1-based column range of the failing field and is appended to a local buffer kept below
''' ERR_LEN characters. The caller gets 1 and the collected text in err_str when anything failed,
''' otherwise 0 and an empty err_str.
''' </summary>
Public Class Chk_2ndmedia
    ''' <summary>
    ''' A message is appended only while buffer length plus message length plus one stays below this
    ''' value, so text past 498 characters is dropped. A later, shorter message can still fit after
    ''' a longer one was skipped.
    ''' </summary>
    Private Const ERR_LEN As Integer = 500
    Private Const CDATE_LENGTH As Integer = 7
    Private Const CYM_LENGTH As Integer = 5
    ''' <summary>
    ''' Returns 0 when the record passes or 1 when it fails. err_str is cleared first, so a message
    ''' from an earlier call never survives. Substring starts are 0-based while the ranges in the
    ''' messages are 1-based, so Substring(9, 2) covers columns 10-11.
    ''' </summary>
    Public Function chk_2ndmedia(ByRef str200 As String, ByRef err_str As String) As Integer
        Dim s_tmp As String, err_tmp As String, err_out As String = ""
        err_str = ""

        err_tmp = ""
        ' Any length other than 200 ends the check at once with only this message. This also keeps
        ' the fixed-offset Substring calls below from running past the end of a short record.
        If str200.Length <> 200 Then
            err_tmp = "媒體格式長度錯誤"
            If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                err_out += err_tmp
                err_str = err_out
                chk_2ndmedia = 1
                Exit Function
            End If
        End If
        '資料識別碼
        s_tmp = ""
        s_tmp = str200.Substring(0, 1)
        ' A record kind outside 1 to 3 gets this message and matches none of the branches below,
        ' so no other field is checked.
        If s_tmp(0) <> "1" And s_tmp(0) <> "2" And s_tmp(0) <> "3" Then
            err_tmp = "資料識別碼錯誤(1-1),"
            If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                err_out += err_tmp
            End If
        End If

        If s_tmp(0) = "1" Then
            '申報單位統一編號
            s_tmp = ""
            ' The value is trimmed before check_ban, which demands exactly eight characters, so a
            ' shorter number padded with spaces fails.
            s_tmp = str200.Substring(1, 8).Trim
            If check_ban(s_tmp) <> 0 Then
                err_tmp = "申報單位統編編碼邏輯錯誤(2-9),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '所得類別代號
            s_tmp = ""
            s_tmp = str200.Substring(9, 2).Trim
            ' Trimmed, so a single digit followed by a space leaves one character and matches none
            ' of the listed codes.
            If (s_tmp <> "62") And (s_tmp <> "63") And (s_tmp <> "65") And (s_tmp <> "66") And (s_tmp <> "67") And (s_tmp <> "68") Then
                err_tmp = "所得類別代號錯誤(10-11),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '所得給付起始年月
            s_tmp = ""
            s_tmp = str200.Substring(11, 5).Trim
            If check_cym(s_tmp) <> 0 Then
                err_tmp = "所得給付起始年月錯誤(12-16),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '所得給付結束年月
            s_tmp = ""
            ' The start and end year-months are each checked on their own; nothing here compares
            ' their order.
            s_tmp = str200.Substring(16, 5).Trim
            If check_cym(s_tmp) <> 0 Then
                err_tmp = "所得給付結束年月錯誤(17-21),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '檔案製作日期 
            s_tmp = ""
            s_tmp = str200.Substring(21, 7).Trim
            If check_cdate(s_tmp) <> 0 Then
                err_tmp = "檔案製作日期錯誤(22-28),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '總機構統一編號
            s_tmp = ""
            s_tmp = str200.Substring(28, 8).Trim
            ' A blank head-office number is accepted; only a non-blank one must pass check_ban.
            If s_tmp <> "" And check_ban(s_tmp) <> 0 Then
                err_tmp = "總機構統編編碼邏輯錯誤(29-36),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '扣費義務人名稱
            s_tmp = ""
            s_tmp = str200.Substring(66, 50).Trim
            If s_tmp = "" Then
                err_tmp = "扣費義務人名稱空白(67-116)"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
        ElseIf s_tmp(0) = "2" Then
            '收件單位之機構代號
            s_tmp = ""
            s_tmp = str200.Substring(1, 8).Trim
            If check_ban(s_tmp) <> 0 Then
                err_tmp = "統編編碼邏輯錯誤(2-9),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '所得類別代號
            s_tmp = ""
            s_tmp = str200.Substring(9, 2).Trim
            ' inc_type keeps the income code because s_tmp is reused for every later field. It
            ' selects the extra checks for codes 62 and 66 further down.
            Dim inc_type As String = s_tmp
            Select Case s_tmp
                Case "62", "63", "65", "66", "67", "68"
                Case Else
                    err_tmp = "所得類別代號錯誤(10-11),"
                    If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                        err_out += err_tmp
                    End If
            End Select
            '資料處理方式代碼
            s_tmp = ""
            s_tmp = str200.Substring(20, 1).Trim
            If s_tmp = "" OrElse (s_tmp(0) <> "R" And s_tmp(0) <> "I") Then
                err_tmp = "資料處理方式代碼錯誤(21-21),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '所得給付日期
            s_tmp = ""
            ' Not trimmed, so check_cdate sees all seven columns and a date containing spaces
            ' fails its digit test.
            s_tmp = str200.Substring(21, 7)
            If check_cdate(s_tmp) <> 0 Then
                err_tmp = "所得給付日期錯誤(22-28),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '所得人"統一證號"
            s_tmp = ""
            s_tmp = str200.Substring(28, 10).Trim
            ' An error is raised only when the value is blank or both helpers reject it. Passing
            ' either the l_id_check form (second character 1 or 2) or the f_id_check form is
            ' enough.
            If s_tmp = "" OrElse (l_id_check(s_tmp) = 1 And f_id_check(s_tmp) = 1) Then
                err_tmp = "所得人身分證號錯誤(29-38),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '申報編號
            s_tmp = ""
            s_tmp = str200.Substring(38, 30).Trim
            If s_tmp = "" Then
                err_tmp = "申報編號不能為空白(39-68),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '所得給付金額
            s_tmp = ""
            s_tmp = str200.Substring(68, 14).Trim
            ' A blank or non-numeric amount is taken as -1, so it gets the field's message.
            Dim int_pay As Int64 = If(Int64.TryParse(s_tmp, Nothing), Convert.ToInt64(s_tmp), -1)
            ' A parsed negative such as -5 also fails here, and values beyond Int64 range fail
            ' TryParse and get the same message.
            If s_tmp = "" Or int_pay < 0 Then
                err_tmp = "所得給付金額空白或小於0(69-82),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '扣繳補充保費金額
            s_tmp = ""
            s_tmp = str200.Substring(82, 10).Trim
            Dim int_supp As Int64 = If(Int64.TryParse(s_tmp, Nothing), Convert.ToInt64(s_tmp), -1)
            If s_tmp = "" Or int_supp < 0 Then
                err_tmp = "扣繳補充保費金額空白或小於0(83-92),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            ' Columns from 93 on are read differently by income code. Code 62 takes a unit id, an
            ' insured amount and an accumulated bonus, while 66 takes credit, dividend and date
            ' fields. Other codes skip straight to the trust mark.
            If inc_type = "62" Then
                '投保單位代號
                s_tmp = ""
                s_tmp = str200.Substring(92, 9).Trim
                If check_unit_id(s_tmp) <> 0 Then
                    err_tmp = "投保單位代號邏輯錯誤(93-101),"
                    If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                        err_out += err_tmp
                    End If
                End If
                '扣費當月投保金額
                s_tmp = ""
                s_tmp = str200.Substring(101, 6).Trim
                Dim int_insu As Int64 = If(Int64.TryParse(s_tmp, Nothing), Convert.ToInt64(s_tmp), -1)
                If s_tmp = "" Or int_insu < 0 Then
                    err_tmp = "扣費當月投保金額空白或小於0(102-107),"
                    If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                        err_out += err_tmp
                    End If
                End If
                '同年度累計獎金金額
                s_tmp = ""
                s_tmp = str200.Substring(107, 10).Trim
                Dim int_acc As Int64 = If(Int64.TryParse(s_tmp, Nothing), Convert.ToInt64(s_tmp), -1)
                If s_tmp = "" Or int_acc < 0 Then
                    err_tmp = "同年度累計獎金金額空白或小於0(108-117),"
                    If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                        err_out += err_tmp
                    End If
                End If
            ElseIf inc_type = "66" Then
                '扣取時可扣抵稅額
                s_tmp = ""
                s_tmp = str200.Substring(92, 10).Trim
                Dim int_credit_tax As Int64 = If(Int64.TryParse(s_tmp, Nothing), Convert.ToInt64(s_tmp), -1)
                If s_tmp = "" Or int_credit_tax < 0 Then
                    err_tmp = "扣取時可扣抵稅額空白或小於0(93-102),"
                    If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                        err_out += err_tmp
                    End If
                End If
                '年度確定可扣抵稅額
                s_tmp = ""
                s_tmp = str200.Substring(102, 10).Trim
                Dim int_credit_yr As Int64 = If(Int64.TryParse(s_tmp, Nothing), Convert.ToInt64(s_tmp), -1)
                If s_tmp = "" Or int_credit_yr < 0 Then
                    err_tmp = "年度確定可扣抵稅額空白或小於0(103-112),"
                    If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                        err_out += err_tmp
                    End If
                End If
                '已列入投保金額計算保險費之股利金額
                s_tmp = ""
                s_tmp = str200.Substring(112, 10).Trim
                Dim int_div As Int64 = If(Int64.TryParse(s_tmp, Nothing), Convert.ToInt64(s_tmp), -1)
                If s_tmp = "" Or int_div < 0 Then
                    err_tmp = "已列入投保金額計算保險費之股利金額空白或小於0(113-122),"
                    If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                        err_out += err_tmp
                    End If
                End If
                '除權(息)日期
                s_tmp = ""
                ' Taken untrimmed like the payment date, so all seven columns must be digits.
                s_tmp = str200.Substring(122, 7)
                If check_cdate(s_tmp) <> 0 Then
                    err_tmp = "除權(息)日期錯誤(123-129),"
                    If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                        err_out += err_tmp
                    End If
                End If
                '股利註記
                s_tmp = ""
                ' Must be exactly 1, 2 or 3; a blank column fails because it is compared
                ' untrimmed.
                s_tmp = str200.Substring(129, 1)
                If s_tmp <> "1" And s_tmp <> "2" And s_tmp <> "3" Then
                    err_tmp = "股利註記錯誤(130-130),"
                    If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                        err_out += err_tmp
                    End If
                End If
            End If
            '信託註記
            s_tmp = ""
            s_tmp = str200.Substring(132, 1).Trim
            ' A blank trust mark is allowed; otherwise only T passes.
            If s_tmp <> "" And (s_tmp <> "T") Then
                err_tmp = "信託註記錯誤(133-133),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '所得人姓名
            s_tmp = ""
            s_tmp = str200.Substring(133, 50).Trim
            If s_tmp = "" Then
                err_tmp = "所得人姓名空白(134-183)"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
        ElseIf s_tmp(0) = "3" Then
            '保險單位代號
            s_tmp = ""
            ' Taken without trimming, so the eight columns are passed to check_ban exactly as they
            ' stand.
            s_tmp = str200.Substring(1, 8)
            If check_ban(s_tmp) <> 0 Then
                err_tmp = "統編編碼邏輯錯誤(2-9),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '所得類別代號
            s_tmp = ""
            ' Untrimmed, so a code padded with a space matches none of the listed cases.
            s_tmp = str200.Substring(9, 2)
            Select Case s_tmp
                Case "62", "63", "65", "66", "67", "68"
                Case Else
                    err_tmp = "所得類別代號錯誤(10-11),"
                    If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                        err_out += err_tmp
                    End If
            End Select
            '給付總筆數
            s_tmp = ""
            s_tmp = str200.Substring(11, 9).Trim
            ' As in the detail record, a blank or non-numeric count or total is taken as -1.
            Dim int_cnt As Decimal = If(Int64.TryParse(s_tmp, Nothing), Convert.ToInt64(s_tmp), -1)
            If s_tmp = "" Or int_cnt < 0 Then
                err_tmp = "申報總筆數空白或小於0(12-20),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '所得給付總額
            s_tmp = ""
            s_tmp = str200.Substring(20, 20).Trim
            ' Only the total is parsed as Decimal, so a value with a fraction such as 100.5
            ' passes. The count and the supplement total must be whole numbers.
            int_cnt = If(Decimal.TryParse(s_tmp, Nothing), Convert.ToDecimal(s_tmp), -1)
            If s_tmp = "" Or int_cnt < 0 Then
                err_tmp = "所得給付總額空白或小於0(21-40),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '扣繳補充保費總額
            s_tmp = ""
            s_tmp = str200.Substring(40, 16).Trim
            int_cnt = If(Int64.TryParse(s_tmp, Nothing), Convert.ToInt64(s_tmp), -1)
            If s_tmp = "" Or int_cnt < 0 Then
                err_tmp = "扣繳補充保費總額空白或小於0(41-56),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '聯絡人電話
            s_tmp = ""
            s_tmp = str200.Substring(56, 15).Trim
            If s_tmp = "" Then
                err_tmp = "聯絡電話空白(57-71),"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
            '聯絡人姓名
            s_tmp = ""
            s_tmp = str200.Substring(71, 50).Trim
            If s_tmp = "" Then
                err_tmp = "聯絡人姓名空白(72-121)"
                If (err_out.Length + err_tmp.Length + 1) < ERR_LEN Then
                    err_out += err_tmp
                End If
            End If
        End If

        ' Any collected message makes the result 1, and err_str receives the same text.
        If Not String.IsNullOrEmpty(err_out) Then
            err_str = err_out
            chk_2ndmedia = 1
        Else
            chk_2ndmedia = 0
        End If
    End Function
    ''' <summary>
    ''' Returns 0 when id is ten characters, starts with a letter A to Z, has 1 or 2 second and
    ''' digits after that, and its weighted sum ends in 0. Otherwise it returns 1. A length other
    ''' than 10 returns before any character is read.
    ''' </summary>
    Public Shared Function l_id_check(ByVal id As String) As Integer
        Dim letter_codes() As Integer = {10, 11, 12, 13, 14, 15, 16, 17, 34, 18, _
                                    19, 20, 21, 22, 35, 23, 24, 25, 26, 27, _
                                    28, 29, 32, 30, 31, 33}
        Dim cnt As Integer
        Dim isWrong As Integer = 0
        cnt = 0
        If id.Length <> 10 Then
            Return 1
        End If
        ' Lower-case letters fall outside this range and fail. The flag also keeps the table
        ' lookup below from running with an index outside the table.
        If id(0) < "A" Or id(0) > "Z" Then
            isWrong = 1
        End If
        If id(1) <> "1" And id(1) <> "2" Then
            isWrong = 1
        End If
        If isWrong = 0 Then
            ' The letter's two-digit table code is split: its tens digit counts once and its units
            ' digit nine times. For example, a code of 10 adds 1 + 0*9 = 1.
            cnt = cnt + letter_codes(AscW(id(0)) - 65) \ 10
            cnt = cnt + (letter_codes(AscW(id(0)) - 65) Mod 10) * 9
            ' Characters 1 to 8 get weights 8 down to 1 and the last character gets weight 1. The
            ' first non-digit stops the loop and fails the id.
            For i As Integer = 1 To 9
                If id(i) > "9" Or id(i) < "0" Then
                    isWrong = 1
                    Exit For
                End If
                If i = 9 Then
                    cnt = cnt + (AscW(id(i)) - 48) * 1
                Else
                    cnt = cnt + (AscW(id(i)) - 48) * (9 - i)
                End If
            Next

            ' Valid only when the total is a multiple of 10; for example, a total of 130 passes
            ' and 131 fails.
            If cnt Mod 10 <> 0 Then
                isWrong = 1
            End If
        End If
        l_id_check = isWrong
    End Function
    ''' <summary>
    ''' Follows the same scheme as l_id_check, except the second character must be a letter A to F,
    ''' X or Y and is scored through the same table.
    ''' </summary>
    Public Shared Function f_id_check(ByVal id As String) As Integer
        Dim letter_codes() As Integer = {10, 11, 12, 13, 14, 15, 16, 17, 34, 18, _
                                    19, 20, 21, 22, 35, 23, 24, 25, 26, 27, _
                                    28, 29, 32, 30, 31, 33}
        Dim cnt As Integer
        Dim isWrong As Integer = 0
        cnt = 0
        If id.Length <> 10 Then
            Return 1
        End If
        If id(0) < "A" Or id(0) > "Z" Then
            isWrong = 1
        End If
        If (id(1) < "A" Or id(1) > "F") And (id(1) <> "X") And (id(1) <> "Y") Then
            isWrong = 1
        End If
        If isWrong = 0 Then
            cnt = cnt + letter_codes(AscW(id(0)) - 65) \ 10
            cnt = cnt + (letter_codes(AscW(id(0)) - 65) Mod 10) * 9
            ' Only the units digit of the second letter's table code counts, at weight 8. Digits
            ' then run from character 2 with weights 7 down to 1, and the last character gets 1.
            cnt = cnt + (letter_codes(AscW(id(1)) - 65) Mod 10) * 8
            For i As Integer = 2 To 9
                If id(i) > "9" OrElse id(i) < "0" Then
                    isWrong = 1
                    Exit For
                End If
                If i = 9 Then
                    cnt = cnt + (AscW(id(i)) - 48) * 1
                Else
                    cnt = cnt + (AscW(id(i)) - 48) * (9 - i)
                End If
            Next
            If cnt Mod 10 <> 0 Then
                isWrong = 1
            End If
        End If
        f_id_check = isWrong
    End Function

    ''' <summary>
    ''' Checks a five-digit year-month: the first three digits are the year, which must be above 0,
    ''' and the last two are the month, 1 to 12. For example, 11312 gives year 113 and month 12 and
    ''' passes. 00012 gives year 0 and 11313 gives month 13, and both fail.
    ''' </summary>
    Public Shared Function check_cym(ByVal cym As String) As Integer
        Dim y As Integer, m As Integer

        If cym.Length <> CYM_LENGTH Then Return 1
        For i As Integer = 0 To CYM_LENGTH - 1
            ' Every character is checked as a digit before conversion, so Convert.ToInt64 never
            ' sees a sign or a space.
            If cym(i) < "0" Or cym(i) > "9" Then Return 1
        Next
        Dim out As Int64 = Convert.ToInt64(cym)
        y = CInt(out \ 100)
        m = CInt(out Mod 100)
        If y <= 0 Or m < 1 Or m > 12 Then Return 1
        Return 0
    End Function

    ''' <summary>
    ''' Checks a seven-digit date made of three year digits, two month digits and two day digits. It
    ''' returns 0 when valid and 1 otherwise.
    ''' </summary>
    Public Shared Function check_cdate(ByVal cdate_str As String) As Integer
        ' Static, so the array lives across calls; its February entry is rewritten on every call
        ' before it is read. Index 0 is unused so that months index directly.
        Static max_mon_day() As Integer = {0, 31, 28, 31, 30, 31, 30, 31, _
                    31, 30, 31, 30, 31}
        Dim y, m, d As Integer, out As Int64

        If cdate_str.Length <> CDATE_LENGTH Then Return 1
        For i As Integer = 0 To CDATE_LENGTH - 1
            If cdate_str(i) < "0" Or cdate_str(i) > "9" Then Return 1
        Next

        out = Convert.ToInt64(cdate_str)
        If (out \ 10000) <= 0 Then Return 1
        ' 1911 is added to the year digits before the leap-year rule is applied. For example,
        ' 1130229 gives 113 + 1911 = 2024, which is divisible by 4 and not by 100, so February has
        ' 29 days and the date passes.
        y = CInt((out \ 10000) + 1911)
        If ((y Mod 4) = 0 And (y Mod 100) <> 0) Or ((y Mod 400) = 0) Then
            max_mon_day(2) = 29
        Else
            max_mon_day(2) = 28
        End If
        m = CInt((out \ 100) Mod 100)
        d = CInt(out Mod 100)
        ' The month range is tested before max_mon_day(m) is read, and OrElse stops early, so a
        ' month of 0 or 13 never indexes the array.
        If y <= 0 OrElse m < 1 OrElse m > 12 OrElse d < 1 _
           OrElse d > max_mon_day(m) Then
            Return 1
        End If

        Return 0
    End Function
    ''' <summary>
    ''' Checks an eight-character number. Characters 0, 2, 4 and 7 count at weight 1, characters 1,
    ''' 3 and 5 are doubled, and character 6 is multiplied by 4. Each product is split into tens and
    ''' units digits, and all of them are added. The number passes when that sum is a multiple of
    ''' 10.
    ''' </summary>
    Public Shared Function check_ban(ByVal ban As String) As Integer
        Dim a1 As Integer, a2 As Integer, a3 As Integer, a4 As Integer
        Dim b1 As Integer, b2 As Integer, b3 As Integer, b4 As Integer
        Dim m1 As Integer, r1 As Integer
        Dim m2 As Integer, r2 As Integer
        Dim m3 As Integer, r3 As Integer
        Dim m4 As Integer, r4 As Integer
        Dim sum As Integer
        Dim k As Integer = 0

        If ban.Length <> 8 Then Return 1

        a1 = AscW(ban(0)) - 48
        a2 = AscW(ban(2)) - 48
        a3 = AscW(ban(4)) - 48
        a4 = AscW(ban(7)) - 48
        m1 = (AscW(ban(1)) - 48) * 2
        r1 = m1 \ 10
        b1 = m1 Mod 10
        m2 = (AscW(ban(3)) - 48) * 2
        r2 = m2 \ 10
        b2 = m2 Mod 10
        m3 = (AscW(ban(5)) - 48) * 2
        r3 = m3 \ 10
        b3 = m3 Mod 10
        m4 = (AscW(ban(6)) - 48) * 4
        r4 = m4 \ 10
        b4 = m4 Mod 10
        sum = b1 + b2 + a1 + b3 + b4 + a2 + a3 + a4 + r1 + r2 + r3 + r4
        If sum Mod 10 <> 0 Then
            ' A 7 in position 6 gives 28, whose digits add to 10. The second test replaces r4 + b4
            ' with k = 10 \ 10 = 1, lowering the sum by 9, and accepts the number if that sum is a
            ' multiple of 10. For example, a first sum of 49 becomes 40 and passes.
            If ban(6) = "7" Then
                '當第七位等於7時因可能發生餘數9，故多加一個檢核
                k = (r4 + b4) \ 10
                sum = b1 + b2 + a1 + b3 + a2 + a3 + a4 + k + r1 + r2 + r3
                If sum Mod 10 = 0 Then
                    Return 0
                End If
            End If
            Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Sums the digit values of the first eight characters and takes that sum mod 10. The ninth
    ''' character must equal 10 minus the remainder, or 0 when the remainder is 0. For 12345678x the
    ''' digits add to 36, the remainder is 6, so x must be 4.
    ''' </summary>
    Public Shared Function check_unit_id(ByVal unit_id As String) As Integer
        Dim sum As Integer, checksum As Integer

        If unit_id.Length <> 9 Then Return 1
        sum = (AscW(unit_id(0)) - 48 + AscW(unit_id(1)) - 48 + AscW(unit_id(2)) - 48 + AscW(unit_id(3)) - 48 + _
              AscW(unit_id(4)) - 48 + AscW(unit_id(5)) - 48 + AscW(unit_id(6)) - 48 + AscW(unit_id(7)) - 48) Mod 10
        If sum = 0 Then
            checksum = 0
        Else
            checksum = 10 - sum
        End If
        If checksum = AscW(unit_id(8)) - 48 Then
            Return 0
        Else
            Return 1
        End If
    End Function
End Class
