Namespace Hr
    Partial Public Class Ptt
        ''' <summary>
        ''' InitPTT sizes the four parallel arrays to the rows of its data file. Index i in one
        ''' array describes the same entry in the others.
        ''' </summary>
        Private Shared xPostNumber() As Integer
        Private Shared xIsCentral() As Boolean
        Private Shared xCity() As String
        Private Shared xRegion() As String

#Region " Find data "
        ''' <summary>
        ''' Returns post numbers matching search criteria.
        ''' Null is returned if post number is not found or is invalid.
        ''' </summary>
        ''' <param name="postNumber">Post number to match (ending in *).</param>
        Public Shared Function GetPostIndexesLike(ByVal postNumber As Integer) As Integer()
            Dim i As Integer = 0
            Return GetPostIndexesLike(postNumber, i)
        End Function

        ''' <summary>
        ''' Returns post numbers matching search criteria.
        ''' Null is returned if post number is not found or is invalid.
        ''' Number of post numbers are returned in variable 'returnPostIndexesCount'.
        ''' </summary>
        ''' <param name="postNumber">Post number to match (ending in *).</param>
        ''' <param name="returnPostIndexesCount">Variable into which total number of post numbers found is to be returned.</param>
        Public Shared Function GetPostIndexesLike(ByVal postNumber As Integer, ByRef returnPostIndexesCount As Integer) As Integer()
            Try
                ' These Static locals live once per method and are shared by all callers, so the
                ' array returned on a repeated query is the same instance each time. Callers must
                ' not modify it.
                Static previousPostNumber As Integer = -1
                Static previousPostIndexesCount As Integer = 0
                Static previousPostIndexes() As Integer

                ' The tables are scanned only after InitPTT has been called.
                InitPTT()
                ' The cached result is reused only for the same key with at least one match. A
                ' query that found nothing is scanned again on every call.
                If previousPostNumber <> postNumber OrElse previousPostIndexesCount <= 0 Then
                    previousPostNumber = postNumber
                    previousPostIndexesCount = 0
                    previousPostIndexes = Nothing

                    Dim i As Integer
                    For i = 0 To xPostNumber.Length - 1
                        ' This is a decimal prefix match. For example, 10 matches 10000 and 10110,
                        ' but not 21000.
                        If xPostNumber(i).ToString Like postNumber.ToString & "*" Then
                            ' The array grows by one per hit, so its length always equals the
                            ' count. It stays Nothing when there is no match.
                            ReDim Preserve previousPostIndexes(previousPostIndexesCount)
                            previousPostIndexes(previousPostIndexesCount) = i
                            previousPostIndexesCount += 1
                        End If
                    Next
                End If

                returnPostIndexesCount = previousPostIndexesCount
                Return previousPostIndexes
            Catch ex As Exception
            End Try
        End Function

        ''' <summary>
        ''' Returns post numbers matching search criteria.
        ''' Null is returned if post number is not found or is invalid.
        ''' </summary>
        ''' <param name="postNumber">Post number to match.</param>
        Public Shared Function GetPostIndexes(ByVal postNumber As Integer) As Integer()
            Dim i As Integer = 0
            Return GetPostIndexes(postNumber, i)
        End Function

        ''' <summary>
        ''' Returns post numbers matching search criteria.
        ''' Null is returned if post number is not found or is invalid.
        ''' Number of post numbers are returned in variable 'returnPostIndexesCount'.
        ''' </summary>
        ''' <param name="postNumber">Post number to match.</param>
        ''' <param name="returnPostIndexesCount">Variable into which total number of post numbers found is to be returned.</param>
        Public Shared Function GetPostIndexes(ByVal postNumber As Integer, ByRef returnPostIndexesCount As Integer) As Integer()
            Try
                Static previousPostNumber As Integer = -1
                Static previousPostIndexesCount As Integer = 0
                Static previousPostIndexes() As Integer

                InitPTT()
                If previousPostNumber <> postNumber OrElse previousPostIndexesCount <= 0 Then
                    previousPostNumber = postNumber
                    previousPostIndexesCount = 0
                    previousPostIndexes = Nothing

                    Dim i As Integer
                    For i = 0 To xPostNumber.Length - 1
                        If xPostNumber(i) = postNumber Then
                            ReDim Preserve previousPostIndexes(previousPostIndexesCount)
                            previousPostIndexes(previousPostIndexesCount) = i
                            previousPostIndexesCount += 1
                        End If
                    Next
                End If

                returnPostIndexesCount = previousPostIndexesCount
                Return previousPostIndexes
            Catch ex As Exception
            End Try
        End Function

        ''' <summary>
        ''' Returns post numbers matching search criteria.
        ''' Null is returned if post number is not found or is invalid.
        ''' </summary>
        ''' <param name="city">City to match.</param>
        Public Shared Function GetPostIndexes(ByVal city As String) As Integer()
            Dim i As Integer = 0
            Return GetPostIndexes(city, i)
        End Function

        ''' <summary>
        ''' Returns post numbers matching search criteria.
        ''' Null is returned if post number is not found or is invalid.
        ''' Number of post numbers are returned in variable 'returnPostIndexesCount'.
        ''' </summary>
        ''' <param name="city">City to match.</param>
        ''' <param name="returnPostIndexesCount">Variable into which total number of post numbers found is to be returned.</param>
        Public Shared Function GetPostIndexes(ByVal city As String, ByRef returnPostIndexesCount As Integer) As Integer()
            Try
                ' Only the search text is trimmed. Stored city names are compared as they are,
                ' lowercased.
                city = city.ToLower.Trim

                Static previousCity As String = ""
                Static previousPostIndexesCount As Integer = 0
                Static previousPostIndexes() As Integer

                InitPTT()
                If previousCity <> city OrElse previousPostIndexesCount <= 0 Then
                    previousCity = city
                    previousPostIndexesCount = 0
                    previousPostIndexes = Nothing

                    Dim i As Integer
                    For i = 0 To xPostNumber.Length - 1
                        ' Both sides are lowercased, so the comparison is case-insensitive
                        ' whatever Option Compare is set to.
                        If xCity(i).ToLower = city Then
                            ReDim Preserve previousPostIndexes(previousPostIndexesCount)
                            previousPostIndexes(previousPostIndexesCount) = i
                            previousPostIndexesCount += 1
                        End If
                    Next
                End If

                returnPostIndexesCount = previousPostIndexesCount
                Return previousPostIndexes
            Catch ex As Exception
            End Try
        End Function

        ''' <summary>
        ''' Returns post numbers matching search criteria.
        ''' Null is returned if post number is not found or is invalid.
        ''' </summary>
        ''' <param name="city">City to match (can end in *).</param>
        Public Shared Function GetPostIndexesLike(ByVal city As String) As Integer()
            Dim i As Integer = 0
            Return GetPostIndexesLike(city, i)
        End Function

        ''' <summary>
        ''' Returns post numbers matching search criteria.
        ''' Null is returned if post number is not found or is invalid.
        ''' Number of post numbers are returned in variable 'returnPostIndexesCount'.
        ''' </summary>
        ''' <param name="city">City to match (can end in *).</param>
        ''' <param name="returnPostIndexesCount">Variable into which total number of post numbers found is to be returned.</param>
        Public Shared Function GetPostIndexesLike(ByVal city As String, ByRef returnPostIndexesCount As Integer) As Integer()
            Try
                ' The pattern is not trimmed and goes straight to Like, so *, ?, # and [ ] in it
                ' act as wildcards. Without any of them, this is an exact case-insensitive match.
                city = city.ToLower
                Static previousCity As String = ""
                Static previousPostIndexesCount As Integer = 0
                Static previousPostIndexes() As Integer

                InitPTT()
                If previousCity <> city OrElse previousPostIndexesCount <= 0 Then
                    previousCity = city
                    previousPostIndexesCount = 0
                    previousPostIndexes = Nothing

                    Dim i As Integer
                    For i = 0 To xPostNumber.Length - 1
                        ' With a Nothing city, the ToLower call above throws and the Catch returns
                        ' Nothing.
                        If xCity(i).ToLower Like city Then
                            ReDim Preserve previousPostIndexes(previousPostIndexesCount)
                            previousPostIndexes(previousPostIndexesCount) = i
                            previousPostIndexesCount += 1
                        End If
                    Next
                End If

                returnPostIndexesCount = previousPostIndexesCount
                Return previousPostIndexes
            Catch ex As Exception
            End Try
        End Function

        ''' <summary>
        ''' Returns index of first entry matching post number criteria.
        ''' Postal cities are returned before first local city.
        ''' If post number is not found, returns -1
        ''' </summary>
        Public Shared Function GetPostIndex(ByVal postNumber As Integer) As Integer
            Dim i As Integer
            ' The indexes come back in ascending table order.
            Dim indexes() As Integer = GetPostIndexes(postNumber, i)
            If i > 0 Then
                Dim j As Integer
                For j = 0 To i - 1
                    ' A central entry wins over earlier non-central ones. If none is central, the
                    ' first match in table order is used.
                    If xIsCentral(indexes(j)) Then
                        Return indexes(j)
                    End If
                Next
                Return indexes(0)
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Returns index of first entry matching city criteria (case-insensitive search is performed).
        ''' If city is not found, returns -1.
        ''' </summary>
        Public Shared Function GetPostIndex(ByVal city As String) As Integer
            Dim i As Integer
            Dim indexes() As Integer = GetPostIndexes(city, i)
            If i > 0 Then
                ' No central preference here, so the first entry in table order is returned.
                Return indexes(0)
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Returns city matching post number criteria.
        ''' Returns empty string if city is not found.
        ''' </summary>
        Public Shared Function GetCity(ByVal postNumber As Integer) As String
            Dim i As Integer = Ptt.GetPostIndex(postNumber)
            ' When no entry matches, GetPostIndex returns -1, and that maps to an empty string
            ' here.
            If i = -1 Then
                Return ""
            Else
                Return xCity(i)
            End If
        End Function
#End Region

        Public Shared ReadOnly Property PostNumber(ByVal index As Integer) As Integer
            Get
                If index < 0 OrElse index >= Ptt.Count Then
                    ' Out-of-range indexes give 0 instead of throwing.
                    Return 0
                Else
                    Return xPostNumber(index)
                End If
            End Get
        End Property

        Public Shared ReadOnly Property IsCentral(ByVal index As Integer) As Boolean
            Get
                If index >= Ptt.Count OrElse index < 0 Then
                    ' Nothing converts to False, so an index out of range cannot be told apart
                    ' from a non-central entry.
                    Return Nothing
                Else
                    Return xIsCentral(index)
                End If
            End Get
        End Property

        Public Shared ReadOnly Property City(ByVal index As Integer) As String
            Get
                ' Out-of-range indexes give an empty string instead of throwing.
                If index < 0 OrElse index >= Ptt.Count Then
                    Return ""
                Else
                    Return xCity(index)
                End If
            End Get
        End Property

        Public Shared ReadOnly Property Region(ByVal index As Integer) As String
            Get
                If index < 0 OrElse index >= Ptt.Count Then
                    Return ""
                Else
                    Return xRegion(index)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Number of entries.
        ''' </summary>
        Public Shared ReadOnly Property Count() As Integer
            Get
                ' This is the number of rows InitPTT read. Valid indexes are 0 to Count - 1.
                Return Ptt.xPostNumber.Length
            End Get
        End Property

        ''' <summary>
        ''' Date when file has last been updated.
        ''' </summary>
        Public Shared ReadOnly Property DataUpdatedDate() As Date
            Get
                Return New Date(2003, 11, 4)
            End Get
        End Property

    End Class
End Namespace
