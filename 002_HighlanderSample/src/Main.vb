' Runs a tray-only Windows Forms app that allows a single running instance. Main attaches a
' handler to Highlander's new-instance event, then ends the process at once if an instance is
' already started. Otherwise it shows the tray icon and runs a message loop with no main form.
' When a later launch is reported, its command-line arguments are marshalled onto the form's UI
' thread, shown in txtParameters, and the hidden form is brought forward. Tray owns the one shared
' form, the menu items and the notify icon.
Option Explicit On
Option Strict On


Public Class Main
    <STAThread()> _
    Public Shared Sub Main()

        AddHandler Highlander.Highlander.NewInstanceDetected, AddressOf NewInstanceDetected
        ' End stops this second process immediately, before any tray icon or message loop exists.
        If Highlander.Highlander.IsAlreadyStarted Then End
        AddHandler Application.ApplicationExit, AddressOf ApplicationExit
        Tray.Show()
        ' No form is passed, so the loop keeps running until Application.Exit is called from the
        ' tray Exit item or from frmMain's FormClosed.
        Application.Run()

    End Sub

    Private Shared Sub ApplicationExit(ByVal sender As Object, _
                                       ByVal e As EventArgs)
        Tray.Hide()
        ' The icon is hidden first so it does not linger in the tray; Environment.Exit then ends
        ' the process with code 0.
        System.Environment.Exit(0)
    End Sub

    Private Shared Sub NewInstanceDetected(ByVal sender As Object, _
                                           ByVal e As Highlander.NewInstanceEventArgs)
        ' Invoke runs NewInstanceDetectedProc on the thread that created the form's handle and
        ' waits for it to finish.
        Tray.Form.Invoke(New NewInstanceDetectedProcDelegate(AddressOf NewInstanceDetectedProc), New Object() {e.CommandLineArgs})

    End Sub


    Private Shared Sub NewInstanceDetectedProc(ByVal args() As String)
        Tray.Form.txtParameters.Lines = args
        Tray.Form.Show()
        Tray.Form.Activate()
    End Sub

    Private Delegate Sub NewInstanceDetectedProcDelegate(ByVal args() As String)

End Class

Public Class Tray

    Private Shared frmMain As New frmMain
    Private Shared mnxNotifyShow As New MenuItem("&Show...")
    Private Shared mnxNotifyExit As New MenuItem("E&xit")
    Private Shared notMain As New NotifyIcon


    Shared Sub New()
        ' Creating the control and reading Handle forces the window handle to exist, so Invoke
        ' works even though the form has never been shown.
        frmMain.CreateControl()
        frmMain.Handle.GetType()
    End Sub

    Public Shared Sub Show()
        mnxNotifyShow.DefaultItem = True
        AddHandler mnxNotifyShow.Click, AddressOf mnxNotifyShow_Click
        AddHandler mnxNotifyExit.Click, AddressOf mnxNotifyExit_Click
        notMain.ContextMenu = New ContextMenu(New MenuItem() {mnxNotifyShow, New MenuItem("-"), mnxNotifyExit})

        Dim asb As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly()
        ' GetManifestResourceStream returns Nothing if no embedded resource has this exact name,
        ' and building the Icon would then fail.
        Dim o As System.IO.Stream = asb.GetManifestResourceStream("HighlanderSample.Main.ico")
        notMain.Icon = New Icon(o, 16, 16)

        notMain.Text = "Highlander Sample"
        notMain.Visible = True
        AddHandler notMain.DoubleClick, AddressOf notMain_DoubleClick
    End Sub

    Public Shared Sub Hide()
        notMain.Visible = False
    End Sub

    Public Shared ReadOnly Property Form() As frmMain
        Get
            Return frmMain
        End Get
    End Property
    Private Shared Sub mnxNotifyShow_Click(ByVal sender As Object, _
                                           ByVal e As EventArgs)
        SyncLock GetType(Tray)
            frmMain.Show()
            frmMain.Activate()
        End SyncLock
    End Sub

    Private Shared Sub mnxNotifyExit_Click(ByVal sender As Object, _
                                           ByVal e As EventArgs)
        Application.Exit()
    End Sub


    Private Shared Sub notMain_DoubleClick(ByVal sender As Object, _
                                           ByVal e As EventArgs)
        ' Double-clicking the icon does the same as the Show menu item.
        mnxNotifyShow_Click(sender, New EventArgs)
    End Sub

End Class
