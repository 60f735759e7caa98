Imports System.Collections.Concurrent
Imports System.Diagnostics

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Paths of the built programs, and a child process whose output lines are collected.
''' </summary>
Public Class Child
    Implements IDisposable

    Public Shared ReadOnly Property Root As String
        Get
            Dim folder = IO.Path.GetDirectoryName(GetType(Child).Assembly.Location)
            Do Until IO.Directory.Exists(IO.Path.Combine(folder, "001_Highlander"))
                folder = IO.Path.GetDirectoryName(folder.TrimEnd("/"c))
            Loop
            Return folder
        End Get
    End Property

    ''' <summary>This test assembly, whose Main has child-process modes.</summary>
    Public Shared ReadOnly Property TestsExe As String
        Get
            Return GetType(Child).Assembly.Location
        End Get
    End Property

    Public ReadOnly Process As Process
    Public ReadOnly Lines As New BlockingCollection(Of String)

    Public Sub New(ByVal fileName As String, ByVal ParamArray args() As String)
        Dim info As New ProcessStartInfo(fileName) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        info.Arguments = String.Join(" ", args.Select(Function(a) """" & a & """"))
        Process = Process.Start(info)
        AddHandler Process.OutputDataReceived, Sub(sender, e) If e.Data IsNot Nothing Then Lines.Add(e.Data)
        Process.BeginOutputReadLine()
    End Sub

    ''' <summary>Next line of output, or Nothing after ten seconds.</summary>
    Public Function NextLine() As String
        Dim line As String = Nothing
        Lines.TryTake(line, 10000)
        Return line
    End Function

    ''' <summary>Waits for the end of the process and reads its "key=value" lines.</summary>
    Public Function Seen() As Dictionary(Of String, String)
        Assert.True(Process.WaitForExit(60000), "the child process ends by itself")
        Process.WaitForExit()
        Dim result As New Dictionary(Of String, String)
        For Each line In Lines
            Dim parts = line.Split({"="c}, 2)
            If parts.Length = 2 Then result(parts(0)) = parts(1)
        Next
        Return result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Process.HasExited Then Process.Kill()
        Process.Dispose()
    End Sub
End Class
