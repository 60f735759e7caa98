Imports System.Reflection
Imports Medo.Diagnostics

''' <summary>
''' Assembly facts, the already-started check, the log, localization and the about box.
''' </summary>
Public Class ApplicationTests

    ''' <summary>
    ''' Runs the tests executable under mono as a child process with the argument "assembly", so the
    ''' assembly facts are read where the tests assembly is the entry assembly, not the test runner.
    ''' Each fact comes back as text keyed by property name.
    ''' </summary>
    <Fact>
    Public Sub AssemblyFactsComeFromTheEntryAssembly()
        Dim seen As Dictionary(Of String, String)
        Using run As New Child("mono", Child.TestsExe, "assembly")
            seen = run.Seen()
        End Using
        ' PublicKeyToken=null in the full name means the tests assembly is not strong-named.
        Assert.Equal("Tests, Version=1.2.3.4, Culture=neutral, PublicKeyToken=null", seen("FullName"))
        Assert.Equal("Tests", seen("Name"))
        Assert.Equal("1.2.3.4", seen("Version"))
        ' The four version parts are compared as the text the child printed, not as numbers.
        Assert.Equal({"1", "2", "3", "4"}, {seen("VersionMajor"), seen("VersionMinor"), seen("VersionBuild"), seen("VersionRevision")})
        ' Build 3 is days after 1 January 2000, revision 4 is half the seconds after midnight.
        Assert.Equal("01/04/2000 00:00:08", seen("VersionDate"))
        Assert.Equal("Test Company", seen("Company"))
        Assert.Equal("Copyright Test", seen("Copyright"))
        Assert.Equal("Test description", seen("Description"))
        Assert.Equal("Test Product", seen("Product"))
        Assert.Equal("Test Title", seen("Title"))
        Assert.Equal("Test Trademark", seen("Trademark"))
    End Sub

    ''' <summary>
    ''' The first call in the process returns False and the next returns True, so the check keeps
    ''' its state for the life of the process. The (True, True) form keeps its own state: its first
    ''' call is False even after the plain form has already returned True.
    ''' </summary>
    <Fact>
    Public Sub SecondCheckInTheSameProcessSeesTheFirst()
        Assert.False(Medo.Application.Assembly.IsAlreadyStarted)
        Assert.True(Medo.Application.Assembly.IsAlreadyStarted)
        Assert.False(Medo.Application.Assembly.IsAlreadyStarted(True, True))
        Assert.True(Medo.Application.Assembly.IsAlreadyStarted(True, True))
        ' A copy in another user's session holds the name under the Global\ prefix.
        Using other As New Threading.Mutex(True, "Global\" & System.Windows.Forms.Application.ExecutablePath.Replace("\", "/"))
            ' A mutex is already held here under Global\ plus the executable path, with
            ' backslashes turned to slashes. So the (True, False) form returns True even on its
            ' first call.
            Assert.True(Medo.Application.Assembly.IsAlreadyStarted(True, False))
        End Using
    End Sub

    <Fact>
    Public Sub LogAppendsCsvLinesToItsFile()
        Dim file = IO.Path.GetTempFileName()
        ' Setting FileName sends the log to this temp file. The Finally block clears it so that
        ' later tests write to the event log again.
        Log.FileName = file
        Try
            Log.Write(LogType.Warning, 7, "disk low")
            Log.Write(New InvalidOperationException("boom"))
            Dim lines = IO.File.ReadAllLines(file)
            ' The first record holds timestamp, type, id, message and assembly name, in that
            ' order.
            Dim fields = lines(0).Split(","c)
            Assert.Equal(5, fields.Length)
            Assert.InRange(Date.ParseExact(fields(0), "yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture), Date.Now.AddMinutes(-1), Date.Now.AddMinutes(1))
            Assert.Equal({"Warning", "7", "disk low", Medo.Application.Assembly.Name}, fields.Skip(1))
            ' An exception is logged with type Error and id 21000.
            Assert.Equal({"Error", "21000"}, lines(1).Split(","c).Skip(1).Take(2))
            ' The exception text spans several lines, so the search runs over all raw lines joined
            ' together, not over one line.
            Assert.Contains("boom", String.Join(vbLf, lines))
            ' Read as CSV, each write is one record of five fields, commas and line breaks kept.
            Log.Write(LogType.Information, 8, "one, ""two""")
            ' With quoted fields, TextFieldParser reads a message that holds commas, quotes or
            ' line breaks as a single field, which the plain Split above could not do.
            Using csv As New FileIO.TextFieldParser(file) With {.Delimiters = {","}, .HasFieldsEnclosedInQuotes = True}
                Dim records As New List(Of String())
                Do Until csv.EndOfData
                    records.Add(csv.ReadFields())
                Loop
                ' Three writes give three records of five fields each, even though the file has
                ' more raw lines than that.
                Assert.Equal({5, 5, 5}, records.Select(Function(r) r.Length))
                Assert.Contains(Environment.NewLine & "boom", records(1)(3))
                Assert.Equal("one, ""two""", records(2)(3))
            End Using
        Finally
            ' Clearing FileName first lets the temp file be deleted and keeps the next test off
            ' this file.
            Log.FileName = ""
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub LogWithoutFileNameWritesTheEventLog()
        ' A fresh GUID makes the message unique, so Single finds exactly this entry among the
        ' older ones in the Application log.
        Dim text = "event " & Guid.NewGuid().ToString("N")
        Log.Write(LogType.Error, 9, text)
        Dim entry = New EventLog("Application").Entries.Cast(Of EventLogEntry)().Single(Function(e) e.Message = text)
        Assert.Equal(EventLogEntryType.Error, entry.EntryType)
        ' InstanceId carries the id passed to Write, and Source is the entry assembly's name.
        Assert.Equal(9, entry.InstanceId)
        Assert.Equal(Medo.Application.Assembly.Name, entry.Source)
    End Sub

    ''' <summary>Shows the about box over a form, reads it and closes it with Esc.</summary>
    Private Shared Function ShowAbout() As Dictionary(Of String, String)
        Dim seen As New Dictionary(Of String, String)
        Using owner As New Form
            ' ShowDialog blocks this thread, so a WinForms timer on the same message loop fires
            ' 300 ms later and reads the open box by its form name.
            Dim timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick, Sub()
                                       ' The timer stops itself at once, so it reads and closes
                                       ' the box only once.
                                       timer.Stop()
                                       Dim about = System.Windows.Forms.Application.OpenForms.Cast(Of Form).Single(Function(f) f.Name = "frmAbout")
                                       seen("Text") = about.Text
                                       For Each control As Control In about.Controls
                                           seen(control.Name) = control.Text
                                       Next
                                       ' OnKeyPress is protected, so reflection calls it with
                                       ' character 27 (Esc), as a real key press would. That
                                       ' closes the box and lets ShowDialog return.
                                       GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(about, {New KeyPressEventArgs(ChrW(27))})
                                   End Sub
            timer.Start()
            ' The dialog result is stored as its enum name, next to the captions the timer
            ' gathered.
            seen("Result") = Medo.Windows.Forms.About.ShowDialog(owner, "author@mail.example", "mailto:author@mail.example", "www.author.example", "http://www.author.example").ToString()
        End Using
        Return seen
    End Function

    <Fact>
    Public Sub AboutBoxShowsTheEntryAssemblyAndClosesOnEsc()
        ' The culture is set to English first because the captions checked below are localized.
        Medo.Reflection.Localization.SetCulture("en")
        Dim seen = ShowAbout()
        Dim entry = Assembly.GetEntryAssembly()
        Dim version = entry.GetName().Version
        Assert.Equal(entry.GetName().Name, seen("lblApplicationTitle"))
        Assert.Equal(String.Format("{0}.{1:00}.{2:000}.{3:0000}", version.Major, version.Minor, version.Build, version.Revision), seen("lblVersion"))
        Assert.Equal(entry.GetCustomAttribute(Of AssemblyCopyrightAttribute)().Copyright, seen("lblCopyright"))
        Assert.Equal("author@mail.example", seen("lnkEmail"))
        Assert.Equal("www.author.example", seen("lnkURL"))
        Assert.Equal({"About...", "Author:", "E-mail:", "URL:"}, {seen("Text"), seen("lblAuthorC"), seen("lblEmailC"), seen("lblURLC")})
        ' Esc closes the box with Cancel.
        Assert.Equal("Cancel", seen("Result"))
    End Sub

    <Fact>
    Public Sub CultureSetsTheTextsAndFallsBackToEnglish()
        Try
            ' "hr" gives the Croatian captions.
            Medo.Reflection.Localization.SetCulture("hr")
            Dim seen = ShowAbout()
            Assert.Equal({"O programu...", "Autor:"}, {seen("Text"), seen("lblAuthorC")})
            ' "en-GB" has no texts of its own, so the English captions are used.
            Medo.Reflection.Localization.SetCulture("en-GB")
            seen = ShowAbout()
            Assert.Equal({"About...", "Author:"}, {seen("Text"), seen("lblAuthorC")})
        Finally
            ' English is restored in the Finally block so that other tests see English captions.
            Medo.Reflection.Localization.SetCulture("en")
        End Try
    End Sub
End Class
