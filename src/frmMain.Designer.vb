Partial Class frmMain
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

    Friend WithEvents timerPause As System.Windows.Forms.Timer
    Friend WithEvents iconSysTray As System.Windows.Forms.NotifyIcon
    Friend WithEvents mnuTrayIcon As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuTrayExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTrayAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPrefs As System.Windows.Forms.MenuItem

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents tipMain As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.timerPause = New System.Windows.Forms.Timer(Me.components)
        Me.iconSysTray = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.mnuTrayIcon = New System.Windows.Forms.ContextMenu
        Me.mnuPrefs = New System.Windows.Forms.MenuItem
        Me.mnuTrayExit = New System.Windows.Forms.MenuItem
        Me.mnuTrayAbout = New System.Windows.Forms.MenuItem
        Me.tipMain = New System.Windows.Forms.ToolTip(Me.components)
        '
        'timerPause
        '
        Me.timerPause.Enabled = True
        Me.timerPause.Interval = 7000
        '
        'iconSysTray
        '
        Me.iconSysTray.ContextMenu = Me.mnuTrayIcon
        Me.iconSysTray.Icon = CType(resources.GetObject("iconSysTray.Icon"), System.Drawing.Icon)
        Me.iconSysTray.Text = "synoVan"
        Me.iconSysTray.Visible = True
        '
        'mnuTrayIcon
        '
        Me.mnuTrayIcon.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPrefs, Me.mnuTrayExit, Me.mnuTrayAbout})
        '
        'mnuPrefs
        '
        Me.mnuPrefs.Index = 0
        Me.mnuPrefs.Text = "Preferences"
        '
        'mnuTrayExit
        '
        Me.mnuTrayExit.Index = 1
        Me.mnuTrayExit.Text = "E&xit"
        '
        'mnuTrayAbout
        '
        Me.mnuTrayAbout.Index = 2
        Me.mnuTrayAbout.Text = "&About"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(201, 32)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.ShowInTaskbar = False
        Me.TransparencyKey = System.Drawing.Color.Transparent

    End Sub

End Class
