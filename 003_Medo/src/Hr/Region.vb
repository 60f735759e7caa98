' Numeric region codes, with Unknown as zero and Foreign as ten.
Option Compare Binary
Option Explicit On
Option Strict On

Namespace Hr

    ''' <summary>
    ''' Region.
    ''' </summary>
    Public Enum Region
        Unknown = 0
        BiH = 1
        Montenegro = 2
        Croatia = 3
        Macedonia = 4
        Slovenia = 5
        ''' <summary>
        ''' Value 6 is unused, so the codes are not contiguous.
        ''' </summary>
        Serbia = 7
        Serbia_Vojvodina = 8
        Serbia_Kosovo = 9
        Foreign = 10
    End Enum
End Namespace
