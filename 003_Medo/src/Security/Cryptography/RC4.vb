Option Strict On
Option Explicit On

Namespace Security.Cryptography
    ''' <summary>
    ''' Encrypts or decrypts data using RC4 alghorithm.
    ''' </summary>
    Public Class RC4

        ''' <summary>
        ''' Encrypts data with given key.
        ''' </summary>
        ''' <param name="data">Data to encrypt.</param>
        ''' <param name="key">Key to use.</param>
        ''' <returns>Encrypted data.</returns>
        Public Overloads Shared Function GetEncrypt(ByVal data As Byte(), ByVal key As Byte()) As Byte()
            ' Each call has its own state table, so calls on several threads do not mix.
            Dim sBox(255) As Byte
            Dim i As Integer

            For i = 0 To sBox.Length - 1
                sBox(i) = CByte(i)
            Next i

            Dim keyLength As Integer = Helper.GetUpperBound(key) + 1
            If keyLength > 0 Then
                Dim j As Integer = 0
                For i = 0 To sBox.Length - 1
                    j = (j + CInt(sBox(i)) + CInt(key(i Mod keyLength))) Mod 256
                    Helper.Swap(sBox(i), sBox(j))
                Next i
            End If

            Dim x As Integer = 0
            Dim y As Integer = 0

            ' The result goes into a copy, so the caller's array keeps its contents.
            Dim myData() As Byte = If(data Is Nothing, Nothing, CType(data.Clone, Byte()))

            For i = 0 To Helper.GetUpperBound(myData)
                x = (x + 1) Mod 256
                y = (y + CInt(sBox(x))) Mod 256
                Helper.Swap(sBox(x), sBox(y))
                myData(i) = CByte(CInt(myData(i)) Xor CInt(sBox((CInt(sBox(x)) + CInt(sBox(y))) Mod 256)))
            Next i
            Return myData
        End Function

        ''' <summary>
        ''' Decrypts data with given key.
        ''' </summary>
        ''' <param name="data">Data to decrypt.</param>
        ''' <param name="key">Key to use.</param>
        ''' <returns>Decrypted data.</returns>
        Public Overloads Shared Function GetDecrypt(ByVal data As Byte(), ByVal key As Byte()) As Byte()
            Return GetEncrypt(data, key)
        End Function

        ''' <summary>
        ''' Encrypts data with given key.
        ''' Uses Unicode encoding.
        ''' </summary>
        ''' <param name="data">Data to encrypt.</param>
        ''' <param name="key">Key to use.</param>
        ''' <returns>Encrypted data.</returns>
        Public Overloads Shared Function GetEncrypt(ByVal data As String, ByVal key As String) As String
            Return GetEncrypt(data, key, False)
        End Function

        ''' <summary>
        ''' Encrypts data with given key.
        ''' </summary>
        ''' <param name="data">Data to encrypt.</param>
        ''' <param name="key">Key to use.</param>
        ''' <param name="useAsciiEncoding">Uses ASCII encoding instead of unicode.</param>
        ''' <returns>Encrypted data.</returns>
        Public Overloads Shared Function GetEncrypt(ByVal data As String, ByVal key As String, ByVal useAsciiEncoding As Boolean) As String
            If useAsciiEncoding = False Then
                ' The UTF-16 code units are copied as they are: cipher text may hold lone
                ' surrogates, which Encoding.Unicode would replace.
                Dim chars() As Char = data.ToCharArray
                Dim bytes(chars.Length * 2 - 1) As Byte
                Buffer.BlockCopy(chars, 0, bytes, 0, bytes.Length)
                Buffer.BlockCopy(GetEncrypt(bytes, System.Text.Encoding.Unicode.GetBytes(key)), 0, chars, 0, bytes.Length)
                Return New String(chars)
            Else
                ' Data goes byte for byte through Latin-1, the same as ASCII below 128, so cipher
                ' bytes from 128 up are kept rather than turned into "?".
                Dim latin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)
                Return latin1.GetString(GetEncrypt(latin1.GetBytes(data), System.Text.Encoding.ASCII.GetBytes(key)))
            End If
        End Function

        ''' <summary>
        ''' Decrypts data with given key.
        ''' </summary>
        ''' <param name="data">Data to decrypt.</param>
        ''' <param name="key">Key to use.</param>
        ''' <param name="useAsciiEncoding">Uses ASCII encoding instead of unicode.</param>
        ''' <returns>Decrypted data.</returns>
        Public Overloads Shared Function GetDecrypt(ByVal data As String, ByVal key As String, ByVal useAsciiEncoding As Boolean) As String
            Return GetEncrypt(data, key, useAsciiEncoding)
        End Function

        ''' <summary>
        ''' Decrypts data with given key.
        ''' Uses Unicode encoding.
        ''' </summary>
        ''' <param name="data">Data to decrypt.</param>
        ''' <param name="key">Key to use.</param>
        ''' <returns>Decrypted data.</returns>
        Public Overloads Shared Function GetDecrypt(ByVal data As String, ByVal key As String) As String
            Return GetEncrypt(data, key)
        End Function

    End Class
End Namespace
