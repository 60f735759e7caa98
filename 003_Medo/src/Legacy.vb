''' <summary>
''' Shared helpers for character codes, conditional choice, file names, file sizes and
''' capitalization, with no instance state. The character properties and Asc/Chr turn between bytes
''' and text through Medo.Convert. The one-argument GetFileTitle reads a registry setting through
''' Medo.Configuration.Registry and hands it to the two-argument form. The short GetFileSize and
''' GetProperCase overloads likewise pass a default to their fuller forms.
''' </summary>
Public Class Legacy
    Public Shared ReadOnly Property vbNullChar() As String
        Get
            ' Each of these properties builds a fresh byte array on every read and converts it
            ' through Medo.Convert.CToString, so nothing is cached between calls.
            Dim data() As Byte = {0}
            Return Medo.Convert.CToString(data, True)
        End Get
    End Property
    Public Shared ReadOnly Property vbCrLf() As String
        Get
            Dim data() As Byte = {13, 10}
            Return Medo.Convert.CToString(data, True)
        End Get
    End Property
    Public Shared ReadOnly Property vbCr() As String
        Get
            Dim data() As Byte = {13}
            Return Medo.Convert.CToString(data, True)
        End Get
    End Property
    Public Shared ReadOnly Property vbLf() As String
        Get
            Dim data() As Byte = {10}
            Return Medo.Convert.CToString(data, True)
        End Get
    End Property
    Public Shared ReadOnly Property vbTab() As String
        Get
            Dim data() As Byte = {9}
            Return Medo.Convert.CToString(data, True)
        End Get
    End Property

    Public Shared Function Asc(ByVal data As Char) As Byte
        ' Only the first byte of the conversion is returned, so any further bytes the character
        ' produces are dropped.
        Dim dataByte() As Byte = Medo.Convert.CToByteArray(data.ToString(), True)
        Return dataByte(0)
    End Function
    Public Shared Function Asc(ByVal data As String) As Byte
        ' A Nothing string throws NullReferenceException here. An empty string takes the Else
        ' branch, where Nothing becomes 0 for a Byte result.
        If data.Length > 0 Then
            Dim dataByte() As Byte = Medo.Convert.CToByteArray(data.Substring(0, 1), True)
            Return dataByte(0)
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function Chr(ByVal data As Byte) As String
        Return Medo.Convert.CToString(data, False)
    End Function
    Public Shared Function Chr(ByVal data As Short) As String
        ' Mod keeps the sign of its left operand, so 300 gives 44 but -1 stays -1, and the Byte
        ' conversion then throws OverflowException; the Integer overload behaves the same way.
        Return Medo.Convert.CToString(CType((data Mod 256), Byte), False)
    End Function
    Public Shared Function Chr(ByVal data As Integer) As String
        Return Medo.Convert.CToString(CType((data Mod 256), Byte), False)
    End Function

    ''' <summary>
    ''' Both parts are ordinary arguments, evaluated before the call. The typed overloads return the
    ''' chosen value in its own type, so callers need no cast from Object.
    ''' </summary>
    Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Boolean, ByVal falsePart As Boolean) As Boolean
        If expression = True Then Return truePart Else Return falsePart
    End Function
    Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Byte, ByVal falsePart As Byte) As Byte
        If expression = True Then Return truePart Else Return falsePart
    End Function
    Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Char, ByVal falsePart As Char) As Char
        If expression = True Then Return truePart Else Return falsePart
    End Function
    Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Date, ByVal falsePart As Date) As Date
        If expression = True Then Return truePart Else Return falsePart
    End Function
    Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Decimal, ByVal falsePart As Decimal) As Decimal
        If expression = True Then Return truePart Else Return falsePart
    End Function
    Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Double, ByVal falsePart As Double) As Double
        If expression = True Then Return truePart Else Return falsePart
    End Function
    Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Integer, ByVal falsePart As Integer) As Integer
        If expression = True Then Return truePart Else Return falsePart
    End Function
    Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Long, ByVal falsePart As Long) As Long
        If expression = True Then Return truePart Else Return falsePart
    End Function
    Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Object, ByVal falsePart As Object) As Object
        If expression = True Then Return truePart Else Return falsePart
    End Function
    Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Short, ByVal falsePart As Short) As Short
        If expression = True Then Return truePart Else Return falsePart
    End Function
    Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As Single, ByVal falsePart As Single) As Single
        If expression = True Then Return truePart Else Return falsePart
    End Function
    Public Shared Function IIf(ByVal expression As Boolean, ByVal truePart As String, ByVal falsePart As String) As String
        If expression = True Then Return truePart Else Return falsePart
    End Function

    Public Shared Function GetFileTitle(ByVal fileName As String) As String
        ' CBool maps any nonzero stored value to True. The trailing 0 is passed to Read along with
        ' the key and value names.
        Return GetFileTitle(fileName, CBool(Medo.Configuration.Registry.Read("HKCU\Software\Microsoft\Windows\CurrentVersion\Explorer\Advanced", "HideFileExt", 0)))
    End Function
    Public Shared Function GetFileTitle(ByVal fileName As String, ByVal hideFileExtension As Boolean) As String
        If fileName.Length > 0 Then
            Dim index As Integer = fileName.LastIndexOf("\")
            Dim result As String
            ' Only a backslash splits the path, so C:\dir\a.b.txt gives a.b.txt, while a
            ' forward-slash path comes back whole.
            If index >= 0 Then result = fileName.Substring(index + 1, fileName.Length - index - 1) Else result = fileName

            If hideFileExtension = False Then Return result
            ' LastIndexOf keeps the earlier dots, so a.b.txt becomes a.b. A name whose only dot is
            ' its first character, such as .cfg, becomes empty.
            index = result.LastIndexOf(".")
            If index >= 0 Then
                Return result.Substring(0, index)
            Else
                Return result
            End If

        Else
            Return ""
        End If
    End Function

    Public Shared Function GetFileSize(ByVal size As Integer, ByVal format As String) As String
        ' Each test is strictly greater-than, so 1024 prints as 1024 B, while 1536 gives 1.5,
        ' shown as 1.50 KB with the default format. An Integer tops out near 2 GB.
        Select Case size
            Case Is > 1073741824
                ' The / operator yields a Double, so the format applies to a fractional value
                ' using the current culture.
                Return (size / 1073741824).ToString(format) & " GB"
            Case Is > 1048576
                Return (size / 1048576).ToString(format) & " MB"
            Case Is > 1024
                Return (size / 1024).ToString(format) & " KB"
            Case Else
                Return size.ToString() & " B"
        End Select
    End Function
    Public Shared Function GetFileSize(ByVal size As Integer) As String
        Return GetFileSize(size, "0.00")
    End Function

    Public Shared Function GetProperCase(ByVal text As String) As String
        Return GetProperCase(text, " ")
    End Function
    Public Shared Function GetProperCase(ByVal text As String, ByVal chars As String) As String
        Try
            Dim chrsArray() As Char = text.ToCharArray
            Dim chrsCharsArray() As Char = chars.ToCharArray
            ' An empty or Nothing text makes this line throw, and the Catch turns that into an
            ' empty string.
            chrsArray(0) = Char.ToUpper(chrsArray(0))
            ' A character is uppercased when the one before it is any separator. Other characters
            ' keep their case, so hello woRLD becomes Hello WoRLD.
            For x As Integer = 1 To chrsArray.GetLength(0) - 1
                If chrsArray(x - 1).ToString().IndexOfAny(chrsCharsArray) > -1 Then
                    chrsArray(x) = Char.ToUpper(chrsArray(x))
                End If
            Next
            Return New String(chrsArray)
        Catch ex As Exception
            Return ""
        End Try
    End Function
End Class
