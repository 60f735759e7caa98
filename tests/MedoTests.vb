Imports System.Globalization
Imports Medo
Imports Medo.Hr

''' <summary>
''' Legacy helpers, random, text, RC4 and the Croatian data.
''' </summary>
Public Class LegacyTests

    <Fact>
    Public Sub LegacyConstantsAndFunctions()
        Assert.Equal(ChrW(0), Legacy.vbNullChar)
        Assert.Equal(ChrW(13) & ChrW(10), Legacy.vbCrLf)
        Assert.Equal(ChrW(13) & ChrW(10), Legacy.vbCr & Legacy.vbLf)
        Assert.Equal(ChrW(9), Legacy.vbTab)
        Assert.Equal(65, Legacy.Asc("A"c))
        ' Asc of a string uses its first character.
        Assert.Equal(66, Legacy.Asc("Bc"))
        Assert.Equal("A", Legacy.Chr(CByte(65)))
        Assert.Equal(Legacy.vbCr, Legacy.Chr(CByte(13)))
        Assert.Equal(9, Legacy.Asc(Legacy.Chr(9)))
        Assert.Equal(42, Legacy.IIf(True, 42, 7))
        Assert.Equal("no", Legacy.IIf(False, "yes", "no"))
        ' GetProperCase capitalizes the first letter after each separator, which is a space by
        ' default or the one passed in.
        Assert.Equal("Hello Big World", Legacy.GetProperCase("hello big world"))
        Assert.Equal("A-B", Legacy.GetProperCase("a-b", "-"))
    End Sub

    <Fact>
    Public Sub ChrWrapsPast255AndEmptyTextGivesZero()
        ' Chr wraps values past 255, so 300 gives the character for 300 - 256 = 44, a comma.
        Assert.Equal(",", Legacy.Chr(300))
        Assert.Equal(",", Legacy.Chr(CShort(300)))
        ' Empty text gives 0 from Asc and stays empty from GetProperCase, instead of throwing.
        Assert.Equal(0, Legacy.Asc(""))
        Assert.Equal("", Legacy.GetProperCase(""))
    End Sub

    <Fact>
    Public Sub FileSizeLimitsAreStrictAnd1024Based()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' The invariant culture fixes the decimal point in the formatted sizes; the Finally block
        ' restores the old culture.
        Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Try
            ' A unit is used only when the size is above the limit: 1024 stays in bytes and
            ' 1048576 stays 1024.00 KB. Meanwhile 1536 / 1024 gives 1.50 KB and 2097152 / 1048576
            ' gives 2.00 MB, and the second argument sets the number format.
            Assert.Equal("1024 B", Legacy.GetFileSize(1024))
            Assert.Equal("1.50 KB", Legacy.GetFileSize(1536))
            Assert.Equal("1024.00 KB", Legacy.GetFileSize(1048576))
            Assert.Equal("2.00 MB", Legacy.GetFileSize(2097152))
            Assert.Equal("1.5 GB", Legacy.GetFileSize(1610612736, "0.0"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub SwapExchangesAndUpperBoundOfNothingIsMinusOne()
        Dim a = 1, b = 2
        ' Swap exchanges its arguments by reference, for value types and for strings alike.
        Helper.Swap(a, b)
        Assert.Equal({2, 1}, {a, b})
        Dim s1 = "x", s2 = "y"
        Helper.Swap(s1, s2)
        Assert.Equal({"y", "x"}, {s1, s2})
        Assert.Equal(2, Helper.GetUpperBound(New Integer() {1, 2, 3}))
        ' Nothing and an empty array both give -1, so a loop running To GetUpperBound runs zero
        ' times.
        Assert.Equal(-1, Helper.GetUpperBound(CType(Nothing, Integer())))
        Assert.Equal(-1, Helper.GetUpperBound(New String() {}))
    End Sub

    <Fact>
    Public Sub RandomDrawsFromOneSharedSequence()
        ' Over 100 draws, Next(min, max) stays below max, Next(n) stays below n and NextDouble
        ' stays below 1.
        For i = 1 To 100
            Assert.InRange(Medo.Random.Next(5, 10), 5, 9)
            Assert.InRange(Medo.Random.Next(3), 0, 2)
            Assert.InRange(Medo.Random.NextDouble(), 0.0, 0.9999999999)
        Next
        Assert.True(Medo.Random.Next() >= 0)
        Dim buffer(63) As Byte
        Medo.Random.NextBytes(buffer)
        ' 64 bytes that are all zero are very unlikely, so one nonzero byte shows that the buffer
        ' was filled.
        Assert.Contains(buffer, Function(x) x <> 0)
        ' A minimum above the maximum throws ArgumentOutOfRangeException.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() Medo.Random.Next(10, 5))
    End Sub

    <Fact>
    Public Sub StringAdderJoinsWithItsSeparator()
        ' The default separator is one space, and no separator goes before the first piece. A
        ' separator passed to Append is the one placed before that piece.
        Dim spaced As New Text.StringAdder()
        spaced.Append("a")
        spaced.Append("b")
        Assert.Equal("a b", spaced.ToString())
        Dim listed As New Text.StringAdder(", ")
        listed.Append("a")
        listed.Append("b")
        listed.Append("c", "; ")
        Assert.Equal("a, b; c", listed.ToString())
    End Sub
End Class

Public Class RC4Tests
    Private Shared Function Ascii(ByVal text As String) As Byte()
        Return System.Text.Encoding.ASCII.GetBytes(text)
    End Function

    ''' <summary>
    ''' Each row holds key, plaintext and the expected cipher in hex. Decrypting the cipher bytes
    ''' must give the plaintext back.
    ''' </summary>
    <Theory>
    <InlineData("Key", "Plaintext", "BBF316E8D940AF0AD3")>
    <InlineData("Wiki", "pedia", "1021BF0420")>
    <InlineData("Secret", "Attack at dawn", "459448701A190F4FA514250A38D4")>
    Public Sub PublishedVectorsEncryptAndDecrypt(ByVal key As String, ByVal plain As String, ByVal cipher As String)
        Assert.Equal(cipher, Medo.Convert.CToHex(Security.Cryptography.RC4.GetEncrypt(Ascii(plain), Ascii(key))))
        Assert.Equal(Ascii(plain), Security.Cryptography.RC4.GetDecrypt(Medo.Convert.CToByteArrayFromHex(cipher), Ascii(key)))
    End Sub

    <Fact>
    Public Sub StringOverloadsRoundTrip()
        ' "pe" under "Wiki" gives 10 21; "Plaintext" under "Key" gives bytes from 128 up, which stay.
        Dim cipher = Security.Cryptography.RC4.GetEncrypt("pe", "Wiki", True)
        ' With True, each cipher byte becomes the character of the same code.
        Assert.Equal(ChrW(&H10) & "!", cipher)
        Assert.Equal("pe", Security.Cryptography.RC4.GetDecrypt(cipher, "Wiki", True))
        cipher = Security.Cryptography.RC4.GetEncrypt("Plaintext", "Key", True)
        ' Reading each character's code back as a byte gives the same hex as the byte overload.
        Assert.Equal("BBF316E8D940AF0AD3", Medo.Convert.CToHex(cipher.Select(Function(c) CByte(AscW(c))).ToArray()))
        Assert.Equal("Plaintext", Security.Cryptography.RC4.GetDecrypt(cipher, "Key", True))
        ' The UTF-16 cipher of this text holds a lone surrogate.
        Assert.Equal("Plaintext", Security.Cryptography.RC4.GetDecrypt(Security.Cryptography.RC4.GetEncrypt("Plaintext", "Key"), "Key"))
    End Sub

    <Fact>
    Public Sub InputStaysAndThreadsDoNotMix()
        ' The input is compared after encryption to show it is not changed in place.
        Dim plain = Ascii("Attack at dawn")
        Security.Cryptography.RC4.GetEncrypt(plain, Ascii("Secret"))
        Assert.Equal(Ascii("Attack at dawn"), plain)
        Dim data(4095) As Byte
        Dim keys = {Ascii("Key"), Ascii("Wiki")}
        ' The expected ciphers are made on one thread first. Then 400 parallel calls, alternating
        ' between two keys, must match them, so concurrent calls never mix their key state.
        Dim expected = keys.Select(Function(k) Security.Cryptography.RC4.GetEncrypt(data, k)).ToArray()
        Dim results(399)() As Byte
        Threading.Tasks.Parallel.For(0, results.Length, Sub(i) results(i) = Security.Cryptography.RC4.GetEncrypt(data, keys(i Mod 2)))
        For i = 0 To results.Length - 1
            Assert.Equal(expected(i Mod 2), results(i))
        Next
    End Sub
End Class

Public Class JmbgTests
    ' 05.03.1966, region 33 (Croatia), 000 (male): 0+30+0+12+27+12+42+18+15 = 156, 156 Mod 11 = 2.
    Private Const Male As String = "0503966330009"
    ' The same with 500 (female): 156 + 20 = 176, remainder 0, so the control digit is 0.
    Private Const Female As String = "0503966335000"

    <Fact>
    Public Sub ValidNumberGivesItsFacts()
        Assert.True(Jmbg.IsValid(Male))
        Assert.Equal(Gender.Male, Jmbg.GetGender(Male))
        Assert.True(Jmbg.GetGenderBoolean(Male))
        Assert.Equal(New Date(1966, 3, 5), Jmbg.GetBirthDate(Male))
        Assert.Equal(Region.Croatia, Jmbg.GetRegion(Male))
        ' GetValid on the first twelve digits appends the control digit worked out above.
        Assert.Equal(Male, Jmbg.GetValid(Male.Substring(0, 12)))
    End Sub

    <Fact>
    Public Sub ControlDigitRemaindersZeroAndOne()
        Assert.True(Jmbg.IsValid(Female))
        Assert.Equal(Gender.Female, Jmbg.GetGender(Female))
        Assert.False(Jmbg.GetGenderBoolean(Female))
        ' 156 + 10 = 166, remainder 1: no digit fits.
        For d = 0 To 9
            Assert.False(Jmbg.IsValid("050396633005" & d))
        Next
        ' With remainder 1 no control digit fits, so GetValid returns an empty string rather than
        ' Nothing.
        Assert.Equal("", Jmbg.GetValid("050396633005"))
    End Sub

    <Fact>
    Public Sub InvalidNumbersAreRejected()
        ' Each of these is invalid: a wrong control digit, a day 31 in month 02, a letter, only
        ' twelve digits, or Nothing. For an invalid number, gender and region come back as
        ' Unknown.
        Assert.False(Jmbg.IsValid("0503966330001"))
        Assert.False(Jmbg.IsValid("3102966330009"))
        Assert.False(Jmbg.IsValid("05039663300a9"))
        Assert.False(Jmbg.IsValid("050396633000"))
        Assert.False(Jmbg.IsValid(Nothing))
        Assert.Equal(Gender.Unknown, Jmbg.GetGender("0503966330001"))
        Assert.Equal(Region.Unknown, Jmbg.GetRegion("0503966330001"))
    End Sub

    <Fact>
    Public Sub GetValidRewritesDatePrefixAndControlDigit()
        ' GetValid replaces a wrong control digit and turns a leading + into 0. It gives Nothing
        ' for input that is too short or has an impossible date.
        Assert.Equal(Male, Jmbg.GetValid("0503966330001"))
        Assert.Equal(Male, Jmbg.GetValid("+50396633000"))
        Assert.Null(Jmbg.GetValid("05039663"))
        Assert.Null(Jmbg.GetValid("3102966330009"))
    End Sub

    ''' <summary>
    ''' The year digits 005 read as 2005, and 966 reads as 1966.
    ''' </summary>
    <Fact>
    Public Sub BirthDateYearRuleAndTryInvalid()
        ' 01.01.2005, region 33, 001: 0+6+0+4+0+0+35+18+15+0+0+2 = 80, remainder 3.
        Assert.Equal(New Date(2005, 1, 1), Jmbg.GetBirthDate("0101005330018"))
        ' A wrong control digit makes GetBirthDate return the default Date unless True is passed,
        ' which reads the date anyway. An impossible date still gives the default.
        Assert.Equal(New Date(), Jmbg.GetBirthDate("0503966330001"))
        Assert.Equal(New Date(1966, 3, 5), Jmbg.GetBirthDate("0503966330001", True))
        Assert.Equal(New Date(), Jmbg.GetBirthDate("3102966330009", True))
    End Sub

    ''' <summary>
    ''' The region comes from the eighth and ninth digits: 71 is Serbia, 03 is Foreign and 60 is no
    ''' known region.
    ''' </summary>
    <Fact>
    Public Sub RegionsByCode()
        ' 01.01.1990, region 71: 102, remainder 3.
        Assert.Equal(Region.Serbia, Jmbg.GetRegion("0101990710008"))
        ' region 03: 0+6+0+4+27+18+0+0+15 = 70, remainder 4.
        Assert.Equal(Region.Foreign, Jmbg.GetRegion("0101990030007"))
        ' region 60: 0+6+0+4+27+18+0+36+0 = 91, remainder 3.
        Assert.Equal(Region.Unknown, Jmbg.GetRegion("0101990600008"))
    End Sub
