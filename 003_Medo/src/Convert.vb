Imports System.Drawing
Imports System.Text



''' <summary>
''' Class containing various conversion functions.
''' </summary>
Public Class Convert

#Region "Boolean"

    ''' <summary>
    ''' Convert specified (boxed or otherwise in unknown state) to boolean (false if DBNull).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToBoolean(ByVal value As Object) As Boolean
        If TypeOf (value) Is System.DBNull Then
            Return False
        Else
            Return CType(value, Boolean)
        End If
    End Function

    ''' <summary>
    ''' Convert specified (boxed or otherwise in unknown state) to boolean. 
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    ''' <param name="defaultValue">Default value to return if original value is DBNull or on failure.</param>
    Public Shared Function CToBoolean(ByVal value As Object, ByVal defaultValue As Boolean) As Boolean
        If TypeOf (value) Is System.DBNull Then Return defaultValue
        Try
            Return CType(value, Boolean)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Convert value from string (such as "true" or "True") to Boolean value.
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    Public Shared Function CToBooleanFromInvariant(ByVal value As String) As Boolean
        Return System.Convert.ToBoolean(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value from string (such as "true" or "True") to Boolean value.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    ''' <param name="defaultValue">Default value to return on failure.</param>
    Public Shared Function CToBooleanFromInvariant(ByVal value As String, ByVal defaultValue As Boolean) As Boolean
        Try
            Return System.Convert.ToBoolean(value, New System.Globalization.CultureInfo(""))
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

#End Region

#Region "Byte"

    ''' <summary>
    ''' Convert specified (boxed or otherwise in unknown state) to byte (0 if DBNull).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToByte(ByVal value As Object) As Byte
        If TypeOf (value) Is System.DBNull Then
            Return 0
        Else
            Return CType(value, Byte)
        End If
    End Function

    ''' <summary>
    ''' Convert specified ByteFriendlyName to equivalent byte.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    <CLSCompliant(False)> _
    Public Shared Function CToByte(ByVal value As ByteFriendlyName) As Byte
        Return System.Convert.ToByte(value)
    End Function

    ''' <summary>
    ''' Convert specified (boxed or otherwise in unknown state) to byte. 
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    ''' <param name="defaultValue">Default value to return if original value is DBNull or on failure.</param>
    Public Shared Function CToByte(ByVal value As Object, ByVal defaultValue As Byte) As Byte
        If TypeOf (value) Is System.DBNull Then Return defaultValue
        Try
            Return CType(value, Byte)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Convert value from string (such as "3") to Byte value.
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    Public Shared Function CToByteFromInvariant(ByVal value As String) As Byte
        Return System.Convert.ToByte(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value from string (such as "3") to Byte value.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    ''' <param name="defaultValue">Default value to return on failure.</param>
    Public Shared Function CToByteFromInvariant(ByVal value As String, ByVal defaultValue As Byte) As Byte
        Try
            Return System.Convert.ToByte(value, New System.Globalization.CultureInfo(""))
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

#End Region

#Region "Char"

    ''' <summary>
    ''' Convert specified (boxed or otherwise in unknown state) to char (0 if DBNull).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToChar(ByVal value As Object) As Char
        If TypeOf (value) Is System.DBNull Then
            Return System.Convert.ToChar(0)
        Else
            Return CType(value, Char)
        End If
    End Function

    ''' <summary>
    ''' Convert first character of string to char.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToChar(ByVal value As String) As Char
        If value.Length > 0 Then
            Dim chars As Char() = value.ToCharArray(0, 1)
            Return chars(0)
        Else
            Return System.Char.MinValue
        End If
    End Function

    ''' <summary>
    ''' Convert specified byte to equivalent character.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    <CLSCompliant(False)> _
    Public Shared Function CToChar(ByVal value As Byte) As Char
        Return System.Convert.ToChar(value)
    End Function

    ''' <summary>
    ''' Convert specified ByteFriendlyName to equivalent character.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    <CLSCompliant(False)> _
    Public Shared Function CToChar(ByVal value As ByteFriendlyName) As Char
        Return System.Convert.ToChar(value)
    End Function

    ''' <summary>
    ''' Convert value from string (such as "A" or "6") to Char value.
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    Public Shared Function CToCharFromInvariant(ByVal value As String) As Char
        Return System.Convert.ToChar(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value from string (such as "A" or "6") to Char value.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    ''' <param name="defaultValue">Default value to return on failure.</param>
    Public Shared Function CToCharFromInvariant(ByVal value As String, ByVal defaultValue As Char) As Char
        Try
            Return System.Convert.ToChar(value, New System.Globalization.CultureInfo(""))
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

#End Region

#Region "DateTime"

    ''' <summary>
    ''' Convert specified (boxed or otherwise in unknown state) to date (Date.MinValue if DBNull).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToDateTime(ByVal value As Object) As Date
        If TypeOf (value) Is System.DBNull Then
            Return Date.MinValue
        Else
            Return CType(value, Date)
        End If
    End Function

    ''' <summary>
    ''' Convert specified (boxed or otherwise in unknown state) to date.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    ''' <param name="defaultValue">Default value to return if original value is DBNull or on failure.</param>
    Public Shared Function CToDateTime(ByVal value As Object, ByVal defaultValue As Date) As Date
        If TypeOf (value) Is System.DBNull Then Return defaultValue
        Try
            Return CType(value, Date)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Convert value from string (such as "2002-09-09 17:00:00Z") to date value.
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    Public Shared Function CToDateTimeFromInvariant(ByVal value As String) As Date
        Return System.Convert.ToDateTime(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value from string (such as "2002-09-09 17:00:00Z") to date value.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    ''' <param name="defaultValue">Default value to return on failure.</param>
    Public Shared Function CToDateTimeFromInvariant(ByVal value As String, ByVal defaultValue As Date) As Date
        Try
            Return System.Convert.ToDateTime(value, New System.Globalization.CultureInfo(""))
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

#End Region

#Region "Decimal"

    ''' <summary>
    ''' Convert value to decimal (0 if DBNull).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToDecimal(ByVal value As Object) As Decimal
        If TypeOf (value) Is System.DBNull Then
            Return 0
        Else
            Return CType(value, Decimal)
        End If
    End Function

    ''' <summary>
    ''' Convert value to decimal.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    ''' <param name="defaultValue">Default value to return if original value is DBNull or on failure.</param>
    Public Shared Function CToDecimal(ByVal value As Object, ByVal defaultValue As Decimal) As Decimal
        If TypeOf (value) Is System.DBNull Then Return defaultValue
        Try
            Return CType(value, Decimal)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Convert value from string (such as "3.44") to decimal value.
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    Public Shared Function CToDecimalFromInvariant(ByVal value As String) As Decimal
        Return System.Convert.ToDecimal(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value from string (such as "3.44") to decimal value.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    ''' <param name="defaultValue">Default value to return on failure.</param>
    Public Shared Function CToDecimalFromInvariant(ByVal value As String, ByVal defaultValue As Decimal) As Decimal
        Try
            Return System.Convert.ToDecimal(value, New System.Globalization.CultureInfo(""))
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

#End Region

#Region "Double"

    ''' <summary>
    ''' Convert value to double (0 if DBNull).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToDouble(ByVal value As Object) As Double
        If TypeOf (value) Is System.DBNull Then
            Return 0
        Else
            Return CType(value, Double)
        End If
    End Function

    ''' <summary>
    ''' Convert value to double.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    ''' <param name="defaultValue">Default value to return if original value is DBNull or on failure.</param>
    Public Shared Function CToDouble(ByVal value As Object, ByVal defaultValue As Double) As Double
        If TypeOf (value) Is System.DBNull Then Return defaultValue
        Try
            Return CType(value, Double)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Convert value from string (such as "3.44") to double value.
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    Public Shared Function CToDoubleFromInvariant(ByVal value As String) As Double
        Return System.Convert.ToDouble(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value from string (such as "3.44") to double value.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    ''' <param name="defaultValue">Default value to return on failure.</param>
    Public Shared Function CToDoubleFromInvariant(ByVal value As String, ByVal defaultValue As Double) As Double
        Try
            Return System.Convert.ToDouble(value, New System.Globalization.CultureInfo(""))
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

#End Region

#Region "Int32"

    ''' <summary>
    ''' Convert value to int32 (0 if DBNull).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToInteger(ByVal value As Object) As Int32
        If TypeOf (value) Is System.DBNull Then
            Return 0
        Else
            Return CType(value, Int32)
        End If
    End Function

    ''' <summary>
    ''' Convert value to int32.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    ''' <param name="defaultValue">Default value to return if original value is DBNull or on failure.</param>
    Public Shared Function CToInteger(ByVal value As Object, ByVal defaultValue As Int32) As Int32
        If TypeOf (value) Is System.DBNull Then Return defaultValue
        Try
            Return CType(value, Int32)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Convert value from string (such as "3") to int32 value.
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    Public Shared Function CToIntegerFromInvariant(ByVal value As String) As Int32
        Return System.Convert.ToInt32(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value from string (such as "3") to int32 value.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    ''' <param name="defaultValue">Default value to return on failure.</param>
    Public Shared Function CToIntegerFromInvariant(ByVal value As String, ByVal defaultValue As Int32) As Int32
        Try
            Return System.Convert.ToInt32(value, New System.Globalization.CultureInfo(""))
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

#End Region

#Region "Int64"

    ''' <summary>
    ''' Convert value to int64 (0 if DBNull).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToLong(ByVal value As Object) As Int64
        If TypeOf (value) Is System.DBNull Then
            Return 0
        Else
            Return CType(value, Int64)
        End If
    End Function

    ''' <summary>
    ''' Convert value to int64.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    ''' <param name="defaultValue">Default value to return if original value is DBNull or on failure.</param>
    Public Shared Function CToLong(ByVal value As Object, ByVal defaultValue As Int64) As Int64
        If TypeOf (value) Is System.DBNull Then Return defaultValue
        Try
            Return CType(value, Int64)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Convert value from string (such as "3") to int64 value.
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    Public Shared Function CToLongFromInvariant(ByVal value As String) As Int64
        Return System.Convert.ToInt64(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value from string (such as "3") to int64 value.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    ''' <param name="defaultValue">Default value to return on failure.</param>
    Public Shared Function CToLongFromInvariant(ByVal value As String, ByVal defaultValue As Int64) As Int64
        Try
            Return System.Convert.ToInt64(value, New System.Globalization.CultureInfo(""))
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

#End Region

#Region "Int16"

    ''' <summary>
    ''' Convert value to int16 (0 if DBNull).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToShort(ByVal value As Object) As Int16
        If TypeOf (value) Is System.DBNull Then
            Return 0
        Else
            Return CType(value, Int16)
        End If
    End Function

    ''' <summary>
    ''' Convert value to int16.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    ''' <param name="defaultValue">Default value to return if original value is DBNull or on failure.</param>
    Public Shared Function CToShort(ByVal value As Object, ByVal defaultValue As Int16) As Int16
        If TypeOf (value) Is System.DBNull Then Return defaultValue
        Try
            Return CType(value, Int16)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Convert value from string (such as "3") to int16 value.
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    Public Shared Function CToShortFromInvariant(ByVal value As String) As Int16
        Return System.Convert.ToInt16(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value from string (such as "3") to int16 value.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    ''' <param name="defaultValue">Default value to return on failure.</param>
    Public Shared Function CToShortFromInvariant(ByVal value As String, ByVal defaultValue As Int16) As Int16
        Try
            Return System.Convert.ToInt16(value, New System.Globalization.CultureInfo(""))
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

#End Region

#Region "Single"

    ''' <summary>
    ''' Convert value to single (0 if DBNull).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToSingle(ByVal value As Object) As Single
        If TypeOf (value) Is System.DBNull Then
            Return 0
        Else
            Return CType(value, Single)
        End If
    End Function

    ''' <summary>
    ''' Convert value to single.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    ''' <param name="defaultValue">Default value to return if original value is DBNull or on failure.</param>
    Public Shared Function CToSingle(ByVal value As Object, ByVal defaultValue As Single) As Single
        If TypeOf (value) Is System.DBNull Then Return defaultValue
        Try
            Return CType(value, Single)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Convert value from string (such as "3.44") to single value.
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    Public Shared Function CToSingleFromInvariant(ByVal value As String) As Single
        Return System.Convert.ToSingle(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value from string (such as "3.44") to single value.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert back to original state.</param>
    ''' <param name="defaultValue">Default value to return on failure.</param>
    Public Shared Function CToSingleFromInvariant(ByVal value As String, ByVal defaultValue As Single) As Single
        Try
            Return System.Convert.ToSingle(value, New System.Globalization.CultureInfo(""))
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

#End Region

#Region "String"

    ''' <summary>
    ''' Convert value to string.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToString(ByVal value As Object) As String
        If TypeOf (value) Is System.DBNull Then
            Return ""
        Else
            Return CType(value, String)
        End If
    End Function

    ''' <summary>
    ''' Convert value to string.
    ''' Return defaultValue on failure (when exception is thrown during conversion).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    ''' <param name="defaultValue">Default value to return if original value is DBNull or on failure.</param>
    Public Shared Function CToString(ByVal value As Object, ByVal defaultValue As String) As String
        If TypeOf (value) Is System.DBNull Then Return defaultValue
        Try
            Return CType(value, String)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Convert specified byte would be expected character. 
    ''' For example 0x41 will result in "A".
    ''' </summary>
    ''' <param name="value">Byte to convert.</param>
    <CLSCompliant(False)> _
    Public Shared Function CToString(ByVal value As Byte) As String
        Return CToString(value, False)
    End Function

    ''' <summary>
    ''' Convert specified byte would be expected character. 
    ''' For example 0x41 will result in "A".
    ''' </summary>
    ''' <param name="value">Byte to convert.</param>
    ''' <param name="useFriendlyName">Set to True to express non-character bytes as "[NAME]" (such as "[NUL]").</param>
    <CLSCompliant(False)> _
    Public Shared Function CToString(ByVal value As Byte, ByVal useFriendlyName As Boolean) As String
        Try
            If useFriendlyName = False Then
                Return Encoding.ASCII.GetString(New Byte() {value})
            Else
                Select Case value
                    Case 0
                        Return "[NUL]" '\0 '5C-30
                    Case 1
                        Return "[SOH]"
                    Case 2
                        Return "[STX]"
                    Case 3
                        Return "[ETX]"
                    Case 4
                        Return "[EOT]"
                    Case 5
                        Return "[ENQ]"
                    Case 6
                        Return "[ACK]"
                    Case 7
                        Return "[BEL]" '\a '5C-61
                    Case 8
                        Return "[BS]" '\b '5C-62
                    Case 9
                        Return "[HT]" '\t '5C-74
                    Case 10
                        Return "[LF]" '\n '5C-6E
                    Case 11
                        Return "[VT]" '\v '5C-76
                    Case 12
                        Return "[FF]" '\f '5C-66
                    Case 13
                        Return "[CR]" '\r '5C-72
                    Case 14
                        Return "[SO]"
                    Case 15
                        Return "[SI]"
                    Case 16
                        Return "[DLE]"
                    Case 17
                        Return "[DC1]"
                    Case 18
                        Return "[DC2]"
                    Case 19
                        Return "[DC3]"
                    Case 20
                        Return "[DC4]"
                    Case 21
                        Return "[NAK]"
                    Case 22
                        Return "[SYN]"
                    Case 23
                        Return "[ETB]"
                    Case 24
                        Return "[CAN]"
                    Case 25
                        Return "[EM]"
                    Case 26
                        Return "[SUB]"
                    Case 27
                        Return "[ESC]"
                    Case 28
                        Return "[FS]"
                    Case 29
                        Return "[GS]"
                    Case 30
                        Return "[RS]"
                    Case 31
                        Return "[US]"
                    Case Else
                        Return Encoding.ASCII.GetString(New Byte() {value})
                End Select
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Convert array of bytes to string based on current encoding.
    ''' </summary>
    ''' <param name="value">Bytes to convert.</param>
    Public Shared Function CToString(ByVal value() As Byte) As String
        Return CToString(value, False)
    End Function

    ''' <summary>
    ''' Convert array of bytes to string.
    ''' </summary>
    ''' <param name="value">Bytes to convert.</param>
    ''' <param name="useAsciiEncoding">Set to true to force ANSI encoding instead of Unicode.</param>
    Public Shared Function CToString(ByVal value() As Byte, ByVal useAsciiEncoding As Boolean) As String
        If useAsciiEncoding = False Then
            Try
                Return Encoding.Unicode.GetString(value)
            Catch ex As Exception
                Return ""
            End Try
        Else
            Try
                Return Encoding.ASCII.GetString(value)
            Catch ex As Exception
                Return ""
            End Try
        End If
    End Function

    ''' <summary>
    ''' Convert value to string in invariant culture.
    ''' For example False becomes "False", and long value 12345 becomes "12345".
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToInvariant(ByVal value As Boolean) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string in invariant culture.
    ''' For example False becomes "False", and long value 12345 becomes "12345".
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    <CLSCompliant(False)> _
    Public Shared Function CToInvariant(ByVal value As Byte) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string in invariant culture.
    ''' For example False becomes "False", and long value 12345 becomes "12345".
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToInvariant(ByVal value As Char) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string in invariant culture.
    ''' For example False becomes "False", and long value 12345 becomes "12345".
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    <CLSCompliant(False)> _
    Public Shared Function CToInvariant(ByVal value As Date) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string in invariant culture.
    ''' For example False becomes "False", and long value 12345 becomes "12345".
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToInvariant(ByVal value As Decimal) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string in invariant culture.
    ''' For example False becomes "False", and long value 12345 becomes "12345".
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToInvariant(ByVal value As Double) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string in invariant culture.
    ''' For example False becomes "False", and long value 12345 becomes "12345".
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToInvariant(ByVal value As Int32) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string in invariant culture.
    ''' For example False becomes "False", and long value 12345 becomes "12345".
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToInvariant(ByVal value As Int64) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string in invariant culture.
    ''' For example False becomes "False", and long value 12345 becomes "12345".
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToInvariant(ByVal value As Int16) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string in invariant culture.
    ''' For example False becomes "False", and long value 12345 becomes "12345".
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToInvariant(ByVal value As Single) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string in invariant culture.
    ''' For example False becomes "False", and long value 12345 becomes "12345".
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToInvariant(ByVal value As String) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string in invariant culture.
    ''' For example False becomes "False", and long value 12345 becomes "12345".
    ''' Default object values are null (empty string if null or DBNull.Value).
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToInvariant(ByVal value As Object) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string wrapped with apostrophes and with all single apostrophes replaced with double ones. 
    ''' For example False becomes "False", and string text on ' one ' line becomes 'text on '' one ''' line'.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToSQL(ByVal value As Boolean) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string wrapped with apostrophes and with all single apostrophes replaced with double ones. 
    ''' For example False becomes "False", and string text on ' one ' line becomes 'text on '' one ''' line'.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    <CLSCompliant(False)> _
    Public Shared Function CToSQL(ByVal value As Byte) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string wrapped with apostrophes and with all single apostrophes replaced with double ones. 
    ''' For example False becomes "False", and string text on ' one ' line becomes 'text on '' one ''' line'.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToSQL(ByVal value As Char) As String
        Return "'" & System.Convert.ToString(value, New System.Globalization.CultureInfo("")).Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Convert value to string wrapped with pound signs.
    ''' For example date 1st of January 2000 becomes "#01/01/2000 00:00:00#".
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    <CLSCompliant(False)> _
    Public Shared Function CToSQL(ByVal value As Date) As String
        Return "#" & System.Convert.ToString(value, New System.Globalization.CultureInfo("")) & "#"
    End Function

    ''' <summary>
    ''' Convert value to string wrapped with apostrophes and with all single apostrophes replaced with double ones. 
    ''' For example False becomes "False", and string text on ' one ' line becomes 'text on '' one ''' line'.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToSQL(ByVal value As Decimal) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string wrapped with apostrophes and with all single apostrophes replaced with double ones. 
    ''' For example False becomes "False", and string text on ' one ' line becomes 'text on '' one ''' line'.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToSQL(ByVal value As Double) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string wrapped with apostrophes and with all single apostrophes replaced with double ones. 
    ''' For example False becomes "False", and string text on ' one ' line becomes 'text on '' one ''' line'.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToSQL(ByVal value As Int32) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string wrapped with apostrophes and with all single apostrophes replaced with double ones. 
    ''' For example False becomes "False", and string text on ' one ' line becomes 'text on '' one ''' line'.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToSQL(ByVal value As Int64) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string wrapped with apostrophes and with all single apostrophes replaced with double ones. 
    ''' For example False becomes "False", and string text on ' one ' line becomes 'text on '' one ''' line'.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToSQL(ByVal value As Int16) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string wrapped with apostrophes and with all single apostrophes replaced with double ones. 
    ''' For example False becomes "False", and string text on ' one ' line becomes 'text on '' one ''' line'.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToSQL(ByVal value As Single) As String
        Return System.Convert.ToString(value, New System.Globalization.CultureInfo(""))
    End Function

    ''' <summary>
    ''' Convert value to string wrapped with apostrophes and with all single apostrophes replaced with double ones. 
    ''' For example False becomes "False", and string text on ' one ' line becomes 'text on '' one ''' line'.
    ''' </summary>
    ''' <param name="value">Value to convert.</param>
    Public Shared Function CToSQL(ByVal value As String) As String
        Return "'" & System.Convert.ToString(value, New System.Globalization.CultureInfo("")).Replace("'", "''") & "'"
    End Function

#End Region

#Region "ByteArray"

    ''' <summary>
    ''' Convert string to Byte array based on current encoding.
    ''' </summary>
    ''' <param name="value"> Source text.</param>
    Public Shared Function CToByteArray(ByVal value As String) As Byte()
        Return CToByteArray(value, False)
    End Function

    ''' <summary>
    ''' Convert string to Byte array.
    ''' </summary>
    ''' <param name="value"> Sourtce text.</param>
    ''' <param name="useAsciiEncoding"> Set to true to force ANSI encoding instead of Unicode.</param>
    Public Shared Function CToByteArray(ByVal value As String, ByVal useAsciiEncoding As Boolean) As Byte()
        If useAsciiEncoding = False Then
            Try
                Return Encoding.Unicode.GetBytes(value)
            Catch ex As Exception
            End Try
        Else
            Try
                Return Encoding.ASCII.GetBytes(value)
            Catch ex As Exception
            End Try
        End If
    End Function

    ''' <summary>
    ''' Convert Hex string to Byte array.
    ''' </summary>
    ''' <param name="value">String that has hex numbers in pairs (i.e. "12AC417B").</param>
    Public Shared Function CToByteArrayFromHex(ByVal value As String) As Byte()
        Try
            If value.Length = 0 And Not (value.Length Mod 2 = 0) Then Exit Function

            Dim Bytes(value.Length \ 2 - 1) As Byte
            Dim t As Integer
            For t = 0 To value.Length - 1 Step 2
                Bytes(t \ 2) = CByte(GetHexDigitValue(value.Substring(t, 1)) * 16 + GetHexDigitValue(value.Substring(t + 1, 1)))
            Next
            Return Bytes
        Catch ex As Exception
        End Try
    End Function

    Private Shared Function GetHexDigitValue(ByVal value As String) As Integer
        Select Case value.ToUpper
            Case "0" : Return 0
            Case "1" : Return 1
            Case "2" : Return 2
            Case "3" : Return 3
            Case "4" : Return 4
            Case "5" : Return 5
            Case "6" : Return 6
            Case "7" : Return 7
            Case "8" : Return 8
            Case "9" : Return 9
            Case "A" : Return 10
            Case "B" : Return 11
            Case "C" : Return 12
            Case "D" : Return 13
            Case "E" : Return 14
            Case "F" : Return 15
            Case Else : Throw New FormatException("Not a hex digit: " & value)
        End Select
    End Function
#End Region

#Region "Color"

    ''' <summary>
    ''' Converts string that has color name (Red, Green, Blue, Pink, etc...) or RGB values (i.e. "255, 51, 102") or CSS (i.e. "#FF99CC") to color structure.
    ''' It does not recognize alpha values and uses 255 instead (unless Alpha CSS property is used).
    ''' </summary>
    ''' <param name="value">Source text that has color.</param>
    <CLSCompliant(False)> _
    Public Shared Function CToColor(ByVal value As String) As Color
        Try
            Select Case value.ToLower
                Case "Black".ToLower : Return Color.FromArgb(0, 0, 0)
                Case "DarkBlue".ToLower : Return Color.FromArgb(0, 0, 128)
                Case "DarkGreen".ToLower : Return Color.FromArgb(0, 128, 0)
                Case "DarkCyan".ToLower : Return Color.FromArgb(0, 128, 128)
                Case "DarkRed".ToLower : Return Color.FromArgb(128, 0, 0)
                Case "DarkMagenta".ToLower : Return Color.FromArgb(128, 0, 128)
                Case "DarkYellow".ToLower : Return Color.FromArgb(128, 128, 0)
                Case "DarkGray".ToLower : Return Color.FromArgb(128, 128, 128)
                Case "Gray".ToLower : Return Color.FromArgb(192, 192, 192)
                Case "Blue".ToLower : Return Color.FromArgb(0, 0, 255)
                Case "Green".ToLower : Return Color.FromArgb(0, 255, 0)
                Case "Cyan".ToLower : Return Color.FromArgb(0, 255, 255)
                Case "Red".ToLower : Return Color.FromArgb(255, 0, 0)
                Case "Magenta".ToLower : Return Color.FromArgb(255, 0, 255)
                Case "Yellow".ToLower : Return Color.FromArgb(255, 255, 0)
                Case "White".ToLower : Return Color.FromArgb(255, 255, 255)
            End Select

            Select Case value.Length
                Case 6
                    Dim Bytes As Byte() = CToByteArrayFromHex(value.Substring(0, 6))
                    Return Color.FromArgb(Bytes(0), Bytes(1), Bytes(2))
                Case 7
                    If value.Substring(0, 1) = "#" Then
                        Dim Bytes As Byte() = CToByteArrayFromHex(value.Substring(1, 6))
                        Return Color.FromArgb(Bytes(0), Bytes(1), Bytes(2))
                    Else
                        Return Color.Black
                    End If
                Case 8
                    Dim Bytes As Byte() = CToByteArrayFromHex(value.Substring(0, 8))
                    Return Color.FromArgb(Bytes(0), Bytes(1), Bytes(2), Bytes(3))
                Case 9
                    If value.Substring(0, 1) = "#" Then
                        Dim Bytes As Byte() = CToByteArrayFromHex(value.Substring(1, 8))
                        Return Color.FromArgb(Bytes(0), Bytes(1), Bytes(2), Bytes(3))
                    Else
                        Return Color.Black
                    End If
                Case Else
                    Return Color.Black
            End Select
        Catch ex As Exception
            Return Color.Black
        End Try
    End Function

#End Region

#Region "Hex"

    ''' <summary>
    ''' Convert byte to hex.
    ''' </summary>
    ''' <param name="value">Number to convert.</param>
    <CLSCompliant(False)> _
    Public Shared Function CToHex(ByVal value As Byte) As String
        If value < 0 Then
            'intentionally reversed 
            Return CToHex(CType(value, Int64)).Substring(14, 2)
        Else
            Return CToHex(CType(value, Int64))
        End If
    End Function

    ''' <summary>
    ''' Convert byte array to hex.
    ''' </summary>
    ''' <param name="value">Number to convert.</param>
    <CLSCompliant(False)> _
    Public Shared Function CToHex(ByVal value() As Byte) As String
        Dim Result As String
        Dim i As Integer
        For i = 0 To Helper.GetUpperBound(value)
            If value(i) < 16 Then
                Result += ("0" & CToHex(value(i)))
            Else
                Result += CToHex(value(i))
            End If
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Convert byte to hex. This function adds padding to the left to match desired length.
    ''' </summary>
    ''' <param name="value">Number to convert.</param>
    ''' <param name="padLength">Length of string to be returned.</param>
    <CLSCompliant(False)> _
    Public Shared Function CToHex(ByVal value As Byte, ByVal padLength As Integer) As String
        If padLength > 0 Then
            Return CToHex(value).PadLeft(padLength, "0"c)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Convert int32 to hex.
    ''' </summary>
    ''' <param name="value">Number to convert.</param>
    Public Shared Function CToHex(ByVal value As Int32) As String
        If value < 0 Then
            'intentionally reversed 
            Return CToHex(CType(value, Int64)).Substring(8, 8)
        Else
            Return CToHex(CType(value, Int64))
        End If
    End Function

    ''' <summary>
    ''' Convert int32 to hex. This function adds padding to the left to match desired length.
    ''' </summary>
    ''' <param name="value">Number to convert.</param>
    ''' <param name="padLength">Length of string to be returned.</param>
    Public Shared Function CToHex(ByVal value As Int32, ByVal padLength As Integer) As String
        If padLength > 0 Then
            Return CToHex(value).PadLeft(padLength, "0"c)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Convert int64 to hex.
    ''' </summary>
    ''' <param name="number">Number to convert.</param>
    Public Shared Function CToHex(ByVal number As Int64) As String
        Dim str As String
        Dim Rest As Int64
        If number >= 0 Then
            Do
                Rest = number Mod 16
                If Rest <= 15 AndAlso Rest >= 0 Then
                    Select Case Rest
                        Case 0 : str = "0" & str
                        Case 1 : str = "1" & str
                        Case 2 : str = "2" & str
                        Case 3 : str = "3" & str
                        Case 4 : str = "4" & str
                        Case 5 : str = "5" & str
                        Case 6 : str = "6" & str
                        Case 7 : str = "7" & str
                        Case 8 : str = "8" & str
                        Case 9 : str = "9" & str
                        Case 10 : str = "A" & str
                        Case 11 : str = "B" & str
                        Case 12 : str = "C" & str
                        Case 13 : str = "D" & str
                        Case 14 : str = "E" & str
                        Case 15 : str = "F" & str
                    End Select
                End If
                number = number \ 16
            Loop While number <> 0
            Return str
        Else 'if value is negative
            'intentionally added one to prevent issue with Int64.MinValue that would cause OverflowException otherwise
            number += 1
            Do
                Rest = number Mod 16
                If Rest <= 0 AndAlso Rest >= -15 Then
                    Select Case Rest
                        Case 0 : str = "F" & str
                        Case -1 : str = "E" & str
                        Case -2 : str = "D" & str
                        Case -3 : str = "C" & str
                        Case -4 : str = "B" & str
                        Case -5 : str = "A" & str
                        Case -6 : str = "9" & str
                        Case -7 : str = "8" & str
                        Case -8 : str = "7" & str
                        Case -9 : str = "6" & str
                        Case -10 : str = "5" & str
                        Case -11 : str = "4" & str
                        Case -12 : str = "3" & str
                        Case -13 : str = "2" & str
                        Case -14 : str = "1" & str
                        Case -15 : str = "0" & str
                    End Select
                End If
                number = number \ 16
            Loop While number <> 0
            Return str.PadLeft(16, "F"c)
        End If
    End Function

    ''' <summary>
    ''' Convert int16 to hex. This function adds padding to the left to match desired length.
    ''' </summary>
    ''' <param name="value">Number to convert.</param>
    ''' <param name="padLength">Length of string to be returned.</param>
    Public Shared Function CToHex(ByVal value As Int16, ByVal padLength As Integer) As String
        If padLength > 0 Then
            Return CToHex(value).PadLeft(padLength, "0"c)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Convert int16 to hex.
    ''' </summary>
    ''' <param name="value">Number to convert.</param>
    Public Shared Function CToHex(ByVal value As Int16) As String
        If value < 0 Then
            'intentionally reversed 
            Return CToHex(CType(value, Int64)).Substring(12, 4)
        Else
            Return CToHex(CType(value, Int64))
        End If
    End Function

#End Region

#Region "PAlpha"

    ''' <summary>
    ''' Converts string to Personal Alphabet.
    ''' </summary>
    ''' <param name="value">Data to convert to string representation.</param>
    Public Shared Function CToPAlpha(ByVal value As String) As String
        Return CToPAlpha(CToByteArray(value, False))
    End Function

    ''' <summary>
    ''' Converts string to Personal Alphabet.
    ''' </summary>
    ''' <param name="value">Data to convert to string representation.</param>
    ''' <param name="useAsciiEncoding">Set to true to force ANSI encoding instead of Unicode.</param>
    Public Shared Function CToPAlpha(ByVal value As String, ByVal useAsciiEncoding As Boolean) As String
        Return CToPAlpha(CToByteArray(value, useAsciiEncoding))
    End Function

    ''' <summary>
    ''' Converts array of byte values to Personal Alphabet.
    ''' </summary>
    ''' <param name="value">Data to convert to string representation.</param>
    Public Shared Function CToPAlpha(ByVal value() As Byte) As String
        Try
            Dim arrLength As Integer = value.Length
            If arrLength = 0 Then Exit Function
            Dim FinalLength As Integer = (arrLength * 8 \ 5) + Math.Sign((arrLength * 8) Mod 5)
            Dim FinalValue(FinalLength - 1) As Byte

            Dim FinalIndex As Integer = 0
            Dim ByteIndex As Integer = 0
            Dim BitCount As Integer = 0
            Dim AccData As Integer = 0
            While FinalIndex < FinalLength
                If ByteIndex >= arrLength Then Exit While
                AccData = Bitwise.ShiftLeft(AccData, 8) Or value(ByteIndex)
                BitCount += 8
                ByteIndex += 1
                While BitCount >= 5
                    FinalValue(FinalIndex) = CType(Bitwise.ShiftRight((AccData And Bitwise.ShiftLeft(31, BitCount - 5)), BitCount - 5), Byte)
                    BitCount -= 5
                    AccData = AccData And CType((Math.Pow(2, BitCount) - 1), Byte)
                    FinalIndex += 1
                End While
            End While
            ' The bits left over, fewer than five, fill the last character from its high end.
            If BitCount > 0 Then FinalValue(FinalIndex) = CType(Bitwise.ShiftLeft(AccData, 5 - BitCount), Byte)

            Dim Result As String
            Dim i As Integer
            For i = 0 To FinalLength - 1
                Result &= GetPAlphaChar(FinalValue(i))
            Next

            Return Result
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Shared Function GetPAlphaChar(ByVal byteIndex As Byte) As String
        Select Case byteIndex
            Case 0 : Return "2"
            Case 1 : Return "3"
            Case 2 : Return "4"
            Case 3 : Return "5"
            Case 4 : Return "6"
            Case 5 : Return "7"
            Case 6 : Return "8"
            Case 7 : Return "9"
            Case 8 : Return "A"
            Case 9 : Return "B"
            Case 10 : Return "C"
            Case 11 : Return "D"
            Case 12 : Return "E"
            Case 13 : Return "F"
            Case 14 : Return "G"
            Case 15 : Return "H"
            Case 16 : Return "J"
            Case 17 : Return "K"
            Case 18 : Return "L"
            Case 19 : Return "M"
            Case 20 : Return "N"
            Case 21 : Return "P"
            Case 22 : Return "Q"
            Case 23 : Return "R"
            Case 24 : Return "S"
            Case 25 : Return "T"
            Case 26 : Return "U"
            Case 27 : Return "V"
            Case 28 : Return "W"
            Case 29 : Return "X"
            Case 30 : Return "Y"
            Case 31 : Return "Z"
            Case Else : Return "?"
        End Select
    End Function

#End Region

#Region "Units/Measure"

    ''' <summary>
    ''' Converts millimeter to 1/100th of inch.
    ''' </summary>
    ''' <param name="value">Value to be converted.</param>
    Public Shared Function CToHundredthInchFromMillimeter(ByVal value As Single) As Single
        Return CType(3.937007874015748# * value, Single)
    End Function

    ''' <summary>
    ''' Converts 1/100th of inch to millimeter.
    ''' </summary>
    ''' <param name="value">Value to be converted.</param>
    Public Shared Function CToMillimeterFromHundredthInch(ByVal value As Single) As Single
        Return CType(2.54 / 10 * value, Single)
    End Function

    ''' <summary>
    ''' Converts hundredth of inch to twips.
    ''' </summary>
    ''' <param name="value">Value to be converted.</param>
    Public Shared Function CToTwipsFromHundredthInch(ByVal value As Int32) As Int32
        Return CType(value * 14.4, Int32)
    End Function

    ''' <summary>
    ''' Converts hundredth of inch to twips.
    ''' </summary>
    ''' <param name="value">Value to be converted.</param>
    Public Shared Function CToTwipsFromHundredthInch(ByVal value As Single) As Single
        Return CType(value * 14.4, Single)
    End Function

#End Region

End Class
