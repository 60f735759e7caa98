Imports System.Globalization
Imports Convert = Medo.Convert

''' <summary>
''' Medo.Convert.
''' </summary>
Public Class ConvertTests

    ''' <summary>
    ''' DBNull gives the type's empty value (0, "" or a default Date) unless a default is passed.
    ''' Text that cannot be converted also gives the default.
    ''' </summary>
    <Fact>
    Public Sub BoxedValuesBecomeTypedAndDBNullGivesTheEmptyValue()
        Assert.Equal(12, Convert.CToInteger(CObj("12")))
        Assert.Equal(0, Convert.CToInteger(DBNull.Value))
        Assert.Equal("", Convert.CToString(DBNull.Value))
        Assert.Equal(New Date(), Convert.CToDateTime(DBNull.Value))
        Assert.Equal(7, Convert.CToInteger(DBNull.Value, 7))
        Assert.Equal(7, Convert.CToInteger(CObj("x"), 7))
        ' A boxed Single converts to Double; 1.5 is exact in both types.
        Assert.Equal(1.5, Convert.CToDouble(CObj(1.5F)))
    End Sub

    <Fact>
    Public Sub InvariantTextRoundTripsWhateverTheCulture()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' Croatian uses a comma as its decimal separator, so passing under hr-HR shows that the
        ' invariant methods ignore the thread culture.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("hr-HR")
        Try
            Assert.Equal("1.5", Convert.CToInvariant(1.5))
            Assert.Equal(1.5D, Convert.CToDecimalFromInvariant("1.5"))
            Dim moment As New Date(2000, 1, 2, 3, 4, 5)
            Assert.Equal(moment, Convert.CToDateTimeFromInvariant(Convert.CToInvariant(moment)))
            Assert.Equal(9, Convert.CToIntegerFromInvariant("x", 9))
            Assert.True(Convert.CToBooleanFromInvariant("True"))
        Finally
            ' The original culture is restored so other tests are not affected.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub SqlLiteralsAreQuotedAndEscaped()
        ' Each single quote is doubled and the whole is wrapped in quotes, so a lone quote
        ' character becomes four quotes.
        Assert.Equal("'it''s'", Convert.CToSQL("it's"))
        Assert.Equal("''''", Convert.CToSQL("'"c))
        ' Dates go between # signs in month/day/year order; numbers and booleans go in without
        ' quotes.
        Assert.Equal("#01/02/2000 03:04:05#", Convert.CToSQL(New Date(2000, 1, 2, 3, 4, 5)))
        Assert.Equal("1.5", Convert.CToSQL(1.5))
        Assert.Equal("True", Convert.CToSQL(True))
    End Sub

    <Fact>
    Public Sub BytesAndTextConvert()
        ' With True, a control byte shows as its bracketed name and a printable byte as its
        ' character. Without it, the byte becomes the character of the same code.
        Assert.Equal("[NUL]", Convert.CToString(CByte(0), True))
        Assert.Equal("[US]", Convert.CToString(CByte(31), True))
        Assert.Equal("A", Convert.CToString(CByte(65), True))
        Assert.Equal(ChrW(0), Convert.CToString(CByte(0)))
        ' With True, each byte is one character. Without it, two bytes make one little-endian
        ' UTF-16 character, so 72,0 gives "H".
        Assert.Equal("Hi", Convert.CToString(New Byte() {72, 105}, True))
        Assert.Equal("Hi", Convert.CToString(New Byte() {72, 0, 105, 0}))
        Assert.Equal(New Byte() {72, 105}, Convert.CToByteArray("Hi", True))
        Assert.Equal(New Byte() {72, 0, 105, 0}, Convert.CToByteArray("Hi"))
        Assert.Equal("a"c, Convert.CToChar("abc"))
        ' Empty text gives Char.MinValue instead of throwing.
        Assert.Equal(Char.MinValue, Convert.CToChar(""))
        Assert.Equal(ChrW(27), Convert.CToChar(Medo.ByteFriendlyName.ESC))
    End Sub

    <Fact>
    Public Sub HexOfBytesAndNumbers()
        ' Hex digits are read in either case. An odd length or a non-hex digit gives Nothing
        ' rather than an exception.
        Assert.Equal(New Byte() {&H12, &HAC, &H41, &H7B}, Convert.CToByteArrayFromHex("12ac417B"))
        Assert.Null(Convert.CToByteArrayFromHex("ABC"))
        Assert.Null(Convert.CToByteArrayFromHex("0G"))
        Assert.Equal("FF", Convert.CToHex(CByte(255)))
        Assert.Equal("000AFF", Convert.CToHex(New Byte() {0, 10, 255}))
        ' Numbers drop leading zeros, while bytes always keep two digits each.
        Assert.Equal("0", Convert.CToHex(0))
        Assert.Equal("7FFFFFFF", Convert.CToHex(Integer.MaxValue))
    End Sub

    <Fact>
    Public Sub HexOfNegativesIsTwosComplementAtTheTypesWidth()
        ' Negative values are written at the full width of their type: -1 as Short gives four F
        ' digits, and -256 as Integer gives eight digits ending in 00.
        Assert.Equal("FFFF", Convert.CToHex(CShort(-1)))
        Assert.Equal("8000", Convert.CToHex(Short.MinValue))
        Assert.Equal("FFFFFF00", Convert.CToHex(-256))
        Assert.Equal("FFFFFFFFFFFFFFFE", Convert.CToHex(-2L))
        Assert.Equal("8000000000000000", Convert.CToHex(Long.MinValue))
    End Sub

    <Fact>
    Public Sub HexPaddingFillsWithZerosAndNeedsAPositiveLength()
        ' Padding adds leading zeros up to the given length. A value that is already wider, such
        ' as -1 as Short at length 2, keeps all its digits, and length 0 gives Nothing.
        Assert.Equal("00FF", Convert.CToHex(255, 4))
        Assert.Equal("000F", Convert.CToHex(CShort(15), 4))
        Assert.Equal("0F", Convert.CToHex(CByte(15), 2))
        Assert.Equal("FFFF", Convert.CToHex(CShort(-1), 2))
        Assert.Null(Convert.CToHex(255, 0))
    End Sub

    <Fact>
    Public Sub ColorsFromNamesAndHex()
        ' Names match without regard to case. Six hex digits give an opaque color and eight digits
        ' put alpha first, with or without a leading #.
        Assert.Equal(Color.FromArgb(255, 0, 0), Convert.CToColor("Red"))
        Assert.Equal(Color.FromArgb(0, 0, 128), Convert.CToColor("darkblue"))
        Assert.Equal(Color.FromArgb(255, 153, 51), Convert.CToColor("FF9933"))
        Assert.Equal(Color.FromArgb(255, 153, 51), Convert.CToColor("#FF9933"))
        Assert.Equal(Color.FromArgb(128, 255, 0, 16), Convert.CToColor("80FF0010"))
        Assert.Equal(Color.FromArgb(128, 255, 0, 16), Convert.CToColor("#80FF0010"))
    End Sub

    <Fact>
    Public Sub ColorsFallBackToBlack()
        ' Any text that is neither an accepted name nor clean hex, and Nothing as well, gives
        ' Black.
        Assert.Equal(Color.Black, Convert.CToColor("xFF9933"))
        Assert.Equal(Color.Black, Convert.CToColor("x80FF0010"))
        Assert.Equal(Color.Black, Convert.CToColor("nothing"))
        Assert.Equal(Color.Black, Convert.CToColor("orange"))
        Assert.Equal(Color.Black, Convert.CToColor(Nothing))
    End Sub

    ''' <summary>
    ''' Bits are taken five at a time starting from the most significant bit of the first byte. With
    ''' True, the text goes in as one byte per character.
    ''' </summary>
    <Fact>
    Public Sub PersonalAlphabetTakesFiveBitsACharacterFromTheTop()
        ' 00000001 00000010 00000011 00000100 00000101 -> 0 4 1 0 6 1 0 5
        Assert.Equal("26328327", Convert.CToPAlpha(New Byte() {1, 2, 3, 4, 5}))
        ' "Hello" -> 01001 00001 10010 10110 11000 11011 00011 01111 -> 9 1 18 22 24 27 3 15
        Assert.Equal("B3LQSV5H", Convert.CToPAlpha("Hello", True))
        ' 11111111 -> 11111 111(00) -> 31 28: the last bits fill the last character from its top.
        Assert.Equal("ZW", Convert.CToPAlpha(New Byte() {255}))
        ' An empty array gives Nothing, not an empty string.
        Assert.Null(Convert.CToPAlpha(New Byte() {}))
    End Sub

    <Fact>
    Public Sub UnitsConvert()
        ' An inch is 25.4 mm, so 100 hundredths of an inch make 25.4 mm. An inch is 1440 twips, so
        ' 100 hundredths give 1440 twips and 50 give 720.
        Assert.Equal(100.0F, Convert.CToHundredthInchFromMillimeter(25.4F), 3)
        Assert.Equal(25.4F, Convert.CToMillimeterFromHundredthInch(100.0F), 3)
        Assert.Equal(1440, Convert.CToTwipsFromHundredthInch(100))
        Assert.Equal(720.0F, Convert.CToTwipsFromHundredthInch(50.0F), 3)
    End Sub
End Class
