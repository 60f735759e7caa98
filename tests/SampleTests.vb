''' <summary>
''' S1 to S5: the sample runs in a child process (Program's "sample" mode), where a probe acts as
''' its user and prints what it sees; the sample's own Exit ends that process.
''' </summary>
Public Class SampleRun
    Public ReadOnly Seen As Dictionary(Of String, String)
    Public ReadOnly ExitCode As Integer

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

    Public Sub New(ByVal run As SampleRun)
        Me.Run = run
        Seen = run.Seen
    End Sub

    <Fact>
    Public Sub StartShowsTrayIconWithMenuAndNoWindow()
        Assert.Equal("True", Seen("S1.IconVisible"))
        Assert.Equal("Highlander Sample", Seen("S1.IconText"))
        Assert.Equal("&Show...(default);-;E&xit", Seen("S1.Menu"))
        Assert.Equal("False", Seen("S1.WindowVisible"))
    End Sub

    <Fact>
    Public Sub ShowItemAndDoubleClickShowTheWindow()
        Assert.Equal("True", Seen("S2.ShownByMenu"))
        Assert.Equal("True", Seen("S2.ShownByDoubleClick"))
    End Sub

    <Fact>
    Public Sub UserCloseHidesTheWindowAndShowBringsItBack()
        Assert.Equal("False", Seen("S3.VisibleAfterUserClose"))
        Assert.Equal("False", Seen("S3.DisposedAfterUserClose"))
        Assert.Equal("True", Seen("S3.ShownAgain"))
    End Sub

    <Fact>
    Public Sub ExitEndsTheProgramAndTakesTheIconAway()
        Assert.Equal(0, Run.ExitCode)
        Assert.Equal("False", Seen("S4.IconVisibleAtExit"))
    End Sub

    <Fact>
    Public Sub LaterLaunchPutsItsArgumentsOneALineAndShowsTheWindow()
        Assert.Equal("later.exe|first argument|second", Seen("S5.Lines"))
        Assert.Equal("True", Seen("S5.WindowVisible"))
    End Sub
End Class
