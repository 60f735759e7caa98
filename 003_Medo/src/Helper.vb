''' <summary>
''' Various helper functions.
''' </summary>
Public Class Helper

#Region "Swap"

    ''' <summary>
    ''' Arguments are passed ByRef, so the caller's variables are exchanged. A property passed here
    ''' is read and then written back by Visual Basic's copy-in copy-out.
    ''' </summary>
    Public Shared Sub Swap(ByRef value1 As Boolean, ByRef value2 As Boolean)
        Dim xTemp As Boolean
        xTemp = value1
        value1 = value2
        value2 = xTemp
    End Sub

    Public Shared Sub Swap(ByRef value1 As Byte, ByRef value2 As Byte)
        Dim xTemp As Byte
        xTemp = value1
        value1 = value2
        value2 = xTemp
    End Sub

    Public Shared Sub Swap(ByRef value1 As Char, ByRef value2 As Char)
        Dim xTemp As Char
        xTemp = value1
        value1 = value2
        value2 = xTemp
    End Sub

    ''' <summary>
    ''' Date is a value type, so the whole value, including the time of day, is exchanged.
    ''' </summary>
    Public Shared Sub Swap(ByRef value1 As Date, ByRef value2 As Date)
        Dim xTemp As Date
        xTemp = value1
        value1 = value2
        value2 = xTemp
    End Sub

    Public Shared Sub Swap(ByRef value1 As Decimal, ByRef value2 As Decimal)
        Dim xTemp As Decimal
        xTemp = value1
        value1 = value2
        value2 = xTemp
    End Sub

    Public Shared Sub Swap(ByRef value1 As Double, ByRef value2 As Double)
        Dim xTemp As Double
        xTemp = value1
        value1 = value2
        value2 = xTemp
    End Sub

    Public Shared Sub Swap(ByRef value1 As Integer, ByRef value2 As Integer)
        Dim xTemp As Integer
        xTemp = value1
        value1 = value2
        value2 = xTemp
    End Sub

    Public Shared Sub Swap(ByRef value1 As Long, ByRef value2 As Long)
        Dim xTemp As Long
        xTemp = value1
        value1 = value2
        value2 = xTemp
    End Sub

    ''' <summary>
    ''' Only the two references are swapped; the objects they point to are not changed.
    ''' </summary>
    Public Shared Sub Swap(ByRef value1 As Object, ByRef value2 As Object)
        Dim xTemp As Object
        xTemp = value1
        value1 = value2
        value2 = xTemp
    End Sub

    Public Shared Sub Swap(ByRef value1 As Short, ByRef value2 As Short)
        Dim xTemp As Short
        xTemp = value1
        value1 = value2
        value2 = xTemp
    End Sub

    Public Shared Sub Swap(ByRef value1 As Single, ByRef value2 As Single)
        Dim xTemp As Single
        xTemp = value1
        value1 = value2
        value2 = xTemp
    End Sub

    ''' <summary>
    ''' Strings are swapped by reference, as with Object, so no characters are copied.
    ''' </summary>
    Public Shared Sub Swap(ByRef value1 As String, ByRef value2 As String)
        Dim xTemp As String
        xTemp = value1
        value1 = value2
        value2 = xTemp
    End Sub

#End Region 'Swap

