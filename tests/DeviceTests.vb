Imports System.Threading
Imports Medo.IO

''' <summary>
''' The open-file dialog through the GetOpenFileName stand-in, where the environment variable
''' OPENFILENAME holds the user's choice.
''' </summary>
Public Class OpenFileDialogTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so clearing both
    ''' variables here keeps one test's choice out of the next test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("OPENFILENAME", Nothing)
        Environment.SetEnvironmentVariable("OPENFILENAME_READONLY", Nothing)
    End Sub

    <Fact>
    Public Sub OneFileIsChosen()
        ' OPENFILENAME holds the file that the dialog returns as the choice.
        Environment.SetEnvironmentVariable("OPENFILENAME", "C:\Docs\a.txt")
        Dim dialog As New Medo.Windows.Forms.OpenFileDialog() With {.Filter = "Text|*.txt", .Title = "Open"}
        Assert.Equal(DialogResult.OK, dialog.ShowDialog())
        Assert.Equal("C:\Docs\a.txt", dialog.FileName)
        ' With one file chosen, FileNames is a one-element array that holds FileName.
        Assert.Equal({"C:\Docs\a.txt"}, dialog.FileNames)
    End Sub

    <Fact>
    Public Sub SeveralFilesInOneFolder()
        ' Several choices are joined with a bar. With multi-select on, FileNames lists them in
        ' order and FileName is the first one.
        Environment.SetEnvironmentVariable("OPENFILENAME", "C:\Docs\a.txt|C:\Docs\b.txt")
        Dim dialog As New Medo.Windows.Forms.OpenFileDialog(True)
        Assert.Equal(DialogResult.OK, dialog.ShowDialog())
        Assert.Equal({"C:\Docs\a.txt", "C:\Docs\b.txt"}, dialog.FileNames)
        Assert.Equal("C:\Docs\a.txt", dialog.FileName)
    End Sub

    <Fact>
    Public Sub InitialDirectoryStaysForTheNextShow()
        Environment.SetEnvironmentVariable("OPENFILENAME", "C:\Docs\a.txt")
        Dim dialog As New Medo.Windows.Forms.OpenFileDialog() With {.InitialDirectory = "C:\Docs"}
        Assert.Equal(DialogResult.OK, dialog.ShowDialog())
        ' InitialDirectory keeps the value it was given after the dialog closes.
        Assert.Equal("C:\Docs", dialog.InitialDirectory)
        Dim restoring As New Medo.Windows.Forms.OpenFileDialog() With {.RestoreDirectory = True}
        Assert.Equal(DialogResult.OK, restoring.ShowDialog())
        ' With RestoreDirectory on, showing the same dialog a second time still returns OK.
        Assert.Equal(DialogResult.OK, restoring.ShowDialog())
    End Sub

    <Fact>
    Public Sub ReadOnlyBoxIsReadBackWhereItIsShown()
        Environment.SetEnvironmentVariable("OPENFILENAME", "C:\Docs\a.txt|C:\Docs\b.txt")
        Environment.SetEnvironmentVariable("OPENFILENAME_READONLY", "1")
        ' In both single- and multi-select mode, ReadOnlyChecked reads back True when
        ' OPENFILENAME_READONLY is 1.
        For Each multiSelect In {False, True}
            Dim shown As New Medo.Windows.Forms.OpenFileDialog(multiSelect) With {.ShowReadOnly = True}
            Assert.Equal(DialogResult.OK, shown.ShowDialog())
            Assert.True(shown.ReadOnlyChecked)
        Next
    End Sub

    <Fact>
    Public Sub NoChoiceCancels()
        ' With no OPENFILENAME set, the dialog cancels, clears the FileName set beforehand and
        ' leaves FileNames as Nothing.
        Dim dialog As New Medo.Windows.Forms.OpenFileDialog() With {.FileName = "old"}
        Assert.Equal(DialogResult.Cancel, dialog.ShowDialog())
        Assert.Equal("", dialog.FileName)
        Assert.Null(dialog.FileNames)
    End Sub
End Class

''' <summary>
''' A pseudo-terminal pair from socat stands for two serial ports joined by a cable.
''' </summary>
Public Class SerialCable
    Implements IDisposable

    ''' <summary>
    ''' Each fixture gets its own temp folder named with a GUID, so the com1 and com2 links of
    ''' separate runs never collide.
    ''' </summary>
    Public ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "com-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Socat As Process

    Public Sub New()
        IO.Directory.CreateDirectory(Folder)
        ' socat creates two raw pseudo-terminals with echo off, joins them to each other and links
        ' them as com1 and com2 in the folder. Bytes written to one come out of the other.
        Socat = Process.Start("socat", String.Format("pty,raw,echo=0,link={0}/com1 pty,raw,echo=0,link={0}/com2", Folder))
        ' The links appear some time after socat starts, so this waits up to 100 × 50 ms, about
        ' five seconds. If they never appear, the constructor goes on regardless.
        For i = 1 To 100
            If IO.File.Exists(Folder & "/com1") AndAlso IO.File.Exists(Folder & "/com2") Then Exit For
            Thread.Sleep(50)
        Next
        ' Ports 1, 2 and 9 are mapped through these variables. Port 9 points at a path that is
        ' never created, which the missing-device test uses.
        Environment.SetEnvironmentVariable("COM1", Folder & "/com1")
        Environment.SetEnvironmentVariable("COM2", Folder & "/com2")
        Environment.SetEnvironmentVariable("COM9", Folder & "/none")
    End Sub

    ''' <summary>
    ''' socat is killed and waited for before the folder is deleted, so no process outlives the
    ''' fixture.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Socat.Kill()
        Socat.WaitForExit()
        IO.Directory.Delete(Folder, True)
    End Sub
End Class

''' <summary>
''' IO.Com through the serial stand-in.
''' </summary>
Public Class ComTests
    Implements IClassFixture(Of SerialCable)

    ''' <summary>
    ''' The fixture is taken only so that xUnit creates the cable once for the class, before any of
    ''' its tests; the instance itself goes unused.
    ''' </summary>
    Public Sub New(ByVal cable As SerialCable)
    End Sub

    ''' <summary>Runs a test on both ends of the cable, opened with the given settings.</summary>
    Private Shared Sub OnCable(ByVal settings As String, ByVal test As Action(Of Com, Com))
        ' The settings follow the port name after a colon, as in com1:9600,n,8,1, and both ends
        ' get the same settings.
        Dim one As New Com("com1:" & settings), two As New Com("com2:" & settings)
        one.Open()
        two.Open()
        Try
            test(one, two)
        Finally
            ' Both ports close in the Finally block even when the test fails. The check below then
            ' confirms that one end is really closed.
            one.Close()
            two.Close()
        End Try
        Assert.False(one.IsOpen)
    End Sub

    Private Shared Function ReadText(ByVal port As Com, ByVal length As Integer) As String
        Dim text = ""
        ' Data arrives in pieces, so ReadString is called until the expected length is reached or
        ' five seconds pass. On timeout it returns the partial text, and the caller's assert
        ' fails.
        Dim deadline = Date.Now.AddSeconds(5)
        Do While text.Length < length AndAlso Date.Now < deadline
            text &= port.ReadString()
        Loop
        Return text
    End Function

    <Fact>
    Public Sub SettingsStringIsParsed()
        ' The settings text is baud rate, parity letter, data bits and stop bits. Timeout is 50
        ' when it is not given.
        Dim port As New Com("com1:19200,e,7,2")
        Assert.Equal({1, 19200, 7, 2, 50}, {port.Port, port.BaudRate, port.DataBits, port.StopBits, port.Timeout})
        Assert.Equal(ComParity.Even, port.Parity)
        ' An unknown parity letter falls back to None, missing data and stop bits default to 8 and
        ' 1, and the port name matches in any case.
        Dim halfSet = New Com("COM3:4800,x")
        Assert.Equal({3, 4800, 8, 1}, {halfSet.Port, halfSet.BaudRate, halfSet.DataBits, halfSet.StopBits})
        Assert.Equal(ComParity.None, halfSet.Parity)
        Assert.Equal(1, New Com("lpt2:9600,n,8,1").Port)
    End Sub

    <Fact>
    Public Sub BytesAndTextCrossTheCable()
        ' Even parity with 7 data bits is used; ASCII text fits in 7 bits, so it crosses
        ' unchanged.
        OnCable("19200,e,7,2", Sub(one, two)
                                   Assert.True(one.IsOpen)
                                   one.Write("hello")
                                   Assert.Equal("hello", ReadText(two, 5))
                                   Dim count As Integer
                                   ' The ByRef count reports how many bytes were written.
                                   two.Write(New Byte() {1, 2, 3}, count)
                                   Assert.Equal(3, count)
                                   Dim received As New List(Of Byte)
                                   Dim deadline = Date.Now.AddSeconds(5)
                                   ' Read returns Nothing when no data has come, so this polls
                                   ' until three bytes have arrived or the deadline passes.
                                   Do While received.Count < 3 AndAlso Date.Now < deadline
                                       Dim data = one.Read()
                                       If data IsNot Nothing Then received.AddRange(data)
                                   Loop
                                   Assert.Equal(New Byte() {1, 2, 3}, received)
                               End Sub)
    End Sub

    <Fact>
    Public Sub ReadTimesOutOrWaitsForTheEvent()
        OnCable("9600,n,8,1", Sub(one, two)
                                  Dim count = -1
                                  Dim started = Date.Now
                                  ' With nothing sent, Read waits for about the 50 ms timeout and
                                  ' then returns Nothing with count 0. The wide range allows for a
                                  ' slow machine.
                                  Assert.Null(one.Read(count))
                                  Assert.Equal(0, count)
                                  Assert.InRange((Date.Now - started).TotalMilliseconds, 40, 2000)
                                  ' Another thread writes after half a second. ReadString with
                                  ' RxChar must wait for the character event rather than return at
                                  ' the timeout, and the 400 ms bound shows that it did wait.
                                  Dim sender As New Thread(Sub()
                                                               Thread.Sleep(500)
                                                               two.Write("late")
                                                           End Sub)
                                  sender.Start()
                                  started = Date.Now
                                  Dim text = one.ReadString(count, ComEvents.RxChar)
                                  Assert.True((Date.Now - started).TotalMilliseconds >= 400)
                                  ' Only part of the text may have arrived when the event fires,
                                  ' so the rest is read afterwards.
                                  Assert.Equal("late", text & ReadText(one, 4 - text.Length))
                                  sender.Join()
                              End Sub)
    End Sub

    <Fact>
    Public Sub PurgeDropsWhatWasNotRead()
        OnCable("9600,n,8,1", Sub(one, two)
                                  two.Write("stale")
                                  ' The pause lets the bytes reach the receiving end before
                                  ' PurgeComm discards them.
                                  Thread.Sleep(300)
                                  one.PurgeComm()
                                  Assert.Equal("", one.ReadString())
                              End Sub)
    End Sub

    <Fact>
    Public Sub ModemLinesOfAPseudoTerminalReadFalse()
        OnCable("9600,n,8,1", Sub(one, two)
                                  one.DTREnable = True
                                  one.RTSEnable = True
                                  one.BREAKEnable = False
                                  ' A pseudo-terminal has no modem lines, so every status reads
                                  ' False even with DTR and RTS set.
                                  Assert.Equal({False, False, False, False}, {one.CDHolding, one.CTSHolding, one.DSRHolding, one.RINGHolding})
                              End Sub)
    End Sub

    <Fact>
    Public Sub OpenAgainKeepsThePortAndRejectedSettingsLeaveItClosed()
        OnCable("9600,n,8,1", Sub(one, two)
                                  ' Calling Open on a port that is already open keeps it open and
                                  ' usable.
                                  one.Open()
                                  Assert.True(one.IsOpen)
                                  one.Write("again")
                                  Assert.Equal("again", ReadText(two, 5))
                              End Sub)
        ' A baud rate that is not accepted, or an undefined parity value, makes Open leave the
        ' port closed instead of throwing.
        Dim wrongSpeed As New Com(1, 12345)
        wrongSpeed.Open()
        Assert.False(wrongSpeed.IsOpen)
        Dim wrongParity As New Com(1, 9600) With {.Parity = CType(7, ComParity)}
        wrongParity.Open()
        Assert.False(wrongParity.IsOpen)
    End Sub

    <Fact>
    Public Sub PortWithoutADeviceStaysClosed()
        ' Port 9 has no device behind it, so Open leaves it closed; Write is then ignored and Read
        ' gives Nothing, neither one throwing.
        Dim missing As New Com(9, 9600)
        missing.Open()
        Assert.False(missing.IsOpen)
        missing.Write("ignored")
        Assert.Null(missing.Read())
    End Sub
End Class
