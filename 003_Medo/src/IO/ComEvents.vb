' Bit flags for serial port events; each member is one bit, so members combine with Or.
Option Compare Binary
Option Explicit On
Option Strict On

Namespace IO
    ''' <summary>
    ''' Windows-specified COM ports events.
    ''' </summary>
    <Flags()> _
    Public Enum ComEvents
        None = 0
        RxChar = 1
        RxFlag = 2
        TxEmpty = 4
        CTS = 8
        DSR = 16
        RLSD = 32
        Break = 64
        [Error] = 128
        Ring = 256
        PrinterError = 512
        Rx80Full = 1024
        Event1 = 2048
        Event2 = 4096
        ''' <summary>
        ''' Any is 8191, or 2^13 − 1, the Or of all thirteen single-bit members above.
        ''' </summary>
        Any = 8191
    End Enum
End Namespace
