Option Strict On
Option Explicit On

Namespace Security.Cryptography
    ''' <summary>
    ''' Encrypts or decrypts data using RC4 alghorithm.
    ''' </summary>
    Public Class RC4

        Private Shared sBox(255) As Byte

        ''' <summary>
        ''' Encrypts data with given key.
        ''' </summary>
        ''' <param name="data">Data to encrypt.</param>
        ''' <param name="key">Key to use.</param>
        ''' <returns>Encrypted data.</returns>
        Public Overloads Shared Function GetEncrypt(ByVal data As Byte(), ByVal key As Byte()) As Byte()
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

            Dim myData() As Byte = data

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
                Return System.Text.Encoding.Unicode.GetString(GetEncrypt(System.Text.Encoding.Unicode.GetBytes(data), System.Text.Encoding.Unicode.GetBytes(key)))
            Else
                Return System.Text.Encoding.ASCII.GetString(GetEncrypt(System.Text.Encoding.ASCII.GetBytes(data), System.Text.Encoding.ASCII.GetBytes(key)))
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
