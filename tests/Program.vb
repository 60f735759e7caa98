Imports System.Reflection
Imports System.Threading

''' <summary>
''' Child-process modes of the test assembly, for what needs its own entry assembly or
''' configuration, or ends the process.
''' </summary>
Public Module Program
    ''' <summary>
    ''' The return value is the process exit code: 0 for a known mode, 1 for an unknown or missing
    ''' one.
    ''' </summary>
    Public Function Main(ByVal args() As String) As Integer
        ' A missing first argument becomes "", which falls to Case Else.
        Select Case If(args.Length > 0, args(0), "")
            Case "assembly"
                Dim a As Type = GetType(Medo.Application.Assembly)
                For Each name In {"FullName", "Name", "Version", "VersionMajor", "VersionMinor", "VersionBuild", "VersionRevision", "VersionDate", "Company", "Copyright", "Description", "Product", "Title", "Trademark"}
                    ' Each property is read as a shared property (no instance) and printed as
                    ' "name=value" in the invariant culture, so dates and version numbers do not
                    ' depend on the child's locale.
                    Console.WriteLine(name & "=" & Convert.ToString(a.GetProperty(name).GetValue(Nothing), Globalization.CultureInfo.InvariantCulture))
                Next
            Case "highlander"
                ' A first copy whose Main returns, with no End.
                Console.WriteLine(Highlander.Highlander.IsAlreadyStarted)
            Case "profile"
                ' args(1) is the key the parent passes; without it, indexing throws.
                Medo.Application.Profile.KeyName = args(1)
                ' The one line printed here is what the parent takes with NextLine.
                Console.WriteLine(Medo.Application.Profile.Read("Override", "default"))
            Case "sample"
                ' The sample runs in a domain of its own, so that it is the entry assembly there.
                Dim domain = AppDomain.CreateDomain("HighlanderSample", Nothing, AppDomain.CurrentDomain.SetupInformation)
                ' SampleProbe inherits MarshalByRefObject, so this returns a proxy whose calls run
                ' inside the new domain. StartOnFirstIdle therefore hooks the Application.Idle
                ' that the sample's message loop raises there.
                Dim probe = CType(domain.CreateInstanceAndUnwrap(GetType(SampleProbe).Assembly.FullName, GetType(SampleProbe).FullName), SampleProbe)
                ' Windows Forms belongs to the thread that first uses it: the one that runs Main.
                Dim ui As New Thread(Sub()
                                         ' The hook is in place before ExecuteAssembly, so the
                                         ' first idle of the sample's loop starts the probe's
                                         ' steps.
                                         probe.StartOnFirstIdle()
                                         domain.ExecuteAssembly(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Program).Assembly.Location), "HighlanderSample.exe"))
                                     End Sub)
                ' Windows Forms needs a single-threaded apartment.
                ui.SetApartmentState(ApartmentState.STA)
                ui.Start()
                ' Main waits here until the sample's Main returns.
                ui.Join()
            Case Else
                Return 1
        End Select
        Return 0
    End Function
End Module

''' <summary>
''' Drives the running sample from inside its domain, as its user would, and prints what it sees.
''' </summary>
Public Class SampleProbe
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Private and Friend shared members.
    ''' </summary>
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Static

    ''' <summary>
    ''' Reads a non-public shared field of the sample's Tray by name. A wrong name makes GetField
    ''' return Nothing, so the call throws.
    ''' </summary>
    Private Shared Function TrayField(Of T)(ByVal name As String) As T
        Return CType(GetType(HighlanderSample.Tray).GetField(name, Hidden).GetValue(Nothing), T)
    End Function

    Private Shared Function OnUi(Of T)(ByVal work As Func(Of T)) As T
        ' The 300 ms sleeps on both sides of the synchronous Invoke give the UI thread time to
        ' handle messages queued by the previous action before the value is read.
        Thread.Sleep(300)
        Dim result = CType(HighlanderSample.Tray.Form.Invoke(work), T)
        Thread.Sleep(300)
        Return result
    End Function

    Private Shared Sub Act(ByVal work As MethodInvoker)
        ' Runs the work on the UI thread and waits for it, with no pause.
        HighlanderSample.Tray.Form.Invoke(work)
    End Sub

    Private Shared Sub Report(ByVal key As String, ByVal value As Object)
        Console.WriteLine(key & "=" & Convert.ToString(value))
        ' Flushing puts every line out at once, since Exit later ends the process.
        Console.Out.Flush()
    End Sub

    Public Sub StartOnFirstIdle()
        Dim handler As EventHandler = Nothing
        ' Idle fires every time the loop goes idle, so the handler removes itself and only the
        ' first one starts the worker. It refers to itself, hence the declaration as Nothing
        ' first.
        handler = Sub()
                      RemoveHandler System.Windows.Forms.Application.Idle, handler
                      ' A background thread does not keep the process alive once Exit is clicked.
                      Dim worker As New Thread(AddressOf Steps) With {.IsBackground = True}
                      worker.Start()
                  End Sub
        AddHandler System.Windows.Forms.Application.Idle, handler
    End Sub

    Private Sub Steps()
        Dim icon = TrayField(Of NotifyIcon)("notMain")
        Dim form = HighlanderSample.Tray.Form
        Dim showItem = TrayField(Of MenuItem)("mnxNotifyShow")
        Report("IconVisible", OnUi(Function() icon.Visible))
        Report("IconText", icon.Text)
        Report("Menu", String.Join(";", icon.ContextMenu.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text & If(m.DefaultItem, "(default)", ""))))
        Report("WindowVisibleAtStart", OnUi(Function() form.Visible))

        Act(Sub() showItem.PerformClick())
        Report("ShownByMenu", OnUi(Function() form.Visible))
        Act(Sub() form.Hide())
        ' NotifyIcon's protected OnDoubleClick raises its DoubleClick event, which stands in for a
        ' user's double click.
        Dim doubleClick = GetType(NotifyIcon).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        Act(Sub() doubleClick.Invoke(icon, {EventArgs.Empty}))
        Report("ShownByDoubleClick", OnUi(Function() form.Visible))

        Act(Sub() form.Close())
        Report("VisibleAfterUserClose", OnUi(Function() form.Visible))
        ' Close must have hidden the form, not disposed it.
        Report("DisposedAfterUserClose", form.IsDisposed)
        Act(Sub() showItem.PerformClick())
        Report("ShownAgain", OnUi(Function() form.Visible))

        Act(Sub() form.Hide())
        ' A Visual Basic event keeps its handlers in a field named after the event plus "Event".
        ' Invoking that delegate raises NewInstanceDetected as a later launch would, without a
        ' second process.
        Dim raise = CType(GetType(Highlander.Highlander).GetField("NewInstanceDetectedEvent", Hidden).GetValue(Nothing), [Delegate])
        raise.DynamicInvoke(Nothing, New Highlander.NewInstanceEventArgs({"later.exe", "first argument", "second"}))
        Report("LinesOfLaterLaunch", OnUi(Function() String.Join("|", CType(form.Controls("txtParameters"), TextBox).Lines)))
        Report("WindowShownByLaterLaunch", OnUi(Function() form.Visible))

        ' Runs after Exit, while the process ends, to record whether the icon was taken away.
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Report("IconVisibleAtExit", icon.Visible)
        ' BeginInvoke, not Invoke: Exit ends the process, so a waiting call would never return.
        ' The worker's steps end here.
        form.BeginInvoke(New MethodInvoker(Sub() TrayField(Of MenuItem)("mnxNotifyExit").PerformClick()))
    End Sub
End Class
