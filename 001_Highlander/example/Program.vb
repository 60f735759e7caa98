' Short example of the Highlander library: the first copy prints the command line of each
' later copy; a later copy hands its command line over and ends at once.
Module Program
    Sub Main()
        AddHandler Highlander.Highlander.NewInstanceDetected, AddressOf NewInstanceDetected
        If Highlander.Highlander.IsAlreadyStarted Then End
        Console.WriteLine("Running; start me again with arguments. Close standard input to end.")
        Console.In.ReadToEnd()
        End
    End Sub

    Private Sub NewInstanceDetected(ByVal sender As Object, ByVal e As Highlander.NewInstanceEventArgs)
        For Each arg As String In e.CommandLineArgs
            Console.WriteLine(arg)
        Next
    End Sub
End Module
