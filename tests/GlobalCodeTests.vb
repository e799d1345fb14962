Imports Foxtable
Imports Xunit

''' <summary>The global code of 010 that needs no host: ID numbers, Chinese and English numerals, fractions,
''' radix and date differences; and 007's 字符串中有中文 through Functions.Execute.</summary>
Public Class GlobalCodeTests

    <Fact>
    Public Sub J15_字符串中有中文_finds_only_CJK_ideographs()
        ' 字符串中有中文 is run by its name through Functions.Execute, and its result is read as a
        ' Boolean. Latin letters, digits and full-width Chinese punctuation all give False, so
        ' only ideographs count.
        Assert.True(CBool(Functions.Execute("字符串中有中文", "abc中文")))
        Assert.False(CBool(Functions.Execute("字符串中有中文", "abc123")))
        Assert.False(CBool(Functions.Execute("字符串中有中文", "，。")))
    End Sub

    <Fact>
    Public Sub J19_ID_number_gives_birthday_sex_and_checksum()
        ' In an 18-digit number, digits 7 to 14 hold the birth date as yyyyMMdd. The 17th digit
        ' gives the sex: 2 is even, so this one reads as 女, while the 3 on the next line reads as
        ' 男.
        Assert.Equal(New Date(1949, 12, 31), ReadBirthDay("11010519491231002X"))
        Assert.Equal("女", ReadSex("11010519491231002X"))
        Assert.Equal("男", ReadSex("440301199001011234"))
        Assert.True(ValidPIN("11010519491231002X"))
        Assert.True(ValidPIN("440301199001011234"))
        ' This differs from the valid number above only in its last digit, so it fails the
        ' checksum.
        Assert.False(ValidPIN("440301199001011235"))
    End Sub

    <Fact>
    Public Sub J19_fifteen_digits_and_invalid_numbers()
        ' In a 15-digit number the birth date is yyMMdd at digits 7 to 12, and the last digit
        ' carries the sex: 2 gives 女.
        Assert.Equal(New Date(1967, 4, 1), ReadBirthDay("130503670401002"))
        Assert.Equal("女", ReadSex("130503670401002"))
        ' A two-digit year that would lie in the future is taken a century earlier.
        Assert.Equal(New Date(1928, 12, 31), ReadBirthDay("130503281231001"))
        ' A string of neither 15 nor 18 digits gives Date.MinValue instead of throwing.
        Assert.Equal(Date.MinValue, ReadBirthDay("1234"))
        ' Here the month digits are 13, so no date can be built; the same number gives an empty
        ' sex on the next line.
        Assert.Equal(Date.MinValue, ReadBirthDay("110105194913310021"))
        Assert.Equal("", ReadSex("110105194913310021"))
        Assert.False(ValidPIN("11010519491231002"))
    End Sub

    <Fact>
    Public Sub J20_dates_in_Chinese_numerals()
        ' CUDate writes each digit of the year in capitals and gives month and day without
        ' padding, so 3 becomes 叁. CCDate pads them with 零 to 零叁 and 零伍.
        Assert.Equal("贰零贰肆年叁月伍日", CUDate(New Date(2024, 3, 5)))
        ' CLDate writes zero in the year as ○ and spells out tens, so 11 reads 十一 and 21 reads
        ' 二十一.
        Assert.Equal("二○二四年十一月二十一日", CLDate(New Date(2024, 11, 21)))
        Assert.Equal("贰零贰肆年零叁月零伍日", CCDate(New Date(2024, 3, 5)))
    End Sub

    <Fact>
    Public Sub J20_tens_of_months_and_days()
        ' The lower-case form drops the leading one, so 10 reads 十, while the capital form on the
        ' next lines keeps it as 壹拾.
        Assert.Equal("二○二四年十月十日", CLDate(New Date(2024, 10, 10)))
        Assert.Equal("贰零贰肆年壹拾贰月贰拾日", CCDate(New Date(2024, 12, 20)))
        Assert.Equal("贰零贰肆年壹拾月壹拾伍日", CCDate(New Date(2024, 10, 15)))
    End Sub

    <Fact>
    Public Sub J21_numbers_and_money_in_Chinese_capitals()
        Assert.Equal("壹仟贰佰叁拾肆万伍仟陆佰柒拾捌", CUNumber("12345678"))
        Assert.Equal("壹拾贰元伍角伍分", CUMoney("12.55"))
        Assert.Equal("零伍", CCNumber("5"))
        Assert.Equal("贰零伍", CUNUM(205))
        Assert.Equal("二零五", CLNUM(205))
        Assert.Equal("叁", CUDigit("3"c))
    End Sub

    <Fact>
    Public Sub J21_zeros_decimals_and_rejected_input()
        ' A run of zeros inside a number collapses to one 零. An all-zero 万 group adds no 万, so
        ' 100000001 reads 壹亿零壹.
        Assert.Equal("壹拾万零伍", CUNumber("100005"))
        Assert.Equal("壹亿零壹", CUNumber("100000001"))
        Assert.Equal("零点零伍", CUNumber("0.05"))
        Assert.Equal("零", CUNumber("0"))
        Assert.Equal("", CUNumber("abc"))
        ' CUMoney ends with 整 when there are no 分. A missing 角 before a non-zero 分 becomes 零, as
        ' in 零伍分.
        Assert.Equal("壹拾贰元整", CUMoney("12.00"))
        Assert.Equal("壹拾贰元伍角整", CUMoney("12.5"))
        Assert.Equal("壹拾贰元零伍分", CUMoney("12.05"))
        ' CCNumber hands back non-numeric input unchanged, unlike CUNumber, which returns "".
        Assert.Equal("abc", CCNumber("abc"))
        Assert.Null(CUDigit("x"c))
    End Sub

    <Fact>
    Public Sub J21_GetDigit_counts_places_from_the_point()
        ' Place 0 is the units digit and positive places count left of the point. One place past
        ' the top digit gives ￥ and two give Nothing; negative places count right of the point,
        ' and those past the fraction read 0.
        Assert.Equal("3"c, GetDigit("123.4", 0))
        Assert.Equal("1"c, GetDigit("123.4", 2))
        Assert.Equal("￥"c, GetDigit("123.4", 3))
        Assert.Equal(Nothing, GetDigit("123.4", 4))
        Assert.Equal("4"c, GetDigit("123.4", -1))
        Assert.Equal("0"c, GetDigit("123.4", -2))
    End Sub

    <Fact>
    Public Sub J22_money_in_English_words()
        Assert.Equal("Twelve Dollars And Five Cents", EUMoney("12.05"))
        ' "And" is inserted only inside a hundreds group. That is why 1001 has none, while 105
        ' reads "One Hundred And Five".
        Assert.Equal("One Thousand One", EUNumber("1001"))
        Assert.Equal("One Hundred And Five", EUNumber("105"))
    End Sub

    <Fact>
    Public Sub J22_singular_cents_only_and_rejected_input()
        ' A count of one takes the singular word. With no whole part, as with "0.01" or ".05", the
        ' dollar part is left out entirely.
        Assert.Equal("One Dollar", EUMoney("1"))
        Assert.Equal("One Cent", EUMoney("0.01"))
        Assert.Equal("Five Cents", EUMoney(".05"))
        Assert.Equal("", EUNumber("12a"))
    End Sub

    <Fact>
    Public Sub J23_Fract_gives_the_nearest_fraction()
        Assert.Equal("3/4", Fract(0.75))
        Assert.Equal("-1/2", Fract(-0.5))
        ' The input only approximates one third, so Fract picks the nearest simple fraction. Whole
        ' numbers keep a denominator of 1, and the sign goes on the numerator.
        Assert.Equal("1/3", Fract(0.333333))
        Assert.Equal("2/1", Fract(2))
    End Sub

    <Fact>
    Public Sub J25_radix_conversions()
        Assert.Equal("110", DecToBin(6))
        ' Zero gives an empty string, not "0".
        Assert.Equal("", DecToBin(0))
        Assert.Equal("FF", DecToHex(255))
        Assert.Equal("10", DecToOct(8))
        Assert.Equal(255L, HexToDec("ff"))
        Assert.Equal(15L, OctToDec("17"))
        Assert.Equal(6L, BinToDec("110"))
    End Sub

    <Fact>
    Public Sub J26_DateYMD_borrows_a_year_and_a_month()
        Dim y, m, d As Integer
        ' Two whole months from the 15th reach the 15th of January, and 16 + 10 more days reach
        ' the 10th of February, so 26. Swapping the two dates gives the same result.
        DateYMD(New Date(2023, 11, 15), New Date(2024, 2, 10), y, m, d)
        Assert.Equal({0, 2, 26}, {y, m, d})
        DateYMD(New Date(2024, 2, 10), New Date(2023, 11, 15), y, m, d)
        Assert.Equal({0, 2, 26}, {y, m, d})
        ' The end of January to the first of March counts as one month and one day, although
        ' February has no 31st.
        DateYMD(New Date(2024, 1, 31), New Date(2024, 3, 1), y, m, d)
        Assert.Equal({0, 1, 1}, {y, m, d})
        DateYMD(New Date(2020, 5, 1), New Date(2024, 5, 1), y, m, d)
        Assert.Equal({4, 0, 0}, {y, m, d})
    End Sub
End Class
