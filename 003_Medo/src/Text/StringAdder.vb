Option Strict On
Option Explicit On

Imports System.Text
Namespace Text
    ''' <summary>
    ''' This class makes it easier to add text to existing one.
    ''' Each new text is automatically separated with user specified separator.
    ''' </summary>
    Public Class StringAdder
        Private xSB As New StringBuilder

        Private xSeparator As String = ""
        ''' <summary>
        ''' Creates a new instance of StringAdder class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            xSeparator = " "
        End Sub

        ''' <summary>
        ''' Creates a new instance of StringAdder class.
        ''' </summary>
        ''' <param name="separator">Separator that is used to separate added text.</param>
        Public Sub New(ByVal separator As String)
            MyBase.New()
            xSeparator = separator
        End Sub

        ''' <summary>
        ''' Appends specified text with separator.
        ''' </summary>
        ''' <param name="text">Text to append.</param>
        Public Sub Append(ByVal text As String)
            Me.Append(text, Me.xSeparator)
        End Sub

        ''' <summary>
        ''' Appends specified text.
        ''' </summary>
        ''' <param name="text">Text to append.</param>
        ''' <param name="separator">Separator to separate added text.</param>
        Public Sub Append(ByVal text As String, ByVal separator As String)
            Try
                If xSB.Length = 0 Then
                    xSB.Append(text)
                Else
                    xSB.Append(separator & text)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Outputs the resulting String.
        ''' </summary>
        Public Shadows Function ToString() As String
            Return xSB.ToString()
        End Function

    End Class
End Namespace
