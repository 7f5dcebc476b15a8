Partial Class frmAbout
    Inherits System.Windows.Forms.Form
    Friend WithEvents lnktalmeTia As System.Windows.Forms.LinkLabel
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label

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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lnktalmeTia = New System.Windows.Forms.LinkLabel
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblTitle = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lnktalmeTia
        '
        Me.lnktalmeTia.Location = New System.Drawing.Point(58, 70)
        Me.lnktalmeTia.Name = "lnktalmeTia"
        Me.lnktalmeTia.Size = New System.Drawing.Size(178, 16)
        Me.lnktalmeTia.TabIndex = 0
        Me.lnktalmeTia.TabStop = True
        Me.lnktalmeTia.Text = "http://www.desktop-callerid.example/~home"
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(13, 47)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(247, 17)
        Me.lblVersion.TabIndex = 1
        Me.lblVersion.Text = "Version: "
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(23, 14)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(242, 21)
        Me.lblTitle.TabIndex = 2
        Me.lblTitle.Text = "Contoso Desktop CallerID"
        '
        'frmAbout
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(288, 94)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lnktalmeTia)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.Text = "About"
        Me.ResumeLayout(False)

    End Sub

End Class
