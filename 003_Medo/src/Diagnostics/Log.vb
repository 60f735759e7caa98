Imports System.Windows.Forms

Namespace Diagnostics
''' <summary>
''' Class allows data writing into .csv file or in event log.
''' </summary>
Public Class Log

#Region " Log Properties "
    'Allways write in event log unless FileName has been specified

    Private Shared xFileName As String = ""
    ''' <summary>
    ''' Gets and sets File Name. If FileName is specified, data is written to specified file name.
    ''' If it is not set, data is written to Event Log.
    ''' </summary>
    Public Shared Property FileName() As String
        Get
            Return xFileName
        End Get
        Set(ByVal Value As String)
            ' No check is made here, so an unusable path only shows up as a write that fails
            ' silently.
            xFileName = Value
        End Set
    End Property

#End Region 'Log Properties

#Region " Write "

    ''' <summary>
    ''' Writes data to the file.
    ''' </summary>
    ''' <param name="type">Event type.</param>
    ''' <param name="exception">Error object.</param>
    Public Shared Sub Write(ByVal type As LogType, ByVal exception As Exception)
        ' exception must not be Nothing, because its members are read here, outside the Try of the
        ' final overload, and the error would reach the caller. The entry text is Source, Message,
        ' StackTrace and HelpLink separated by line breaks.
        Write(type, Application.Assembly.Name, 21000, exception.Source & ":" & Environment.NewLine & exception.Message & Environment.NewLine & Environment.NewLine & exception.StackTrace & Environment.NewLine & Environment.NewLine & exception.HelpLink, False)
    End Sub

    ''' <summary>
    ''' Writes data to the file.
    ''' </summary>
    ''' <param name="type">Event type.</param>
    ''' <param name="exception">Error object.</param>
    ''' <param name="showMessageBox">Should user be notified about an error on the screen.</param>
    Public Shared Sub Write(ByVal type As LogType, ByVal exception As Exception, ByVal showMessageBox As Boolean)
        Write(type, Application.Assembly.Name, 21000, exception.Source & ":" & Environment.NewLine & exception.Message & Environment.NewLine & Environment.NewLine & exception.StackTrace & Environment.NewLine & Environment.NewLine & exception.HelpLink, showMessageBox)
    End Sub

    ''' <summary>
    ''' Writes error to the file.
    ''' </summary>
    ''' <param name="exception">Error object.</param>
    Public Shared Sub Write(ByVal exception As Exception)
        Write(LogType.Error, Application.Assembly.Name, 21000, exception.Source & ":" & Environment.NewLine & exception.Message & Environment.NewLine & Environment.NewLine & exception.StackTrace & Environment.NewLine & Environment.NewLine & exception.HelpLink, False)
    End Sub

    ''' <summary>
    ''' Writes error to the file.
    ''' </summary>
    ''' <param name="exception">Error object.</param>
    ''' <param name="showMessageBox">Should user be notified about an error on the screen.</param>
    Public Shared Sub Write(ByVal exception As Exception, ByVal showMessageBox As Boolean)
        Write(LogType.Error, Application.Assembly.Name, 21000, exception.Source & ":" & Environment.NewLine & exception.Message & Environment.NewLine & Environment.NewLine & exception.StackTrace & Environment.NewLine & Environment.NewLine & exception.HelpLink, showMessageBox)
    End Sub

    ''' <summary>
    ''' Writes data to the file.
    ''' </summary>
    ''' <param name="type">Event type.</param>
    ''' <param name="text">Text describing an event.</param>
    Public Shared Sub Write(ByVal type As LogType, ByVal text As String)
        Write(type, Application.Assembly.Name, 21000, text, False)
    End Sub

    ''' <summary>
    ''' Writes data to the file.
    ''' </summary>
    ''' <param name="type">Event type.</param>
    ''' <param name="text">Text describing an event.</param>
    ''' <param name="showMessageBox">Should user be notified about an error on the screen.</param>
    Public Shared Sub Write(ByVal type As LogType, ByVal text As String, ByVal showMessageBox As Boolean)
        Write(type, Application.Assembly.Name, 21000, text, showMessageBox)
    End Sub

    ''' <summary>
    ''' Writes data to the file.
    ''' </summary>
    ''' <param name="type">Event type.</param>
    ''' <param name="number">Event number.</param>
    ''' <param name="text">Text describing an event.</param>
    Public Shared Sub Write(ByVal type As LogType, ByVal number As Integer, ByVal text As String)
        Write(type, Application.Assembly.Name, number, text, False)
    End Sub

    ''' <summary>
    ''' Writes data to the file.
    ''' </summary>
    ''' <param name="type">Event type.</param>
    ''' <param name="number">Event number.</param>
    ''' <param name="text">Text describing an event.</param>
    ''' <param name="showMessageBox">Should user be notified about an error on the screen.</param>
    Public Shared Sub Write(ByVal type As LogType, ByVal number As Integer, ByVal text As String, ByVal showMessageBox As Boolean)
        Write(type, Application.Assembly.Name, number, text, showMessageBox)
    End Sub

    ''' <summary>
    ''' Writes data to the file.
    ''' </summary>
    ''' <param name="type">Event type.</param>
    ''' <param name="source">Event source.</param>
    ''' <param name="number">Event number.</param>
    ''' <param name="text">Text describing an event.</param>
    ''' <param name="showMesssageBox">Should user be notified about an error on the screen.</param>
    Public Shared Sub Write(ByVal type As LogType, ByVal source As String, ByVal number As Integer, ByVal text As String, ByVal showMesssageBox As Boolean)
        ' The outer Try swallows failures from the message box itself, so this overload never
        ' throws.
        Try
            ' The inner Try swallows write failures so that the message box below is still shown.
            Try
                ' Visual Basic's = treats Nothing as an empty string, so a FileName of Nothing
                ' also routes writes to the event log.
                If FileName = "" Then
                    'write in event log
                    Dim xLogType As EventLogEntryType
                    Select Case type
                        Case LogType.Information : xLogType = EventLogEntryType.Information
                        Case LogType.Warning : xLogType = EventLogEntryType.Warning
                        Case LogType.Error : xLogType = EventLogEntryType.Error
                    End Select
                    ' A new source is registered under the Application log. If the process lacks
                    ' the rights to do this, the failure is swallowed and nothing is logged.
                    If EventLog.SourceExists(source) = False Then EventLog.CreateEventSource(source, "Application")
                    ' number becomes the event ID.
                    EventLog.WriteEntry(source, text, xLogType, number)
                Else
                    'write in file
                    Dim xWriter As New System.IO.StreamWriter(FileName, True)
                    ' The fields are local time, type name, number, text and source. Text and
                    ' source are put in quotes, with inner quotes doubled, when they hold a comma,
                    ' a quote or a line break, as exception text always does.
                    Dim quoted As Func(Of String, String) = Function(field) If(field.IndexOfAny(New Char() {","c, """"c, ChrW(13), ChrW(10)}) < 0, field, """" & field.Replace("""", """""") & """")
                    xWriter.WriteLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + "," + type.ToString + "," + number.ToString + "," + quoted(text.ToString) + "," + quoted(source.ToString))
                    xWriter.Close()
                End If
            Catch ex As Exception
            End Try

            ' The box is shown after the write attempt, so the entry already exists before the
            ' modal box blocks this thread.
            If (showMesssageBox = True) Then
                Dim xType As MessageBoxIcon
                Select Case type
                    Case LogType.Information : xType = MessageBoxIcon.Information
                    Case LogType.Warning : xType = MessageBoxIcon.Warning
                    Case LogType.Error : xType = MessageBoxIcon.Error
                End Select
                MessageBox.Show(text, source, MessageBoxButtons.OK, xType)
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region 'Write

End Class
End Namespace
