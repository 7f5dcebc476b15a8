Imports Microsoft.Win32
Public Class frmPrefs

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		System.Windows.Forms.Application.EnableVisualStyles()
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
		' Each write reports its own failure in a message box. The results are not checked here,
		' and the form closes either way.
		iBSetRegKey(Registry.CurrentUser, "Software\Evleria\synoVan\Config", "Exten", txtExten.Text)
		iBSetRegKey(Registry.CurrentUser, "Software\Evleria\synoVan\Config", "Secret", txtSecret.Text)
		iBSetRegKey(Registry.CurrentUser, "Software\Evleria\synoVan\Config", "Server", txtServer.Text)
		iBSetRegKey(Registry.CurrentUser, "Software\Evleria\synoVan\Config", "Port", txtPort.Text)
		Me.Close()
		' Nothing here passes the new values to running code, hence the restart notice.
		MsgBox("Restart synoVan for changes to take affect.", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "synoVan")
	End Sub

	Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		' Closes without writing anything to the registry.
		Me.Dispose()
	End Sub

	Private Sub frmPrefs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		txtExten.Text = iBGetRegKey(Registry.CurrentUser, "Software\Evleria\synoVan\Config", "Exten", "")
		txtSecret.Text = iBGetRegKey(Registry.CurrentUser, "Software\Evleria\synoVan\Config", "Secret", "")
        txtServer.Text = iBGetRegKey(Registry.CurrentUser, "Software\Evleria\synoVan\Config", "Server", "")
		' A missing port shows the manager interface's usual 5038; the other missing values load as empty strings.
		txtPort.Text = iBGetRegKey(Registry.CurrentUser, "Software\Evleria\synoVan\Config", "Port", "5038")
	End Sub
End Class