End Class

Public Class PttTests

    <Fact>
    Public Sub LookupsByNumberAndCity()
        Assert.Equal("Zagreb", Ptt.GetCity(10000))
        Dim count As Integer
        ' A number matches each entry whose post number starts with those digits, and the ByRef
        ' count returns how many matched.
        Dim found = Ptt.GetPostIndexesLike(10, count)
        Assert.Equal(found.Length, count)
        Assert.NotEmpty(found)
        Assert.All(found, Sub(i) Assert.StartsWith("10", Ptt.PostNumber(i).ToString()))
        ' City lookup trims spaces and ignores case.
        Assert.Equal("Zagreb", Ptt.City(Ptt.GetPostIndexes("  zAgReB ")(0)))
        ' A trailing * matches each city that begins with the text before it, so * alone matches
        ' every entry.
        Dim zed = Ptt.GetPostIndexesLike("z*")
        Assert.Contains("Zadar", zed.Select(Function(i) Ptt.City(i)))
        Assert.All(zed, Sub(i) Assert.StartsWith("z", Ptt.City(i).ToLower()))
        Assert.Equal("Grad Zagreb", Ptt.Region(Ptt.GetPostIndex("Zagreb")))
        Assert.True(Ptt.Count > 40)
        Assert.Equal(Ptt.Count, Ptt.GetPostIndexesLike("*").Length)
        Assert.Equal(New Date(2003, 11, 4), Ptt.DataUpdatedDate)
    End Sub

    <Fact>
    Public Sub CentralOfficeWinsOverASettlementListedBeforeIt()
        ' This post number lists a settlement before the post office's own town. GetPostIndexes
        ' keeps file order, while GetPostIndex prefers the central entry.
        Dim all = Ptt.GetPostIndexes(42000)
        Assert.Equal({"Biškupec", "Varaždin"}, all.Select(Function(i) Ptt.City(i)))
        Assert.False(Ptt.IsCentral(all(0)))
        Assert.Equal("Varaždin", Ptt.City(Ptt.GetPostIndex(42000)))
        Assert.True(Ptt.IsCentral(Ptt.GetPostIndex(42000)))
    End Sub

    <Fact>
    Public Sub UnknownEntriesAndIndexesOutOfRange()
        ' An unknown number or name gives Nothing for an index list, -1 for a single index and ""
        ' for a city. An index outside 0 to Count - 1 gives 0, False or "" instead of throwing.
        Assert.Null(Ptt.GetPostIndexes(99999))
        Assert.Null(Ptt.GetPostIndexesLike("nowhere"))
        Assert.Equal(-1, Ptt.GetPostIndex(99999))
        Assert.Equal(-1, Ptt.GetPostIndex("nowhere"))
        Assert.Equal("", Ptt.GetCity(99999))
        Assert.Equal(0, Ptt.PostNumber(Ptt.Count))
        Assert.False(Ptt.IsCentral(-1))
        Assert.Equal("", Ptt.City(Ptt.Count))
        Assert.Equal("", Ptt.Region(-1))
    End Sub
