Namespace Windows.Forms
    Partial Public NotInheritable Class About

        Partial Private Class frmAbout
            Inherits System.Windows.Forms.Form

            'Form overrides dispose to clean up the component list.
            Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
                If disposing Then
                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
                MyBase.Dispose(disposing)
            End Sub

            'Required by the Windows Form Designer
            Private components As System.ComponentModel.IContainer

            'NOTE: The following procedure is required by the Windows Form Designer
            'It can be modified using the Windows Form Designer.  
            'Do not modify it using the code editor.
            Friend WithEvents lblApplicationTitle As System.Windows.Forms.Label
            Friend WithEvents lblAuthorC As System.Windows.Forms.Label
            Friend WithEvents lblAuthor As System.Windows.Forms.Label
            Friend WithEvents lblEmailC As System.Windows.Forms.Label
            Friend WithEvents lnkEmail As System.Windows.Forms.LinkLabel
            Friend WithEvents lnkURL As System.Windows.Forms.LinkLabel
            Friend WithEvents lblURLC As System.Windows.Forms.Label
            Friend WithEvents lblCopyright As System.Windows.Forms.Label
            Friend WithEvents lblVersion As System.Windows.Forms.Label
            Friend WithEvents tooltip As System.Windows.Forms.ToolTip
            <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
                Me.components = New System.ComponentModel.Container

                Me.lblApplicationTitle = New System.Windows.Forms.Label
                Me.lblVersion = New System.Windows.Forms.Label
                Me.lblAuthorC = New System.Windows.Forms.Label
                Me.lblAuthor = New System.Windows.Forms.Label
                Me.lblEmailC = New System.Windows.Forms.Label
                Me.lnkEmail = New System.Windows.Forms.LinkLabel
                Me.lnkURL = New System.Windows.Forms.LinkLabel
                Me.lblURLC = New System.Windows.Forms.Label
                Me.lblCopyright = New System.Windows.Forms.Label
                Me.tooltip = New System.Windows.Forms.ToolTip(Me.components)

                Me.SuspendLayout()

                Me.lblApplicationTitle.BackColor = System.Drawing.SystemColors.Control
                Me.lblApplicationTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
                Me.lblApplicationTitle.Location = New System.Drawing.Point(2, 0)
                Me.lblApplicationTitle.Name = "lblApplicationTitle"
                Me.lblApplicationTitle.Size = New System.Drawing.Size(280, 28)
                Me.lblApplicationTitle.TabIndex = 0
                Me.lblApplicationTitle.Text = "[ApplicationTitle]"
                Me.lblApplicationTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter

                Me.lblVersion.Location = New System.Drawing.Point(0, 30)
                Me.lblVersion.Name = "lblVersion"
                Me.lblVersion.Size = New System.Drawing.Size(280, 16)
                Me.lblVersion.TabIndex = 1
                Me.lblVersion.Text = "[ApplicationVersion]"
                Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter

                Me.lblAuthorC.Location = New System.Drawing.Point(2, 64)
                Me.lblAuthorC.Name = "lblAuthorC"
                Me.lblAuthorC.Size = New System.Drawing.Size(75, 16)
                Me.lblAuthorC.TabIndex = 2
                Me.lblAuthorC.Text = "Author:"

                Me.lblAuthor.Location = New System.Drawing.Point(80, 64)
                Me.lblAuthor.Name = "lblAuthor"
                Me.lblAuthor.Size = New System.Drawing.Size(200, 16)
                Me.lblAuthor.TabIndex = 3
                Me.lblAuthor.Text = "John Smith"

                Me.lblEmailC.Location = New System.Drawing.Point(2, 80)
                Me.lblEmailC.Name = "lblEmailC"
                Me.lblEmailC.Size = New System.Drawing.Size(75, 16)
                Me.lblEmailC.TabIndex = 4
                Me.lblEmailC.Text = "E-mail:"

                Me.lnkEmail.Location = New System.Drawing.Point(80, 80)
                Me.lnkEmail.Name = "lnkEmail"
                Me.lnkEmail.Size = New System.Drawing.Size(200, 16)
                Me.lnkEmail.TabIndex = 5
                Me.lnkEmail.TabStop = True
                Me.lnkEmail.Text = "author@mail.example"

                Me.lnkURL.Location = New System.Drawing.Point(80, 96)
                Me.lnkURL.Name = "lnkURL"
                Me.lnkURL.Size = New System.Drawing.Size(200, 16)
                Me.lnkURL.TabIndex = 7
                Me.lnkURL.TabStop = True
                Me.lnkURL.Text = "http://www.author.example"

                Me.lblURLC.Location = New System.Drawing.Point(2, 96)
                Me.lblURLC.Name = "lblURLC"
                Me.lblURLC.Size = New System.Drawing.Size(75, 16)
                Me.lblURLC.TabIndex = 6
                Me.lblURLC.Text = "URL:"

                Me.lblCopyright.Location = New System.Drawing.Point(0, 128)
                Me.lblCopyright.Name = "lblCopyright"
                Me.lblCopyright.Size = New System.Drawing.Size(280, 16)
                Me.lblCopyright.TabIndex = 8
                Me.lblCopyright.Text = "Copyright by Example Company, 2004."
                Me.lblCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleCenter

                Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
                Me.ClientSize = New System.Drawing.Size(282, 145)
                Me.Controls.Add(Me.lblCopyright)
                Me.Controls.Add(Me.lnkURL)
                Me.Controls.Add(Me.lblURLC)
                Me.Controls.Add(Me.lnkEmail)
                Me.Controls.Add(Me.lblEmailC)
                Me.Controls.Add(Me.lblAuthor)
                Me.Controls.Add(Me.lblAuthorC)
                Me.Controls.Add(Me.lblVersion)
                Me.Controls.Add(Me.lblApplicationTitle)
                Me.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
                Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
                Me.KeyPreview = True
                Me.MaximizeBox = False
                Me.MinimizeBox = False
                Me.Name = "frmAbout"
                Me.ShowInTaskbar = False
                Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
                Me.Text = "About..."
                Me.ResumeLayout(False)

            End Sub

        End Class

    End Class
End Namespace
