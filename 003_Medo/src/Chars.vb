Option Strict On
Option Explicit On

''' <summary>
''' Special characters.
''' </summary>
Public Class Chars

    ''' <summary>
    ''' Null character (0).
    ''' </summary>
    Public Const Null As Char = ChrW(0)

End Class
