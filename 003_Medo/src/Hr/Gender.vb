Namespace Hr
''' <summary>
''' Gender enumeration.
''' </summary>
Public Enum Gender
    ''' <summary>
    ''' Unknown gender
    ''' </summary>
    Unknown
    ''' <summary>
    ''' Male
    ''' </summary>
    Male
    ''' <summary>
    ''' Female
    ''' </summary>
    Female
End Enum
End Namespace