End Class

Public Class HollidayTests

    <Fact>
    Public Sub EasterAndHolidays()
        ' Easter Sunday, the day after it and the day 60 days after it are all holidays, alongside
        ' fixed dates such as 25 December.
        Assert.Equal(New Date(2000, 4, 23), Holliday.GetEaster(2000))
        Assert.Equal(New Date(2024, 3, 31), Holliday.GetEaster(2024))
        Assert.True(Holliday.IsHolliday(New Date(2024, 3, 31)))
        Assert.True(Holliday.IsHolliday(New Date(2024, 4, 1)))
        Assert.True(Holliday.IsHolliday(New Date(2024, 5, 30)))
        Assert.True(Holliday.IsHolliday(New Date(2024, 12, 25)))
        Assert.False(Holliday.IsHolliday(New Date(2024, 3, 5)))
        ' The form without arguments checks today's date.
        Assert.Equal(Holliday.IsHolliday(Date.Today), Holliday.IsHolliday)
    End Sub

    <Fact>
    Public Sub TimeOfDayIsIgnored()
        ' Only the date part counts, so a time late in the day still matches.
        Assert.True(Holliday.IsHolliday(New Date(2024, 3, 31, 10, 0, 0)))
        Assert.True(Holliday.IsHolliday(New Date(2024, 4, 1, 23, 59, 0)))
        Assert.True(Holliday.IsHolliday(New Date(2024, 12, 25, 10, 0, 0)))
    End Sub

    <Fact>
    Public Sub YearsOutsideTheRule()
        ' For a year outside the rule, GetEaster returns the default Date and no day is a holiday.
        Assert.Equal(New Date(), Holliday.GetEaster(1500))
        Assert.False(Holliday.IsHolliday(New Date(1500, 1, 1)))
    End Sub
End Class
