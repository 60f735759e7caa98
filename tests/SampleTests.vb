''' <summary>
''' The sample runs in a child process (Program's "sample" mode), where a probe acts as
''' its user and prints what it sees; the sample's own Exit ends that process.
''' </summary>
Public Class SampleRun
    ''' <summary>
    ''' The "key=value" lines the probe printed, with the key as the name.
    ''' </summary>
    Public ReadOnly Seen As Dictionary(Of String, String)
    Public ReadOnly ExitCode As Integer

    ''' <summary>
    ''' Runs the sample once. IClassFixture shares this instance across all of SampleTests, so every
    ''' test reads the same run, which Seen waits up to sixty seconds for.
    ''' </summary>
    Public Sub New()
        Using run As New Child("mono", Child.TestsExe, "sample")
            Seen = run.Seen()
            ExitCode = run.Process.ExitCode
        End Using
    End Sub
End Class

Public Class SampleTests
    Implements IClassFixture(Of SampleRun)

    Private ReadOnly Seen As Dictionary(Of String, String)
    Private ReadOnly Run As SampleRun

    ''' <summary>
    ''' xUnit passes in the shared fixture.
    ''' </summary>
    Public Sub New(ByVal run As SampleRun)
        Me.Run = run
        Seen = run.Seen
    End Sub

    <Fact>
    Public Sub StartShowsTrayIconWithMenuAndNoWindow()
        Assert.Equal("True", Seen("IconVisible"))
        Assert.Equal("Highlander Sample", Seen("IconText"))
        ' The "-" entry is the menu's separator, and "(default)" marks Show as the default item.
        Assert.Equal("&Show...(default);-;E&xit", Seen("Menu"))
        Assert.Equal("False", Seen("WindowVisibleAtStart"))
    End Sub

    <Fact>
    Public Sub ShowItemAndDoubleClickShowTheWindow()
        Assert.Equal("True", Seen("ShownByMenu"))
        Assert.Equal("True", Seen("ShownByDoubleClick"))
    End Sub

    <Fact>
    Public Sub UserCloseHidesTheWindowAndShowBringsItBack()
        Assert.Equal("False", Seen("VisibleAfterUserClose"))
        Assert.Equal("False", Seen("DisposedAfterUserClose"))
        Assert.Equal("True", Seen("ShownAgain"))
    End Sub

    <Fact>
    Public Sub ExitEndsTheProgramAndTakesTheIconAway()
        ' The sample's own Exit, clicked by the probe, must end the child with code 0.
        Assert.Equal(0, Run.ExitCode)
        Assert.Equal("False", Seen("IconVisibleAtExit"))
    End Sub

    <Fact>
    Public Sub LaterLaunchPutsItsArgumentsOneALineAndShowsTheWindow()
        ' The arguments the probe raised arrive one per line, joined here with "|".
        Assert.Equal("later.exe|first argument|second", Seen("LinesOfLaterLaunch"))
        Assert.Equal("True", Seen("WindowShownByLaterLaunch"))
    End Sub
End Class
