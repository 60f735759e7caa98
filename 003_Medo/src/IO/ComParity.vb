Option Compare Binary
Option Explicit On
Option Strict On

Namespace IO

    ''' <summary>
    ''' Specifies the parity bit for a System.IO.Ports.SerialPort object.
    ''' </summary>
    Public Enum ComParity

        ''' <summary>
        ''' No parity check occurs.
        ''' </summary>
        None = 0

        ''' <summary>
        ''' Sets the parity bit so that the count of bits set is an Odd number.
        ''' </summary>
        Odd = 1

        ''' <summary>
        ''' Sets the parity bit so that the count of bits set is an even number.
        ''' </summary>
        Even = 2

        ''' <summary>
        ''' Leaves the parity bit set to 1.
        ''' </summary>
        Mark = 3

    End Enum

End Namespace
