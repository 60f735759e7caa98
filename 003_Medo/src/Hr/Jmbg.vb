Namespace Hr
''' <summary>
''' Jmbg class contains functions for JMBG validity check and information retreival.
''' </summary>
Public Class Jmbg

    ''' <summary>
    ''' Returns value indicating if given jmbg is valid.
    ''' </summary>
    ''' <param name="jmbg">JMBG value.</param>
    Public Shared Function IsValid(ByVal jmbg As String) As Boolean
        ' Any exception ends as False. That covers a Nothing string, non-numeric date digits and
        ' an impossible date.
        Try
            If jmbg.Length = 13 Then
                ' This is an implicit String-to-Integer conversion, so text that does not parse
                ' throws into the catch.
                Dim xDate As Integer = jmbg.Substring(0, 2)
                Dim xMonth As Integer = jmbg.Substring(2, 2)
                Dim xYear As Integer = jmbg.Substring(4, 3)
                ' A three-digit year above 800 means 1xxx and anything else means 2xxx. For
                ' example "966" is 1966, "005" is 2005, and "800" itself becomes 2800.
                If xYear > 800 Then xYear += 1000 Else xYear += 2000
                Dim xTestDate As Date = New Date(xYear, xMonth, xDate)
                ' Formatting the parsed date back and comparing rejects prefixes that parse to the
                ' same date but are written differently, such as with a sign or a space.
                If xTestDate.ToString("ddMM", Globalization.CultureInfo.InvariantCulture) + xTestDate.ToString("yyyy", Globalization.CultureInfo.InvariantCulture).Substring(1, 3) <> jmbg.Substring(0, 7) Then Return False

                ' Izracunavanje kontrolne cifre
                'The 13th digit is the control digit and it is automatically set when an ID number is created.
                'It is calculated with a so-called modulus 11 function, 
                'using the other 12 digits of the ID number and the fixed multipliers in the string "765432765432".
                'Determining the Kontrolna cifra for an ID number:
                '1 Take the first 12 digits of the number.
                '2 In the same order as the 12-digit number, take the given digits of the fixed multiplier "765432765432".
                '3 Multiply each number in the 12-digit number with the one under it.
                '4 Add the products of the multiplications above together.
                '5 Divide the total by 11. The remainder of the division operation should be a number between 0 and 10. If the remainder is 0, the result is 0; if the remainder is 1 the result is invalid; for all other remainders subtract the remainder from 11 above to get the result.
                Dim xKontrolnaCifra As Integer

                ' xWeights holds the weights 7,6,5,4,3,2 twice, one for each of the first twelve
                ' digits. xByte holds the ASCII codes of the input.
                Dim xWeights As Byte()
                Dim xByte As Byte()
                ReDim xWeights(11)
                xWeights(0) = 7
                xWeights(1) = 6
                xWeights(2) = 5
                xWeights(3) = 4
                xWeights(4) = 3
                xWeights(5) = 2
                xWeights(6) = 7
                xWeights(7) = 6
                xWeights(8) = 5
                xWeights(9) = 4
                xWeights(10) = 3
                xWeights(11) = 2
                ' Characters outside ASCII become bytes that fail the 48 to 57 digit test.
                xByte = System.Text.Encoding.ASCII.GetBytes(jmbg)
                ' Example: the digits 010199071000 give 0+6+0+4+27+18+0+42+5+0+0+0 = 102. Then 102
                ' Mod 11 = 3, so the control digit is 11-3 = 8.
                For xCount As Integer = 0 To 11
                    If xByte(xCount) >= 48 And xByte(xCount) <= 57 Then 'jmbg is numeric
                        xKontrolnaCifra += ((xByte(xCount) - 48) * xWeights(xCount))
                    Else
                        Return False
                    End If
                Next
                ' A remainder of 1 would need the value 10, which no single digit can hold, so
                ' such numbers are never valid.
                Select Case xKontrolnaCifra Mod 11
                    Case 0
                        xKontrolnaCifra = 0
                    Case 1
                        Return False
                    Case Else
                        xKontrolnaCifra = 11 - (xKontrolnaCifra Mod 11)
                End Select
                Dim xChar As Byte = CType((xKontrolnaCifra + 48), Byte)

                ' Only the thirteenth byte is compared, because the length was already fixed at
                ' 13.
                If xByte(12) = xChar Then Return True Else Return False
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns adjusted jmbg value. First 12 characters are always considered.
    ''' </summary>
    ''' <param name="jmbg">JMBG value.</param>
    Public Shared Function GetValid(ByVal jmbg As String) As String
        ' Input shorter than 12 characters, or an exception, leaves the function without a Return,
        ' so the caller gets Nothing rather than "".
        Try
            If jmbg.Length >= 12 Then
                ' Any thirteenth character is dropped here and recomputed below.
                jmbg = jmbg.Substring(0, 12)
                Dim xDate As Integer = jmbg.Substring(0, 2)
                Dim xMonth As Integer = jmbg.Substring(2, 2)
                Dim xYear As Integer = jmbg.Substring(4, 3)
                If xYear > 800 Then xYear += 1000 Else xYear += 2000
                Dim xTestDate As Date = New Date(xYear, xMonth, xDate)
                ' The date prefix is rewritten in its canonical form. An impossible date throws
                ' instead of being repaired.
                If xTestDate.ToString("ddMM", Globalization.CultureInfo.InvariantCulture) + xTestDate.ToString("yyyy", Globalization.CultureInfo.InvariantCulture).Substring(1, 3) <> jmbg.Substring(0, 7) Then
                    jmbg = xTestDate.ToString("ddMM", Globalization.CultureInfo.InvariantCulture) + xTestDate.ToString("yyyy", Globalization.CultureInfo.InvariantCulture).Substring(1, 3) + jmbg.Substring(7, 5)
                End If

                'Izracunavanje kontrolne cifre
                'The 13th digit is the control digit and it is automatically set when an ID number is created.
                'It is calculated with a so-called modulus 11 function, 
                'using the other 12 digits of the ID number and the fixed multipliers in the string "765432765432".
                'Determining the Kontrolna cifra for an ID number:
                '1 Take the first 12 digits of the number.
                '2 In the same order as the 12-digit number, take the given digits of the fixed multiplier "765432765432".
                '3 Multiply each number in the 12-digit number with the one under it.
                '4 Add the products of the multiplications above together.
                '5 Divide the total by 11. The remainder of the division operation should be a number between 0 and 10. If the remainder is 0, the result is 0; if the remainder is 1 the result is invalid; for all other remainders subtract the remainder from 11 above to get the result.
                Dim xKontrolnaCifra As Integer

                Dim xWeights As Byte()
                Dim xByte As Byte()
                ReDim xWeights(11)
                xWeights(0) = 7
                xWeights(1) = 6
                xWeights(2) = 5
                xWeights(3) = 4
                xWeights(4) = 3
                xWeights(5) = 2
                xWeights(6) = 7
                xWeights(7) = 6
                xWeights(8) = 5
                xWeights(9) = 4
                xWeights(10) = 3
                xWeights(11) = 2
                xByte = System.Text.Encoding.ASCII.GetBytes(jmbg)
                ' Only positions 7 to 11 can still fail here, since the first seven characters are
                ' already the digits of a formatted date.
                For xCount As Integer = 0 To 11
                    If xByte(xCount) >= 48 And xByte(xCount) <= 57 Then 'jmbg is numeric
                        xKontrolnaCifra += ((xByte(xCount) - 48) * xWeights(xCount))
                    Else
                        Return ""
                    End If
                Next
                Select Case xKontrolnaCifra Mod 11
                    Case 0
                        xKontrolnaCifra = 0
                    Case 1
                        ' The value 10 marks that no control digit exists, and the check below
                        ' turns it into "".
                        xKontrolnaCifra = 10
                    Case Else
                        xKontrolnaCifra = 11 - (xKontrolnaCifra Mod 11)
                End Select
                Dim xChar As Byte = CType((xKontrolnaCifra + 48), Byte)

                If xKontrolnaCifra < 10 Then
                    ' This returns the 12 checked characters plus the computed digit, always 13
                    ' characters.
                    Return System.Text.Encoding.ASCII.GetString(xByte) + Chr(xChar)
                Else 'nema validne kontrolne cifre
                    Return ""
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Returns gender.
    ''' </summary>
    ''' <param name="jmbg">JMBG value.</param>
    Public Shared Function GetGender(ByVal jmbg As String) As Gender
        ' Only a number that passes IsValid gives Male or Female.
        If IsValid(jmbg) = True Then
            ' Three characters from index 9 decide the gender: 000 to 499 is Male and 500 to 999
            ' is Female.
            If CInt(jmbg.Substring(9, 3)) < 500 Then Return Gender.Male Else Return Gender.Female
        Else
            Return Gender.Unknown
        End If
    End Function

    ''' <summary>
    ''' Returns true if male. False if not male.
    ''' </summary>
    ''' <param name="jmbg">JMBG value.</param>
    Public Shared Function GetGenderBoolean(ByVal jmbg As String) As Boolean
        If GetGender(jmbg) = Gender.Male Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Returns birth date.
    ''' If jmbg is not valid, returns 0001-Jan-01.
    ''' </summary>
    ''' <param name="jmbg">JMBG value.</param>
    ''' <remarks>Invalid and impossible dates will be returned as nothing.</remarks>
    Public Shared Function GetBirthDate(ByVal jmbg As String) As Date
        ' The checksum is required here, so any failure returns the default Date.
        Return GetBirthDate(jmbg, False)
    End Function

    ''' <summary>
    ''' Returns valid date even if jmbg is not valid.
    ''' </summary>
    ''' <param name="jmbg">JMBG value.</param>
    ''' <param name="tryInvalid">Should returned date be forced if jmgb is not valid.</param>
    Public Shared Function GetBirthDate(ByVal jmbg As String, ByVal tryInvalid As Boolean) As Date
        ' Or evaluates IsValid even when tryInvalid is True. IsValid catches its own exceptions,
        ' so Nothing input is allowed here.
        If IsValid(jmbg) Or tryInvalid Then
            '05-Mar-1966
            Dim xDate As Integer
            Dim xMonth As Integer
            Dim xYear As Integer
            Try
                xDate = jmbg.Substring(0, 2)
                xMonth = jmbg.Substring(2, 2)
                xYear = jmbg.Substring(4, 3)
                ' This uses the same year rule as IsValid: "966" is 1966 and "005" is 2005.
                If xYear > 800 Then xYear += 1000 Else xYear += 2000
                ' Even with tryInvalid, an impossible date still throws, and the function then
                ' returns the default Date, 0001-01-01.
                Dim xTempDate As Date = New Date(xYear, xMonth, xDate)
                Return xTempDate
            Catch ex As Exception
            End Try
        End If
    End Function

    ''' <summary>
    ''' Returns region from where the user is coming from.
    ''' </summary>
    ''' <param name="jmbg">JMBG value.</param>
    Public Shared Function GetRegion(ByVal jmbg As String) As Region
        If IsValid(jmbg) = True Then
            ' Two characters from index 7 hold the region code.
            Dim xDig1 As String = jmbg.Substring(7, 2)
            If xDig1 = "03" Then Return Region.Foreign
            'BiH
            If xDig1 = "10" Then Return Region.BiH
            If xDig1 = "11" Then Return Region.BiH
            If xDig1 = "12" Then Return Region.BiH
            If xDig1 = "13" Then Return Region.BiH
            If xDig1 = "14" Then Return Region.BiH
            If xDig1 = "15" Then Return Region.BiH
            If xDig1 = "16" Then Return Region.BiH
            If xDig1 = "17" Then Return Region.BiH
            If xDig1 = "18" Then Return Region.BiH
            If xDig1 = "19" Then Return Region.BiH
            'Montenegro
            If xDig1 = "20" Then Return Region.Montenegro
            If xDig1 = "21" Then Return Region.Montenegro
            If xDig1 = "22" Then Return Region.Montenegro
            If xDig1 = "23" Then Return Region.Montenegro
            If xDig1 = "24" Then Return Region.Montenegro
            If xDig1 = "25" Then Return Region.Montenegro
            If xDig1 = "26" Then Return Region.Montenegro
            If xDig1 = "27" Then Return Region.Montenegro
            If xDig1 = "28" Then Return Region.Montenegro
            If xDig1 = "29" Then Return Region.Montenegro
            'Croatia
            If xDig1 = "30" Then Return Region.Croatia
            If xDig1 = "31" Then Return Region.Croatia
            If xDig1 = "32" Then Return Region.Croatia
            If xDig1 = "33" Then Return Region.Croatia
            If xDig1 = "34" Then Return Region.Croatia
            If xDig1 = "35" Then Return Region.Croatia
            If xDig1 = "36" Then Return Region.Croatia
            If xDig1 = "37" Then Return Region.Croatia
            If xDig1 = "38" Then Return Region.Croatia
            If xDig1 = "39" Then Return Region.Croatia
            'Macedonia
            If xDig1 = "40" Then Return Region.Macedonia
            If xDig1 = "41" Then Return Region.Macedonia
            If xDig1 = "42" Then Return Region.Macedonia
            If xDig1 = "43" Then Return Region.Macedonia
            If xDig1 = "44" Then Return Region.Macedonia
            If xDig1 = "45" Then Return Region.Macedonia
            If xDig1 = "46" Then Return Region.Macedonia
            If xDig1 = "47" Then Return Region.Macedonia
            If xDig1 = "48" Then Return Region.Macedonia
            If xDig1 = "49" Then Return Region.Macedonia
            'Slovenia
            If xDig1 = "50" Then Return Region.Slovenia
            If xDig1 = "51" Then Return Region.Slovenia
            If xDig1 = "52" Then Return Region.Slovenia
            If xDig1 = "53" Then Return Region.Slovenia
            If xDig1 = "54" Then Return Region.Slovenia
            If xDig1 = "55" Then Return Region.Slovenia
            If xDig1 = "56" Then Return Region.Slovenia
            If xDig1 = "57" Then Return Region.Slovenia
            If xDig1 = "58" Then Return Region.Slovenia
            If xDig1 = "59" Then Return Region.Slovenia
            'Serbia
            If xDig1 = "70" Then Return Region.Serbia
            If xDig1 = "71" Then Return Region.Serbia
            If xDig1 = "72" Then Return Region.Serbia
            If xDig1 = "73" Then Return Region.Serbia
            If xDig1 = "74" Then Return Region.Serbia
            If xDig1 = "75" Then Return Region.Serbia
            If xDig1 = "76" Then Return Region.Serbia
            If xDig1 = "77" Then Return Region.Serbia
            If xDig1 = "78" Then Return Region.Serbia
            If xDig1 = "79" Then Return Region.Serbia
            'Vojvodina (Serbia)
            If xDig1 = "80" Then Return Region.Serbia_Vojvodina
            If xDig1 = "81" Then Return Region.Serbia_Vojvodina
            If xDig1 = "82" Then Return Region.Serbia_Vojvodina
            If xDig1 = "83" Then Return Region.Serbia_Vojvodina
            If xDig1 = "84" Then Return Region.Serbia_Vojvodina
            If xDig1 = "85" Then Return Region.Serbia_Vojvodina
            If xDig1 = "86" Then Return Region.Serbia_Vojvodina
            If xDig1 = "87" Then Return Region.Serbia_Vojvodina
            If xDig1 = "88" Then Return Region.Serbia_Vojvodina
            If xDig1 = "89" Then Return Region.Serbia_Vojvodina
            'Kosovo (Serbia)
            If xDig1 = "90" Then Return Region.Serbia_Kosovo
            If xDig1 = "91" Then Return Region.Serbia_Kosovo
            If xDig1 = "92" Then Return Region.Serbia_Kosovo
            If xDig1 = "93" Then Return Region.Serbia_Kosovo
            If xDig1 = "94" Then Return Region.Serbia_Kosovo
            If xDig1 = "95" Then Return Region.Serbia_Kosovo
            If xDig1 = "96" Then Return Region.Serbia_Kosovo
            If xDig1 = "97" Then Return Region.Serbia_Kosovo
            If xDig1 = "98" Then Return Region.Serbia_Kosovo
            If xDig1 = "99" Then Return Region.Serbia_Kosovo

            ' Codes 00 to 02, 04 to 09 and 60 to 69 reach this line and give Unknown.
            Return Region.Unknown
        End If
    End Function

End Class
End Namespace
