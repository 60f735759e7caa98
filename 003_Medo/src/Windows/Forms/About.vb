Option Strict On
Option Explicit On

Imports System.Reflection

Namespace Windows.Forms
    Partial Public NotInheritable Class About

        Public Shared Shadows Function ShowDialog(ByRef owner As Form, ByVal emailText As String, ByVal emailLink As String, ByVal urlText As String, ByVal urlLink As String) As DialogResult
            ' Keeps a copy of the owner's cursor so it can be put back after the wait cursor
            ' covers the setup.
            Dim oldCursor As New Cursor(owner.Cursor.CopyHandle)
            owner.Cursor = Cursors.WaitCursor

            Dim frm As New frmAbout

            frm.lblApplicationTitle.Text = [Assembly].GetEntryAssembly.GetName.Name
            frm.lblVersion.Text = [Assembly].GetEntryAssembly.GetName.Version.Major.ToString & "." & _
                [Assembly].GetEntryAssembly.GetName.Version.Minor.ToString("00") & "." & _
                [Assembly].GetEntryAssembly.GetName.Version.Build.ToString("000") & "." & _
                [Assembly].GetEntryAssembly.GetName.Version.Revision.ToString("0000")
            frm.tooltip.SetToolTip(frm.lblVersion, _
                [Assembly].GetExecutingAssembly.GetName.Version.Major.ToString() & "." & _
                [Assembly].GetExecutingAssembly.GetName.Version.Minor.ToString("00") & "." & _
                [Assembly].GetExecutingAssembly.GetName.Version.Build.ToString("0000") & "." & _
                [Assembly].GetExecutingAssembly.GetName.Version.Revision.ToString("0000"))

            frm.lnkEmail.Text = emailText
            ' Each Tag holds the link target; frmAbout_Load reads it for the tooltip and the click
            ' handler passes it to Process.Start, so it must be set before the form is shown.
            frm.lnkEmail.Tag = emailLink
            frm.lnkURL.Text = urlText
            frm.lnkURL.Tag = urlLink

            Dim Atr() As Object = [Assembly].GetEntryAssembly.GetCustomAttributes(False)
            Dim i, iStart, iEnd As Integer
            Dim s As String
            iStart = 0
            iEnd = Atr.Length - 1
            For i = iStart To iEnd
                s = Atr(i).GetType.ToString
                If s = "System.Reflection.AssemblyCopyrightAttribute" Then
                    Dim ta As AssemblyCopyrightAttribute
                    ta = CType(Atr(i), AssemblyCopyrightAttribute)
                    frm.lblCopyright.Text = ta.Copyright.ToString
                End If
            Next

            ' The cursor is restored before the modal call, so the wait cursor is not held while
            ' the dialog is open.
            owner.Cursor = oldCursor
            oldCursor = Nothing
            ' A modal form is not disposed when it closes, so it is disposed here.
            Dim result As DialogResult = frm.ShowDialog(owner)
            frm.Dispose()
            Return result
        End Function

#Region " Form "

        Partial Private Class frmAbout

            Public Sub New()
                MyBase.New()

                'This call is required by the Windows Form Designer.
                InitializeComponent()

            End Sub

            Private Sub frmAbout_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
                ' A key whose character code equals ESC closes the form.
                If Asc(e.KeyChar) = ByteFriendlyName.ESC Then Me.Close()
            End Sub

            Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
                ' Captions come from the localization elements at load time.
                Me.Text = Medo.Reflection.Localization.Elements.Windows.Forms.About.Form
                lblAuthorC.Text = Medo.Reflection.Localization.Elements.Windows.Forms.About.LabelAuthor
                lblEmailC.Text = Medo.Reflection.Localization.Elements.Windows.Forms.About.LabelEmail
                lblURLC.Text = Medo.Reflection.Localization.Elements.Windows.Forms.About.LabelURL
                Me.tooltip.SetToolTip(lnkEmail, CType(lnkEmail.Tag, String))
                Me.tooltip.SetToolTip(lnkURL, CType(lnkURL.Tag, String))
            End Sub

            Private Sub lnkEmail_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkEmail.LinkClicked
                ' The stored target is handed to the shell, which opens it with whatever handler
                ' is registered for it.
                Process.Start(CType(lnkEmail.Tag, String))
            End Sub

            Private Sub lnkURL_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkURL.LinkClicked
                Process.Start(CType(lnkURL.Tag, String))
            End Sub

        End Class
#End Region


    End Class
End Namespace
