Imports Medo.Application
Imports Microsoft.Win32

''' <summary>
''' Profile values, forms and lists in Mono's registry, under a key of the test's own.
''' </summary>
Public Class ProfileTests
    Implements IDisposable

    ''' <summary>
    ''' A new GUID in "N" form (32 hex digits, no dashes) gives each test instance a key of its own,
    ''' so no test sees another's values, and Dispose deletes the key.
    ''' </summary>
    Private ReadOnly Path As String = "Software\MedoTests\" & Guid.NewGuid().ToString("N")
    ''' <summary>
    ''' Explorer's per-user settings key; the HideFileExt test sets its HideFileExt value and then
    ''' deletes it.
    ''' </summary>
    Private Const Explorer As String = "Software\Microsoft\Windows\CurrentVersion\Explorer\Advanced"

    ''' <summary>
    ''' xUnit builds a new instance for each test, and Profile's state is shared, so it is pointed
    ''' at this instance's key before every test. Profile.KeyName takes the "HKCU\" root prefix,
    ''' while the Microsoft.Win32 calls use Path alone under Registry.CurrentUser.
    ''' </summary>
    Public Sub New()
        Profile.KeyName = "HKCU\" & Path
        Profile.UseCache = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' False means a test that never wrote anything, and so never created the key, does not
        ' fail in cleanup.
        Registry.CurrentUser.DeleteSubKeyTree(Path, False)
        ' The cache test turns caching off, and Profile's setting outlives the test instance, so
        ' it is restored here.
        Profile.UseCache = True
    End Sub

    <Fact>
    Public Sub ReadGivesTheLatestWriteWithTheCacheOn()
        ' Each overload is written twice, so a cached first value that was not replaced would show
        ' up as a stale "1" or 1.
        Profile.Write("A", "1")
        Assert.Equal("1", Profile.Read("A", ""))
        Profile.Write("A", "2")
        Assert.Equal("2", Profile.Read("A", ""))
        Profile.Write("N", 1)
        Assert.Equal(1, Profile.Read("N", 0))
        Profile.Write("N", 2)
        Assert.Equal(2, Profile.Read("N", 0))
        ' The last write must also have reached the registry, not only the cache.
        Assert.Equal("2", Registry.CurrentUser.OpenSubKey(Path).GetValue("A"))
    End Sub

    <Fact>
    Public Sub TypedValuesRoundTrip()
        Dim moment As New Date(2001, 2, 3, 4, 5, 6)
        Profile.Write("Bool", True)
        Profile.Write("Date", moment)
        Profile.Write("Decimal", 12.34D)
        Profile.Write("Double", 0.125)
        Profile.Write("Color", Color.FromArgb(255, 0, 0))
        ' Clearing the cache makes the reads go back to the registry, so each type round-trips
        ' through its stored form.
        Profile.ClearCache()
        Assert.True(Profile.Read("Bool", False))
        Assert.Equal(moment, Profile.Read("Date", New Date()))
        Assert.Equal(12.34D, Profile.Read("Decimal", 0D))
        Assert.Equal(0.125, Profile.Read("Double", 0.0))
        Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), Profile.Read("Color", Color.Black).ToArgb())
        ' A colour is stored as its ARGB integer: FromArgb(255, 0, 0) has alpha 255, giving
        ' 0xFFFF0000, which is -65536 as a signed Int32.
        Assert.Equal(-65536, Registry.CurrentUser.OpenSubKey(Path).GetValue("Color"))
    End Sub

    <Fact>
    Public Sub CacheDecidesWhetherTheRegistryIsReadAgain()
        Profile.Write("Direct", "cached")
        ' Writes behind Profile's back, through a key opened writable.
        Registry.CurrentUser.OpenSubKey(Path, True).SetValue("Direct", "outside")
        Assert.Equal("cached", Profile.Read("Direct", ""))
        Profile.UseCache = False
        Assert.Equal("outside", Profile.Read("Direct", ""))
    End Sub

    <Fact>
    Public Sub MissingValueGivesTheDefaultAndStoresIt()
        ' The test expects a read of an absent name to return the default and also write it to the
        ' registry, as the last assert checks.
        Assert.Equal("fallback", Profile.Read("Missing", "fallback"))
        Assert.Equal(5, Profile.Read("MissingNumber", 5))
        Assert.Equal("fallback", Registry.CurrentUser.OpenSubKey(Path).GetValue("Missing"))
    End Sub

    <Fact>
    Public Sub AppSettingOverridesTheRegistry()
        ' Runs this assembly again under mono in "profile" mode with this test's key, so the child
        ' reads "Override" with its own configuration. The key holds no such value, so "from
        ' config" can only come from the child's app settings, not the "default" it passes.
        Using run As New Child("mono", Child.TestsExe, "profile", Profile.KeyName)
            Assert.Equal("from config", run.NextLine())
        End Using
    End Sub

    <Fact>
    Public Sub FormStateIsSavedAndLoaded()
        Using form As New Form With {.Name = "ProfileForm", .StartPosition = FormStartPosition.Manual}
            form.SetBounds(10, 20, 300, 200)
            Profile.Save(form)
            ' The second Save happens while maximized. Loading must restore the first save's
            ' bounds together with the maximized state.
            form.WindowState = FormWindowState.Maximized
            form.SetBounds(50, 60, 400, 250)
            Profile.Save(form)
            form.WindowState = FormWindowState.Normal
            Profile.Load(form)
            Assert.Equal({10, 20, 300, 200}, {form.Left, form.Top, form.Width, form.Height})
            Assert.Equal(FormWindowState.Maximized, form.WindowState)
        End Using
    End Sub

    <Fact>
    Public Sub ListViewColumnWidthsAreSavedAndLoaded()
        Using form As New Form With {.Name = "ProfileForm"}
            ' The form and list names make up the subkey ProfileForm\lvFiles, which the final
            ' assert reads.
            Dim list As New ListView With {.Name = "lvFiles", .View = View.Details}
            form.Controls.Add(list)
            list.Columns.Add("a", 50)
            list.Columns.Add("b", 80)
            Profile.Save(list)
            list.Columns(0).Width = 10
            list.Columns(1).Width = 20
            Profile.Load(list)
            Assert.Equal({50, 80}, {list.Columns(0).Width, list.Columns(1).Width})
            ' Widths are stored per column under "Column [index]", so column 1 holds 80.
            Assert.Equal(80, Medo.Configuration.Registry.Read(Profile.KeyName & "\ProfileForm\lvFiles", "Column [1]", 0))
        End Using
    End Sub

    <Fact>
    Public Sub FileTitleFollowsExplorersHideFileExt()
        ' Finally deletes the value even when an assert fails, so the setting made here does not
        ' outlive the test.
        Try
            Assert.Equal("a.tar.gz", Medo.Legacy.GetFileTitle("C:\dir\a.tar.gz"))
            Medo.Configuration.Registry.Write("HKCU\" & Explorer, "HideFileExt", 1)
            ' With HideFileExt at 1, only the last extension, ".gz", is dropped.
            Assert.Equal("a.tar", Medo.Legacy.GetFileTitle("C:\dir\a.tar.gz"))
            Medo.Configuration.Registry.Write("HKCU\" & Explorer, "HideFileExt", 0)
            Assert.Equal("a.tar.gz", Medo.Legacy.GetFileTitle("C:\dir\a.tar.gz"))
        Finally
            Registry.CurrentUser.OpenSubKey(Explorer, True).DeleteValue("HideFileExt", False)
        End Try
    End Sub

    <Fact>
    Public Sub FileTitleRules()
        ' Expected: an empty path gives "", a name that is only an extension gives "", and a name
        ' without an extension comes back unchanged.
        Assert.Equal("", Medo.Legacy.GetFileTitle("", True))
        Assert.Equal("", Medo.Legacy.GetFileTitle("C:\dir\.profile", True))
        Assert.Equal("readme", Medo.Legacy.GetFileTitle("readme", True))
    End Sub
End Class