#Region "Get Array Upper Bound"
    ''' <summary>
    ''' Gets upper bound. Returns -1 if error occured.
    ''' </summary>
    ''' <param name="array">Array to return upper bound of.</param>
    ''' <remarks>This is useful function when resizing the arrays.</remarks>
    Public Shared Function GetUpperBound(ByVal array As Boolean()) As Integer
        ' An empty array gives -1 from GetUpperBound itself, and Nothing throws and also gives -1,
        ' so both read as having no elements. GetUpperBound(a) + 1 is then the next free index,
        ' which is 0 in both cases.
        Try : Return array.GetUpperBound(0)
        Catch ex As Exception : Return -1
        End Try
    End Function

    ''' <summary>
    ''' Gets upper bound. Returns -1 if error occured.
    ''' </summary>
    ''' <param name="array">Array to return upper bound of.</param>
    ''' <remarks>This is useful function when resizing the arrays.</remarks>
    Public Shared Function GetUpperBound(ByVal array As Byte()) As Integer
        Try : Return array.GetUpperBound(0)
        Catch ex As Exception : Return -1
        End Try
    End Function

    ''' <summary>
    ''' Gets upper bound. Returns -1 if error occured.
    ''' </summary>
    ''' <param name="array">Array to return upper bound of.</param>
    ''' <remarks>This is useful function when resizing the arrays.</remarks>
    Public Shared Function GetUpperBound(ByVal array As Char()) As Integer
        Try : Return array.GetUpperBound(0)
        Catch ex As Exception : Return -1
        End Try
    End Function

    ''' <summary>
    ''' Gets upper bound. Returns -1 if error occured.
    ''' </summary>
    ''' <param name="array">Array to return upper bound of.</param>
    ''' <remarks>This is useful function when resizing the arrays.</remarks>
    Public Shared Function GetUpperBound(ByVal array As Date()) As Integer
        Try : Return array.GetUpperBound(0)
        Catch ex As Exception : Return -1
        End Try
    End Function

    ''' <summary>
    ''' Gets upper bound. Returns -1 if error occured.
    ''' </summary>
    ''' <param name="array">Array to return upper bound of.</param>
    ''' <remarks>This is useful function when resizing the arrays.</remarks>
    Public Shared Function GetUpperBound(ByVal array As Decimal()) As Integer
        Try : Return array.GetUpperBound(0)
        Catch ex As Exception : Return -1
        End Try
    End Function

    ''' <summary>
    ''' Gets upper bound. Returns -1 if error occured.
    ''' </summary>
    ''' <param name="array">Array to return upper bound of.</param>
    ''' <remarks>This is useful function when resizing the arrays.</remarks>
    Public Shared Function GetUpperBound(ByVal array As Double()) As Integer
        Try : Return array.GetUpperBound(0)
        Catch ex As Exception : Return -1
        End Try
    End Function

    ''' <summary>
    ''' Gets upper bound. Returns -1 if error occured.
    ''' </summary>
    ''' <param name="array">Array to return upper bound of.</param>
    ''' <remarks>This is useful function when resizing the arrays.</remarks>
    Public Shared Function GetUpperBound(ByVal array As Integer()) As Integer
        Try : Return array.GetUpperBound(0)
        Catch ex As Exception : Return -1
        End Try
    End Function

    ''' <summary>
    ''' Gets upper bound. Returns -1 if error occured.
    ''' </summary>
    ''' <param name="array">Array to return upper bound of.</param>
    ''' <remarks>This is useful function when resizing the arrays.</remarks>
    Public Shared Function GetUpperBound(ByVal array As Long()) As Integer
        Try : Return array.GetUpperBound(0)
        Catch ex As Exception : Return -1
        End Try
    End Function

    ''' <summary>
    ''' Gets upper bound. Returns -1 if error occured.
    ''' </summary>
    ''' <param name="array">Array to return upper bound of.</param>
    ''' <remarks>This is useful function when resizing the arrays.</remarks>
    Public Shared Function GetUpperBound(ByVal array As Object()) As Integer
        ' Elements that are Nothing still count toward the bound; only a Nothing array gives -1.
        Try : Return array.GetUpperBound(0)
        Catch ex As Exception : Return -1
        End Try
    End Function

    ''' <summary>
    ''' Gets upper bound. Returns -1 if error occured.
    ''' </summary>
    ''' <param name="array">Array to return upper bound of.</param>
    ''' <remarks>This is useful function when resizing the arrays.</remarks>
    Public Shared Function GetUpperBound(ByVal array As Short()) As Integer
        Try : Return array.GetUpperBound(0)
        Catch ex As Exception : Return -1
        End Try
    End Function

    ''' <summary>
    ''' Gets upper bound. Returns -1 if error occured.
    ''' </summary>
    ''' <param name="array">Array to return upper bound of.</param>
    ''' <remarks>This is useful function when resizing the arrays.</remarks>
    Public Shared Function GetUpperBound(ByVal array As Single()) As Integer
        Try : Return array.GetUpperBound(0)
        Catch ex As Exception : Return -1
        End Try
    End Function

    ''' <summary>
    ''' Gets upper bound. Returns -1 if error occured.
    ''' </summary>
    ''' <param name="array">Array to return upper bound of.</param>
    ''' <remarks>This is useful function when resizing the arrays.</remarks>
    Public Shared Function GetUpperBound(ByVal array As String()) As Integer
        ' An array of empty or Nothing strings still has its full bound; only the array itself
        ' being Nothing gives -1.
        Try : Return array.GetUpperBound(0)
        Catch ex As Exception : Return -1
        End Try
    End Function

#End Region 'Get Array Upper Bound

End Class
