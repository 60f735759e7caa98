''' <summary>
''' Every method shares one System.Random with the default seed. Whichever method runs first creates
''' it, so all calls draw from one continuing sequence.
''' </summary>
Public Class Random
    Private Shared xRandom As System.Random

    Public Shared Function [Next]() As Integer
        If xRandom Is Nothing Then xRandom = New System.Random()
        Return xRandom.Next()
    End Function

    ''' <summary>
    ''' minValue is inclusive and maxValue exclusive. System.Random throws
    ''' ArgumentOutOfRangeException if minValue exceeds maxValue.
    ''' </summary>
    Public Shared Function [Next](ByVal minValue As Integer, ByVal maxValue As Integer) As Integer
        If xRandom Is Nothing Then xRandom = New System.Random()
        Return xRandom.Next(minValue, maxValue)
    End Function

    Public Shared Function [Next](ByVal maxValue As Integer) As Integer
        If xRandom Is Nothing Then xRandom = New System.Random()
        Return xRandom.Next(maxValue)
    End Function

    Public Shared Function NextDouble() As Double
        If xRandom Is Nothing Then xRandom = New System.Random()
        Return xRandom.NextDouble
    End Function

    Public Shared Sub NextBytes(ByVal buffer() As Byte)
        If xRandom Is Nothing Then xRandom = New System.Random()
        xRandom.NextBytes(buffer)
    End Sub
End Class
