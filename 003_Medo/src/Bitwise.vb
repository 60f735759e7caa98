Option Strict On
Option Explicit On

''' <summary>
''' Bitwise operations.
''' </summary>
Public Class Bitwise

    ''' <summary>
    ''' Shifts value left by count bits.
    ''' </summary>
    Public Shared Function ShiftLeft(ByVal value As Integer, ByVal count As Integer) As Integer
        Return value << count
    End Function

    ''' <summary>
    ''' Shifts value right by count bits.
    ''' </summary>
    Public Shared Function ShiftRight(ByVal value As Integer, ByVal count As Integer) As Integer
        Return value >> count
    End Function

End Class
