Imports System.Reflection

''' <summary>
''' The later-copy check and the hand-off, through the .NET 10 example, whose named mutexes are
''' seen across processes.
''' </summary>
Public Class HighlanderTests
    ''' <summary>
    ''' Path to the built example, which Launch runs with dotnet.
    ''' </summary>
    Private Shared ReadOnly Example As String = IO.Path.Combine(Child.Root, "001_Highlander", "example", "bin", "Debug", "net10.0", "HighlanderExample.dll")

    Private Shared Function Launch(ByVal ParamArray args() As String) As Child
        Return New Child("dotnet", {Example}.Concat(args).ToArray())
    End Function

    ''' <summary>
    ''' The later copy must end by itself and print nothing. The first copy then prints the later
    ''' copy's arguments one per line, starting with the example path, and an argument with a space
    ''' in it arrives whole.
    ''' </summary>
    Private Shared Sub AssertLaterLaunchArrives(ByVal first As Child)
        Using later = Launch("one", "two words")
            Assert.True(later.Process.WaitForExit(10000), "the later copy ends by itself")
            Assert.Empty(later.Lines)
        End Using
        Assert.Equal(Example, first.NextLine())
        Assert.Equal("one", first.NextLine())
        Assert.Equal("two words", first.NextLine())
    End Sub

    <Fact>
    Public Sub LaterCopyHandsItsCommandLineToTheFirst()
        Using first = Launch()
            Assert.StartsWith("Running", first.NextLine())
            AssertLaterLaunchArrives(first)
            ' Closing standard input ends the first copy's ReadToEnd, so it exits.
            first.Process.StandardInput.Close()
            Assert.True(first.Process.WaitForExit(10000))
        End Using
    End Sub

    <Fact>
    Public Sub FirstCopyEndsWhenItsMainReturns()
        ' Run under mono with "highlander", the first check prints False. The process must then
        ' end on its own once Main returns.
        Using first As New Child("mono", Child.TestsExe, "highlander")
            Assert.Equal("False", first.NextLine())
            Assert.True(first.Process.WaitForExit(10000), "the pipe thread keeps no process alive")
        End Using
    End Sub

    <Fact>
    Public Sub MalformedMessageIsDroppedAndTheLoopGoesOn()
        Using first = Launch()
            Assert.StartsWith("Running", first.NextLine())
            Dim pipeType = GetType(Highlander.Highlander).Assembly.GetType("Highlander.NamedPipe")
            ' This opens the first copy's pipe through the internal NamedPipe type, using the
            ' example's full assembly name with slashes, and writes a malformed message. The first
            ' copy must drop it and still accept the next hand-off.
            Dim pipe = Activator.CreateInstance(pipeType, AssemblyName.GetAssemblyName(Example).FullName.Replace("\", "/"))
            pipeType.GetMethod("OpenExisting").Invoke(pipe, Nothing)
            pipeType.GetMethod("Write").Invoke(pipe, {New Byte() {&HFF, &HFF, &HFF, &H7F, 1, 2}})
            pipeType.GetMethod("Close").Invoke(pipe, Nothing)
            AssertLaterLaunchArrives(first)
        End Using
    End Sub
End Class
