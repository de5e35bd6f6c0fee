Partial Class frmsett
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents txturl As System.Windows.Forms.TextBox
    Friend WithEvents btnset As System.Windows.Forms.Button
    Friend WithEvents lbltext As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txturl = New System.Windows.Forms.TextBox
        Me.btnset = New System.Windows.Forms.Button
        Me.lbltext = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'txturl
        '
        Me.txturl.Location = New System.Drawing.Point(8, 64)
        Me.txturl.Name = "txturl"
        Me.txturl.Size = New System.Drawing.Size(288, 20)
        Me.txturl.TabIndex = 0
        Me.txturl.Text = ""
        '
        'btnset
        '
        Me.btnset.Location = New System.Drawing.Point(304, 62)
        Me.btnset.Name = "btnset"
        Me.btnset.Size = New System.Drawing.Size(56, 24)
        Me.btnset.TabIndex = 1
        Me.btnset.Text = "Save"
        '
        'lbltext
        '
        Me.lbltext.Location = New System.Drawing.Point(8, 8)
        Me.lbltext.Name = "lbltext"
        Me.lbltext.Size = New System.Drawing.Size(352, 48)
        Me.lbltext.TabIndex = 2
        Me.lbltext.Text = "Enter TorteTia URL                                                                                          (Example: http://localhost/Tortetia or http://203.0.113.127/tortetia)"
        '
        'frmsett
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(368, 109)
        Me.Controls.Add(Me.lbltext)
        Me.Controls.Add(Me.btnset)
        Me.Controls.Add(Me.txturl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmsett"
        Me.Text = "Settings"
        Me.ResumeLayout(False)

    End Sub

End Class
