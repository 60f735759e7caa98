''' <summary>
''' Child-process modes of the test assembly, for what needs its own entry assembly or ends the
''' process.
''' </summary>
Public Module Program
    Public Function Main(ByVal args() As String) As Integer
        Select Case If(args.Length > 0, args(0), "")
            Case "assembly"
                Console.WriteLine(Medo.Application.Assembly.FullName)
                Return 0
        End Select
        Return 1
    End Function
End Module
