Namespace Hr
''' <summary>
''' This class contains public holidays for BiH and CRO.
''' </summary>
Public Class Holliday
    ''' <summary>
    ''' Gets value indicating if there is holiday day.
    ''' </summary>
    Public Shared ReadOnly Property IsHolliday() As Boolean
        Get
            ' Date.Now.Date drops the time of day, which the Easter-based checks need in order to
            ' match.
            Return IsHolliday(Date.Now.Date)
        End Get
    End Property

    ''' <summary>
    ''' Gets value indicating if there is holiday day.
    ''' </summary>
    ''' <param name="date">Date and time.</param>
    Public Shared ReadOnly Property IsHolliday(ByVal [date] As Date) As Boolean
        Get
            Dim xYear As Integer = [date].Year
            ' These are the same year bounds as in GetEaster, so IsHolliday2004 never gets Nothing
            ' back from it.
            If xYear < 1583 Or xYear > 4000 Then Return False
            If xYear >= 2004 Then
                Return IsHolliday2004([date])
            Else
                Return IsHolliday2004([date])
            End If

        End Get
    End Property

    ''' <summary>
    ''' Gets easter date for given year.
    ''' </summary>
    ''' <param name="year">Year.</param>
    Public Shared ReadOnly Property GetEaster(ByVal year As Integer) As Date
        Get
            ' Outside 1583 to 4000 the result is Nothing, the default Date of 0001-01-01.
            If year < 1583 Or year > 4000 Then Return Nothing

            ' This computes Gregorian Easter. Example for 2000: a=5, b=20, Z=29, H=3, A=0, so B=22
            ' and month is 146\31=4. Day is 23, so Easter falls on 23 April.
            Dim a As Integer
            Dim b As Integer
            Dim c As Integer
            Dim d As Integer
            Dim e As Integer
            a = year Mod 19
            b = year \ 100
            c = year Mod 100
            d = b \ 4
            e = b Mod 4
            Dim xX As Integer = (b + 8) \ 25
            Dim xY As Integer = ((b - xX + 1) \ 3)
            Dim xZ As Integer = ((19 * a + b - d - xY) + 15) Mod 30
            Dim xM As Integer = (c \ 4)
            Dim xL As Integer = (c Mod 4)
            ' The sum is never below zero here, because Z is at most 29 and L at most 3, so Mod
            ' cannot give a negative result.
            Dim xH As Integer = ((32 + 2 * e + 2 * xM) - xZ - xL) Mod 7
            Dim xA As Integer = (a + 11 * xZ + 22 * xH) \ 451
            Dim xB As Integer = ((xZ + xH - 7 * xA) + 114) Mod 31
            Dim month As Integer = (xZ + xH - 7 * xA + 114) \ 31
            Dim day As Integer = xB + 1

            Return New Date(year, month, day)
        End Get
    End Property

    Private Shared ReadOnly Property IsHolliday2004(ByVal [date] As Date) As Boolean
        Get
            Dim xYear As Integer = [date].Year
            Dim xMonth As Integer = [date].Month
            Dim xDay As Integer = [date].Day

            ' GetEaster returns midnight, so these three checks compare the date without its
            ' time part. The fixed dates below check month and day only.
            If [date].Date = GetEaster(xYear) Then Return True
            If [date].Date = GetEaster(xYear).AddDays(1) Then Return True
            ' This is sixty days after Easter Sunday.
            If [date].Date = GetEaster(xYear).AddDays(60) Then Return True
            If xMonth = 1 And xDay = 1 Then Return True
            If xMonth = 1 And xDay = 6 Then Return True
            If xMonth = 5 And xDay = 1 Then Return True
            If xMonth = 6 And xDay = 22 Then Return True
            If xMonth = 6 And xDay = 25 Then Return True
            If xMonth = 8 And xDay = 5 Then Return True
            If xMonth = 8 And xDay = 15 Then Return True
            If xMonth = 10 And xDay = 8 Then Return True
            If xMonth = 11 And xDay = 1 Then Return True
            If xMonth = 12 And xDay = 25 Then Return True
            If xMonth = 12 And xDay = 26 Then Return True

            Return False
        End Get
    End Property

End Class
End Namespace
