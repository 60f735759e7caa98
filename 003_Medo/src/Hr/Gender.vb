Option Compare Binary
Option Explicit On
Option Strict On

Namespace Hr
''' <summary>
''' Gender enumeration.
''' </summary>
Public Enum Gender
    ''' <summary>
    ''' Unknown gender. Unknown is 0, so it is the value of an unassigned Gender.
    ''' </summary>
    Unknown = 0
    ''' <summary>
    ''' Male
    ''' </summary>
    Male = 1
    ''' <summary>
    ''' Female
    ''' </summary>
    Female = 2
End Enum
End Namespace
