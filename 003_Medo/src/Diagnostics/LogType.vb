' Three log severities, numbered 0, 1 and 2 by default.
Option Compare Binary
Option Explicit On
Option Strict On

Namespace Diagnostics
    ''' <summary>
    ''' Log type.
    ''' </summary>
    Public Enum LogType
        Information
        Warning
        [Error]
    End Enum
End Namespace
