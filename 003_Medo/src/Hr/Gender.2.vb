Option Compare Binary
Option Explicit On
Option Strict On

Namespace Hr

    ''' <summary>
    ''' Gender.
    ''' </summary>
    Public Enum Gender
        ''' <summary>
        ''' Unknown is 0, so it is the value of an unassigned Gender.
        ''' </summary>
        Unknown = 0
        Male = 1
        Female = 2
    End Enum
End Namespace
