Partial Class frmPrefs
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
	Friend WithEvents lblExten As System.Windows.Forms.Label
	Friend WithEvents txtExten As System.Windows.Forms.TextBox
	Friend WithEvents btnOk As System.Windows.Forms.Button
	Friend WithEvents lblSecret As System.Windows.Forms.Label
	Friend WithEvents txtSecret As System.Windows.Forms.TextBox
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents lblServer As System.Windows.Forms.Label
	Friend WithEvents txtServer As System.Windows.Forms.TextBox
	Friend WithEvents lblPort As System.Windows.Forms.Label
	Friend WithEvents txtPort As System.Windows.Forms.TextBox
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblExten = New System.Windows.Forms.Label
        Me.txtExten = New System.Windows.Forms.TextBox
        Me.btnOk = New System.Windows.Forms.Button
        Me.lblSecret = New System.Windows.Forms.Label
        Me.txtSecret = New System.Windows.Forms.TextBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblServer = New System.Windows.Forms.Label
        Me.txtServer = New System.Windows.Forms.TextBox
        Me.lblPort = New System.Windows.Forms.Label
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'lblExten
        '
        Me.lblExten.Location = New System.Drawing.Point(3, 40)
        Me.lblExten.Name = "lblExten"
        Me.lblExten.Size = New System.Drawing.Size(57, 14)
        Me.lblExten.TabIndex = 0
        Me.lblExten.Text = "Extension:"
        '
        'txtExten
        '
        Me.txtExten.Location = New System.Drawing.Point(64, 38)
        Me.txtExten.Name = "txtExten"
        Me.txtExten.Size = New System.Drawing.Size(40, 20)
        Me.txtExten.TabIndex = 3
        Me.txtExten.Text = ""
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(133, 89)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(72, 24)
        Me.btnOk.TabIndex = 5
        Me.btnOk.Text = "&Ok"
        '
        'lblSecret
        '
        Me.lblSecret.Location = New System.Drawing.Point(18, 64)
        Me.lblSecret.Name = "lblSecret"
        Me.lblSecret.Size = New System.Drawing.Size(42, 15)
        Me.lblSecret.TabIndex = 3
        Me.lblSecret.Text = "Secret:"
        '
        'txtSecret
        '
        Me.txtSecret.Location = New System.Drawing.Point(64, 62)
        Me.txtSecret.MaxLength = 35
        Me.txtSecret.Name = "txtSecret"
        Me.txtSecret.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSecret.Size = New System.Drawing.Size(129, 20)
        Me.txtSecret.TabIndex = 4
        Me.txtSecret.Text = ""
        Me.txtSecret.WordWrap = False
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(210, 90)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(64, 23)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "&Cancel"
        '
        'lblServer
        '
        Me.lblServer.Location = New System.Drawing.Point(6, 17)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(52, 15)
        Me.lblServer.TabIndex = 6
        Me.lblServer.Text = "Server IP"
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(64, 14)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(129, 20)
        Me.txtServer.TabIndex = 1
        Me.txtServer.Text = ""
        '
        'lblPort
        '
        Me.lblPort.Location = New System.Drawing.Point(196, 18)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(29, 16)
        Me.lblPort.TabIndex = 8
        Me.lblPort.Text = "Port"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(229, 15)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(40, 20)
        Me.txtPort.TabIndex = 2
        Me.txtPort.Text = "5038"
        '
        'frmPrefs
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(283, 118)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.lblPort)
        Me.Controls.Add(Me.txtServer)
        Me.Controls.Add(Me.lblServer)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.txtSecret)
        Me.Controls.Add(Me.lblSecret)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.txtExten)
        Me.Controls.Add(Me.lblExten)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmPrefs"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Preferences"
        Me.ResumeLayout(False)

    End Sub

End Class
