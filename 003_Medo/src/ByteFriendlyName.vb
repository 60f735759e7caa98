' Names the ASCII control characters 0 through 31 by their standard abbreviations, stored as Byte
' values.
Option Compare Binary
Option Explicit On
Option Strict On

''' <summary>
''' List of friendly byte names.
''' </summary>
Public Enum ByteFriendlyName As Byte
    NUL = 0
    SOH = 1
    STX = 2
    ETX = 3
    EOT = 4
    ENQ = 5
    ACK = 6
    BEL = 7
    BS = 8
    HT = 9
    LF = 10
    VT = 11
    FF = 12
    CR = 13
    SO = 14
    SI = 15
    DLE = 16
    DC1 = 17
    DC2 = 18
    DC3 = 19
    DC4 = 20
    NAK = 21
    SYN = 22
    ETB = 23
    CAN = 24
    EM = 25
    ''' <summary>
    ''' SUB is bracketed because Sub is a Visual Basic keyword.
    ''' </summary>
    [SUB] = 26
    ESC = 27
    FS = 28
    GS = 29
    RS = 30
    US = 31
End Enum
